' Fills the architect record form's combo boxes and check boxes. One routine loads lookup tables
' into a shared DataSet and binds them to the combos. Another copies the member's row into those
' controls. A third fetches five member-type identifiers into fields. The binding routine must run
' before the selection routine, because a combo can only match a SelectedValue once its DataSource
' and ValueMember are set. All three share one error pattern: a LogSavedException passes through,
' and any other exception is written to the remote log and replaced by a new LogSavedException, so
' callers catch a single type.
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources

Imports SolteVan.ComponentesDeServidor

Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
Imports Generic.ServiceComponents
Imports Generic.DataManager
Imports Generic.Databases
Imports Gui.Forms
Imports Gui
Imports System.Windows.Forms

Imports System.Data
Imports System.Data.SqlClient

Imports Microsoft.VisualBasic
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Syncfusion.Grid
Imports SolteVan.EvlaRex.InformesEImpresion


Partial Public Class FormFichaArquitectoCode

#Region "Variables Miembro"
#Region "Control"

#End Region
#Region "Datos"

#End Region
#End Region
#Region "Constantes"

#End Region
#Region "Métodos Por Ficha"
#Region "Seleccionar"

    ''' <summary>
    ''' Copies the first row of the member table in m_dSetColegiado into the form's controls,
    ''' choosing combo items by their bound value and turning database nulls into an empty selection
    ''' or an unchecked box.
    ''' </summary>
    Private Sub SeleccionarValoresControles()

        Try

            ' Does nothing when the DataSet is missing or the member table has no rows, so the
            ' controls keep whatever they held before.
            If (Not m_dSetColegiado Is Nothing) AndAlso (m_dSetColegiado.Tables(TABLA_COLEGIADOS).Rows.Count > 0) Then
                Dim dRowColegiado As DataRow = m_dSetColegiado.Tables(TABLA_COLEGIADOS).Rows(0)

                ' The member type and the residence below are assigned without a null check,
                ' unlike the other columns.
                m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = dRowColegiado(CAMPO_ID_TIPO_COLEGIADO)

                ' A null origin college clears the selection instead of assigning DBNull to
                ' SelectedValue.
                If Not IsDBNull(dRowColegiado(CAMPO_ID_COLEGIO_ORIGEN)) Then
                    m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.SelectedValue = dRowColegiado(CAMPO_ID_COLEGIO_ORIGEN)
                Else
                    m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.SelectedValue = Nothing
                End If

                ' A null foreign flag shows as unchecked; otherwise the stored value is converted
                ' to Boolean.
                If Not IsDBNull(dRowColegiado(CAMPO_EXTRANJERO)) Then
                    CType(m_frmMeFormFichaArquitecto.WinCheckBoxExtranjero, CheckBox).Checked = CType(dRowColegiado(CAMPO_EXTRANJERO), Boolean)
                Else
                    CType(m_frmMeFormFichaArquitecto.WinCheckBoxExtranjero, CheckBox).Checked = False
                End If

                ' The box shows the inverse of the stored value: 1 leaves it unchecked and any
                ' other non-null value checks it, while a null leaves the box untouched.
                If Not IsDBNull(dRowColegiado(CAMPO_HABILITADO)) Then
                    If dRowColegiado(CAMPO_HABILITADO) = 1 Then
                        CType(m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado, CheckBox).Checked = False
                    Else
                        CType(m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado, CheckBox).Checked = True
                    End If
                End If

                If Not IsDBNull(dRowColegiado(CAMPO_GESTIO_COBRO)) Then
                    m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue = dRowColegiado(CAMPO_GESTIO_COBRO)
                Else
                    m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue = Nothing
                End If

                If Not IsDBNull(dRowColegiado(CAMPO_ID_ESTATUS_LABORAL)) Then
                    m_frmMeFormFichaArquitecto.WinComboBoxSituacion.SelectedValue = dRowColegiado(CAMPO_ID_ESTATUS_LABORAL)
                Else
                    m_frmMeFormFichaArquitecto.WinComboBoxSituacion.SelectedValue = Nothing
                End If

                ' The leave-type combo is always cleared here, whatever the member row holds.
                m_frmMeFormFichaArquitecto.WinComboBoxBajas.SelectedValue = Nothing

                ' The collegiate status combo is set only when the column is not null; otherwise
                ' it keeps its previous selection.
                If Not IsDBNull(dRowColegiado(CAMPO_ID_ESTATUS_COLEGIAL)) Then
                    m_frmMeFormFichaArquitecto.WinComboBoxEstado.SelectedValue = dRowColegiado(CAMPO_ID_ESTATUS_COLEGIAL)
                    If (m_frmMeFormFichaArquitecto.WinComboBoxEstado.SelectedValue = ComponentesDeServidor.Constantes.TiposEstatusColegial.Baja) Then
                        If Not IsDBNull(dRowColegiado(CAMPO_ID_TIPO_CAMBIO)) Then
                        End If
                    End If
                End If

                ' A payment status greater than SinDeudas is selected in the combo; a null or a
                ' value up to SinDeudas clears it. The combo is left hidden in both branches.
                If (Not IsDBNull(dRowColegiado(CAMPO_ID_ESTATUS_PAGOS))) AndAlso (dRowColegiado(CAMPO_ID_ESTATUS_PAGOS) > ComponentesDeServidor.Constantes.TiposEstatusPagos.SinDeudas) Then
                    m_frmMeFormFichaArquitecto.winComboBoxEstatusPagos.Visible = False
                    m_frmMeFormFichaArquitecto.winComboBoxEstatusPagos.SelectedValue = dRowColegiado(CAMPO_ID_ESTATUS_PAGOS)
                    m_frmMeFormFichaArquitecto.winComboBoxEstatusPagos.ForeColor = Color.FromArgb(1, 0, 0)
                    m_frmMeFormFichaArquitecto.winComboBoxEstatusPagos.Refresh()
                Else
                    m_frmMeFormFichaArquitecto.winComboBoxEstatusPagos.Visible = False
                    m_frmMeFormFichaArquitecto.winComboBoxEstatusPagos.SelectedValue = Nothing
                End If

                ' The delegation combo is matched against the residence column of the member row.
                m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue = dRowColegiado(CAMPO_ID_RESIDENCIA)

            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception
            ' The error is logged once here, so callers that receive the LogSavedException do not
            ' log it again.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region
#End Region
#Region "Métodos Genéricos"

    ''' <summary>
    ''' Rebuilds m_dSetTipos from the client cache and binds each lookup table to its combo. Each
    ''' Start/Stop pair brackets one step, with the label passed to Stop naming it.
    ''' </summary>
    Private Sub CargarCombosDeTipos()
        Try
            Dim dtEstatusLaboral As DataTable
            Dim dtEstatusColegial As DataTable
            Dim dtTipoColegiado As DataTable
            Dim dtColegio As DataTable
            Dim dtDelegacion As DataTable
            Dim dtGestionCobro As DataTable
            Dim dtBajas As DataTable
            Dim dtEstatusPagos As DataTable

            Dim stpWatch As New Stopwatch

            stpWatch.Start()
            Dim cache As New CacheBDCliente

            ' A fresh DataSet is created on every call, so tables from an earlier load are dropped
            ' before the cache adds the new ones.
            m_dSetTipos = New DataSet()

            ' Language-dependent lookups are requested for ResourcesPool.ActualLanguage, keyed by
            ' the column given as the third argument.
            dtEstatusLaboral = cache.DameTablaEnIdioma(m_dSetTipos, TIPOS_ARQ_ESTATUS_LABORAL, CAMPO_ID_ESTATUS_LABORAL, _
                                                             ResourcesPool.ActualLanguage)

            dtEstatusColegial = cache.DameTablaEnIdioma(m_dSetTipos, TIPOS_ARQ_ESTATUS_COLEGIAL, CAMPO_ID_ESTATUS_COLEGIAL, _
                                                      ResourcesPool.ActualLanguage)

            dtTipoColegiado = cache.DameTablaEnIdioma(m_dSetTipos, TIPOS_ARQ_COLEGIADOS, CAMPO_ID_TIPO_COLEGIADO, _
                                                                             ResourcesPool.ActualLanguage)

            ' Colleges and delegations are not translated; they come from the command text of the
            ' ordered select queries in Consultas, so the list order follows those queries.
            dtColegio = cache.DameTablaSelect(m_dSetTipos, DATOS_ENTIDADES_COLEGIOS, _
                                             Consultas.dbCmdSelectColegiosOrdenados().CommandText)
            dtDelegacion = cache.DameTablaSelect(m_dSetTipos, DATOS_ENTIDADES_COLEGIOS_DELEGACIONES, _
                                                 Consultas.dbCmdSelectDelegacionesOrdenadas().CommandText)

            dtGestionCobro = cache.DameTablaEnIdioma(m_dSetTipos, TIPOS_GESTION_COBRO, CAMPO_GESTIO_COBRO, _
                                                     ResourcesPool.ActualLanguage)

            ' The leave and payment status lookups pass their key column names as literals rather
            ' than through the shared constants.
            dtBajas = cache.DameTablaEnIdioma(m_dSetTipos, TIPOS_ARQ_BAJAS_ESTATUS_COLEGIAL, "ID_tipo_Cambio", _
                                             ResourcesPool.ActualLanguage)

            dtEstatusPagos = cache.DameTablaEnIdioma(m_dSetTipos, TIPOS_ARQ_ESTATUS_PAGOS, "ID_Estatus_Pagos", _
                                              ResourcesPool.ActualLanguage)

            stpWatch.Stop("FArquitecto: carga dataset tipos")

            stpWatch.Start()
            ' Each combo shows the CAMPO_NOMBRE column. Its ValueMember names the key column
            ' prefixed with the table name, which has to match the way the cache names the table
            ' in the DataSet.
            m_frmMeFormFichaArquitecto.WinComboBoxSituacion.DataSource = dtEstatusLaboral
            m_frmMeFormFichaArquitecto.WinComboBoxSituacion.DisplayMember = CAMPO_NOMBRE
            m_frmMeFormFichaArquitecto.WinComboBoxSituacion.ValueMember = "Tipos_Arq_Estatus_Laboral." & CAMPO_ID_ESTATUS_LABORAL
            stpWatch.Stop("FArquitecto: carga WinComboBoxSituacion")

            stpWatch.Start()
            m_frmMeFormFichaArquitecto.WinComboBoxEstado.DataSource = dtEstatusColegial
            m_frmMeFormFichaArquitecto.WinComboBoxEstado.DisplayMember = CAMPO_NOMBRE
            m_frmMeFormFichaArquitecto.WinComboBoxEstado.ValueMember = "Tipos_Arq_Estatus_Colegial." & CAMPO_ID_ESTATUS_COLEGIAL
            stpWatch.Stop("FArquitecto: carga WinComboBoxEstado")

            stpWatch.Start()
            m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.DataSource = dtTipoColegiado
            m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.DisplayMember = CAMPO_NOMBRE
            m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.ValueMember = "Tipos_Arq_Colegiados.Id_Tipo_Colegiado"
            stpWatch.Stop("FArquitecto: carga WinComboBoxTipoColegiado")

            stpWatch.Start()
            ' The college and delegation combos use bare column names for display and value,
            ' because their tables come from plain selects rather than from the language lookup.
            m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.DataSource = dtColegio
            m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.DisplayMember = "nombre"
            m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.ValueMember = "Id_Entidad_Colegio"
            stpWatch.Stop("FArquitecto: carga WinComboBoxColOrigen")

            stpWatch.Start()
            m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.DataSource = dtDelegacion
            m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.DisplayMember = "nombre"
            m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.ValueMember = "Id_Entidad_Delegacion"
            stpWatch.Stop("FArquitecto: carga WinComboBoxDelegacion")

            stpWatch.Start()
            ' The organisation user control loads its own type combos inside this same timed
            ' block, so it is reloaded every time this method runs.
            m_frmMeFormFichaArquitecto.UcDatosOrganismo1.CargarComboTipos()
            stpWatch.Stop("FArquitecto: carga UcDatosOrganismo")

            stpWatch.Start()
            m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.DataSource = dtGestionCobro
            m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.DisplayMember = CAMPO_NOMBRE
            m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.ValueMember = "Tipos_Gestion_Cobro." & CAMPO_GESTIO_COBRO
            stpWatch.Stop("FArquitecto: carga WinComboBoxGesCobro")

            stpWatch.Start()
            m_frmMeFormFichaArquitecto.WinComboBoxBajas.DataSource = dtBajas
            m_frmMeFormFichaArquitecto.WinComboBoxBajas.DisplayMember = CAMPO_NOMBRE
            m_frmMeFormFichaArquitecto.WinComboBoxBajas.ValueMember = "TIPOS_ARQ_Bajas_Estatus_Colegial.Id_Tipo_Cambio"
            stpWatch.Stop("FArquitecto: carga WinComboBoxBajas")

            ' The payment status combo is bound last and, unlike the others, is not timed.
            m_frmMeFormFichaArquitecto.winComboBoxEstatusPagos.DataSource = dtEstatusPagos
            m_frmMeFormFichaArquitecto.winComboBoxEstatusPagos.DisplayMember = CAMPO_NOMBRE
            m_frmMeFormFichaArquitecto.winComboBoxEstatusPagos.ValueMember = "TIPOS_ARQ_Estatus_Pagos.Id_Estatus_Pagos"

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Asks an Arquitecto instance for the member-type identifiers and stores them in five fields
    ''' for later comparisons against a member's type.
    ''' </summary>
    Private Sub CalcularIdColegiadosSegunTipo()
        Dim arrayRequest(4) As Object
        Dim iStartedArq As Arquitecto

        Try

            ' The flag is set before the request, so it stays True even if the call or a
            ' conversion below throws.
            m_bTaCargadosIds = True
            iStartedArq = New Arquitecto()
            ' The five-slot array declared above is replaced by the returned array. The code
            ' expects at least five elements in a fixed order.
            arrayRequest = iStartedArq.GetIdColegiadosSegunTipo

            ' Slots 0 to 4 map in order to the plain, company, enabled, professional company and
            ' multidisciplinary company identifiers. A value that cannot convert to Integer throws
            ' and is logged by the handler below.
            m_iIdColegiado = CType(arrayRequest(0), Integer)
            m_iIdColegiadoSociedad = CType(arrayRequest(1), Integer)
            m_iIdColegiadoHabilitado = CType(arrayRequest(2), Integer)
            m_iIdColegiadoSociedadProfesional = CType(arrayRequest(3), Integer)
            m_iIdColegiadoSociedadMultidisciplinar = CType(arrayRequest(4), Integer)

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

End Class
