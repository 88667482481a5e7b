' Drives the pending-notices window. It fetches the notices for a delegation from GestorAvisos
' into a DataSet, appends three display and selection columns, binds the result to the form's grid
' and reapplies the column layout after every reload. Load fills the channel and series filter
' combos before the first Refrescar, because the fetch reads their selected values; a WinForms
' timer later repeats the fetch and the layout at a configured period. Table column 17 holds each
' row's selection flag (0 or 1), and confirm, delete and label printing act only on rows where it
' is 1. Detail and print-configuration windows are handed to the host through the FormShow event
' or the form's OnFormShow rather than shown here, and every method replaces an unexpected
' exception with a remotely logged LogSavedException.
#Region "Imports"

Imports System.Data
Imports System.Data.SqlClient
Imports Generic.ServiceComponents
Imports Generic.UtilityForms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos
Imports Generic.Databases
Imports Gui
Imports Gui.Forms
Imports SolteVan.EvlaRex.InformesEImpresion
Imports Syncfusion.Windows.Forms
Imports System.Drawing
Imports System.Configuration
Imports System.IO
Imports System.Threading

#End Region

Public Class FormAvisosPendientesCode

#Region "Members"

    ''' <summary>
    ''' Form whose grid, combos and preview dialog every method reads or writes; set once by the
    ''' constructor.
    ''' </summary>
    Private m_frmMeFormAvisosPendientes As FormAvisosPendientes
    ''' <summary>
    ''' Current notices, replaced wholesale on each reload. Table "Avisos" receives the selection
    ''' column from AñadirColumnaSeleccion, so any user selections are lost when the DataSet is
    ''' replaced.
    ''' </summary>
    Private m_dSetAvisosPendientes As DataSet
    ''' <summary>
    ''' Declared WithEvents so m_oTimer_Tick handles its ticks. It is created only by
    ''' InicializarTimer and torn down in FormAvisosPendientes_Closed.
    ''' </summary>
    Private WithEvents m_oTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' True after a double click on header column 10. While it is true, checking a row's selection
    ''' box also checks every row with the same grid column 11 value (see
    ''' CompruebaDocumentosSolidariosSeleccion). Refrescar resets it to False.
    ''' </summary>
    Private m_bDocumentosEnExpSolidarios As Boolean
    ''' <summary>
    ''' Gate for WinDataGridAvisosPendientes_CurrentCellChanged. It is held False while the grid is
    ''' rebound and while selection boxes are written in code, so those programmatic changes do not
    ''' run the propagation again.
    ''' </summary>
    Private m_bLanzarEvento As Boolean
    ''' <summary>
    ''' Marker put into every temporary PDF name so Disposed can find those files with the pattern
    ''' *avisospdf*.
    ''' </summary>
    Private Const AVISOSPDF As String = "avisospdf"
    ''' <summary>
    ''' appSettings key holding the refresh period in seconds; InicializarTimer multiplies the value
    ''' by 1000.
    ''' </summary>
    Private Const KEY_INTERVALO_REFRESCO As String = "PeriodoRefrescoPantallaAvisosAutomaticos"
    Private Const TIPOS_SERIES As String = "Tipos_Series"
    Private Const TIPOS_SERIES_IDIOMAS As String = "Tipos_Series_Idiomas"
    Private Const TIPOS_CANALES_IDIOMAS As String = "Tipos_Canales_Idiomas"
    Private Const TIPOS_CANALES As String = "Tipos_Canales"
    Private Const ID_TIPO_CANAL As String = "Id_Tipo_Canal"
    Private Const ID_TIPO_SERIE As String = "Id_Tipo_Serie"
    Private Const NOMBRE As String = "Nombre"

#End Region
#Region "Enumerated Columns"

    ''' <summary>
    ''' Column positions within the "Avisos" DataTable; 15 to 17 are the three columns
    ''' AñadirColumnaSeleccion appends ("Adj.", "AR" and the blank-named selection column). Grid
    ''' cells read through Item or Model sit one position higher, because grid column 0 is the row
    ''' header. For example, Seleccion (17) is read as grid column 18 and Mensaje (7) as grid column
    ''' 8 in ImprimirAvisos.
    ''' </summary>
    Private Enum Columnas
        Id_Entidad = 0
        id_Aviso = 1
        Fecha_Generacion = 2
        Canal = 3
        Formato = 4
        En_Espera = 5
        Destinatario = 6
        Mensaje = 7
        Serie = 8
        Referencia = 9
        Id_Expediente = 10
        Id_Documento = 11
        id_Canal = 12
        AdjuntoPdf = 13
        AcuseRecibo = 14
        ImagenAdjuntoPdf = 15
        ImagenAcuseRecibo = 16
        Seleccion = 17
    End Enum

#End Region
#Region "Events"

    ''' <summary>
    ''' Raised by VerAviso with a detail form for the host to display; VerAviso passes the Boolean
    ''' as False.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

#End Region
#Region "Constructor"

    ''' <summary>
    ''' Keeps only the form reference; the grid and combos are not touched until
    ''' FormAvisosPendientes_Load. The two catch clauses follow the pattern used in each method: an
    ''' already logged LogSavedException passes through unchanged, and any other exception is logged
    ''' remotely once and replaced by a new LogSavedException.
    ''' </summary>
    Public Sub New(ByRef frmFormAvisosPendientes As FormAvisosPendientes)
        MyBase.New()
        Try
            m_frmMeFormAvisosPendientes = frmFormAvisosPendientes

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException()
        End Try
    End Sub

#End Region
#Region "Load"

    Friend Sub FormAvisosPendientes_Load()
        Try
            ''Carga del Grid de avisos del día anterior en adelante.
            Me.CargarCombosDeTipos()
            ' Order matters here. CargarCombosDeTipos must bind the combos and preselect the mail
            ' channel first, because CargarDataSetAvisosPendientes filters by the combos'
            ' SelectedValue and sends -1 when nothing is selected.
            Me.Refrescar(EstadoDeUsuario.CodigoDelegacion)

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region
#Region "Configurar Grid"

    ''' <summary>
    ''' Rebinds the grid to the current m_dSetAvisosPendientes and reapplies cell types, formats,
    ''' hidden columns and widths. This is needed after each reload because the DataSet object is
    ''' replaced. AñadirColumnaSeleccion must already have run, since the code styles table columns
    ''' up to 17 and grid columns up to 18.
    ''' </summary>
    Private Sub Configura_Columnas_Grid()
        Try
            With m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes
                .SuspendLayout()
                .BeginUpdate(BeginUpdateOptions.Invalidate)

                m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes.Bind(m_dSetAvisosPendientes, "Avisos")

                .ChangeDisplayMode(DisplayModes.View)
                .EnableEdit = True

                ' The waiting flag and selection columns become check boxes and most visible text
                ' columns become push buttons; PrepareViewStyleInfo later hides the buttons on
                ' every painted cell.
                .SetColumnCellType(Columnas.id_Aviso, WinDataGrid.CellTypes.PushButton)
                .SetColumnCellType(Columnas.Canal, WinDataGrid.CellTypes.PushButton)
                .SetColumnCellType(Columnas.Destinatario, WinDataGrid.CellTypes.PushButton)
                .SetColumnCellType(Columnas.Fecha_Generacion, WinDataGrid.CellTypes.PushButton)
                .SetColumnCellType(Columnas.Formato, WinDataGrid.CellTypes.PushButton)
                .SetColumnCellType(Columnas.Mensaje, WinDataGrid.CellTypes.PushButton)
                .SetColumnCellType(Columnas.Serie, WinDataGrid.CellTypes.PushButton)
                .SetColumnCellType(Columnas.En_Espera, WinDataGrid.CellTypes.Checkbox)
                .SetColumnCellType(Columnas.Seleccion, WinDataGrid.CellTypes.Checkbox)
                .SetColumnCellType(Columnas.AcuseRecibo, WinDataGrid.CellTypes.Textbox)

                ' Binder.InternalColumns is indexed by the DataTable position (Columnas). The
                ' generation date is shown as two-digit day, month and year followed by 24-hour
                ' time with seconds.
                .Binder.InternalColumns(Columnas.Fecha_Generacion).StyleInfo.Format = "dd-MM-yy HH:mm:ss"
                .Binder.InternalColumns(Columnas.En_Espera).StyleInfo.ReadOnly = True
                .Binder.InternalColumns(Columnas.AcuseRecibo).StyleInfo.ReadOnly = False

                ' From here on the indices are grid columns (DataTable position plus one). Columns
                ' 1, 2, 5, 8 and 11 to 15 are hidden: Id_Entidad, id_Aviso, Formato, Mensaje, and
                ' Id_Expediente through AcuseRecibo. Hidden cells can still be read through Item,
                ' which the print, status and detail methods do.
                .SetColHidden(1, 1, True)
                .SetColHidden(2, 2, True)
                .SetColHidden(5, 5, True)
                .SetColHidden(8, 8, True)
                .SetColHidden(11, 13, True)
                .SetColHidden(14, 14, True)
                .SetColHidden(15, 15, True)

                ' Widths per grid column. Columns 14 and 15 are set to zero as well as hidden, and
                ' columns 16 to 18 (the two icon columns and the selection box) are kept narrow.
                .Model.ColWidths(3) = 105
                .Model.ColWidths(4) = 95
                .Model.ColWidths(9) = 160
                .Model.ColWidths(7) = 215
                .Model.ColWidths(6) = 20
                .Model.ColWidths(10) = 78
                .Model.ColWidths(18) = 19
                .Model.ColWidths(14) = 0
                .Model.ColWidths(15) = 0
                .Model.ColWidths(16) = 27
                .Model.ColWidths(17) = 27


                .Refresh()
                .ShowHandCursor = False

                .EndUpdate(True)
                .ResumeLayout()

            End With
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region
#Region "Timer"

    Friend Sub InicializarTimer()
        Try
            Dim iIntervalTickMs As Integer

            ' The setting is read in seconds and converted to milliseconds; a value of "30" gives
            ' 30000 ms between reloads.
            iIntervalTickMs = 1000 * CInt(ConfigurationSettings.AppSettings.Get(KEY_INTERVALO_REFRESCO))
            m_oTimer = New System.Windows.Forms.Timer
            m_oTimer.Interval = iIntervalTickMs
            m_oTimer.Start()
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region
#Region "Confirmar Avisos"

    ''' <summary>
    ''' Confirms one notice on the server for the connected user, passing an empty third argument.
    ''' It does not refresh the grid; ConfirmarAvisos reloads once after its loop.
    ''' </summary>
    Friend Sub ConfirmarAviso(ByVal iIdAviso As Integer)
        Try
            'Confirma avisos
            Dim infoAviso As New GestorAvisos
            infoAviso.ConfirmarAviso(iIdAviso, EstadoDeUsuario.UsuarioConectado, "")
            infoAviso = Nothing
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Confirms every row whose selection column (17) is 1, taking the id from column 1 (id_Aviso),
    ''' then reloads the list from the server.
    ''' </summary>
    Friend Sub ConfirmarAvisos()
        Try
            Dim iContador As Integer
            For iContador = 0 To m_dSetAvisosPendientes.Tables("Avisos").Rows.Count - 1
                If m_dSetAvisosPendientes.Tables("Avisos").Rows(iContador).Item(17) = 1 Then
                    Me.ConfirmarAviso(CInt(m_dSetAvisosPendientes.Tables("Avisos").Rows(iContador).Item(1)))
                End If
            Next
            ' The reload replaces the DataSet, so every selection flag starts again at 0.
            Refrescar(EstadoDeUsuario.CodigoDelegacion)
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region
#Region "Imprimir Avisos"

    ''' <summary>
    ''' Prints each row checked in grid column 18. It prints the message through a fresh HTML
    ''' editor, then every PDF listed in the row's Columnas.AcuseRecibo cell. It reads the grid
    ''' rather than the DataSet, so it uses the checkbox text as displayed. Each message print is
    ''' followed by a one-second sleep, and each PDF print waits at most one second for the printing
    ''' process.
    ''' </summary>
    Friend Sub ImprimirAvisos()
        Dim objHtmlEditor As UCHtmlEditor
        Dim infoAviso As New SolteVan.ComponentesDeServidor.Avisos.Aviso
        Dim dSet As New DataSet()
        Dim bufferFichero() As Byte
        Dim DocDoc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim entidad As New Entidad
        Dim carpetaTemp As String
        Dim sPathDocumentos, sFicheroDestinoLOPDPdf, sNombreFichero As String
        Dim sPaths() As String
        Dim procImprimir As Process
        Try
            ' A new editor replaces this one for each printed row; the Finally block disposes
            ' whichever editor is left.
            objHtmlEditor = New UCHtmlEditor()
            ' The temp folder comes from the CarpetaTemporales setting, relative to the
            ' executable's folder. Disposed uses the same path for cleanup.
            carpetaTemp = System.IO.Path.Combine(Application.StartupPath, ConfigurationSettings.AppSettings.Get("CarpetaTemporales"))
            ' Base folder to which the relative file names in the acuse cell are joined.
            sPathDocumentos = entidad.GetPathConfig("DocumentacionDocumentos")
            For iContador As Integer = 0 To m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes.Binder.RecordCount - 1
                ' Row iContador+1 is used because grid row 0 is the header; column 18 is the
                ' selection box (DataTable column 17).
                If m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes.Item(iContador + 1, 18).Text = 1 Then
                    If objHtmlEditor IsNot Nothing Then objHtmlEditor.Dispose()
                    objHtmlEditor = New UCHtmlEditor()
                    objHtmlEditor.Show()
                    ' The message is stored HTML-escaped in the grid. Only &lt; and &gt; are
                    ' turned back before printing.
                    objHtmlEditor.DocumentHTML = m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes.Item(iContador + 1, 8).Text.Replace("&lt;", "<").Replace("&gt;", ">")
                    objHtmlEditor.PrintDocument()
                    Thread.Sleep(1000)
                    ''imprimimos el acuse si es necesario.
                    If m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes.Item(iContador + 1, Columnas.AcuseRecibo).Text <> "" Then
                        ' The cell holds file names separated by '|', and an empty cell skips
                        ' attachments entirely. Empty pieces are skipped in the loop; for example,
                        ' "a.pdf|b.pdf|" splits into three pieces, of which two are printed.
                        sPaths = m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes.Item(iContador + 1, Columnas.AcuseRecibo).Text.Split("|")
                        For jContador As Integer = 0 To sPaths.GetLength(0) - 1
                            If sPaths(jContador) <> "" Then
                                ' The PDF bytes are read from the documents folder, and the
                                ' temporary copy written below is the file that gets printed.
                                bufferFichero = DocDoc.GetBytesFromPdf(Path.Combine(sPathDocumentos, sPaths(jContador)))
                                If Not System.IO.Directory.Exists(carpetaTemp) Then
                                    System.IO.Directory.CreateDirectory(carpetaTemp)
                                End If
                                'Generamos un Nombre random
                                sNombreFichero = Now.Ticks.ToString
                                'Generamos el nombre del pdf
                                sFicheroDestinoLOPDPdf = carpetaTemp & "\" & sNombreFichero & AVISOSPDF & ".pdf"
                                ' The temp name is the current tick count plus the marker, such as
                                ' 638400000000000000avisospdf.pdf. A file already using that name
                                ' is deleted first; a failure to delete it is ignored, so
                                ' CreateFile is still attempted.
                                Try
                                    'Si ya existe el fichero, lo elimamios
                                    If System.IO.File.Exists(sFicheroDestinoLOPDPdf) Then
                                        System.IO.File.Delete(sFicheroDestinoLOPDPdf)
                                    End If
                                Catch ex1 As Exception
                                End Try
                                'Creamos el fichero
                                IOUtils.CreateFile(bufferFichero, sFicheroDestinoLOPDPdf)
                                'Mostramos el fichero para imprimirlo
                                procImprimir = New Process()
                                ' The "print" shell verb asks the application registered for .pdf
                                ' files to print the copy. WaitForExit(1000) waits at most one
                                ' second, and Close only releases the Process object without
                                ' ending the application.
                                procImprimir.StartInfo.Verb = "print"
                                procImprimir.StartInfo.FileName = sFicheroDestinoLOPDPdf
                                procImprimir.StartInfo.CreateNoWindow = True
                                procImprimir.Start()
                                procImprimir.WaitForExit(1000)
                                procImprimir.Close()
                            End If
                        Next

                    End If
                    objHtmlEditor.Dispose()
                    objHtmlEditor = Nothing
                End If
            Next
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            DocDoc = Nothing
            infoAviso = Nothing
            If objHtmlEditor IsNot Nothing Then
                objHtmlEditor.Dispose()
                objHtmlEditor = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Prints first and only then asks whether to confirm. Answering Yes confirms the rows flagged
    ''' in DataSet column 17; the printing above used grid column 18 instead.
    ''' </summary>
    Friend Sub ImprimirYConfirmarAviso()
        Try
            Me.ImprimirAvisos()
            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageImprimirYConfirmar"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                Me.ConfirmarAvisos()
            End If
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub



#End Region
#Region "Borrar Avisos"

    ''' <summary>
    ''' Asks once. On Yes it deletes each flagged notice with BorrarAvisoEnEspera using its
    ''' id_Aviso, then reloads. On No nothing is sent and the list is not reloaded.
    ''' </summary>
    Friend Sub BorrarAvisos()
        Try
            Dim iContador As Integer
            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageBorrarAvisos"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                ''Graba selecciones
                For iContador = 0 To m_dSetAvisosPendientes.Tables("Avisos").Rows.Count - 1
                    If m_dSetAvisosPendientes.Tables("Avisos").Rows(iContador).Item(17) = 1 Then
                        Dim infoAviso As New GestorAvisos
                        infoAviso.BorrarAvisoEnEspera(CInt(m_dSetAvisosPendientes.Tables("Avisos").Rows(iContador).Item(1)))
                    End If
                Next

                Me.Refrescar(EstadoDeUsuario.CodigoDelegacion)
            End If
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region
#Region "Marcar Seleccionados"

    ''' <summary>
    ''' Flags every row that is not in Deleted state, because reading the fields of a deleted
    ''' DataRow throws. It does nothing before the first load, while the DataSet is still Nothing.
    ''' </summary>
    Friend Sub SeleccionarAvisos()
        Try
            Dim iContador As Integer

            If Not IsNothing(m_dSetAvisosPendientes) Then
                For iContador = 0 To m_dSetAvisosPendientes.Tables("Avisos").Rows.Count - 1
                    If m_dSetAvisosPendientes.Tables("Avisos").Rows(iContador).RowState <> DataRowState.Deleted Then
                        'Se marcan los avisos como seleccionados
                        m_dSetAvisosPendientes.Tables("Avisos").Rows(iContador)(17) = 1
                    End If
                Next
            End If
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region
#Region "Estado de Avisos"

    ''' <summary>
    ''' Opens the acknowledgement dialog for the current row. Grid column 15 (AcuseRecibo) must
    ''' contain text; if it is empty, an error box is shown and no dialog opens.
    ''' </summary>
    Friend Sub EstadoAcuseRecibo()
        Dim iIdAviso, iIdExpediente, iIdDocumento, iIdCanal As Integer
        Dim sTextoReferencia, sCanal, sDestinatario, sTextoMensaje, sEstadoAR As String
        Dim frmAvisosAcuseRecibo As FormAvisosAcuseRecibo
        Try
            Try
                With m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes
                    If .Binder.RecordCount > 0 Then
                        ''Si no hay ninguna fila seleccionada, se selecciona la primera
                        If .CurrentCell.RowIndex = -1 Or .CurrentCell.RowIndex = 0 Then
                            ' A current row of -1 (none) or 0 (the header) is moved to the first
                            ' data row without activating the cell.
                            .CurrentCell.SetCurrentCellNoActivate(1, 0)
                        End If

                        ''Datos de la fila seleccionada
                        iIdAviso = .Item(.CurrentCell.RowIndex, 2).Text
                        iIdCanal = CInt(.Item(.CurrentCell.RowIndex, 1).Text)
                        sTextoMensaje = .Item(.CurrentCell.RowIndex, 9).Text
                        sCanal = .Item(.CurrentCell.RowIndex, 4).Text
                        sDestinatario = .Item(.CurrentCell.RowIndex, 7).Text
                        sTextoReferencia = .Item(.CurrentCell.RowIndex, 10).Text 'Nombre documento
                        sEstadoAR = .Item(.CurrentCell.RowIndex, 15).Text
                        iIdExpediente = .Item(.CurrentCell.RowIndex, 11).Text
                        iIdDocumento = .Item(.CurrentCell.RowIndex, 12).Text

                        If sEstadoAR <> "" Then
                            frmAvisosAcuseRecibo = New FormAvisosAcuseRecibo(iIdCanal, iIdAviso, iIdExpediente, iIdDocumento, sTextoReferencia, sDestinatario, sTextoMensaje, sEstadoAR)
                            frmAvisosAcuseRecibo.ChangeColor()
                            frmAvisosAcuseRecibo.ChangeLanguage(ResourcesPool.Manager)
                            ' On OK, the state returned by the dialog is written into grid column
                            ' 15 and the grid is refreshed, so PrepareViewStyleInfo redraws the
                            ' column 17 icon for the new value.
                            If frmAvisosAcuseRecibo.ShowDialog = DialogResult.OK Then
                                .Item(.CurrentCell.RowIndex, 15).Text = frmAvisosAcuseRecibo.sEstadoAcuseRecibo
                                .Refresh()
                            End If
                            frmAvisosAcuseRecibo.Close()
                            frmAvisosAcuseRecibo.Dispose()
                        Else
                            WinMsgForm.ShowError("Aviso sin acuse")
                            Return
                        End If

                    End If
                End With

            Catch oLogEx As LogSavedException
                Throw oLogEx
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)

                Throw New LogSavedException()
            End Try
        Finally
            frmAvisosAcuseRecibo = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Builds the confirmation form for the current row and hands it to the host through FormShow
    ''' instead of showing it. Grid column 6 (the waiting flag) sets the two Booleans: "1" sets
    ''' bDocNoSolidario and clears bTieneAcuseRecibo, and any other value does the opposite, so
    ''' exactly one of them is True.
    ''' </summary>
    Friend Sub VerAviso()
        Try
            Dim bDocNoSolidario, bTieneAcuseRecibo As Boolean
            With Me.m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes
                If .Binder.RecordCount > 0 Then
                    ''Si no hay ninguna fila seleccionada, se selecciona la primera
                    If .CurrentCell.RowIndex = -1 Or .CurrentCell.RowIndex = 0 Then
                        ' As in EstadoAcuseRecibo, a current row of -1 or 0 is moved to the first
                        ' data row.
                        .CurrentCell.SetCurrentCellNoActivate(1, 0)
                    End If


                    If .Item(.CurrentCell.RowIndex, 6).Text = 1 Then
                        bDocNoSolidario = True
                        bTieneAcuseRecibo = False
                    Else
                        bTieneAcuseRecibo = True
                        bDocNoSolidario = False
                    End If
                    ''Datos de la fila seleccionada
                    Dim iIdAviso As Integer = .Item(.CurrentCell.RowIndex, 2).Text
                    Dim sCanal As String = .Item(.CurrentCell.RowIndex, 9).Text
                    Dim sFormato As String = .Item(.CurrentCell.RowIndex, 4).Text
                    Dim sTextoMensaje As String = .Item(.CurrentCell.RowIndex, 8).Text
                    Dim sDestinatario As String = .Item(.CurrentCell.RowIndex, 7).Text
                    Dim iIdExpediente As Integer = .Item(.CurrentCell.RowIndex, 13).Text
                    Dim sTextoReferencia As String = .Item(.CurrentCell.RowIndex, 14).Text  'Nombre documento  

                    Dim frm As New FormConfirmacionAvisado(iIdAviso, sDestinatario, sCanal, sFormato, iIdExpediente, sTextoMensaje, bDocNoSolidario, bTieneAcuseRecibo, sTextoReferencia)

                    RaiseEvent FormShow(frm, False)
                End If
            End With
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException()
        End Try
    End Sub


