' These handlers serve the edit menu of the architect record form held in
' m_frmMeFormFichaArquitecto. Most follow one pattern: require a loaded entity, check the menu
' item while a ConfiguracionABMsColegiado editor runs for IdColegiado, then clear the check. The
' three status handlers then, unless TORNERA is set, read the current status back through
' Arquitecto, copy it into the form's combo and save with WinButtonAceptar_Click when it differs.
' If no status row is found, they reopen their own editor. Two handlers build read-only service
' lists in FormSeleccionElementos, and every handler shares the same logging and rethrow policy.
Option Explicit On

Imports Generic
Imports Generic.Log.Client
Imports Gui.Forms
Imports Generic.ServiceComponents.Utilities
Imports Generic.Resources
Imports System.Exception
Imports System.Data
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex.GestionEconomica
Imports System.Text

Partial Public Class FormFichaArquitectoCode
#Region " Seccion de Métodos "
#Region " Menu Editar "
    ''' <summary>
    ''' Opens the titles editor for the current colegiado. It is the plain form of the pattern: no
    ''' read-back or save follows the editor.
    ''' </summary>
    Friend Sub MenuEditarTitulos()
        Try
            ' IdEntidad must differ from Nothing, which is the default of its type. Otherwise only
            ' the TextCondicionEditar error appears, and no menu state changes.
            If m_frmMeFormFichaArquitecto.IdEntidad <> Nothing Then
                ' Checkable must be on before Checked can show. The item stays checked while
                ' ABMTitulos runs and is cleared once it returns normally.
                m_frmMeFormFichaArquitecto.WinMenuEditarTitulos.Checkable = True
                m_frmMeFormFichaArquitecto.WinMenuEditarTitulos.Checked = True
                Dim titulos As New ConfiguracionABMsColegiado(m_frmMeFormFichaArquitecto.TablesManager1)
                titulos.ABMTitulos(m_frmMeFormFichaArquitecto.IdColegiado)
                titulos = Nothing
                m_frmMeFormFichaArquitecto.WinMenuEditarTitulos.Checked = False
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as MenuEditarTitulos, with the editor limited to ABMObrasHabilitados for
    ''' IdColegiado.
    ''' </summary>
    Friend Sub MenuEditarObrasHabilitados()
        Try
            If m_frmMeFormFichaArquitecto.IdEntidad <> Nothing Then
                m_frmMeFormFichaArquitecto.WinMenuEditarObrasHabilitados.Checkable = True
                m_frmMeFormFichaArquitecto.WinMenuEditarObrasHabilitados.Checked = True
                Dim obrasHabilitados As New ConfiguracionABMsColegiado(m_frmMeFormFichaArquitecto.TablesManager1)
                obrasHabilitados.ABMObrasHabilitados(m_frmMeFormFichaArquitecto.IdColegiado)
                obrasHabilitados = Nothing
                m_frmMeFormFichaArquitecto.WinMenuEditarObrasHabilitados.Checked = False
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' After the employment status editor closes, the current status is read back and pushed
    ''' into WinComboBoxSituacion. This happens only when TORNERA is off.
    ''' </summary>
    Friend Sub MenuEditarEstatusLaboral()
        Try
            If m_frmMeFormFichaArquitecto.IdEntidad <> Nothing Then
                m_frmMeFormFichaArquitecto.WinMenuEditarEstatusLaboral.Checkable = True
                m_frmMeFormFichaArquitecto.WinMenuEditarEstatusLaboral.Checked = True
                Dim estatusLaboral As New ConfiguracionABMsColegiado(m_frmMeFormFichaArquitecto.TablesManager1)
                estatusLaboral.ABMEstatusLaboral(m_frmMeFormFichaArquitecto.IdColegiado)
                estatusLaboral = Nothing
                m_frmMeFormFichaArquitecto.WinMenuEditarEstatusLaboral.Checked = False
                ' The form is refreshed right after the editor closes and before the status is
                ' read back.
                m_frmMeFormFichaArquitecto.Refresh()
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                Dim objArquitecto As New Arquitecto
                Dim data As DataSet
                ' A new Arquitecto object reads the status. Only row 0 of table 0 is used, and
                ' CInt on a DBNull id_Estatus_laboral raises, which ends in the generic catch.
                data = objArquitecto.DameEstatusLaboral(m_frmMeFormFichaArquitecto.IdColegiado)
                If data.Tables(0).Rows.Count > 0 Then
                    Dim estLaboral As Integer = CInt(data.Tables(0).Rows(0)("id_Estatus_laboral"))
                    ' SelectedValue is an Object, so this comparison is late-bound. For example, a
                    ' read-back of 3 against a combo holding 1 sets the combo to 3 and calls
                    ' WinButtonAceptar_Click to save the record. Equal values cause no save.
                    If estLaboral <> m_frmMeFormFichaArquitecto.WinComboBoxSituacion.SelectedValue Then
                        m_frmMeFormFichaArquitecto.WinComboBoxSituacion.SelectedValue = estLaboral
                        WinButtonAceptar_Click()
                    End If
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageDebeHaberUnEstatusVigente"))
                    ' With no status row, the same handler runs again and reopens the editor. This
                    ' repeats until the editor leaves at least one row, and each round adds a
                    ' level to the call stack.
                    MenuEditarEstatusLaboral()
                End If
            End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Works like MenuEditarEstatusLaboral, but the read-back syncs two combos,
    ''' WinComboBoxDelegacion and WinComboBoxEstado. It then adds a check on the colegiado's
    ''' societies.
    ''' </summary>
    Friend Sub MenuEditarEstatusColegial()
        Try
            If m_frmMeFormFichaArquitecto.IdEntidad <> Nothing Then
                m_frmMeFormFichaArquitecto.WinMenuEditarEstatusColegial.Checkable = True
                m_frmMeFormFichaArquitecto.WinMenuEditarEstatusColegial.Checked = True
                Dim estatusColegial As New ConfiguracionABMsColegiado(m_frmMeFormFichaArquitecto.TablesManager1)
                estatusColegial.ABMEstatusColegial(m_frmMeFormFichaArquitecto.IdColegiado)
                estatusColegial = Nothing
                m_frmMeFormFichaArquitecto.WinMenuEditarEstatusColegial.Checked = False
                m_frmMeFormFichaArquitecto.Refresh()
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                Dim objArquitecto As New Arquitecto
                Dim data As DataSet
                data = objArquitecto.DameEstatusColegial(m_frmMeFormFichaArquitecto.IdColegiado)
                If data.Tables(0).Rows.Count > 0 Then
                    Dim estColegial As Integer = CInt(data.Tables(0).Rows(0)("id_Estatus_colegial"))
                    ' id_residencia comes from the same row as the colegial status and is
                    ' converted the same way. A DBNull in either column raises before any combo
                    ' changes.
                    Dim idres As Integer = CInt(data.Tables(0).Rows(0)("id_residencia"))
                    ' Or evaluates both comparisons. If either value differs, both combos are
                    ' overwritten from the row, and one WinButtonAceptar_Click saves them
                    ' together.
                    If idres <> m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue Or estColegial <> m_frmMeFormFichaArquitecto.WinComboBoxEstado.SelectedValue Then
                        m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue = idres
                        m_frmMeFormFichaArquitecto.WinComboBoxEstado.SelectedValue = estColegial
                        WinButtonAceptar_Click()
                    End If
                    ' This check runs whether or not the combos changed above. A colegial status
                    ' of 2 on a type equal to TiposColegiados.Arquitectos looks up the colegiado's
                    ' societies.
                    If estColegial = 2 And (m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos) Then
                        Dim est As New ComponentesDeServidor.Arquitectos.Arquitecto
                        Dim t As DataTable
                        t = est.GetSociedadesDeColegiado(m_frmMeFormFichaArquitecto.IdColegiado)
                        ' Any society row at all triggers the TextMessageColegiadoEnSociedad
                        ' notice and another refresh. No society change is made here.
                        If t.Rows.Count > 0 Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageColegiadoEnSociedad"))
                            m_frmMeFormFichaArquitecto.Refresh()
                        End If
                    End If
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageDebeHaberUnEstatusVigente"))
                    ' An empty read-back reopens this same editor, as in MenuEditarEstatusLaboral.
                    MenuEditarEstatusColegial()
                End If
            End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same read-back flow for the payment status, compared against winComboBoxEstatusPagos. Unlike
    ''' the other two status handlers, it does not refresh the form before reading back.
    ''' </summary>
    Friend Sub MenuEditarEstatusPagos()
        Try
            If m_frmMeFormFichaArquitecto.IdEntidad <> Nothing Then
                m_frmMeFormFichaArquitecto.WinMenuEditarEstatusPagos.Checkable = True
                m_frmMeFormFichaArquitecto.WinMenuEditarEstatusPagos.Checked = True
                Dim estatusPagos As New ConfiguracionABMsColegiado(m_frmMeFormFichaArquitecto.TablesManager1)
                estatusPagos.ABMEstatusPagos(m_frmMeFormFichaArquitecto.IdColegiado)
                estatusPagos = Nothing
                m_frmMeFormFichaArquitecto.WinMenuEditarEstatusPagos.Checked = False
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                Dim objArquitecto As New Arquitecto
                Dim data As DataSet
                data = objArquitecto.DameEstatusPagos(m_frmMeFormFichaArquitecto.IdColegiado)
                If data.Tables(0).Rows.Count > 0 Then
                    Dim estadoPagos As Integer = CInt(data.Tables(0).Rows(0)("id_Estatus_pagos"))
                    If estadoPagos <> m_frmMeFormFichaArquitecto.winComboBoxEstatusPagos.SelectedValue Then
                        m_frmMeFormFichaArquitecto.winComboBoxEstatusPagos.SelectedValue = estadoPagos
                        WinButtonAceptar_Click()
                    End If
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageDebeHaberUnEstatusVigente"))
                    ' No payment status row means the error is shown and this handler runs again,
                    ' reopening the payments editor.
                    MenuEditarEstatusPagos()
                End If
            End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Needs a loaded entity, then hands FormConceptosResumenes for IdColegiado to FormShow
    ''' subscribers. No menu item is checked or cleared around it.
    ''' </summary>
    Friend Sub MenuNuevaliquidacion()
        'Gestion Económica
        Try
            If m_frmMeFormFichaArquitecto.IdEntidad <> Nothing Then
                Dim formNouAdmin As New FormConceptosResumenes(m_frmMeFormFichaArquitecto.IdColegiado)
                ' The form is not shown here. Whichever subscriber handles FormShow receives it
                ' together with the True flag.
                RaiseEvent FormShow(formNouAdmin, True)
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' ABMEstatusHabilitado takes the id as a string and returns a Boolean.
    ''' ComprobarCambiosEstatusHabilitado runs only when that result is True, and the item is
    ''' cleared in either case.
    ''' </summary>
    Friend Sub MenuEditarEstatusHabilitado()
        Try
            If m_frmMeFormFichaArquitecto.IdEntidad <> Nothing Then
                m_frmMeFormFichaArquitecto.WinMenuEditarEstatusHabilitado.Checkable = True
                m_frmMeFormFichaArquitecto.WinMenuEditarEstatusHabilitado.Checked = True
                Dim estHab As New ConfiguracionABMsColegiado(m_frmMeFormFichaArquitecto.TablesManager1)
                If estHab.ABMEstatusHabilitado(m_frmMeFormFichaArquitecto.IdColegiado.ToString) Then
                    ComprobarCambiosEstatusHabilitado()
                End If
                estHab = Nothing
                m_frmMeFormFichaArquitecto.WinMenuEditarEstatusHabilitado.Checked = False
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as MenuEditarTitulos, with the ABMOtrosDatos editor. Nothing is read back
    ''' afterwards.
    ''' </summary>
    Friend Sub MenuEditarOtrosDatos()
        Try
            If m_frmMeFormFichaArquitecto.IdEntidad <> Nothing Then
                m_frmMeFormFichaArquitecto.WinMenuEditarOtrosDatos.Checkable = True
                m_frmMeFormFichaArquitecto.WinMenuEditarOtrosDatos.Checked = True
                Dim otrosDatos As New ConfiguracionABMsColegiado(m_frmMeFormFichaArquitecto.TablesManager1)
                otrosDatos.ABMOtrosDatos(m_frmMeFormFichaArquitecto.IdColegiado)
                otrosDatos = Nothing
                m_frmMeFormFichaArquitecto.WinMenuEditarOtrosDatos.Checked = False
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Lists contracted and complementary services together in one read-only grid. It makes no
    ''' IdEntidad check before querying by IdColegiado.
    ''' </summary>
    Friend Sub MenuServiciosContratados()
        Dim obrasCol As Navision = New Navision
        Try

            ' IdColegiado goes through ToString and CInt. A value that does not parse as an
            ' integer raises and is logged by the generic catch.
            Dim objData As DataSet = obrasCol.ConsultaInfoColegiacion(CInt(m_frmMeFormFichaArquitecto.IdColegiado.ToString))
            ' Copy keeps the column changes below away from objData's own table. The same applies
            ' to the servizo copy.
            Dim tablaCol As DataTable = objData.Tables("servizocol").Copy
            tablaCol.Columns.Add("Complementario")
            ' Renaming Estado to Contratado gives both tables the same column name before they are
            ' merged.
            tablaCol.Columns("Estado").ColumnName = "Contratado"
            Dim drow As DataRow
            For Each drow In tablaCol.Rows
                ' Every row from servizocol counts as a contracted, non-complementary service,
                ' whatever Estado held.
                drow("Complementario") = "No"
                drow("Contratado") = "Si"
            Next
            Dim tablaComplementarios As DataTable = objData.Tables("servizo").Copy
            tablaComplementarios.Columns.Add("Complementario")
            tablaComplementarios.Columns("Estado").ColumnName = "Contratado"
            For Each drow In tablaComplementarios.Rows
                drow("Complementario") = "Si"
                ' In servizo, a Contratado value equal to 1 becomes "Si" and any other value
                ' becomes "No". All of these rows are marked complementary.
                If drow("Contratado") = 1 Then drow("Contratado") = "Si" Else drow("Contratado") = "No"
            Next
            ' Both tables get the same DeleteColumnsFromTable call with the same four names.
            ' Complementario is then moved to ordinal 2, the third column, in each, so both share
            ' one layout before the append.
            DeleteColumnsFromTable(tablaCol, "Codigo", "Descripcion", "Complementario", "Contratado")
            DeleteColumnsFromTable(tablaComplementarios, "Codigo", "Descripcion", "Complementario", "Contratado")
            tablaCol.Columns("Complementario").SetOrdinal(2)
            tablaComplementarios.Columns("Complementario").SetOrdinal(2)
            ' The rows of tablaComplementarios are appended to tablaCol, so the grid lists
            ' contracted services first and then the complementary ones.
            AppendRowsToDataTable(tablaCol, tablaComplementarios)
            ' The viewer gets the merged table, the flag False and an empty string array. The
            ' accept button is disabled below, so the dialog only displays.
            Dim frm As FormSeleccionElementos = New FormSeleccionElementos(tablaCol, False, ResourcesPool.GetString("TextServiciosContratados"), New String() {})
            frm.Width = 650
            frm.ChangeLanguage(ResourcesPool.Manager)
            frm.ChangeColor()
            frm.DisabledButtonAceptar = True
            frm.Text = "Servicios"
            ' ShowDialog blocks until the user closes the dialog, and the form is disposed right
            ' after.
            frm.ShowDialog()
            frm.Dispose()
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Shows the services returned by dSetDameServiciosSubscritos, from their "servicios" table, in
    ''' the same read-only viewer. It makes no IdEntidad check either.
    ''' </summary>
    Friend Sub MenuServiciosSuscritos()
        Dim objArquitecto As ComponentesDeServidor.Arquitectos.Arquitecto = New ComponentesDeServidor.Arquitectos.Arquitecto()
        Try
            Dim ds As DataSet = objArquitecto.dSetDameServiciosSubscritos(CInt(m_frmMeFormFichaArquitecto.IdColegiado.ToString))
            Dim tablaServicios As DataTable = ds.Tables("servicios").Copy
            ' DeleteColumnsFromTable is given grupo and servicio for this table before it is
            ' shown.
            DeleteColumnsFromTable(tablaServicios, "grupo", "servicio")
            Dim frm As FormSeleccionElementos = New FormSeleccionElementos(tablaServicios, False, ResourcesPool.GetString("TextServiciosContratados"), New String() {})
            frm.Width = 650
            frm.ChangeLanguage(ResourcesPool.Manager)
            frm.ChangeColor()
            frm.DisabledButtonAceptar = True
            frm.Text = "Servicios"
            frm.ShowDialog()
            frm.Dispose()
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as MenuEditarTitulos, with the ABMDatosPublicos editor for IdColegiado.
    ''' </summary>
    Friend Sub MenuEditarDatosPublicos()
        Try
            If m_frmMeFormFichaArquitecto.IdEntidad <> Nothing Then
                m_frmMeFormFichaArquitecto.WinMenuEditarDatosPublicos.Checkable = True
                m_frmMeFormFichaArquitecto.WinMenuEditarDatosPublicos.Checked = True
                Dim datosPublicos As New ConfiguracionABMsColegiado(m_frmMeFormFichaArquitecto.TablesManager1)
                datosPublicos.ABMDatosPublicos(m_frmMeFormFichaArquitecto.IdColegiado)
                datosPublicos = Nothing
                m_frmMeFormFichaArquitecto.WinMenuEditarDatosPublicos.Checked = False
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as MenuEditarTitulos, with the ABMProtecciondeDatos editor for IdColegiado.
    ''' </summary>
    Friend Sub MenuEditarProtecciondeDatos()
        Try
            If m_frmMeFormFichaArquitecto.IdEntidad <> Nothing Then
                m_frmMeFormFichaArquitecto.WinMenuEditarProtecciondeDatos.Checkable = True
                m_frmMeFormFichaArquitecto.WinMenuEditarProtecciondeDatos.Checked = True
                Dim protecciondeDatos As New ConfiguracionABMsColegiado(m_frmMeFormFichaArquitecto.TablesManager1)
                protecciondeDatos.ABMProtecciondeDatos(m_frmMeFormFichaArquitecto.IdColegiado)
                protecciondeDatos = Nothing
                m_frmMeFormFichaArquitecto.WinMenuEditarProtecciondeDatos.Checked = False
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as MenuEditarTitulos, except that both catch blocks also clear the check.
    ''' </summary>
    Friend Sub MenuEditarDescuentosPersonales()
        Try
            If m_frmMeFormFichaArquitecto.IdEntidad <> Nothing Then
                m_frmMeFormFichaArquitecto.WinMenuEditarDescuentosPersonales.Checkable = True
                m_frmMeFormFichaArquitecto.WinMenuEditarDescuentosPersonales.Checked = True
                Dim descuentosPersonales As New ConfiguracionABMsColegiado(m_frmMeFormFichaArquitecto.TablesManager1)
                descuentosPersonales.ABMDescuentosPersonales(m_frmMeFormFichaArquitecto.IdColegiado)
                descuentosPersonales = Nothing
                m_frmMeFormFichaArquitecto.WinMenuEditarDescuentosPersonales.Checked = False
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If
        Catch ex As Log.LogSavedException
            ' Clearing Checked on failure too keeps this item from staying checked when the editor
            ' raises. The other editors clear it only on the normal path.
            m_frmMeFormFichaArquitecto.WinMenuEditarDescuentosPersonales.Checked = False
            Throw ex
        Catch ex As Exception
            m_frmMeFormFichaArquitecto.WinMenuEditarDescuentosPersonales.Checked = False
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Types 1 and 2, or any type when TORNERA is on, open FormSociedades with the
    ''' person's name and NIF. Types 3 and 4 open FormSociedadesProfesionales with the
    ''' organism's name and NIF. Any other type opens nothing, but the item is still unchecked.
    ''' </summary>
    Friend Sub MenuEditarSociedades()
        Dim idTipoColegiado As Integer
        Try
            ' Read before the IdEntidad check. CInt(Nothing) is 0, which matches no branch
            ' below unless TORNERA is on.
            idTipoColegiado = CInt(m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue)
            ' The type was already read into idTipoColegiado, but the form constructors below
            ' convert SelectedValue again.
            If m_frmMeFormFichaArquitecto.IdEntidad <> Nothing Then
                m_frmMeFormFichaArquitecto.WinMenuEditarSociedades.Checkable = True
                m_frmMeFormFichaArquitecto.WinMenuEditarSociedades.Checked = True
                'Arquitecto y Aparejador 
                If idTipoColegiado = 1 Or idTipoColegiado = 2 Or ComponentesDeServidor.Constantes.TORNERA Then
                    Dim ambit As String
                    Dim nombreCompleto As StringBuilder = New StringBuilder(30)
                    ' First surname, second surname and name are joined with a space between
                    ' them, so "AB", "CD" and "EF" give "AB CD EF".
                    nombreCompleto.Append(m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxPApellido.Text).Append(" ")
                    nombreCompleto.Append(m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxSApellido.Text).Append(" ")
                    nombreCompleto.Append(m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNombre.Text)
                    ambit = nombreCompleto.ToString()
                    Dim frm As New FormSociedades(m_frmMeFormFichaArquitecto.IdColegiado, CInt(m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue), ambit, m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNIF.Text)
                    ' This goes through the form's OnFormShow with True, rather than raising
                    ' FormShow from here as MenuNuevaliquidacion does.
                    m_frmMeFormFichaArquitecto.OnFormShow(frm, True)

                Else
                    'Sociedad Profesional y Multidiciplinar
                    If idTipoColegiado = 4 Or idTipoColegiado = 3 Then
                        ' The organism control's name and NIF are used here, not the person fields
                        ' used for types 1 and 2.
                        Dim frmSociedades As New FormSociedadesProfesionales(m_frmMeFormFichaArquitecto.IdColegiado, CInt(m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue), m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNombre.Text, m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNIF.Text)
                        m_frmMeFormFichaArquitecto.OnFormShow(frmSociedades, True)
                    End If
                End If
                ' Runs after either branch, and also when no form was opened, so the item never
                ' stays checked on the normal path.
                m_frmMeFormFichaArquitecto.WinMenuEditarSociedades.Checked = False
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub


#End Region

#End Region

End Class
