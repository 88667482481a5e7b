' Runs the file-insertion mode of the document structure form. In this mode the user works with a
' list view of files: removing entries, opening them, handling column clicks and sending the list
' for assimilation. There are also helpers to leave the mode and to open help resources. Most of
' the real work goes to m_oFrmCode, which opens items, handles column clicks, sets column widths
' and shows the assimilation step, so this partial class mainly wires controls to it.
' buttonDescartar_Click, buttonAsimilar_Click and the double-click handler log unexpected errors
' and rethrow them as LogSavedException. The key, checkbox, help and column-click handlers log
' errors and show a message instead.
Option Strict Off


Imports Gui
Imports Gui.Forms
Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports System.Configuration
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.Avisos
Imports VIBlend.WinForms.Controls
Imports SolteVan.EvlaRex.Entidades
Imports System.Text
Imports Generic.Security
Imports SolteVan.ComponentesDeServidor.Avisos

Partial Public Class FormEstructuraDocumental
    Inherits Gui.Forms.WinForm

#Region "Declaraciones"

    Public Delegate Sub BeforeCloseAction()
    ''' <summary>
    ''' iContinuar is passed ByRef, so a handler can write back a value that the code raising the
    ''' event reads after the call.
    ''' </summary>
    Public Delegate Sub ComprobarOCSPEventHandler(ByVal dsetFirmas As DataSet, ByRef iContinuar As Byte)
    Public Delegate Sub EliminarDocumentoEventHandler(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpCod As String)
    Public Delegate Sub FormEstructuraDocumentalAExploradorEventHandler(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpCod As String, ByVal sExpCodArchivo As String, ByVal dSetExpediente As DataSet)
    Public Delegate Sub RetenerDocumentoTorneRaEventHandler(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpCod As String)
    Public Delegate Sub VisadoUrgenteDocumentoTorneRaEventHandler(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpCod As String)

    ''' <summary>
    ''' Each member has an explicit Integer value from 0 to 7, so stored or compared numbers stay
    ''' tied to the same member if the declaration order changes.
    ''' </summary>
    Public Enum MenuContextual As Integer
        Navegacion = 0
        General = 1
        Incidencias = 2
        Visado = 3
        Archivos = 4
        Carpetas = 5
        Verificar = 6
        Otros = 7
    End Enum

    ''' <summary>
    ''' Values 0 to 4 are explicit. Beyond Correcto and Incorrecto, three members name specific
    ''' outcomes that a caller can branch on.
    ''' </summary>
    Public Enum ResultadosCerrarEnvio As Integer
        Incorrecto = 0
        Correcto = 1
        CerrarEnvioDeNuevo = 2
        FaltanSuperficies = 3
        DatosTecnicosObsoletos = 4
    End Enum
#End Region