#End Region
#Region "Carga Data Set"

    ''' <summary>
    ''' Fetches the notices for the delegation using the active language and the two combo filters;
    ''' a combo with no selection sends -1 for its filter. The result replaces
    ''' m_dSetAvisosPendientes and then gets the three extra columns.
    ''' </summary>
    Private Sub CargarDataSetAvisosPendientes(ByVal iIdDelegacion As Integer)
        Try
            Dim iIdTipoCanal As Integer
            Dim iIdTipoSerie As Integer
            Dim infoAviso As GestorAvisos

            iIdTipoCanal = -1
            iIdTipoSerie = -1

            If Not m_frmMeFormAvisosPendientes.WinComboBoxCanal.SelectedValue Is Nothing Then
                iIdTipoCanal = CInt(m_frmMeFormAvisosPendientes.WinComboBoxCanal.SelectedValue)
            End If
            If Not m_frmMeFormAvisosPendientes.WinComboBoxSerie.SelectedValue Is Nothing Then
                iIdTipoSerie = CInt(m_frmMeFormAvisosPendientes.WinComboBoxSerie.SelectedValue)
            End If


            infoAviso = New GestorAvisos

            m_dSetAvisosPendientes = infoAviso.ObtenerAvisosPendientesParaVentana(CInt(ResourcesPool.ActualLanguage), iIdDelegacion, iIdTipoSerie, iIdTipoCanal, "")

            ' Must follow the fetch, because the grid layout and every selection check assume
            ' columns 15 to 17 exist.
            Me.AñadirColumnaSeleccion()
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException()
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Full reload used after load, confirm and delete. m_bLanzarEvento is held False so that cell
    ''' changes caused by rebinding do not trigger the propagation. The propagation mode is also
    ''' switched off until a header is double-clicked again. If the reload throws, m_bLanzarEvento
    ''' stays False.
    ''' </summary>
    Friend Sub Refrescar(ByVal iIdDelegacion As Integer)
        Try
            m_bLanzarEvento = False
            m_bDocumentosEnExpSolidarios = False

            CargarDataSetAvisosPendientes(iIdDelegacion)
            ''Configura el grid
            Configura_Columnas_Grid()

            m_bLanzarEvento = True
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#Region "Tick Timer"

    ''' <summary>
    ''' Periodic reload: the same fetch and layout as Refrescar, wrapped in BeginUpdate and
    ''' EndUpdate. Unlike Refrescar, it leaves m_bLanzarEvento and m_bDocumentosEnExpSolidarios
    ''' unchanged. Rows the user had checked come back at 0, because the DataSet is rebuilt.
    ''' </summary>
    Private Sub m_oTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oTimer.Tick
        Try
            With m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes
                .BeginUpdate(BeginUpdateOptions.Invalidate)

                CargarDataSetAvisosPendientes(EstadoDeUsuario.CodigoDelegacion)

                ''Configura el grid
                Configura_Columnas_Grid()

                .EndUpdate(True)
            End With
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Stops and disposes the timer so that no further tick reloads the grid. A second call does
    ''' nothing, because the field is set to Nothing.
    ''' </summary>
    Public Sub FormAvisosPendientes_Closed()
        Try
            If Not m_oTimer Is Nothing Then
                m_oTimer.Stop()
                m_oTimer.Dispose()
                m_oTimer = Nothing
            End If
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region
#Region "Grid Events"

    ''' <summary>
    ''' Only a double click on the header row (row 0) changes the mode. Header column 10 turns
    ''' propagation of selections on, any other header column turns it off, and double clicks on
    ''' data rows are ignored.
    ''' </summary>
    Friend Sub WinDataGridAvisosPendientesCellDoubleClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Try
            If e.RowIndex = 0 Then
                If e.ColIndex = 10 Then
                    m_bDocumentosEnExpSolidarios = True
                Else
                    m_bDocumentosEnExpSolidarios = False
                End If
            End If
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Runs for each painted cell. It hides cell buttons everywhere, and for data rows it draws
    ''' icons in the two status columns. Column 16 shows its icon when column 14 has text. Column 17
    ''' picks its icon from column 15's value "0", "1" or "2"; any other non-empty value sets no
    ''' image.
    ''' </summary>
    Friend Sub WinDataGridAvisosPendientes_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try
            Dim wdgRegistro As WinDataGrid

            e.Style.ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Hide
            wdgRegistro = DirectCast(sender, WinDataGrid)
            ' Rows up to the header count are header rows and keep their default style.
            If e.RowIndex > wdgRegistro.Model.Rows.HeaderCount Then
                If e.ColIndex = 16 Then
                    ' The blue channel is lowered by one, and by one more when the cell has
                    ' content. For example, a white cell (255,255,255) becomes 255,255,254 when
                    ' empty, or 255,255,253 when it has content.
                    e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                    If wdgRegistro(e.RowIndex, 14).Text.Trim() <> "" Then
                        e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                        e.Style.BackgroundImage = ResourcesPool.GetBitmap("ImgIconoIncidenciaMarcadaRetiene")
                    Else
                        e.Style.BackgroundImage = Nothing
                    End If
                End If

                If e.ColIndex = 17 Then
                    e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                    If wdgRegistro(e.RowIndex, 15).Text.Trim() <> "" Then
                        e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                        If wdgRegistro(e.RowIndex, 15).Text.Trim() = "0" Then
                            e.Style.BackgroundImage = ResourcesPool.GetBitmap("ImgIconoIncidenciaMarcadaNoRetiene")
                        End If
                        If wdgRegistro(e.RowIndex, 15).Text.Trim() = "1" Then
                            e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoPlanoVerificadoOK")
                        End If
                        If wdgRegistro(e.RowIndex, 15).Text.Trim() = "2" Then
                            e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoPlanoVerificadoKO")
                        End If

                    Else
                        e.Style.BackgroundImage = Nothing
                    End If
                End If

            End If

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Acts only when the propagation mode is on, events are enabled and the current cell is in
    ''' column 18, the selection box. It then propagates that row's selection to the other rows.
    ''' </summary>
    Friend Sub WinDataGridAvisosPendientes_CurrentCellChanged()
        Dim oCelda As Syncfusion.Windows.Forms.Grid.GridCurrentCell
        Dim iFilaSeleccionada As Integer

        Try
            If m_bDocumentosEnExpSolidarios = True Then
                oCelda = m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes.CurrentCell()
                ''Solo se actua si realmente está activado el evento.
                If m_bLanzarEvento = True Then
                    ' Only column 18 changes trigger the copy; moving through other columns does
                    ' nothing.
                    If oCelda.ColIndex = 18 Then
                        iFilaSeleccionada = oCelda.RowIndex
                        Me.CompruebaDocumentosSolidariosSeleccion(iFilaSeleccionada)
                    End If
                End If
            End If
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region
#Region "Limpiar"

    ''' <summary>
    ''' Deletes every file in the temp folder whose name contains the marker, meaning the PDF copies
    ''' ImprimirAvisos wrote. A file that cannot be deleted is skipped silently, and a missing
    ''' folder means there is nothing to clean.
    ''' </summary>
    Friend Sub Disposed()
        Try
            'Borramos los ficheros temporales
            If Not Directory.Exists(System.IO.Path.Combine(Application.StartupPath, ConfigurationSettings.AppSettings.Get("CarpetaTemporales"))) Then Return
            For Each fichero As String In Directory.GetFiles(System.IO.Path.Combine(Application.StartupPath, ConfigurationSettings.AppSettings.Get("CarpetaTemporales")), "*" & AVISOSPDF & "*")
                Try
                    File.Delete(fichero)
                Catch
                End Try
            Next
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region
#Region "Metodos Privados"
    ''' <summary>
    ''' Appends "Adj." and "AR" as string columns (positions 15 and 16, backing the icon columns)
    ''' and the blank-named Int16 selection column (position 17). Each DefaultValue is set after its
    ''' Add. The loop then writes 0 into column 17 of every existing row, so a fresh load starts
    ''' with nothing selected.
    ''' </summary>
    Private Sub AñadirColumnaSeleccion()
        Try
            Dim iContador As Integer
            m_dSetAvisosPendientes.Tables("Avisos").Columns.Add("Adj.", Type.GetType("System.String"))
            m_dSetAvisosPendientes.Tables("Avisos").Columns.Item("Adj.").DefaultValue = ""
            m_dSetAvisosPendientes.Tables("Avisos").Columns.Add("AR", Type.GetType("System.String"))
            m_dSetAvisosPendientes.Tables("Avisos").Columns.Item("AR").DefaultValue = ""
            m_dSetAvisosPendientes.Tables("Avisos").Columns.Add(" ", Type.GetType("System.Int16"))
            m_dSetAvisosPendientes.Tables("Avisos").Columns.Item(" ").DefaultValue = 1
            For iContador = 0 To m_dSetAvisosPendientes.Tables("Avisos").Rows.Count - 1
                m_dSetAvisosPendientes.Tables("Avisos").Rows(iContador).Item(17) = 0
            Next

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Copies the checked state of the given grid row to every data row with the same text in grid
    ''' column 11 (Id_Expediente). Only checking propagates: if the row's box is not 1, nothing
    ''' changes, so unchecking one row leaves the others checked. For example, if rows 2 and 5 both
    ''' show 123 in column 11, checking row 2 also sets row 5 to 1. An empty column 11 propagates
    ''' nothing, and after an exception m_bLanzarEvento is left False.
    ''' </summary>
    Private Sub CompruebaDocumentosSolidariosSeleccion(ByVal iFilaSeleccionada As Integer)
        Try
            Dim iFila As Integer
            Dim sNombreDoc As String
            ''Como lo que se mira es si es seleccionado, la activación del evento
            ''la tenemos que quitar aqui para que cuando se activen los check, 
            ''no se vuelva a lanzar este evento y quede bucle infinito.
            m_bLanzarEvento = False

            With m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes
                If .Item(iFilaSeleccionada, 18).Text = 1 Then
                    sNombreDoc = .Item(iFilaSeleccionada, 11).Text
                    If sNombreDoc <> "" Then
                        ' Rows 1 to RecordCount are the data rows, with row 0 being the header.
                        ' The selected row itself matches and is rewritten with its own value.
                        For iFila = 1 To .Binder.RecordCount
                            If .Item(iFila, 11).Text = sNombreDoc Then
                                .Item(iFila, 18).Text = .Item(iFilaSeleccionada, 18).Text
                            End If
                        Next
                    End If
                End If
            End With

            ''Tras traspasar los valores de los expedientes solidarios, se activa de nuevo el control
            m_bLanzarEvento = True

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException()
        End Try
    End Sub


#End Region
#Region "Tipos"

    ''' <summary>
    ''' Loads the channel and series type tables, described in the active language, into one DataSet
    ''' and binds them to the two filter combos. ValueMember is qualified with the table name,
    ''' matching the DataTable given as DataSource.
    ''' </summary>
    Private Sub CargarCombosDeTipos()
        Try
            Dim objCacheBD As CacheBDCliente
            Dim objDSet As DataSet

            objCacheBD = New CacheBDCliente
            objDSet = New DataSet
            ''Carga los tipos necesarios en el dataset con la descripción en el idioma activo
            objCacheBD.DameTablaEnIdioma(objDSet, TIPOS_CANALES, ID_TIPO_CANAL, CInt(ResourcesPool.ActualLanguage))
            objCacheBD.DameTablaEnIdioma(objDSet, TIPOS_SERIES, ID_TIPO_SERIE, CInt(ResourcesPool.ActualLanguage))

            ''Enlaza el combo
            m_frmMeFormAvisosPendientes.WinComboBoxCanal.DataSource = objDSet.Tables(TIPOS_CANALES)
            m_frmMeFormAvisosPendientes.WinComboBoxCanal.DisplayMember = NOMBRE
            m_frmMeFormAvisosPendientes.WinComboBoxCanal.ValueMember = "Tipos_Canales.Id_Tipo_Canal"

            ''Selecciona el primero si hay
            If m_frmMeFormAvisosPendientes.WinComboBoxCanal.Items.Count > 0 Then
                ' When the channel list is not empty, the mail channel is preselected, so the
                ' first load is filtered to it. The series combo gets no explicit selection.
                Dim canal As ComponentesDeServidor.Constantes.ETipoCanal
                canal = ComponentesDeServidor.Constantes.ETipoCanal.Correo
                m_frmMeFormAvisosPendientes.WinComboBoxCanal.SelectedValue = canal
            End If
            ''Enlaza el combo
            m_frmMeFormAvisosPendientes.WinComboBoxSerie.DataSource = objDSet.Tables(TIPOS_SERIES)
            m_frmMeFormAvisosPendientes.WinComboBoxSerie.DisplayMember = NOMBRE
            m_frmMeFormAvisosPendientes.WinComboBoxSerie.ValueMember = "Tipos_Series.Id_Tipo_Serie"

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region
#Region "Impresion"

    ''' <summary>
    ''' Collects the ids of flagged rows into a comma list and asks UtilidadesImpresion for label
    ''' content. Only when that content has at least one row is the print configuration form built,
    ''' with label type 2 and the form's preview document. The form is then handed to the host
    ''' through OnFormShow with True.
    ''' </summary>
    Friend Sub MenuImprimirEtiquetas()
        Try
            Dim contenidoImprimible As New ContenidoImprimible
            Dim frmFormConfiguracionImpresion As FormConfiguracionImpresion
            Dim configurador As UtilidadesImpresion = New UtilidadesImpresion
            Dim sSeries As String = "  "

            'Situados en los expedientes seleccionados
            For contador As Integer = 0 To Me.m_dSetAvisosPendientes.Tables("Avisos").Rows.Count - 1
                If Me.m_dSetAvisosPendientes.Tables("Avisos").Rows(contador).Item(17) = 1 Then
                    sSeries = sSeries & Me.m_dSetAvisosPendientes.Tables("Avisos").Rows(contador).Item("id_aviso") & ","
                End If
            Next

            ' For example, flagged ids 5 and 9 give "  5,9," and, after this line, "  5,9, 0 ".
            ' With nothing flagged the list is "   0 ", so it never ends in a comma.
            sSeries = sSeries & " 0 "

            contenidoImprimible = configurador.LeerContenidoMultiImprimibleEtiquetaAvisos(Nothing, contenidoImprimible, sSeries)

            If Not contenidoImprimible.dSetContenido Is Nothing Then
                If contenidoImprimible.dSetContenido.Tables(0).Rows.Count > 0 Then
                    ''Crea el objeto del form de visualización de informes con el documento de informe a mostrar
                    Dim printWizard As PrintPreviewDialog
                    Dim tipo_etiqueta As Integer = 2
                    printWizard = m_frmMeFormAvisosPendientes.PrintPreviewDialogAvisos
                    Dim doc As Printing.PrintDocument = printWizard.Document
                    frmFormConfiguracionImpresion = New FormConfiguracionImpresion(tipo_etiqueta, doc, contenidoImprimible, EstadoDeUsuario.IdEntidadUsuario, EstadoDeUsuario.CodigoDelegacion)
                    printWizard.Document = doc
                    m_frmMeFormAvisosPendientes.OnFormShow(frmFormConfiguracionImpresion, True)
                End If
            End If
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException()
        End Try
    End Sub


#End Region

End Class
