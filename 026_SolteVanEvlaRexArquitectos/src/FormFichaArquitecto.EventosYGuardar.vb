' Partial form class that routes context-menu clicks, child-control events, display-mode changes
' and save requests to m_oMeFormFichaArquitectoCode, and passes its FormShow event on to
' OnFormShow. Every wrapper uses the same error pattern. A LogSavedException shows its own message
' under the default error title, with no remote log call. Any other exception is written to the
' remote log and then the generic error is shown. The Boolean save and check functions return
' False when an exception is caught, because they reach End Function without a Return. The Closed
' handler uses Tag as a one-time marker so that its disposal pass runs once.
Option Explicit On
Imports Generic
Imports Generic.ServiceComponents
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex.Entidades
Imports Gui
Imports Gui.Forms
Imports Generic.Log
Imports System.Resources
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Constantes

Partial Public Class FormFichaArquitecto
    Inherits WinForm
    Implements IResourceKeys
    Implements IContextMenuProvider
    Implements IBuscador
    Implements ISolapa

#Region "Métodos de IContextMenuProvider"

    ''' <summary>
    ''' Implementacion del menú contextual
    ''' </summary>
    Private Sub MenuNextColegiado(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Context-menu handler that moves to the next colegiado through the code object; any
            ' failure is reported here and never reaches the menu.
            m_oMeFormFichaArquitectoCode.NextColegiado()
        Catch oEx As LogSavedException
            ' This branch shows the exception's own text with the default title and makes no
            ' remote log call, unlike the generic branch below.
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Menu documentación
    ''' </summary>
    Private Sub MenuDocumentacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Opens the documentation action through the code object, using the same error
            ' reporting as the other menu handlers.
            m_oMeFormFichaArquitectoCode.MenuDocumentacion()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Métodos de eventos"

    Private Sub UcDatosPersona1_FotoClick() Handles UcDatosPersona1.FotoClick
        Try
            ' Photo clicks on the person control are handled by the code object's picture-box
            ' handler.
            m_oMeFormFichaArquitectoCode.UcDatosPersona1_WinPictureBox_Click()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub UcDatosPersona1_FirmaClick() Handles UcDatosPersona1.FirmaClick
        Try
            ' Signature clicks go to a separate handler from photo clicks.
            m_oMeFormFichaArquitectoCode.UcDatosPersona1_WinPictureBoxFirma_Click()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Overrides Sub ChangeDisplayMode(ByVal iMode As DisplayModes)
        Try
            ' The base class switches mode first, so the code object sees the form already in
            ' iMode. If the base call throws, the code object is not updated.
            MyBase.ChangeDisplayMode(iMode)
            m_oMeFormFichaArquitectoCode.ChangeDisplayMode(iMode)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub m_oMeFormFichaArquitectoCode_FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormFichaArquitectoCode.FormShow
        Try
            ' Relays the code object's FormShow event, with its child flag, to the form's own
            ' OnFormShow.
            OnFormShow(frm, bTieneHijos)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Test(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Created before the Try so that the Finally block can dispose it whether the modal dialog
        ' closes normally or throws.
        Dim frmDetalleTest As New Form1
        Try
            frmDetalleTest.ShowDialog()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frmDetalleTest.Dispose()
        End Try
    End Sub

    Private Sub FormFicha_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Dim ctl As System.Windows.Forms.Control

        Try
            If (Me.Tag = "") Then
                ' The children are copied into an ArrayList first. Disposing a WinForms control
                ' removes it from its parent's Controls collection, and enumerating the live
                ' collection while it shrinks would fail.
                For Each ctl In New System.Collections.ArrayList(CType(UcDatosOrganismo1, System.Windows.Forms.Control).Controls)
                    If ctl IsNot Nothing Then
                        ctl.Dispose()
                        ' Clears only the loop variable; the control's removal comes from Dispose.
                        ctl = Nothing
                    End If
                Next
                For Each ctl In New System.Collections.ArrayList(CType(UcDatosPersona1, System.Windows.Forms.Control).Controls)
                    If ctl IsNot Nothing Then
                        ctl.Dispose()
                        ctl = Nothing
                    End If
                Next
                For Each ctl In New System.Collections.ArrayList(CType(UcDirecciones1, System.Windows.Forms.Control).Controls)
                    If ctl IsNot Nothing Then
                        ctl.Dispose()
                        ctl = Nothing
                    End If
                Next
                ' The form's own top-level controls are disposed last, after the children of the
                ' three user controls have been emptied.
                For Each ctl In New System.Collections.ArrayList(Me.Controls)
                    If ctl IsNot Nothing Then
                        ctl.Dispose()
                        ctl = Nothing
                    End If
                Next
                ' Forces a collection right after the disposal pass.
                GC.Collect()
            End If
            ' Set even when the pass was skipped, and before any exception could be raised, so
            ' later Closed events skip the loop.
            Me.Tag = "Closed"
        Catch oEx As LogSavedException
        Catch ex As System.Exception
            ' During close, errors are only logged; a LogSavedException is swallowed entirely and
            ' no message box is shown.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub

#End Region

#Region "Metodos de Interface IBuscador"

    Public Sub LevantarElementosSeleccionados(ByVal iEntidadBuscada As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList) Implements IBuscador.LevantarElementosSeleccionados
        Try
            ' Passes the searched entity type and the selected rows to ElementosSelecionados
            ' subscribers unchanged.
            RaiseEvent ElementosSelecionados(iEntidadBuscada, DataRowsCollection)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    Friend Sub EstablecerTitulo(ByVal sTitulo As String)
        Try
            ' The stored title is what the FormTitle override returns.
            m_sTitulo = sTitulo
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Overloads Overrides ReadOnly Property FormTitle() As String
        Get
            ' Returns whatever EstablecerTitulo last stored.
            Return m_sTitulo
        End Get
    End Property

#Region "Métodos de guardar Nuevo Colegiado"

    ''' <summary>
    ''' Guardamos el nuevo colegiado
    ''' </summary>
    Protected Function GuardarNuevoColegiado() As Boolean
        Try
            ' Returns the code object's result. After a caught exception the function falls
            ' through and returns False.
            Return m_oMeFormFichaArquitectoCode.GuardarNuevoColegiado()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Guardamos los cambios del colegiado
    ''' </summary>
    Protected Function GuardarCambios() As Boolean
        Try
            ' The code object's GuardarCambios returns nothing checked here, so True means only
            ' that no exception was raised; a caught exception yields False.
            m_oMeFormFichaArquitectoCode.GuardarCambios()
            Return True
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Comprobarmos los campos correctos
    ''' </summary>
    Protected Function ComprobarCamposObligatorios() As Boolean
        Try
            ' Passes the code object's validation result through. On an exception the caller gets
            ' False, the same as a failed check.
            Dim bResultado As Boolean = m_oMeFormFichaArquitectoCode.ComprobarCamposObligatorios()

            Return bResultado
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    Protected Friend Sub AccionesAceptar()
        Try
            ' Reloads the data before switching the form's properties to the KEY_EXISTENTE state,
            ' so that the state change applies to the refreshed values.
            m_oMeFormFichaArquitectoCode.Refrescar()
            m_oMeFormFichaArquitectoCode.EstablecerPropiedadesFormulario(KEY_EXISTENTE)
            ' Only WinMenuImprimirSobres is tested for Nothing before both print menus are
            ' enabled.
            If WinMenuImprimirSobres IsNot Nothing Then
                Me.WinMenuImprimirSobres.Enabled = True
                Me.WinMenuImprimirEtiquetas.Enabled = True
            End If
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Refreshing happens only in View mode; in any other mode the call does nothing except
            ' reset the cursor.
            If DisplayMode = DisplayModes.View Then
                Me.Cursor = Cursors.WaitCursor
                MenuRefrescar(sender, e)
            End If
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' Restores the default cursor on every path, including when no refresh ran or
            ' MenuRefrescar threw.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
