Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Arquitectos

Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos

Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Security
Imports Generic.Resources
Imports Generic.DataManager
Imports Generic.ServiceComponents
Imports Generic.UtilityForms

Imports Gui
Imports Gui.Forms

Partial Public Class FormDocumentosCode
    ' ****************************************
    ' *** Matrices de datos del documento
    ' ****************************************

#Region "Alta y Baja Profesional"

    Friend Sub MostrarBajaProfesional()
        Dim oDoc As ComponentesDeServidor.RegistroDocumental.Documento
        Dim oFormBajaProfesional As FormBajaProfesional = Nothing

        Try

            oDoc = New ComponentesDeServidor.RegistroDocumental.Documento

            ' Para la llamada se deuvelven las bajas manuales. La única vez que se hace envío completo desde llamada es al entregar el proyecto con lo que siempre debería entrar 
            If (m_frm.bEsDocumentoNuevo Or Not TORNERA) OrElse (EstadoDeUsuario.UsuarioConectado.ToLower = "userwebcall") OrElse (TORNERA And oDoc.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0) Then
                ' The dialog opens for a new document, or outside TORNERA, or for the
                ' "userwebcall" user, or when DameDocumentosEnvioCompleto returns 0. Otherwise
                ' the removal is refused.
                oFormBajaProfesional = New FormBajaProfesional(m_iIdExpediente, m_iIdDocumento)

                oFormBajaProfesional.ChangeLanguage(ResourcesPool.Manager)
                oFormBajaProfesional.ChangeColor()
                oFormBajaProfesional.ShowDialog()

                'Actualizamos pantalla
                m_frm.Refresh()
                RefrescarListViewProfesionales()
                ' The link to remove agents stays enabled only while the professionals grid
                ' still has records after the dialog closes.
                m_frm.WinLinkLabelBajaAgentes.Enabled = m_frm.WinDataGridProfesionales.Binder.RecordCount > 0
            Else
                ' When removal is refused, saving is also disabled.
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
                m_frm.ButtonGuardar.Enabled = False
            End If

        Catch iEx As LogSavedException
            ' Escepcion ya manipulada( Logeada y enviado mensaje al usuario. Relanzamos
            Throw iEx

        Catch ex As Exception
            ' Es la primera vez que se captura la excepción, la logeamos
            ' Agregamos informacíãn contextual a la misma
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' After logging once, the error is rethrown as LogSavedException. Outer handlers
            ' that catch that type only rethrow it, so nothing is logged twice.
            Throw New LogSavedException
        Finally
            oDoc = Nothing
            ' The dialog is disposed even when ShowDialog or the refresh throws.
            If Not oFormBajaProfesional Is Nothing Then
                oFormBajaProfesional.Dispose()
                oFormBajaProfesional = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Searches by the Original version of the key, so deleted rows, whose current values
    ''' cannot be read, are still found. Returns Nothing when no row matches. A row added since
    ''' the last AcceptChanges has no Original version, so reaching one raises an exception,
    ''' which is logged and rethrown.
    ''' </summary>
    Private Function MiraSiBorrado(ByVal dTable As DataTable, ByVal iId As Integer, ByVal sPrimaryKey As String) As DataRow
        Dim i As Integer
        Try
            For i = 0 To dTable.Rows.Count - 1
                If dTable.Rows(i)(sPrimaryKey, DataRowVersion.Original) = iId Then
                    Return dTable.Rows(i)
                End If
            Next

        Catch iEx As LogSavedException
            ' Escepcion ya manipulada( Logeada y enviado mensaje al usuario. Relanzamos
            Throw iEx

        Catch ex As Exception
            ' Es la primera vez que se captura la excepción, la logeamos
            ' Agregamos informacíãn contextual a la misma
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

    Friend Sub HabilitarBotones()
        Try

            m_frm.panelbotones.Enabled = True
            ' Guardar and Cancelar are re-enabled explicitly because other paths, such as a
            ' refused professional removal, turn Guardar off.
            m_frm.ButtonGuardar.Enabled = True
            m_frm.ButtonCancelar.Enabled = True

        Catch iEx As LogSavedException
            ' Escepcion ya manipulada( Logeada y enviado mensaje al usuario. Relanzamos
            Throw iEx

        Catch ex As Exception
            ' Es la primera vez que se captura la excepción, la logeamos
            ' Agregamos informacíãn contextual a la misma
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub DeshabilitarBotones()
        Try

            ' Only the panel is disabled. Guardar and Cancelar keep their own Enabled values,
            ' so enabling the panel alone does not restore them.
            m_frm.panelbotones.Enabled = False

        Catch iEx As LogSavedException
            ' Escepcion ya manipulada( Logeada y enviado mensaje al usuario. Relanzamos
            Throw iEx

        Catch ex As Exception
            ' Es la primera vez que se captura la excepción, la logeamos
            ' Agregamos informacíãn contextual a la misma
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#Region "Comprobar Porcentajes de COLEGIADOS"

    Friend Sub ComprobarPorcentajesColegiados()
        Dim iPorcentaje As Double
        Dim i As Integer

        Try
            ' While cancelling, the whole check is skipped and m_bErrorEnPorcentajesCol keeps
            ' its previous value. It is only reset inside this block.
            If Not m_bCancelando Then
                iPorcentaje = 0
                m_bErrorEnPorcentajesCol = False
                ' The pending edit of the current cell is committed before the DataSet is
                ' read, so a value still being typed counts in the sum.
                Me.m_frm.dataGridColegiadosDocumento.CurrentCell.ConfirmChanges()
                If Not Me.m_dSetDocumento Is Nothing AndAlso Not Me.m_dSetDocumento.Tables("Colegiados") Is Nothing AndAlso Me.m_dSetDocumento.Tables("Colegiados").Rows.Count <> 0 Then
                    For i = 0 To Me.m_dSetDocumento.Tables("Colegiados").Rows.Count - 1
                        If Me.m_dSetDocumento.Tables("Colegiados").Rows(i).RowState <> DataRowState.Deleted Then
                            ' Only rows with id_sociedad = 0 and a non-null share are summed.
                            ' Every other non-deleted row has its porcentaje overwritten with
                            ' 0, including rows whose share is null.
                            If Me.m_dSetDocumento.Tables("Colegiados").Rows(i).Item("porcentaje") IsNot DBNull.Value And Me.m_dSetDocumento.Tables("Colegiados").Rows(i).Item("id_sociedad") = 0 Then
                                ' Si el fichero fuera de estudio o sea con nif generico y el porcentaje fuera menor que 0, en vez de sumar (-1) se suman 200 para que El IF siguiente detecte un error
                                If CDbl(Me.m_dSetDocumento.Tables("Colegiados").Rows(i).Item("porcentaje")) < 0 Then
                                    ' A negative share adds 200, so one negative value always
                                    ' pushes the total above 100.1 and raises the error.
                                    ' Example: 60 + 40 + (-5) counts as 300.
                                    iPorcentaje = iPorcentaje + 200
                                Else
                                    iPorcentaje = iPorcentaje + CDbl(Me.m_dSetDocumento.Tables("Colegiados").Rows(i).Item("porcentaje"))
                                End If

                            Else
                                Me.m_dSetDocumento.Tables("Colegiados").Rows(i).Item("porcentaje") = 0
                            End If
                        End If
                    Next

                    ' The 99.9–100.1 band absorbs rounding. Three shares of 33.33 give 99.99
                    ' and pass. 33 + 33 + 33 = 99 fails.
                    If iPorcentaje > 100.1 OrElse iPorcentaje < 99.9 Then
                        Me.m_bErrorEnPorcentajesCol = True
                    Else
                        Me.m_bErrorEnPorcentajesCol = False
                    End If

                    'Comprobamos si se ha cambiado un arquitecto a NO firmante y se ha dejado en 0% pues no afectaría al control 
                    For i = 0 To Me.m_frm.dataGridColegiadosDocumento.Binder.RecordCount - 1 'sobran las líneas de cabecera
                        'Comprobamos si el colegiado no es firmante y tiene porcentaje 0 
                        If IsNumeric(Me.m_frm.dataGridColegiadosDocumento(i + 1, 9).CellValue) AndAlso Me.m_frm.dataGridColegiadosDocumento(i + 1, 9).CellValue <> 0 Then 'Si los colocamos 0 no habrá problemas duplicidad 
                            Me.m_frm.dataGridColegiadosDocumento(i + 1, 4).Text = 0
                            Me.m_frm.dataGridColegiadosDocumento(i + 1, 4).CellValue = 0
                            Me.m_frm.dataGridColegiadosDocumento.CurrentCell.ConfirmChanges()
                        End If
                    Next
                End If
                ' The repaint makes PrepareViewStyleInfo re-apply or clear the red marks from
                ' the updated flag.
                Me.m_frm.dataGridColegiadosDocumento.Refresh()
            End If

        Catch iEx As LogSavedException
            Throw iEx
        Catch ex As Exception
            ' Es la primera vez que se captura la excepción, la logeamos
            ' Agregamos informacíãn contextual a la misma
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub dataGridColegiadosDocumento_PrepareViewStyleInfo(ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try
            ' Column 4 is painted red on every row except row 0 while the Colegiados sum is
            ' out of range.
            If Me.m_bErrorEnPorcentajesCol AndAlso e.ColIndex = 4 AndAlso e.RowIndex <> 0 Then
                e.Style.BackColor = Color.Red
            End If

            ' The combo styling and the column 5 rules apply only when m_bLanzarEvento is set,
            ' the form is in Edit mode, editing is enabled, and the row is past the header
            ' rows.
            If m_bLanzarEvento Then
                If Me.m_frm.DisplayMode = DisplayModes.Edit Then
                    If Me.m_frm.dataGridColegiadosDocumento.EnableEdit Then
                        If Not Me.m_frm.dataGridColegiadosDocumento Is Nothing AndAlso Me.m_frm.dataGridColegiadosDocumento.Binder.RecordCount > 0 And e.RowIndex > Me.m_frm.dataGridColegiadosDocumento.Model.Rows.HeaderCount Then
                            If e.ColIndex = 6 Then
                                e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                                e.Style.BackgroundImage = ResourcesPool.GetBitmap("combo")
                            End If
                            If e.ColIndex = 5 Then
                                ' This runs during painting, so the rule is re-applied on
                                ' every repaint. When column 10 is above 1, a "1" in column 5
                                ' is forced back to "0".
                                If Me.m_frm.dataGridColegiadosDocumento.Item(e.RowIndex, 10).CellValue > 1 AndAlso Me.m_frm.dataGridColegiadosDocumento.Item(e.RowIndex, e.ColIndex).Text = "1" Then
                                    Me.m_frm.dataGridColegiadosDocumento.Item(e.RowIndex, e.ColIndex).Text = "0"
                                End If

                                ' With m_bArquitectosPersonalesSiempreFirman set, a row with
                                ' column 10 = "1" and column 9 = "0" cannot keep "0" in column
                                ' 5. It is forced to "1".
                                If Me.m_bArquitectosPersonalesSiempreFirman AndAlso ((Me.m_frm.dataGridColegiadosDocumento.Item(e.RowIndex, 10).Text = "1" AndAlso Me.m_frm.dataGridColegiadosDocumento.Item(e.RowIndex, 9).Text = "0") AndAlso Me.m_frm.dataGridColegiadosDocumento.Item(e.RowIndex, e.ColIndex).Text = "0") Then
                                    Me.m_frm.dataGridColegiadosDocumento.Item(e.RowIndex, e.ColIndex).Text = "1"
                                End If
                            End If
                        End If
                    End If
                End If

            End If

        Catch iEx As LogSavedException
            Throw iEx
        Catch ex As Exception
            ' Es la primera vez que se captura la excepción, la logeamos
            ' Agregamos informacíãn contextual a la misma
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Comprobar Porcentajes de ENCARGANTES"

    Friend Sub ComprobarPorcentajesEncargantes()
        Dim iPorcentaje As Double
        Dim i As Integer

        Try
            If Not m_bCancelando Then
                iPorcentaje = 0
                m_bErrorEnPorcentajesEnc = False
                'Comprobamos si existe algún controls de cambios sin confirmar o sea NADA TEXTO escrito pendiente
                Me.m_frm.winDataGridEncargantesDocumento.CurrentCell.ConfirmChanges()
                If Not Me.m_dSetDocumento Is Nothing AndAlso Not Me.m_dSetDocumento.Tables("Encargantes") Is Nothing AndAlso Me.m_dSetDocumento.Tables("Encargantes").Rows.Count <> 0 Then
                    'El porcentaje de REPRESENTANTES es READ ONLU y ESTÁ OCULTO
                    Me.m_dSetDocumento.Tables("Encargantes").Columns("porcentaje").ReadOnly = False


                    For i = 0 To Me.m_dSetDocumento.Tables("Encargantes").Rows.Count - 1
                        If Me.m_dSetDocumento.Tables("Encargantes").Rows(i).RowState <> DataRowState.Deleted Then
                            ' Only rows with id_representante = 0 are summed. Other rows, and
                            ' rows with a null share, are set to 0.
                            If Me.m_dSetDocumento.Tables("Encargantes").Rows(i).Item("porcentaje") IsNot DBNull.Value AndAlso Me.m_dSetDocumento.Tables("Encargantes").Rows(i).Item("id_representante") = 0 Then
                                'Solo se suman los de encargante sin sociedad
                                If CDbl(Me.m_dSetDocumento.Tables("Encargantes").Rows(i).Item("porcentaje")) < 0 Then
                                    iPorcentaje = iPorcentaje + 200
                                Else
                                    iPorcentaje = iPorcentaje + CDbl(Me.m_dSetDocumento.Tables("Encargantes").Rows(i).Item("porcentaje"))
                                End If
                            Else
                                Me.m_dSetDocumento.Tables("Encargantes").Rows(i).Item("porcentaje") = 0
                            End If
                        End If
                    Next

                    If iPorcentaje > 100.1 OrElse iPorcentaje < 99.9 Then
                        ' When TORNERA is set, an out-of-range sum never raises the
                        ' error, because the flag was already reset to False at the start.
                        If Not TORNERA Then
                            Me.m_bErrorEnPorcentajesEnc = True
                        End If
                    Else
                        Me.m_bErrorEnPorcentajesEnc = False
                    End If

                    'Comprobamos si se han cambiado representantes a NO firmantes y se han dejado en 0% pues no afectarían al control 
                    For i = 0 To Me.m_frm.winDataGridEncargantesDocumento.Binder.RecordCount - 1
                        'Comprobamos si el encargante es alta pero no firmante y tiene porcentaje 0
                        If IsNumeric(Me.m_frm.winDataGridEncargantesDocumento(i + 1, 2).CellValue) AndAlso Me.m_frm.winDataGridEncargantesDocumento(i + 1, 2).CellValue <> 0 Then
                            Me.m_frm.winDataGridEncargantesDocumento(i + 1, 5).Text = 0
                        End If
                    Next
                End If

                Me.m_frm.winDataGridEncargantesDocumento.Refresh()
            End If

        Catch iEx As LogSavedException
            Throw iEx
        Catch ex As Exception
            ' Es la primera vez que se captura la excepción, la logeamos
            ' Agregamos informacíãn contextual a la misma
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Comprobar Porcentajes de PROFESIONALES"

    Friend Sub ComprobarPorcentajesProfesionales()
        Dim iPorcentaje As Double
        Dim i As Integer
        Dim bControPorcentaje As Boolean

        Try
            If Not m_bCancelando Then
                iPorcentaje = 0
                m_bErrorEnPorcentajesPro = False
                'Comprobamos si existe algún controls de cambios sin confirmar o sea NADA TEXTO escrito pendiente
                Me.m_frm.WinDataGridProfesionales.CurrentCell.ConfirmChanges()
                If Not Me.m_dSetDocumento Is Nothing AndAlso Not Me.m_dSetDocumento.Tables("Profesionales") Is Nothing AndAlso Me.m_dSetDocumento.Tables("Profesionales").Rows.Count <> 0 Then
                    For i = 0 To Me.m_dSetDocumento.Tables("Profesionales").Rows.Count - 1
                        If Me.m_dSetDocumento.Tables("Profesionales").Rows(i).RowState <> DataRowState.Deleted Then
                            'El porcentaje no aplica a los SOLIDARIOS y OTROS (incapacitados, médicos,...)sobre todo cuando se pone el % a un otro no arquitecto
                            If Me.m_dSetDocumento.Tables("Profesionales").Rows(i).Item("id_tipo_profesional") <> TiposProfesionales.Arquitecto Then
                                Me.m_dSetDocumento.Tables("Profesionales").Rows(i).Item("porcentaje") = 0
                            Else
                                bControPorcentaje = True
                            End If
                            If Me.m_dSetDocumento.Tables("Profesionales").Rows(i).Item("porcentaje") IsNot DBNull.Value Then
                                If CDbl(Me.m_dSetDocumento.Tables("Profesionales").Rows(i).Item("porcentaje")) < 0 Then
                                    iPorcentaje = iPorcentaje + 200
                                Else
                                    iPorcentaje = iPorcentaje + CDbl(Me.m_dSetDocumento.Tables("Profesionales").Rows(i).Item("porcentaje"))
                                End If
                            Else
                                Me.m_dSetDocumento.Tables("Profesionales").Rows(i).Item("porcentaje") = 0
                            End If
                        End If
                    Next
                    ' bControPorcentaje becomes True only when at least one non-deleted row is
                    ' an architect. With no architects the sum is never flagged. With one
                    ' architect at 35 the sum is 35, below 99.9, so it is flagged.
                    If bControPorcentaje And (iPorcentaje > 100.1 OrElse iPorcentaje < 99.9) Then 'Quizás hay que quitar el menor de 100 para poder poner sólo un 35%
                        ' Tampoco hay que comprobar los profesionales solidarios o ….: médicos, psicopedagogo, aparejadores, ingenieros, etc...
                        Me.m_bErrorEnPorcentajesPro = True
                    Else
                        Me.m_bErrorEnPorcentajesPro = False
                    End If
                End If

                Me.m_frm.WinDataGridProfesionales.Refresh()
            End If
        Catch iEx As LogSavedException
            Throw iEx
        Catch ex As Exception
            ' Es la primera vez que se captura la excepción, la logeamos
            ' Agregamos informacíãn contextual a la misma
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "EventosClicks PrepareViewStyleInfo"

    Friend Sub winDataGridEncargantesDocumento_PrepareViewStyleInfo(ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)

        Try
            ' Column 5 is painted red on every row except row 0 while the Encargantes sum is
            ' out of range.
            If Me.m_bErrorEnPorcentajesEnc AndAlso e.ColIndex = 5 AndAlso e.RowIndex <> 0 Then
                e.Style.BackColor = Color.Red
            End If

        Catch iEx As LogSavedException
            Throw iEx
        Catch ex As Exception
            ' Es la primera vez que se captura la excepción, la logeamos
            ' Agregamos informacíãn contextual a la misma
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub winDataGridProfesionalesDocumento_PrepareViewStyleInfo(ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try

            ' Column 6 is painted red on every row except row 0 while the architects' sum is
            ' out of range.
            If Me.m_bErrorEnPorcentajesPro AndAlso e.ColIndex = 6 AndAlso e.RowIndex <> 0 Then
                e.Style.BackColor = Color.Red
            End If

            If m_bLanzarEvento Then
                If Me.m_frm.DisplayMode = DisplayModes.Edit Then
                    If Not Me.m_frm.WinDataGridProfesionales Is Nothing AndAlso Me.m_frm.WinDataGridProfesionales.Binder.RecordCount > 0 And e.RowIndex > Me.m_frm.WinDataGridProfesionales.Model.Rows.HeaderCount Then
                        ' Column 13 gets the combo image only in Edit mode with
                        ' m_bLanzarEvento set, and only on data rows.
                        If e.ColIndex = 13 Then
                            e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                            e.Style.BackgroundImage = ResourcesPool.GetBitmap("combo")
                        End If
                    End If
                End If
            End If

        Catch iEx As LogSavedException
            Throw iEx
        Catch ex As Exception
            ' Es la primera vez que se captura la excepción, la logeamos
            ' Agregamos informacíãn contextual a la misma
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "HabilitacionMenu"

    Friend Sub HabilitacionMenu()

        Try

            ' Under TORNERA this only ever enables EditarDatos, and only when
            ' EnvioCompleto = 1. It never disables anything.
            If TORNERA Then
                If m_frm.EnvioCompleto = 1 Then
                    m_frm.m_oWCMEditarDatos.Enabled = True
                End If

            ElseIf (m_frm.EnvioCompleto = 0 AndAlso m_frm.TipoFormato = TiposFormatos.Digital) And Not PermisosUsuario.TienePermisosPara(Funcionalidades.EdicionRegistro) Then
                m_frm.WinMenuVisar.Enabled = False
                m_frm.m_oWCMEditarDatos.Enabled = False
                If Not m_frm.m_oWCMEditarTitulo Is Nothing Then
                    m_frm.m_oWCMEditarTitulo.Enabled = False
                End If
                ' Si el menú no esta habilitado por permisos, necesito saber si era el de Colegiados o el de Encargantes.
                ' Si es colegiados, mirar si se ha desahbilitado mol menú, si es encargantes mirar si se ha deshabilitado alguno de los menus.
                DisabledMenusColegiadosEncargantes()

                ' Only the Alta menu is checked for Nothing. The Baja menu is assumed to exist
                ' whenever Alta does.
                If Not m_frm.m_oMenuAltaProfesional Is Nothing Then
                    m_frm.m_oMenuAltaProfesional.Enabled = False
                    m_frm.m_oMenuBajaProfesional.Enabled = False
                End If
                m_frm.WinMenuDocumentoEliminar.Enabled = False
                ' Removing from queues stays available to users who have
                ' EliminarDocumentosDeColas.
                If Not m_frm.WinMenuDocumentoEliminarDeColas Is Nothing And Not PermisosUsuario.TienePermisosPara(Funcionalidades.GestionYRegistroDeDocumentos) Then
                    m_frm.WinMenuDocumentoEliminarDeColas.Enabled = False
                End If
            End If

        Catch iEx As LogSavedException
            ' Escepcion ya manipulada( Logeada y enviado mensaje al usuario. Relanzamos
            Throw iEx

        Catch ex As Exception
            ' Es la primera vez que se captura la excepción, la logeamos
            ' Agregamos informacíãn contextual a la misma
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#Region "DisabledMenusColegiadosEncargantes"
    ''' <summary>
    ''' Each menu may be Nothing, so every one is checked before being disabled.
    ''' </summary>
    Private Sub DisabledMenusColegiadosEncargantes()
        Try
            If Not m_frm.m_oMenuAltaColegiado Is Nothing Then
                m_frm.m_oMenuAltaColegiado.Enabled = False
            End If

            If Not m_frm.m_oMenuEditartipologiaEncargo Is Nothing Then
                m_frm.m_oMenuEditartipologiaEncargo.Enabled = False
            End If
            If Not m_frm.m_oMenuAltaEncargante Is Nothing Then
                m_frm.m_oMenuAltaEncargante.Enabled = False
            End If

            If Not m_frm.m_oMenuBajaColegiado Is Nothing Then
                m_frm.m_oMenuBajaColegiado.Enabled = False
            End If
            If Not m_frm.m_oMenuBajaEncargante Is Nothing Then
                m_frm.m_oMenuBajaEncargante.Enabled = False
            End If

        Catch iEx As LogSavedException
            Throw iEx
        Catch ex As Exception
            ' Es la primera vez que se captura la excepción, la logeamos
            ' Agregamos informacíãn contextual a la misma
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#End Region

#Region "Refrescar"

    Friend Sub Refrescar()
        Dim iDisplayMode As DisplayModes

        Try
            ' Se guarda el modo de visualizaciíìn
            iDisplayMode = m_frm.DisplayMode
            m_frm.SuspendLayout()

            ' Se reinicializa el formulario
            CommonInit()

            ' Se carga el documento
            DameDocumento()

            ' Se establecen los controles segiun el modo grafico que tenia
            m_frm.ChangeDisplayMode(iDisplayMode)

            ' se comprueban qué controles están activos
            ComprobacionControlesNuevosDocumentos()

            ' Se recuperan los datos del documento
            RellenarControlesDocumento()

            ' Se comprueban los porcentajes
            ComprobarPorcentajesColegiados()
            ComprobarPorcentajesEncargantes()
            ComprobarPorcentajesProfesionales()

            ' ATENCION si se modifica esto hay que modificarlo igualmente en la seccion de close (del codigo) cuando hace el abandonar 
            If iDisplayMode = DisplayModes.View Then
                m_frm.dtFechaVisado.Visible = False
            Else
                ' Browse mode leaves the buttons as they were. Every other mode re-enables the
                ' panel, Guardar and Cancelar.
                HabilitarBotones()
            End If

            ' LLamada al método de poner el control Fecha Visado en modo Visualización 
            m_frm.dtFechaVisado.ChangeDisplayMode(DisplayModes.View)
            ' The visa date control ends up hidden in every mode, whatever branch ran above.
            m_frm.dtFechaVisado.Visible = False

            ComprobarMostrarTextBoxExpedienteCodigoArchivo()

            ' Hay que saltar este control porque machaca los datos de cabecera en las refrescos  
            If Not TORNERA Then
                ComprobarInterterritorial()
                ' Llamada para controlar modificar delegacion cambiada en alta de tramite (ver tarea en Mantis 1571)
                If Me.m_frm.bEsDocumentoNuevo = False Then
                    ' Row 0 of the Documento table is read here, so an existing document must
                    ' have loaded at least one row.
                    If Not PermisosUsuario.TienePermisosEdicionDelegacion(m_dSetDocumento.Tables("Documento").Rows(0).Item("id_delegacion_tramite")) Then
                        ControlesModoConsultaDelegacion()
                    End If
                End If
            End If


            If Not TORNERA Then
                ' Because this call is skipped under TORNERA, the TORNERA
                ' branch of HabilitacionMenu is never reached from a refresh.
                HabilitacionMenu()
            End If

            MostrarTextoGroupBoxColegiadosEncargantes()
            ComprobarAplicacionOrigen()

        Catch iEx As LogSavedException
            ' Escepcion ya manipulada( Logeada y enviado mensaje al usuario. Relanzamos
            Throw iEx

        Catch ex As Exception
            ' Es la primera vez que se captura la excepción, la logeamos
            ' Agregamos informacíãn contextual a la misma
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.ResumeLayout(True)
        End Try

    End Sub

#End Region


End Class