#Region "Modo Insercion Archivos"
    ''' <summary>
    ''' Restores the normal view. It hides the file-manager panel, shows the details list and the
    ''' tooltip pictures again, resets the quick-actions label from resources and re-enables the
    ''' send-history menu item.
    ''' </summary>
    Public Sub FinalizarModoInsercionArchivos()
        Try
            PanelGestorArchivos.Visible = False
            listViewDetalles.Visible = True
            picturedownTooltip.Visible = True
            WinLabelAccionesrapidas.Text = ResourcesPool.GetString("Textacciones")
            picturedownTooltip.Visible = True
            pictureUpToolTip.Visible = True
            m_MenuVistaHistoricoenvios.Enabled = True
        Catch oLogEx As LogSavedException
            ' The exception was already logged, so it is rethrown unchanged to avoid logging it a
            ' second time.
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the file list's columns from scratch, and ListView.Clear removes the existing items
    ''' as well as the columns. The fifth column has width 0, so it holds data without showing it.
    ''' m_oFrmCode.EstablecerAnchoColumnasListViewArchivos may change the widths set here, and the
    ''' first header is replaced with its resource text only after that call.
    ''' </summary>
    Private Sub ColumnasListViewModoArchivos()
        Dim dt As New DataTable
        Try
            ListViewModoArchivos.Clear()

            ListViewModoArchivos.Columns.Add(ResourcesPool.GetString("TextNombre"), 200)
            ListViewModoArchivos.Columns.Add("Ult. Mod.", 140)
            ListViewModoArchivos.Columns.Add("Ruta", 300)
            ListViewModoArchivos.Columns.Add("RutaCompleta", 300)
            ListViewModoArchivos.Columns.Add("Indice", 0)

            m_oFrmCode.EstablecerAnchoColumnasListViewArchivos()
            ListViewModoArchivos.Columns(0).Text = ResourcesPool.GetString("textcolumnnombre_archivo")

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub buttonDescartar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonDescartar.Click
        Dim item As ListViewItem
        Try
            ' Removes each selected entry from the list view only.
            For Each item In ListViewModoArchivos.SelectedItems
                item.Remove()
            Next

            ' The header shows how many entries remain: the resource text with any colon removed,
            ' then the count in parentheses. For example, with 4 items left the header ends in "
            ' (4)".
            ListViewModoArchivos.Columns(0).Text = ResourcesPool.GetString("textcolumnnombre_archivo").ToString.Replace(":", "") & " (" & ListViewModoArchivos.Items.Count & ")"
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns the result of m_oFrmCode.MostrarAsimilacionArchivos when the list has items. With an
    ''' empty list it shows an error and returns False, which is bRes's default value.
    ''' </summary>
    Protected Overridable Function buttonAsimilar_Click(ByVal sender As Object, ByVal e As EventArgs) As Boolean _
       Handles buttonAsimilar.Click
        Dim bRes As Boolean
        Try
            If ListViewModoArchivos.Items.Count > 0 Then
                bRes = m_oFrmCode.MostrarAsimilacionArchivos()
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageSinArchivosEnListaParaAsimilacioncarpetas"))
            End If
            Return bRes
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Sub ListViewModoArchivos_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewModoArchivos.DoubleClick
        Try
            m_oFrmCode.listViewModoArchivos_DoubleClick()
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub listViewModoArchivos_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles ListViewModoArchivos.KeyDown
        Try

            ' Enter opens the selected entry the same way a double click does. Delete reuses the
            ' discard handler, so both paths share the removal and the header-count update.
            If e.KeyCode = Keys.Enter Then
                m_oFrmCode.listViewModoArchivos_DoubleClick()
            End If
            If e.KeyCode = Keys.Delete Then
                buttonDescartar_Click(sender, e)
            End If
        Catch LogEx As LogSavedException
            ' A LogSavedException rethrown by the handlers called above ends here and is shown to
            ' the user instead of propagating further.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub chkLanzarAsimiliacionCarpetas_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles chkLanzarAsimiliacionCarpetas.CheckedChanged
        Try
            ' And evaluates all three conditions. Assimilation starts automatically only when the
            ' box is checked, the list has at least one item and m_oFrmCode.m_bFormLoad is True.
            ' While that flag is False, checking the box does nothing.
            If chkLanzarAsimiliacionCarpetas.Checked And _
                ListViewModoArchivos.Items.Count > 0 And _
                m_oFrmCode.m_bFormLoad = True Then
                buttonAsimilar_Click(sender, e)
            End If
        Catch LogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub picHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picHelp.Click
        Try
            Dim sUrlVideo As String

            ' Appends the digit 3 to the configured UrlTramitacionTraballos setting and passes the
            ' resulting string to IOUtils.StartFile.
            sUrlVideo = ConfigurationSettings.AppSettings.Get("UrlTramitacionTraballos") & 3
            IOUtils.StartFile(sUrlVideo)
        Catch LogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub picHelpVideo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picHelpVideo.Click
        Try

            Dim sUrlVideo As String

            ' Works like picHelp_Click but appends 6 instead of 3.
            sUrlVideo = ConfigurationSettings.AppSettings.Get("UrlTramitacionTraballos") & 6
            IOUtils.StartFile(sUrlVideo)
        Catch LogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ListViewModoArchivos_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) _
        Handles ListViewModoArchivos.ColumnClick
        Try
            ' Column-click handling is passed to m_oFrmCode with the original sender and event
            ' arguments.
            m_oFrmCode.listViewModoArchivos_ColumnClick(sender, e)
        Catch LogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region


End Class
