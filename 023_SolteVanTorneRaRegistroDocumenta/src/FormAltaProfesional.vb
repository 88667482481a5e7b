' Fills the subtype combo of the professional registration form with a list chosen by the
' document's kind, on top of the inherited form. A Red Prive document or any document that is not
' a previous log entry first runs the base loading and then replaces the combo's data source. A
' previous log entry skips the base loading. Errors are shown to the user, and errors not already
' logged are first written to the remote log.
Imports SolteVan.TorneRa.Arquitectos
Imports Gui.FormsC
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.TorneRa.Entidades
Imports Gui
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Log

Namespace SolteVan.TorneRa.RegistroDocumental

Partial Public Class FormAltaProfesional
    Inherits EvlaRex.RegistroDocumental.FormAltaProfesional

#Region "Constructores"

        Public Sub New(ByVal Expediente As Expediente, ByVal EnvioCompleto As Integer)
            MyBase.New(Expediente, EnvioCompleto)
        End Sub

        Public Sub New(ByVal Expediente As Expediente, ByVal Profesional As IProfesional, ByVal Documento As Documento)
            MyBase.New(Expediente, Profesional, Documento)

        End Sub

#End Region

#Region "Implementaciones de métodos"

        ''' <summary>
        ''' Picks the subtype source by checking IsRedPrive before IsTipoBitacoraPrevia, so a
        ''' document with both flags gets the Red Prive list. bRegistro reaches only the base
        ''' method, so the previous-log branch ignores it. In both other branches the base call runs
        ''' first and its data source is then overwritten.
        ''' </summary>
        Protected Overrides Sub ObtenerSubTipos(ByVal bRegistro As Boolean)
            Try
                If Me.IsRedPrive = True Then
                    Call MyBase.ObtenerSubTipos(bRegistro)
                    Me.ComboSubTipo.DataSource = ObtenerSubCategoriasRedPrive()
                    Me.ComboSubTipo.Refresh()
                ElseIf MyBase.IsTipoBitacoraPrevia = True Then
                    Me.ComboSubTipo.DataSource = ObtenerSubCategoriasBitacoraPrevia()
                Else
                    Call MyBase.ObtenerSubTipos(bRegistro)
                    Me.ComboSubTipo.DataSource = DaoProfesionalesEstudio.objectSubTipoProfesional
                    Me.ComboSubTipo.Refresh()
                End If


            Catch ex As LogSavedException
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Sub

#End Region


End Class

End Namespace
