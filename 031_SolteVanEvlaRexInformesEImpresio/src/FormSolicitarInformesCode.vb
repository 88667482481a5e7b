' Drives the report request form: the group combo filters the list of available reports, clicking
' a report loads its parameters into an editable grid and proposes a timestamped file name, and
' SolicitarInforme sends the request to GestorInformes. Before sending, it checks three things in
' order: a report is selected, the parameters are filled in, and the destination is valid (a PDF
' name not yet present in the configured folder, or a valid mail address). Parameter rows go to
' the server as a Hashtable of value arrays keyed by method. For downloads, a background thread
' then runs InformeSolicitado.ComprobandoInforme. State is shared through m_dSetInformes,
' m_dSetParametros, the selected report and language ids, and m_bInformeSeleccionado, which is set
' only by a row click and cleared on load and on group change.
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui
Imports SolteVan.EvlaRex
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.InformesEImpresion

Imports System.IO
Imports Generic.ServiceComponents

''' <summary>
''' Each method handles errors the same way: a LogSavedException is rethrown as it is, and any other
''' exception is saved to the remote log and replaced by a new LogSavedException, so callers receive
''' errors that have already been logged.
''' </summary>
Public Class FormSolicitarInformesCode

    ''' <summary>
    ''' Raised to let the host show another form; the only raise here passes a new
    ''' FormInformesDescargados with True for bTieneHijos.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

    Private m_frmMeFormSolicitarInformes As FormSolicitarInformes

    Private m_dSetInformes As DataSet ' Informes que tiene derecho a ver un colegiado
    Private m_dSetParametros As DataSet ' Parámetros del informe seleccionado
    ''' <summary>
    ''' Report groups in the current language, used as the combo's data source; it is rebuilt by
    ''' CargarComboDeGrupos on load and on each language change.
    ''' </summary>
    Private m_dSetTipos As DataSet

    ''' <summary>
    ''' Row count of the parameters of the last report loaded by CargarDataGridParametros;
    ''' CrearHashTableParametros walks exactly this many rows. CargarDataSetParametrosVacio does not
    ''' reset it, so it is only meaningful while m_bInformeSeleccionado is True.
    ''' </summary>
    Private m_iNumeroParametros As Integer
    ''' <summary>
    ''' Set from the clicked row in WinDataGridInformes_RowClick and used to fetch parameters and to
    ''' send the request.
    ''' </summary>
    Private m_iId_Informe As Integer
    Private m_iId_IdiomaDelInforme As Integer
    ''' <summary>
    ''' Gate for SolicitarInforme; without a clicked row the request shows TextInformeSelInforme
    ''' instead of reaching the server.
    ''' </summary>
    Private m_bInformeSeleccionado As Boolean

    ''' <summary>
    ''' Group index in the context menu; item 0 of this group is the request command, enabled only
    ''' while a report is selected.
    ''' </summary>
    Private Const MENU_SOLICITAR_INFORME_INDEX As Integer = 0

    ''' <summary>
    ''' Column names in the report rows returned by GetInformesDisponibles, read when a row is
    ''' clicked.
    ''' </summary>
    Private Const CAMPO_ID_INFORME As String = "id_informe"
    Private Const CAMPO_ID_IDIOMA As String = "id_idioma"
    Private Const CAMPO_NOMBRE_ARCHIVO_PROPUESTI As String = "NombreArchivoPropuesto"

    ''' <summary>
    ''' Configuration key that IOUtils turns into the absolute folder where downloaded PDFs are
    ''' placed.
    ''' </summary>
    Private Const CARPETA_INFORMES As String = "CarpetaInformes"

#Region "Constructores y destructores"

    ''' <summary>
    ''' Keeps the form for all later calls and sets its translated title and its FormId.
    ''' </summary>
    Public Sub New(ByRef frmFormSolicitarInformes As FormSolicitarInformes)
        Try
            m_frmMeFormSolicitarInformes = frmFormSolicitarInformes
            m_frmMeFormSolicitarInformes.Text = ResourcesPool.GetString("TextInformes")
            m_frmMeFormSolicitarInformes.FormId = "Informes"
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub ' New


#End Region

