' Logic behind FormIncidenciasDocumentoNuevo. It keeps the ids and format given at construction
' and turns the two navigation menu actions into new FormExpediente or FormDocumento instances. It
' never shows these forms itself: it raises FormShow and leaves opening them to the form that
' handles the event. Errors reach the form as LogSavedException after being logged once.
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui
Imports Gui.Forms
Imports Generic.Resources

Imports System.Data.SqlClient

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex

Namespace SolteVan.TorneRa.RegistroDocumental
    Public Class FormIncidenciasDocumentoNuevoCode

#Region "Atributos privados"
        Private m_frm As FormIncidenciasDocumentoNuevo
#End Region

#Region "Atributos protegido"
        Private m_iIdExpediente As Integer
        Private m_iIdDocumento As Integer
        Private m_iIdTipoDocumentoTitulo As Integer
        Private m_iIdDelegacionTramite As Integer
        Private m_oTipoFormato As TiposFormatos
#End Region

#Region "Constructor"
        '//Constructor que tiene por parámetro el formulario mismo
        Friend Sub New(ByVal frm As FormIncidenciasDocumentoNuevo, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal TipoFormato As TiposFormatos, ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer)
            ' Only field assignments happen here. Any failure is logged and rethrown as
            ' LogSavedException, which the creating form's constructor does not catch.
            Try
                '//Asignamos visibilidad del formulario
                Me.m_frm = frm
                Me.m_iIdDocumento = iIdDocumento
                Me.m_iIdExpediente = iIdExpediente
                Me.m_iIdTipoDocumentoTitulo = iIdTipoDocumentoTitulo
                Me.m_iIdDelegacionTramite = iIdDelegacionTramite
                '//Tipo de documento (Titulo, Aportación, Visado, etc.
                Me.m_oTipoFormato = TipoFormato

            Catch exLog As LogSavedException
                Throw exLog
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Sub
#End Region
#Region "Eventos"
#End Region

#Region "Control de eventos del menú"
        Friend Sub MenuIrAExpediente()
            Try
                ' The form is created here but shown only by a FormShow handler. If no handler is
                ' attached, RaiseEvent does nothing and the new form is never displayed.
                Dim oForm As New FormExpediente(Me.m_iIdExpediente)
                RaiseEvent FormShow(oForm, True)

            Catch ex As LogSavedException
                Throw ex
            Catch exc As Exception
                LogClient.SaveErrorInRemoteLogFile(exc)
                Throw New LogSavedException()
            End Try
        End Sub

        Friend Sub MenuIrADocumento()
            Try
                ' Same flow as MenuIrAExpediente, except that the document form takes both the
                ' stored expediente id and document id.
                Dim oForm As New FormDocumento(Me.m_iIdExpediente, Me.m_iIdDocumento)
                RaiseEvent FormShow(oForm, True)

            Catch ex As LogSavedException
                Throw ex
            Catch exc As Exception
                LogClient.SaveErrorInRemoteLogFile(exc)
                Throw New LogSavedException()
            End Try
        End Sub
#End Region
        ''' <summary>
        ''' Raised by both menu methods with the form to open and bTieneHijos set to True.
        ''' </summary>
        Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

    End Class


End Namespace
