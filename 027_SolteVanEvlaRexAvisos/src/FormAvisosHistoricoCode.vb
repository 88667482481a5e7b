Imports System.Windows.Forms.DateTimePicker
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.GestorTramitacion

Imports Gui
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Resources
Imports Generic.Log.Client
Imports Generic.DataBases
Imports Syncfusion.Windows.Forms
Imports SolteVan.ComponentesDeServidor.Constantes
''' <summary>
''' Clase comportamiento de la ventana histórico de avisos.
''' </summary>
Public Class FormAvisosHistoricoCode

    'Puntero al formulario
    Private m_frmMeFormAvisosHistorico As FormAvisosHistorico
    ''' <summary>
    ''' Result of the last accepted search. It is the grid's data source and the set of notices
    ''' ReEnviar resends.
    ''' </summary>
    Private m_dSetAvisosHistorico As DataSet

#Region "consantes y enumerados"
    Private Const TIPOS_SERIES As String = "Tipos_Series"
    Private Const TIPOS_SERIES_IDIOMAS As String = "Tipos_Series_Idiomas"
    Private Const TIPOS_CANALES_IDIOMAS As String = "Tipos_Canales_Idiomas"
    Private Const TIPOS_CANALES As String = "Tipos_Canales"
    Private Const ID_TIPO_CANAL As String = "Id_Tipo_Canal"
    ''' <summary>
    ''' Positions of the columns of the "Avisos" table, in order, from zero. The grid shows a row
    ''' header column at index 0, so every grid column index is the member plus one. For example,
    ''' Fecha_Aviso is 4 and is grid column 5. The last two members must stay last because
    ''' AñadirColumnasImagen appends "Adj." and then "AR" after the columns returned by the query.
    ''' </summary>
    Private Enum Columnas
        Id_Aviso
        id_entidad
        id_expediente
        id_documento
        Fecha_Aviso
        Canal
        Destinatario
        Serie
        Usuario_registrado
        id_Canal
        Mensaje
        Referencia
        AdjuntoPdf
        AcuseRecibo
        Id_objeto
        Id_tipo_serie
        ImagenAdjuntoPdf
        ImagenAcuseRecibo
    End Enum
    Private Const ID_TIPO_SERIE As String = "Id_Tipo_Serie"
    Private Const NOMBRE As String = "Nombre"
#End Region

#Region "Eventos hacia el padre"
    ''' <summary>
    ''' Raised by VerAviso so the owner of this class displays the confirmation form.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor de la clase
    ''' </summary>
    ''' <param name="frmFormAvisosHistorico">Puntero a la ventana FormAvisosHistorico</param>
    Public Sub New(ByRef frmFormAvisosHistorico As FormAvisosHistorico)

        MyBase.New()
        Try
            'Capturamos el puntero a la ventana
            m_frmMeFormAvisosHistorico = frmFormAvisosHistorico

        Catch ex As LogSavedException
            Throw ex
        Catch exORG As Exception
            'Guardamos el error en el log y lanzamos la excepción genérica
            LogClient.SaveErrorInRemoteLogFile(exORG)
            Throw New LogSavedException
        End Try

    End Sub
#End Region

#Region "Load/Show"

    ''' <summary>
    ''' Carga la ventana FormAvisosHistorico
    ''' </summary>
    Friend Sub FormAvisosHistorico_Load()

        Try

            'El datetime picker de fechas comienza con la fecha actual menos 4 días
            m_frmMeFormAvisosHistorico.WinDateTimePickerFechaAviso.Checked = True
            ' The start of the range is four days before now, including the current time of day.
            ' For example, loading on the 10th at 09:30 gives the 6th at 09:30.
            m_frmMeFormAvisosHistorico.WinDateTimePickerFechaAviso.Value = Now.AddDays(-4)

            ' The combos must be filled before Buscar, because oComponerFiltros reads their
            ' SelectedValue. Since the channel combo is preset here, the first search is filtered
            ' by that channel.
            CargarCombosDeTipos()
            Buscar(EstadoDeUsuario.CodigoDelegacion)

        Catch ex As LogSavedException
            Throw ex
        Catch exORG As Exception
            'Guardamos el error en el log y lanzamos la excepción genérica
            LogClient.SaveErrorInRemoteLogFile(exORG)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Ejecuta la búsqueda de Avisos del Historico
    ''' </summary>
    Friend Sub Buscar(ByVal iIdDelegacion As Integer)

        Dim filtrosAvisosHistorico As New FiltrosAvisosHistorico
        Try

            'Creamos el gestor
            Dim gestorAvisos As New SolteVan.ComponentesDeServidor.Avisos.GestorAvisos

            'Componemos los filtros en base a los datos de la ventana
            filtrosAvisosHistorico = oComponerFiltros()

            ' A search needs at least a date range or a recipient. Otherwise the message is shown
            ' and m_dSetAvisosHistorico keeps the previous result, so the grid and ReEnviar still
            ' work on the last valid search.
            If filtrosAvisosHistorico.bIncluirFechaAviso Or filtrosAvisosHistorico.bIncluirEntidad Then
                'Traemos todos los Avisos Historico para ese filtro existente
                m_dSetAvisosHistorico = gestorAvisos.ObtenerAvisosHistorico(filtrosAvisosHistorico, ResourcesPool.ActualLanguage, iIdDelegacion)
                'añadir las columnas al dataset para mostrar las imágenes del adjunto pdf y acuse de recibo
                AñadirColumnasImagen()
                'Configuramos las columnas del grid    
                Configura_Columnas_Grid()
            Else
                'No se ha seleccionado ningún criterio
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextFaltanCamposObligatorios"))
            End If

            ' Released on both outcomes of the filter check. The data it returned stays in
            ' m_dSetAvisosHistorico.
            gestorAvisos = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch exORG As Exception
            'Guardamos el error en el log y lanzamos la excepción genérica
            LogClient.SaveErrorInRemoteLogFile(exORG)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Configuramos el grid de avisos
    ''' </summary>
    Private Sub Configura_Columnas_Grid()
        Try
            ' ------------------------------------------
            ' Suspendemos la pintada y formato del grid
            ' ------------------------------------------
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.SuspendLayout()
            ' Painting is suspended until EndUpdate and ResumeLayout below, so the column changes
            ' are drawn once. Both pairs must stay balanced.
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.BeginUpdate(BeginUpdateOptions.Invalidate)

            ' ---------------------------------------
            ' Asignacion del DataSource al Datagrid
            ' --------------------------------------

            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.Bind(m_dSetAvisosHistorico, "Avisos")

            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.ChangeDisplayMode(DisplayModes.View)
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.Properties.ColHeaders = True
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.Properties.RowHeaders = True

            ' ---------------------------------------------
            ' Visibilidad de Columnas
            ' ---------------------------------------------         

            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.SetColHidden(Columnas.Id_Aviso + 1, Columnas.Id_Aviso + 1, True)
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.SetColHidden(Columnas.Usuario_registrado + 1, Columnas.Usuario_registrado + 1, True)
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.SetColHidden(Columnas.id_Canal + 1, Columnas.id_Canal + 1, True)
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.SetColHidden(Columnas.Mensaje + 1, Columnas.Mensaje + 1, True)
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.SetColHidden(Columnas.AcuseRecibo + 1, Columnas.AcuseRecibo + 1, True)
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.SetColHidden(Columnas.AdjuntoPdf + 1, Columnas.AdjuntoPdf + 1, True)
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.SetColHidden(Columnas.id_entidad + 1, Columnas.id_entidad + 1, True)
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.SetColHidden(Columnas.id_expediente + 1, Columnas.id_expediente + 1, True)
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.SetColHidden(Columnas.id_documento + 1, Columnas.id_documento + 1, True)
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.SetColHidden(Columnas.Id_objeto + 1, Columnas.Id_objeto + 1, True)
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.SetColHidden(Columnas.Id_tipo_serie + 1, Columnas.Id_tipo_serie + 1, True)

            ' establecemos anchuras de las columnas
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.Model.ColWidths.Item(Columnas.Fecha_Aviso + 1) = 105
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.Model.ColWidths.Item(Columnas.Canal + 1) = 100
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.Model.ColWidths.Item(Columnas.Serie + 1) = 180
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.Model.ColWidths.Item(Columnas.Destinatario + 1) = 230
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.Model.ColWidths.Item(Columnas.Referencia + 1) = 80
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.Model.ColWidths.Item(Columnas.ImagenAcuseRecibo + 1) = 25
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.Model.ColWidths.Item(Columnas.ImagenAdjuntoPdf + 1) = 30
            ' The source columns for the icons are also given zero width, so they take no space
            ' alongside being hidden.
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.Model.ColWidths.Item(Columnas.AcuseRecibo + 1) = 0
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.Model.ColWidths.Item(Columnas.AdjuntoPdf + 1) = 0

            ' InternalColumns is indexed from zero without the row header, so index 4 is the
            ' Fecha_Aviso column (Columnas.Fecha_Aviso = 4). It must change if the query's column
            ' order changes.
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.Binder.InternalColumns(4).StyleInfo.Format = "dd-MM-yy HH:mm:ss"
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.ShowHandCursor = False

            ' Reanudamos la pintada y formato del grid
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.EndUpdate()
            m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico.ResumeLayout()

        Catch ex As LogSavedException
            Throw ex
        Catch exORG As Exception
            'Guardamos el error en el log y lanzamos la excepción genérica
            LogClient.SaveErrorInRemoteLogFile(exORG)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Añade las columnas al dataset para mostrar las imágenes del adjunto pdf y acuse de recibo
    ''' </summary>
    Private Sub AñadirColumnasImagen()

        Try
            'Añadimos una columna al dataset para añadir un valor por defecto y poder añadir la imágen
            m_dSetAvisosHistorico.Tables("Avisos").Columns.Add("Adj.", System.Type.GetType("System.String"))
            m_dSetAvisosHistorico.Tables("Avisos").Columns("Adj.").DefaultValue = ""

            'Añadimos una columna al dataset para añadir un valor por defecto y poder añadir la imágen
            m_dSetAvisosHistorico.Tables("Avisos").Columns.Add("AR", System.Type.GetType("System.String"))
            m_dSetAvisosHistorico.Tables("Avisos").Columns("AR").DefaultValue = ""

        Catch ex As LogSavedException
            Throw ex
        Catch exORG As Exception
            'Guardamos el error en el log y lanzamos la excepción genérica
            LogClient.SaveErrorInRemoteLogFile(exORG)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Este método carga en los combos de tipos las series y canales
    ''' </summary>
    Private Sub CargarCombosDeTipos()
        Dim oCache As CacheBDCliente
        Dim dsTipos As DataSet
        Try

            oCache = New CacheBDCliente
            dsTipos = New DataSet

            'Método nuevo para cargar en el cache del servidor y de paso
            'obtener los resultados
            oCache.DameTablaEnIdioma(dsTipos, TIPOS_CANALES, ID_TIPO_CANAL, ResourcesPool.ActualLanguage)
            oCache.DameTablaEnIdioma(dsTipos, TIPOS_SERIES, ID_TIPO_SERIE, ResourcesPool.ActualLanguage)

            'Carga el combo canal
            m_frmMeFormAvisosHistorico.WinComboBoxCanal.DataSource = dsTipos.Tables(TIPOS_CANALES)
            m_frmMeFormAvisosHistorico.WinComboBoxCanal.DisplayMember = NOMBRE
            ' The value member is qualified with the table name, so the bound value is the channel
            ' id column of Tipos_Canales.
            m_frmMeFormAvisosHistorico.WinComboBoxCanal.ValueMember = TIPOS_CANALES + "." + ID_TIPO_CANAL
            ' Every reload resets the channel to this value. ChangeLanguage saves and restores the
            ' user's choice around the reload for this reason.
            m_frmMeFormAvisosHistorico.WinComboBoxCanal.SelectedValue = ETipoCanal.Almacen

            'Carga el combo Serie
            m_frmMeFormAvisosHistorico.WinComboBoxSerie.DataSource = dsTipos.Tables(TIPOS_SERIES)
            m_frmMeFormAvisosHistorico.WinComboBoxSerie.DisplayMember = NOMBRE
            m_frmMeFormAvisosHistorico.WinComboBoxSerie.ValueMember = TIPOS_SERIES + "." + ID_TIPO_SERIE

        Catch ex As LogSavedException
            Throw ex
        Catch exORG As Exception
            'Guardamos el error en el log y lanzamos la excepción genérica
            LogClient.SaveErrorInRemoteLogFile(exORG)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Recupera los filtros a partir de los datos de la ventana
    ''' </summary>
    ''' <returns>Objeto de los filtros para mandarselo al bussines</returns>
    Private Function oComponerFiltros() As FiltrosAvisosHistorico

        Dim filtrosAvisoHistorico As FiltrosAvisosHistorico

        Try
            'Creamos el objeto de filtros
            filtrosAvisoHistorico = New FiltrosAvisosHistorico

            'Si existe un elemento seleccionado del combo
            If m_frmMeFormAvisosHistorico.WinComboBoxSerie.SelectedValue IsNot Nothing Then
                ' SelectedValue is converted implicitly to the filter's numeric id.
                filtrosAvisoHistorico.iIdTipoSerie = m_frmMeFormAvisosHistorico.WinComboBoxSerie.SelectedValue
                filtrosAvisoHistorico.bIncluirIdTipoSerie = True
            End If

            'Si existe un elemento seleccionado del combo
            If m_frmMeFormAvisosHistorico.WinComboBoxCanal.SelectedValue IsNot Nothing Then
                filtrosAvisoHistorico.iIdTipoCanal = m_frmMeFormAvisosHistorico.WinComboBoxCanal.SelectedValue
                filtrosAvisoHistorico.bIncluirIdTipoCanal = True
            End If

            'Si se ha establecido fecha de Aviso     
            If m_frmMeFormAvisosHistorico.WinDateTimePickerFechaAviso.Checked = True Then
                ' The end date comes from the second picker, but the whole range is included only
                ' when the first picker is checked. The second picker's own Checked state is not
                ' consulted.
                filtrosAvisoHistorico.dFechaAvisoDesde = (m_frmMeFormAvisosHistorico.WinDateTimePickerFechaAviso.Value)
                filtrosAvisoHistorico.dFechaAvisoHasta = (m_frmMeFormAvisosHistorico.WinDateTimePickerFechaAvisoHasta.Value)
                filtrosAvisoHistorico.bIncluirFechaAviso = True
            End If

            'Si se ha establecido Destinatario ("Entidad")
            If m_frmMeFormAvisosHistorico.WinTextBoxEntidad.Text.Trim <> "" Then
                filtrosAvisoHistorico.sEntidad = m_frmMeFormAvisosHistorico.WinTextBoxEntidad.Text.Trim
                filtrosAvisoHistorico.bIncluirEntidad = True
            End If

            'Si se ha establecido Usuario Origen
            If m_frmMeFormAvisosHistorico.WinTextBoxUsuarioOrigen.Text.Trim <> "" Then
                filtrosAvisoHistorico.sUsuarioRegistra = m_frmMeFormAvisosHistorico.WinTextBoxUsuarioOrigen.Text.Trim
                filtrosAvisoHistorico.bIncluirUsuarioRegistra = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch exORG As Exception
            'Guardamos el error en el log y lanzamos la excepción genérica
            LogClient.SaveErrorInRemoteLogFile(exORG)
            Throw New LogSavedException
        End Try

        'Devolvemos los filtros
        Return filtrosAvisoHistorico

    End Function