#Region "Eventos producidos por el formulario"

    ''' <summary>
    ''' Must run before any other handler: it sets the grid modes and default controls, fills the
    ''' group combo, loads every report the delegation may see, and binds an empty parameter table.
    ''' </summary>
    Friend Sub FormSolicitarInformes_Load()
        Try
            m_frmMeFormSolicitarInformes.WinDataGridInformes.ChangeDisplayMode(DisplayModes.View)
            m_frmMeFormSolicitarInformes.WinDataGridParametros.ChangeDisplayMode(DisplayModes.Edit)
            ' The request menu item starts disabled; WinDataGridInformes_RowClick is the only
            ' place that enables it.
            CType(m_frmMeFormSolicitarInformes.WinContextMenu, WinXPContextMenuGroup).Item(MENU_SOLICITAR_INFORME_INDEX)(0).Enabled = False
            ' Download is the default destination, so the mail box stays disabled until
            ' WinRadioButtonCorreo_CheckedChanged enables it.
            CType(m_frmMeFormSolicitarInformes.WinRadioButtonDescargar, RadioButton).Checked = True
            m_frmMeFormSolicitarInformes.TextDireccionCorreo.Enabled = False


            ' Carga el combo
            CargarComboDeGrupos()
            ' Modelo informes
            CargarDataSetInformes()
            ' Coloco el data grid aquí, para que tenga el mismo formato 
            ' que al insertarle filas en run time
            CargarDataSetParametrosVacio()

            m_bInformeSeleccionado = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Switching back to download clears any typed address, so the text box is empty again when
    ''' mail is chosen later.
    ''' </summary>
    Friend Sub WinRadioButtonDescargar_CheckedChanged()
        Try
            ' Vacía el TextDireccionCorreo
            m_frmMeFormSolicitarInformes.TextDireccionCorreo.Text = ""
            m_frmMeFormSolicitarInformes.TextDireccionCorreo.Enabled = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub WinRadioButtonCorreo_CheckedChanged()
        Try
            m_frmMeFormSolicitarInformes.TextDireccionCorreo.Enabled = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Stores the clicked report's id and language, fills TextNombreFichero with the proposed name
    ''' plus a timestamp, loads that report's parameters into the grid, then marks a report as
    ''' selected and enables the request menu item.
    ''' </summary>
    Friend Sub WinDataGridInformes_RowClick(ByVal dRow As DataRow)
        Try
            ' Pongo formateado el nombre del informe por si se ha de archivar
            ' tb es un Identificador de informes únicos (una vez archivado no
            ' se debería poder archivar otro informe con el mismo nombre)
            m_iId_Informe = CInt(dRow.Item(CAMPO_ID_INFORME))
            m_iId_IdiomaDelInforme = CInt(dRow.Item(CAMPO_ID_IDIOMA))
            Dim sNombreArchivoPropuesto As String = CStr(dRow.Item(CAMPO_NOMBRE_ARCHIVO_PROPUESTI))
            ' For example, a stored name of " Ventas " with day 5, month 3, hour 9, minute 7 and
            ' second 3 becomes Ventas_05-03-<year>_09-07-03.
            sNombreArchivoPropuesto = ComponNombrePropuesto(sNombreArchivoPropuesto.Trim())
            m_frmMeFormSolicitarInformes.TextNombreFichero.Text = sNombreArchivoPropuesto.Trim()
            ' Replaces m_dSetParametros and m_iNumeroParametros, so parameters typed for a
            ' previously clicked report are discarded.
            CargarDataGridParametros()
            m_bInformeSeleccionado = True
            CType(m_frmMeFormSolicitarInformes.WinContextMenu, WinXPContextMenuGroup).Item(MENU_SOLICITAR_INFORME_INDEX)(0).Enabled = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The form is created here but shown by whoever handles FormShow.
    ''' </summary>
    Friend Sub MenuInformesMisInformes_Click()
        Dim Frm As FormInformesDescargados
        Try
            Frm = New FormInformesDescargados
            RaiseEvent FormShow(Frm, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Validates in a fixed order: selection, then parameter values, then the destination. Each
    ''' failed check shows its own translated error, and the server is called only when all checks
    ''' pass.
    ''' </summary>
    Friend Sub SolicitarInforme()
        Dim bCorrecto As Boolean
        Try
            If m_bInformeSeleccionado Then
                ' Comprueba los valores de los parámetros
                If bComprobarValoresParametros() Then
                    ' comprueba el nombre del archivo ( si se va a descargar) o el correo
                    ' electrónico al que se manda en el caso de correo
                    If CType(m_frmMeFormSolicitarInformes.WinRadioButtonDescargar, RadioButton).Checked Then
                        Dim sPath As String
                        Dim sPathYArchivo As String
                        ' The folder comes from configuration and is created if missing, so the
                        ' existence check below can only fail on an existing file.
                        sPath = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(CARPETA_INFORMES)
                        If Not Directory.Exists(sPath) Then Directory.CreateDirectory(sPath)
                        sPath = sPath & "\"
                        sPathYArchivo = sPath & _
                                        m_frmMeFormSolicitarInformes.TextNombreFichero.Text.Trim() & _
                                        ".pdf"
                        ' The request is refused if the PDF already exists. The proposed name
                        ' holds a timestamp down to the second, so a clash normally comes from a
                        ' name the user typed or from requesting twice with the same name.
                        bCorrecto = (Not File.Exists(sPathYArchivo))
                        If Not bCorrecto Then
                            WinMsgForm.ShowError(ResourcesPool.GetString("TextInformeModNomArchivo"))
                        End If
                    Else
                        ' An empty address shows TextFaltaDireccionCorreo and leaves bCorrecto
                        ' False; otherwise the text must pass the Mail pattern of
                        ' RegExpValidation.
                        If m_frmMeFormSolicitarInformes.TextDireccionCorreo.Text <> "" Then
                            Dim RegVal As New RegExpValidation
                            bCorrecto = RegVal.Validate(m_frmMeFormSolicitarInformes.TextDireccionCorreo.Text, RegExpValidation.TypeValidation.Mail)
                            If Not bCorrecto Then
                                WinMsgForm.ShowError(ResourcesPool.GetString("TextInformeModMail"))
                            End If
                        Else
                            WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltaDireccionCorreo"))
                        End If
                    End If
                    If bCorrecto Then
                        ' Aquí hay que pedir el informe ( llamando al servidor )
                        Dim htParamTable As Hashtable
                        ' With no parameters htParamTable is never assigned and Nothing is passed
                        ' to SolicitudDeInforme.
                        If m_iNumeroParametros > 0 Then
                            htParamTable = CrearHashTableParametros()
                        End If


                        Dim Gestor As New GestorInformes


                        ' The Correo radio state tells the server whether to mail the result; both
                        ' the file name and the address are sent trimmed, whichever destination
                        ' applies.
                        bCorrecto = Gestor.SolicitudDeInforme(m_iId_Informe, _
                                                              htParamTable, _
                                                              m_iId_IdiomaDelInforme, _
                                                              CType(m_frmMeFormSolicitarInformes.WinRadioButtonCorreo, RadioButton).Checked, _
                                                              m_frmMeFormSolicitarInformes.TextNombreFichero.Text.Trim(), _
                                                              m_frmMeFormSolicitarInformes.TextDireccionCorreo.Text.Trim())
                        If bCorrecto Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextInformeSolicitudOk"))
                            ' Only downloads start a watcher; for mail the success message is the
                            ' last step.
                            If CType(m_frmMeFormSolicitarInformes.WinRadioButtonDescargar, RadioButton).Checked Then
                                Dim Threading As System.Threading.Thread
                                Dim InformeDescargable As InformeSolicitado

                                Dim InfInterface As New Informes

                                ' The watcher gets the report id, the same file name with ".pdf"
                                ' that was checked above, the server's archive setting for this
                                ' report, and the current parameter DataSet.
                                InformeDescargable = New InformeSolicitado(m_iId_Informe, _
                                                                           m_frmMeFormSolicitarInformes.TextNombreFichero.Text.Trim() + ".pdf", _
                                                                           InfInterface.GetArchivarInforme(m_iId_Informe), _
                                                                           m_dSetParametros)

                                Threading = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf InformeDescargable.ComprobandoInforme))
                                ' As a background thread it does not keep the application running
                                ' after the form and the main thread close.
                                Threading.IsBackground = True
                                Threading.Start()
                            End If
                        Else
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextInformeSolicitudFallida"))
                        End If
                    End If
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextInformeParametros"))
                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextInformeSelInforme"))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Function sEjecutaInformesImpresionGetInformeColegiado(ByVal ParamArray oParametros() As Object) As Byte()
        Dim Infinterface As Informes
        Try
            Dim GestorInformes As New GestorInformes
            Dim dSetParametros As DataSet
            Infinterface = New Informes
            Dim lcid As Integer = 12

            Dim numcole As Integer = 700
            Dim fechadesde As Date = "01/01/2000"
            Dim fechahasta As Date = "01/01/2000"
            Dim Idioma As String = 2
            Dim bFechaFactura As Boolean = False
            Dim iMostrarEncargantes As Integer = 1


            dSetParametros = Infinterface.GetParametrosDeInforme(lcid, Idioma)
            Dim numparametros As Integer = dSetParametros.Tables(0).Rows.Count
            dSetParametros.Tables(0).Rows(0).Item("Valores") = numcole
            dSetParametros.Tables(0).Rows(1).Item("Valores") = fechadesde
            dSetParametros.Tables(0).Rows(2).Item("Valores") = fechahasta
            dSetParametros.Tables(0).Rows.Add("MostrarEncargantes", iMostrarEncargantes, dSetParametros.Tables(0).Rows(0).Item("tipo"), 4, dSetParametros.Tables(0).Rows(0).Item("metodo"))
            Dim parametros As Hashtable

            parametros = CrearHashTableParametros.Item(dSetParametros)

            Dim cCodigoGuid As String = "InformeColegiado" + numcole.ToString() + "_" + Microsoft.VisualBasic.Now.Ticks.ToString

            GestorInformes.SolicitudDeInforme(lcid, _
                                              parametros, _
                                              Idioma, _
                                              cCodigoGuid, _
                                              "Web " + numcole.ToString, _
                                              bFechaFactura)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            Infinterface = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks an edited parameter value as soon as its cell loses focus. The converted value is
    ''' thrown away: the conversion only serves as a test, and a failure shows
    ''' TextInformeParametroKO and blanks the cell.
    ''' </summary>
    Friend Sub WinDataGridParametros_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
        Dim oValor As Object
        Dim oSender As WinDataGrid
        Try
            oSender = CType(sender, WinDataGrid)
            ' Only the value column is checked; the type name is read from the next column of the
            ' same row.
            If oSender.CurrentCell.ColIndex = 2 Then
                Dim sTipo As String
                Dim sValor As String
                sTipo = oSender.Item(oSender.CurrentCell.RowIndex, 3).CellValue.ToString()
                sValor = oSender.Item(oSender.CurrentCell.RowIndex, 2).CellValue.ToString()
                ' Empty values are left for bComprobarValoresParametros, and types other than
                ' String, Integer and Boolean (Date, for one) are not converted here.
                If sValor <> "" Then
                    Select Case sTipo.Trim
                        Case "String"
                            oValor = CType(sValor, String)
                        Case "Integer"
                            ' Text that cannot be read as an Integer, such as "abc", throws
                            ' InvalidCastException and reaches the handler below.
                            oValor = CType(sValor, Integer)
                        Case "Boolean"
                            oValor = CType(sValor, Boolean)

                    End Select
                End If
            End If
        Catch ex As System.InvalidCastException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextInformeParametroKO"))
            oSender.Item(oSender.CurrentCell.RowIndex, 2).CellValue = ""
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' A new group invalidates the selection: the parameter grid is emptied, the report list is
    ''' filtered again, and the request command is disabled until another row is clicked.
    ''' </summary>
    Friend Sub WinComboBoxGrupos_SelectedValueChanged()
        ' Reseteo el panel de parámetros
        Try
            CargarDataSetParametrosVacio()
            ' Carga la lista de informes del grupo seleccionado
            CargarListaInformesEnGrid()
            m_bInformeSeleccionado = False
            CType(m_frmMeFormSolicitarInformes.WinContextMenu, WinXPContextMenuGroup).Item(MENU_SOLICITAR_INFORME_INDEX)(0).Enabled = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Eventos producidos por el componente de idiomas"

    ''' <summary>
    ''' Reloads the groups in the new ResourcesPool.ActualLanguage and translates the title again;
    ''' the report list and the parameter grid are not reloaded here.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            CargarComboDeGrupos()

            ' Título del formulario traducido
            m_frmMeFormSolicitarInformes.Text = ResourcesPool.GetString("TextInformes")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


#End Region

#Region "Funciones y métodos privados"

    ''' <summary>
    ''' Loads every report available to the user's delegation once; later group changes only filter
    ''' this DataSet and do not call the server again.
    ''' </summary>
    Private Sub CargarDataSetInformes()
        Dim InfInterface As Informes
        Try
            ' Modelo informes
            InfInterface = New Informes
            m_dSetInformes = InfInterface.GetInformesDisponibles(EstadoDeUsuario.CodigoDelegacion)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            InfInterface = Nothing
        End Try
    End Sub ' CargarDataSetInformes

    Private Sub CargarListaInformesEnGrid()
        Try
            Dim oDataview As New DataView(m_dSetInformes.Tables(0))
            ' The combo's SelectedValue is converted with CInt; with no selection CInt(Nothing)
            ' gives 0, which produces the filter "id_grupo = 0".
            oDataview.RowFilter = "id_grupo = " & _
                                  CInt(m_frmMeFormSolicitarInformes.WinComboBoxGrupos.SelectedValue)

            m_frmMeFormSolicitarInformes.WinDataGridInformes.Bind(oDataview)

            ' Columns 3 to 6 are hidden and columns 0 and 1 are made read-only, so the list can
            ' only be clicked, not edited.
            m_frmMeFormSolicitarInformes.WinDataGridInformes.SetColHidden(3, 6, True)
            m_frmMeFormSolicitarInformes.WinDataGridInformes.ChangeDisplayMode(DisplayModes.View)
            m_frmMeFormSolicitarInformes.WinDataGridInformes.ShowHandCursor = True
            m_frmMeFormSolicitarInformes.WinDataGridInformes.Binder.InternalColumns(0).ReadOnly = True
            m_frmMeFormSolicitarInformes.WinDataGridInformes.Binder.InternalColumns(1).ReadOnly = True
            m_frmMeFormSolicitarInformes.WinDataGridInformes.SetColWidth(1, 2, 200)
            m_frmMeFormSolicitarInformes.WinDataGridInformes.ChangeLanguage(ResourcesPool.Manager)
            m_frmMeFormSolicitarInformes.WinDataGridInformes.BorderStyle = BorderStyle.FixedSingle

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Appends the current local time as _dd-MM-yyyy_HH-mm-ss, using 24-hour Hour values and a
    ''' four-digit year that is not padded.
    ''' </summary>
    Private Function ComponNombrePropuesto(ByVal sNombre As String) As String
        Dim sNombreCompuesto As String
        Try
            Dim oFechaHora As Date = Now()
            Dim sDia As String = CType(oFechaHora.Day, String)
            Dim sMes As String = CType(oFechaHora.Month, String)
            Dim sAño As String = CType(oFechaHora.Year, String)
            Dim sHora As String = CType(oFechaHora.Hour, String)
            Dim sMinuto As String = CType(oFechaHora.Minute, String)
            Dim sSegundo As String = CType(oFechaHora.Second, String)

            ' Each part is converted to text and passed ByRef, so a single digit such as "7" comes
            ' back as "07" while "12" is unchanged.
            PonNumeroConDosDigitos(sDia)
            PonNumeroConDosDigitos(sMes)
            PonNumeroConDosDigitos(sHora)
            PonNumeroConDosDigitos(sMinuto)
            PonNumeroConDosDigitos(sSegundo)
            sNombreCompuesto = sNombre & "_" & _
                               sDia & "-" & _
                               sMes & "-" & _
                               sAño & "_" & _
                               sHora & "-" & _
                               sMinuto & "-" & _
                               sSegundo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, sNombre)
            Throw New LogSavedException
        End Try
        Return sNombreCompuesto
    End Function

    ''' <summary>
    ''' Fetches the parameter table for the selected report and language and binds it as
    ''' "Parametros", the same table name CargarDataSetParametrosVacio uses.
    ''' </summary>
    Private Sub CargarDataGridParametros()
        Dim InfInterface As Informes
        Try
            InfInterface = New Informes
            m_dSetParametros = InfInterface.GetParametrosDeInforme(m_iId_Informe, m_iId_IdiomaDelInforme)

            m_iNumeroParametros = m_dSetParametros.Tables(0).Rows.Count
            ' Clearing the bound columns between BeginUpdate and EndUpdate removes the previous
            ' report's columns before the new table is bound.
            m_frmMeFormSolicitarInformes.WinDataGridParametros.BeginUpdate()
            m_frmMeFormSolicitarInformes.WinDataGridParametros.GridBoundColumns.Clear()
            m_frmMeFormSolicitarInformes.WinDataGridParametros.Refresh()
            m_frmMeFormSolicitarInformes.WinDataGridParametros.Bind(m_dSetParametros, "Parametros")
            ' Columns 4 and 5 are hidden; 0 and 2 are made read-only, which leaves the value
            ' column as the only one the user can edit.
            m_frmMeFormSolicitarInformes.WinDataGridParametros.SetColHidden(4, 4, True)
            m_frmMeFormSolicitarInformes.WinDataGridParametros.SetColHidden(5, 5, True)
            m_frmMeFormSolicitarInformes.WinDataGridParametros.SetColWidth(1, 3, 100)

            m_frmMeFormSolicitarInformes.WinDataGridParametros.Binder.InternalColumns(0).ReadOnly = True
            m_frmMeFormSolicitarInformes.WinDataGridParametros.Binder.InternalColumns(2).ReadOnly = True
            m_frmMeFormSolicitarInformes.WinDataGridParametros.EndUpdate(True)

            m_frmMeFormSolicitarInformes.WinDataGridParametros.ChangeLanguage(ResourcesPool.Manager)


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            InfInterface = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns False at the first parameter whose value cell is empty, except for Date parameters,
    ''' which may be left blank. With no parameter rows it returns True.
    ''' </summary>
    Private Function bComprobarValoresParametros() As Boolean
        Dim bTodoBien As Boolean
        Dim iCont As Integer
        Dim sTipoValor As String
        Try
            bTodoBien = True
            If m_dSetParametros.Tables(0).Rows.Count > 0 Then
                iCont = 0
                ' Table row iCont is shown in grid row iCont + 1, and the value is in grid column
                ' 2, the same cell checked on lost focus.
                While bTodoBien AndAlso iCont < m_dSetParametros.Tables(0).Rows.Count
                    sTipoValor = CType(m_dSetParametros.Tables(0).Rows(iCont).Item(2), String)
                    If sTipoValor <> "Date" Then
                        If m_frmMeFormSolicitarInformes.WinDataGridParametros.Item(iCont + 1, 2).CellValue.ToString() = "" Then
                            bTodoBien = False
                        End If
                    End If
                    iCont += 1
                End While
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return bTodoBien
    End Function

    ''' <summary>
    ''' Groups the parameter rows by their method (column 4) into a Hashtable of object arrays. For
    ''' example, rows with methods 1, 1, 2 and values "A", 5, True give {1: ["A", 5], 2: [True]}.
    ''' Values come from column 1 of m_dSetParametros, the table bound to the grid, and are
    ''' converted according to the type name in column 2.
    ''' </summary>
    Private Function CrearHashTableParametros() As Hashtable
        Dim Tabla As Hashtable
        Dim bFin As Boolean
        Dim iMetodo As Integer
        Dim ndx As Integer
        Dim iIndice As Integer
        Dim dView As DataView
        Dim oValores() As Object
        Dim sValorParametro, sTipoParametro As String
        Try
            Tabla = New Hashtable
            ' ndx runs over all rows once; each pass of this outer loop consumes one run of
            ' adjacent rows that share a method.
            While ndx <= m_iNumeroParametros - 1
                dView = New DataView(m_dSetParametros.Tables(0))
                iMetodo = CType(m_dSetParametros.Tables(0).Rows(ndx).Item(4), Integer)
                dView.RowFilter = "Metodo =" & iMetodo
                ' The array is sized by counting every row with this method, so the rows of one
                ' method must be adjacent to fill it exactly; a second run with a method already
                ' added makes Hashtable.Add throw.
                ReDim oValores(dView.Count - 1)
                While Not bFin
                    sTipoParametro = CType(m_dSetParametros.Tables(0).Rows(ndx).Item(2), String)
                    ' A DBNull value becomes Nothing. It stays Nothing for String, becomes Nothing
                    ' in the array for Date, and converts to 0 for Integer and False for Boolean.
                    If m_dSetParametros.Tables(0).Rows(ndx).Item(1) IsNot DBNull.Value Then
                        sValorParametro = CType(m_dSetParametros.Tables(0).Rows(ndx).Item(1), String)
                    Else
                        'Si no se ha introducido un valor el tipo date, a nulo el elemento del 
                        'array. En otros casos significa error.
                        ' si no existe un valor se mete un object nulo.
                        sValorParametro = vbNullString
                    End If

                    ' A type name outside these four leaves its array element as Nothing.
                    Select Case sTipoParametro.Trim
                        Case "String"
                            oValores(iIndice) = CType(sValorParametro, String)
                        Case "Integer"
                            oValores(iIndice) = CType(sValorParametro, Integer)
                        Case "Boolean"
                            oValores(iIndice) = CType(sValorParametro, Boolean)
                        Case "Date"
                            If sValorParametro IsNot Nothing Then
                                oValores(iIndice) = CType(sValorParametro, Date)
                            Else
                                oValores(iIndice) = Nothing
                            End If
                    End Select
                    ' The run ends when the next row has a different method or when the last row
                    ' has been read.
                    If ndx < m_iNumeroParametros - 1 Then
                        If CType(iMetodo, Integer) <> m_dSetParametros.Tables(0).Rows(ndx + 1).Item(4) Then
                            bFin = True
                        End If
                    Else
                        bFin = True
                    End If
                    ndx = ndx + 1
                    iIndice = iIndice + 1
                End While
                Tabla.Add(iMetodo, oValores)

                ' These resets let the next run start with a new array and index 0.
                Erase oValores
                dView = Nothing
                bFin = False
                iIndice = 0

            End While

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return Tabla
    End Function


    ''' <summary>
    ''' The groups table comes from the client cache, translated to the current language by
    ''' Id_Grupo; the combo shows Nombre.
    ''' </summary>
    Private Sub CargarComboDeGrupos()
        Dim InfCacheClient As CacheBDCliente
        Try
            InfCacheClient = New CacheBDCliente
            m_dSetTipos = New DataSet
            ' Passing a new DataSet each time discards the groups of the previous language.
            InfCacheClient.DameTablaEnIdioma(m_dSetTipos, _
                                             "TIPOS_Informes_Grupos", _
                                             "Id_Grupo", _
                                              CInt(ResourcesPool.ActualLanguage))

            m_frmMeFormSolicitarInformes.WinComboBoxGrupos.DataSource = m_dSetTipos.Tables("TIPOS_Informes_Grupos")
            m_frmMeFormSolicitarInformes.WinComboBoxGrupos.DisplayMember = "Nombre"
            ' ValueMember is the column name of the bound table. CargarListaInformesEnGrid converts
            ' this value with CInt to filter by id_grupo.
            m_frmMeFormSolicitarInformes.WinComboBoxGrupos.ValueMember = "Id_Grupo"

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Pads only one-character strings with a leading zero, so "0" becomes "00" and longer strings
    ''' stay as they are.
    ''' </summary>
    Private Sub PonNumeroConDosDigitos(ByRef sNumero As String)
        Try
            If sNumero.Length = 1 Then
                sNumero = "0" & sNumero
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, sNumero)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Replaces m_dSetParametros with an empty three-column "Parametros" table, so nothing from an
    ''' earlier report stays bound to the grid.
    ''' </summary>
    Private Sub CargarDataSetParametrosVacio()
        Try
            m_dSetParametros = New DataSet
            Dim dTable As New DataTable("Parametros")
            dTable.Columns.Add("PARAMETRO", Type.GetType("System.String"))
            dTable.Columns.Add("VALORES", Type.GetType("System.Int64"))
            dTable.Columns.Add("TIPO", Type.GetType("System.String"))
            m_dSetParametros.Tables.Add(dTable)
            m_frmMeFormSolicitarInformes.WinDataGridParametros.Bind(m_dSetParametros, "Parametros")

            ' Column 0 is hidden and columns 0 and 2 are read-only, matching how the grid is
            ' locked when a real parameter table is bound.
            m_frmMeFormSolicitarInformes.WinDataGridParametros.SetColHidden(0, 0, True)
            m_frmMeFormSolicitarInformes.WinDataGridParametros.Binder.InternalColumns(0).ReadOnly = True
            m_frmMeFormSolicitarInformes.WinDataGridParametros.Binder.InternalColumns(2).ReadOnly = True

            ' Carga los idiomas
            m_frmMeFormSolicitarInformes.WinDataGridParametros.ChangeLanguage(ResourcesPool.Manager)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


#End Region

End Class ' FormSolicitarInformesCode
