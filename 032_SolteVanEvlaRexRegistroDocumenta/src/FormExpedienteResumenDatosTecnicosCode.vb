' Loads and shows a per-document summary of technical and economic data for one expediente, and
' lets the user step to the previous or next expediente. Form_Load fetches a DataTable for the
' form's IdExpediente into m_dTable, and RellenarResumenDatosTecnicos binds it to the list view
' and sets fixed column widths. PreviousExpediente and NextExpediente ask the server component for
' the neighbouring expediente by code, store its id and code on the form, then rerun Form_Load and
' retitle the form. Every method logs unexpected exceptions remotely and rethrows a
' LogSavedException, passing ones already logged through unchanged.
Option Strict Off
Option Explicit On

Imports System.Data
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Public Class FormExpedienteResumenDatosTecnicosCode
#Region "Constructor"
    ''' <summary>
    ''' Form whose list view, cursor, title and expediente properties are read and written by every
    ''' method here.
    ''' </summary>
    Private m_oFrm As FormExpedienteResumenDatosTecnicos
    ''' <summary>
    ''' Summary of the last load, replaced on each Form_Load and reused by
    ''' RellenarResumenDatosTecnicos.
    ''' </summary>
    Private m_dTable As DataTable
    Public Sub New(ByRef frm As FormExpedienteResumenDatosTecnicos)
        MyBase.New()
        Try
            m_oFrm = frm
        Catch objException As LogSavedException
            Throw objException
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region
#Region "Eventos"
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm,
    ByVal bTieneHijos As Boolean)
#End Region
#Region "Variables"
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
#End Region
#Region "Métodos friend"
    Friend Sub Form_Load()
        Try
            Dim oExpediente As New Expediente
            m_dTable = Nothing
            ' Reads the form's IdExpediente, so callers must set it first, as the navigation
            ' methods do before calling Form_Load.
            m_dTable = oExpediente.dTableGetResumenDatosTecnicosDocumentosEnExpediente(m_oFrm.IdExpediente)

            Me.RellenarResumenDatosTecnicos()
        Catch objException As LogSavedException
            Throw objException
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    Private Sub RellenarResumenDatosTecnicos()
        Try
            ' When no table comes back, the list view is not rebound and keeps whatever it showed
            ' before.
            If Not m_dTable Is Nothing Then
                m_oFrm.listViewDatosTecnicos.Bind(m_dTable)
                ' Each index comes from the column's position in the DataTable, so the widths rely
                ' on the bound list view keeping the table's column order.
                m_oFrm.listViewDatosTecnicos.Columns(m_dTable.Columns.IndexOf("Documento")).Width = 185
                m_oFrm.listViewDatosTecnicos.Columns(m_dTable.Columns.IndexOf("Fecha_Entrada")).Width = 70
                m_oFrm.listViewDatosTecnicos.Columns(m_dTable.Columns.IndexOf("Fecha_Visado")).Width = 70
                m_oFrm.listViewDatosTecnicos.Columns(m_dTable.Columns.IndexOf("Superficie")).Width = 55
                m_oFrm.listViewDatosTecnicos.Columns(m_dTable.Columns.IndexOf("PEM")).Width = 85
                m_oFrm.listViewDatosTecnicos.Columns(m_dTable.Columns.IndexOf("Numero_Viviendas")).Width = 40
                m_oFrm.listViewDatosTecnicos.Columns(m_dTable.Columns.IndexOf("Honorarios_Finales")).Width = 80
                m_oFrm.listViewDatosTecnicos.Columns(m_dTable.Columns.IndexOf("Honorarios_Reales")).Width = 80
                m_oFrm.listViewDatosTecnicos.Columns(m_dTable.Columns.IndexOf("Precio_Final")).Width = 80
                m_oFrm.listViewDatosTecnicos.Columns(m_dTable.Columns.IndexOf("Aportaciones")).Width = 80
                m_oFrm.listViewDatosTecnicos.Columns(m_dTable.Columns.IndexOf("Minutas")).Width = 75
                m_oFrm.listViewDatosTecnicos.Columns(m_dTable.Columns.IndexOf("Asemas")).Width = 70
            End If
        Catch objException As LogSavedException
            Throw objException
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    Friend Sub PreviousExpediente()
        Dim oExpediente As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim sPrevious As String

        Try
            oExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
            m_oFrm.Cursor = Cursors.WaitCursor

            ' The returned value is turned into a string and, with Option Strict Off, converted
            ' back to a number for the comparison below; -1 means there is no previous expediente.
            sPrevious = CStr(oExpediente.CompruebaExpedienteAnterior(m_oFrm.ExpedienteCodigo))

            If sPrevious <> -1 Then
                m_oFrm.IdExpediente = CInt(sPrevious)

                ' The code is refreshed for the new id so the title and the next navigation step
                ' start from this expediente.
                m_oFrm.ExpedienteCodigo = oExpediente.DameExpedienteCodigo(CInt(sPrevious))

                ' Called only after IdExpediente is updated, since Form_Load loads whatever id the
                ' form holds.
                Me.Form_Load()
                ' Title is the resource text, a space, and the expediente code.
                m_oFrm.Text = ResourcesPool.GetString("TextResumenDatosTecnicos") + " " + m_oFrm.ExpedienteCodigo
            Else
                ' Nothing on the form changes, so the current expediente stays displayed.
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoseEncuentranDatos"))
            End If
        Catch objException As LogSavedException
            Throw objException
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New Generic.Log.LogSavedException
        Finally
            oExpediente = Nothing
            ' Runs in Finally so the wait cursor is reset even when the lookup or reload throws.
            m_oFrm.Cursor = Cursors.Default
        End Try
    End Sub
    Friend Sub NextExpediente()
        Dim oExpediente As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim sNext As String

        Try
            oExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
            m_oFrm.Cursor = Cursors.WaitCursor

            ' Same flow as PreviousExpediente, asking for the following expediente; -1 again means
            ' none exists.
            sNext = CStr(oExpediente.CompruebaExpedienteSiguiente(m_oFrm.ExpedienteCodigo))

            If sNext <> -1 Then
                m_oFrm.IdExpediente = CInt(sNext)

                m_oFrm.ExpedienteCodigo = oExpediente.DameExpedienteCodigo(CInt(sNext))

                Me.Form_Load()
                m_oFrm.Text = ResourcesPool.GetString("TextResumenDatosTecnicos") + " " + m_oFrm.ExpedienteCodigo
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoseEncuentranDatos"))
            End If
        Catch objException As LogSavedException
            Throw objException
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New Generic.Log.LogSavedException
        Finally
            oExpediente = Nothing
            ' Restores the default cursor on both success and failure.
            m_oFrm.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

End Class