#End Region

#Region "Cambio de idioma"
    ''' <summary>
    ''' Establemos los valores de los combos en función del idioma
    ''' </summary>
    Friend Sub ChangeLanguage()

        Dim iIdTipoSerieSeleccionado As Integer
        Dim iIdTipoCanalSeleccionado As Integer

        Try
            'Recogemos los valores de los combos 
            iIdTipoSerieSeleccionado = m_frmMeFormAvisosHistorico.WinComboBoxSerie.SelectedValue
            iIdTipoCanalSeleccionado = m_frmMeFormAvisosHistorico.WinComboBoxCanal.SelectedValue

            CargarCombosDeTipos()

            'Recuperamos los valores de los combos
            m_frmMeFormAvisosHistorico.WinComboBoxSerie.SelectedValue = iIdTipoSerieSeleccionado
            m_frmMeFormAvisosHistorico.WinComboBoxCanal.SelectedValue = iIdTipoCanalSeleccionado

        Catch ex As LogSavedException
            Throw ex
        Catch exORG As Exception
            'Guardamos el error en el log y lanzamos la excepción genérica
            LogClient.SaveErrorInRemoteLogFile(exORG)
            Throw New LogSavedException
        End Try

    End Sub

#End Region


#Region "Métodos asociados al grid"

    Friend Sub WinDataGridAvisosHistorico_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Dim oGrid As WinDataGrid

        Try
            'Eliminaremos los botones de la célula actual
            e.Style.ShowButtons = 0

            'Capturamos el grid
            oGrid = CType(sender, WinDataGrid)

            ' Solo para las filas de datos
            If e.RowIndex > oGrid.Model.Rows.HeaderCount Then

                If e.ColIndex = Columnas.ImagenAdjuntoPdf + 1 Then
                    e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                    'Si la columna contiene Si, colocamos la imagen
                    If oGrid(e.RowIndex, Columnas.AdjuntoPdf + 1).Text.Trim <> "" Then
                        e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                        e.Style.BackgroundImage = ResourcesPool.GetBitmap("ImgIconoIncidenciaMarcadaRetiene")
                    Else
                        e.Style.BackgroundImage = Nothing
                    End If
                End If

                If e.ColIndex = Columnas.ImagenAcuseRecibo + 1 Then

                    'Si la columna contiene Si, colocamos la imagen

                    e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                    If oGrid(e.RowIndex, Columnas.AcuseRecibo + 1).Text.Trim <> "" Then
                        e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                        'ver imagen según el estado del acuse de recibo
                        If oGrid(e.RowIndex, Columnas.AcuseRecibo + 1).Text.Trim = "0" Then
                            e.Style.BackgroundImage = ResourcesPool.GetBitmap("ImgIconoIncidenciaMarcadaNoRetiene")
                        End If
                        If oGrid(e.RowIndex, Columnas.AcuseRecibo + 1).Text.Trim = "1" Then
                            e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoPlanoVerificadoOK")
                        End If
                        If oGrid(e.RowIndex, Columnas.AcuseRecibo + 1).Text.Trim = "2" Then
                            e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoPlanoVerificadoKO")
                        End If
                    Else
                        e.Style.BackgroundImage = Nothing
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch exORG As Exception
            'Guardamos el error en el log y lanzamos la excepción genérica
            LogClient.SaveErrorInRemoteLogFile(exORG)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub EstadoAcuseRecibo()
        Dim oGrid As WinDataGrid 'puntero al grid
        Dim idAviso As Integer
        Dim idEntidad As Integer
        Dim idExpediente As Integer
        Dim idDocumento As Integer
        Dim sDestinatario As String
        Dim sSerie As String
        Dim sCanal As String
        Dim sTieneAdjuntoPdf As String
        Dim sEstadoAcuseRecibo As String
        Dim formAvisosAcuseRecibo As FormAvisosAcuseRecibo


        Try
            'Capturamos el grid
            oGrid = m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico

            'Compruebo si hay registros
            If oGrid.Binder.RecordCount > 0 Then
                'Si no hay nada seleccionado, me posiciono en la primera fila
                If oGrid.CurrentCell.RowIndex = -1 Or oGrid.CurrentCell.RowIndex = 0 Then
                    oGrid.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If

                'Pasamos los datos del row enlazado a variables locales
                idAviso = oGrid(oGrid.CurrentCell.RowIndex, Columnas.Id_Aviso + 1).Text
                idEntidad = oGrid(oGrid.CurrentCell.RowIndex, Columnas.id_entidad + 1).Text
                sDestinatario = oGrid(oGrid.CurrentCell.RowIndex, Columnas.Usuario_registrado + 1).Text
                sTieneAdjuntoPdf = oGrid(oGrid.CurrentCell.RowIndex, Columnas.Canal + 1).Text
                sCanal = oGrid(oGrid.CurrentCell.RowIndex, Columnas.Destinatario + 1).Text
                sSerie = oGrid(oGrid.CurrentCell.RowIndex, Columnas.Referencia + 1).Text
                sEstadoAcuseRecibo = oGrid(oGrid.CurrentCell.RowIndex, Columnas.AcuseRecibo + 1).Text
                idExpediente = oGrid(oGrid.CurrentCell.RowIndex, Columnas.id_expediente + 1).Text
                idDocumento = oGrid(oGrid.CurrentCell.RowIndex, Columnas.id_documento + 1).Text
                ' An empty receipt column means the notice was sent without a receipt, so the
                ' dialog is not opened.
                If sEstadoAcuseRecibo <> "" Then
                    formAvisosAcuseRecibo = New FormAvisosAcuseRecibo(idEntidad, idAviso, idExpediente, idDocumento, sSerie, sCanal, sDestinatario, sEstadoAcuseRecibo)

                    'Color de la cabecera
                    formAvisosAcuseRecibo.ChangeColor()

                    'Multi-idioma
                    formAvisosAcuseRecibo.ChangeLanguage(ResourcesPool.Manager)
                    If formAvisosAcuseRecibo.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        'registrar en local la modificación  para que pinte el nuevo valor en el grid
                        oGrid(oGrid.CurrentCell.RowIndex, Columnas.AcuseRecibo + 1).Text = formAvisosAcuseRecibo.sEstadoAcuseRecibo
                        'Refrescamos el grid con el estado del acuse
                        oGrid.Refresh()
                    End If
                    ' Close runs whether the dialog was accepted or not. The reference is released
                    ' in Finally even when an exception occurs.
                    formAvisosAcuseRecibo.Close()
                    formAvisosAcuseRecibo.Dispose()
                Else
                    WinMsgForm.ShowError("Aviso sin acuse")

                End If

            End If
            oGrid = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch exORG As Exception
            'Guardamos el error en el log y lanzamos la excepción genérica
            LogClient.SaveErrorInRemoteLogFile(exORG)
            Throw New LogSavedException
        Finally
            formAvisosAcuseRecibo = Nothing
        End Try
    End Sub
    Friend Sub VerAviso()
        Dim oGrid As WinDataGrid 'puntero al grid
        Dim idAviso As Integer
        Dim sDestinatario As String
        Dim sAsunto As String
        Dim sSerie As String
        ' These two flags are passed to the confirmation form and are always False for notices
        ' from the history.
        Dim bRetener As Boolean = False 'Esta es siempre false ya que no puedo invertir el retener de algo que está en el historico
        Dim bEnviar As Boolean = False 'Esta es siempre false ya que no puedo invertir el enviar de algo que está en el historico
        Dim idObjeto As Integer
        Dim idTipo_Serie As String
        Dim formConfAvisado As FormConfirmacionAvisado
        Dim sEstadoAcuseRecibo As String

        Try
            'Capturamos el grid
            oGrid = m_frmMeFormAvisosHistorico.WinDataGridAvisosHistorico

            'Compruebo si hay registros
            If oGrid.Binder.RecordCount > 0 Then
                'Si no hay nada seleccionado, me posiciono en la primera fila
                If oGrid.CurrentCell.RowIndex = -1 Or oGrid.CurrentCell.RowIndex = 0 Then
                    oGrid.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If

                'Valores fijos
                bEnviar = False
                bRetener = False

                'Pasamos los datos del row enlazado a variables locales
                idAviso = oGrid(oGrid.CurrentCell.RowIndex, Columnas.Id_Aviso + 1).Text
                sDestinatario = oGrid(oGrid.CurrentCell.RowIndex, Columnas.Usuario_registrado + 1).Text
                sSerie = oGrid(oGrid.CurrentCell.RowIndex, Columnas.Canal + 1).Text
                sEstadoAcuseRecibo = oGrid(oGrid.CurrentCell.RowIndex, Columnas.Mensaje + 1).Text
                sAsunto = oGrid(oGrid.CurrentCell.RowIndex, Columnas.Destinatario + 1).Text
                'Propiedades del Aviso necesarias para la visualizacion del origen del Aviso
                idObjeto = oGrid(oGrid.CurrentCell.RowIndex, Columnas.id_Canal + 1).Text
                idTipo_Serie = oGrid(oGrid.CurrentCell.RowIndex, Columnas.AdjuntoPdf + 1).Text

                formConfAvisado = New FormConfirmacionAvisado(idAviso, sAsunto, sDestinatario, sSerie, idObjeto, sEstadoAcuseRecibo, bRetener, bEnviar, idTipo_Serie)

                ' Disparamos el evento de la pantalla de confirmación
                RaiseEvent FormShow(formConfAvisado, False)
            End If
            oGrid = Nothing

        Catch ex As LogSavedException
            Throw ex
        Catch exORG As Exception
            'Guardamos el error en el log y lanzamos la excepción genérica
            LogClient.SaveErrorInRemoteLogFile(exORG)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub ReEnviar()
        'creamos el gestor
        Dim gestorAvisos As New GestorAvisos
        'Contador 
        Dim k As Integer

        Try
            'Recorremos todos los Avisos
            For k = 0 To m_dSetAvisosHistorico.Tables(0).Rows.Count - 1 Step 1
                'Reenviamos el Aviso enviado que tenemos actualmente
                gestorAvisos.ReenviarAvisos(m_dSetAvisosHistorico.Tables(0).Rows(k), False, EstadoDeUsuario.UsuarioConectado)

            Next

        Catch ex As LogSavedException
            Throw ex
        Catch exORG As Exception
            'Guardamos el error en el log y lanzamos la excepción genérica
            LogClient.SaveErrorInRemoteLogFile(exORG)
            Throw New LogSavedException
        Finally
            'destruimos el gestor
            gestorAvisos = Nothing
        End Try
    End Sub

#End Region

End Class
