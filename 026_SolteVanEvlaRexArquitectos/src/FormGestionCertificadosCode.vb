' Loads the certificates of one member, or of all members when no member number is given, into two
' grids, and lets the user edit, save and renew them and check dates and files on disk. Refrescar
' is the hub: it turns the member text box into a lookup key, CargaDatos replaces m_dset through
' FirmaDigital, and the two Configura_Columnas methods rebind the grids to its tables and lay out
' their columns. Menu items, buttons and the load handler all end in Refrescar, and the save
' buttons first validate dates with the Comprobadores before sending the bound tables back. State
' shared across calls lives in the fields at the end: the DataSet, the resolved entity id, the
' next certificate id, the certificate folder and the renewal menu item. Every method wraps its
' work the same way: a LogSavedException passes through, and any other exception is logged
' remotely once and replaced by a LogSavedException.
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports Generic.Resources
Imports Gui.Controls
Imports Generic.ServiceComponents
Imports SolteVan.EvlaRex.ReaderTablas.EvlaRexReaderTablas
Imports SolteVan.EvlaRex.Entidades.Componentes
Imports SolteVan.EvlaRex.Componentes
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Configuration
Imports System.Data
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.EvlaRex.Seguridad

Public Class FormGestionCertificadosCode

    ''' <summary>
    ''' Only stores the form reference; most members read and write the form's controls through it,
    ''' so nothing here works until this has run.
    ''' </summary>
    Friend Sub New(ByVal frmGestionCertificados As FormGestionCertificados)

        Try

            m_frmGestionCertificados = frmGestionCertificados

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub


#Region " InitWXPContextMenu "

    ''' <summary>
    ''' Builds the form's context menus. The handlers read the member box when clicked, so the menus
    ''' need no rebuilding when the box changes.
    ''' </summary>
    Friend Sub InitWXPContextMenu()

        Try
            ' A new group is assigned on each call, so the form's group property then holds only
            ' the menus added by the latest call.
            m_frmGestionCertificados.WXPcontextMenuGroup = New Gui.Forms.WinXPContextMenuGroup

            Dim WXPcontextMenu As WinXPContextMenu

            WXPcontextMenu = New Gui.Forms.WinXPContextMenu
            WXPcontextMenu.ResourceKeyForText = "TextGeneral"
            ' In TORNERA there is only the plain view entry. Otherwise there are refresh
            ' and date-check entries and a renewal group.
            If TORNERA Then
                ' Only this branch wires MenuVerCertificados, so that handler runs only under
                ' TORNERA, where Refrescar always loads with bVigentes False.
                WXPcontextMenu.AddMenuItem("TextVerCertificados", New EventHandler(AddressOf MenuVerCertificados))
            Else
                WXPcontextMenu.AddMenuItem("TextRefrescar", New EventHandler(AddressOf MenuVerCertificadosVigentes))
                WXPcontextMenu.AddMenuItem("TextComprobarFechas", New EventHandler(AddressOf MenuComprobarFechas))
            End If
            m_frmGestionCertificados.WXPcontextMenuGroup.AddContextMenu(WXPcontextMenu)
            If Not TORNERA Then
                WXPcontextMenu = New Gui.Forms.WinXPContextMenu
                WXPcontextMenu.ResourceKeyForText = "TextRenovacion"
                ' m_MenuRenovar is assigned only here, and Refrescar enables or disables it
                ' outside TORNERA, so this must run before the first refresh.
                m_MenuRenovar = WXPcontextMenu.AddMenuItem("TextRenovar", New EventHandler(AddressOf MenuRenovar))
                m_frmGestionCertificados.WXPcontextMenuGroup.AddContextMenu(WXPcontextMenu)
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Blanking non-numeric text keeps the box in line with what Refrescar loads, since any
    ''' non-numeric value, empty included, becomes the all-members key "-1".
    ''' </summary>
    Private Sub MenuVerCertificados(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If Not IsNumeric(m_frmGestionCertificados.textboxColegiado.Text) Then m_frmGestionCertificados.textboxColegiado.Text = ""
            Refrescar(m_frmGestionCertificados.textboxColegiado.Text)
        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' The True passed here has no effect, because Refrescar always replaces bVigentes based on the
    ''' text.
    ''' </summary>
    Friend Sub MenuVerCertificadosVigentes(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If Not IsNumeric(m_frmGestionCertificados.textboxColegiado.Text) Then m_frmGestionCertificados.textboxColegiado.Text = ""
            Refrescar(m_frmGestionCertificados.textboxColegiado.Text, True)
        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Reloading first discards unsaved grid edits, so the three checks run on the data as returned
    ''' by FirmaDigital. Their return values are ignored here; only their messages reach the user,
    ''' and the date check can show one message per member.
    ''' </summary>
    Private Sub MenuComprobarFechas(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Refrescar(m_frmGestionCertificados.textboxColegiado.Text, True)
            CompruebaFechasCertificadosCol()
            CompruebaCer()
            CompruebaPfx()

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Private Sub MenuRenovar(ByVal sender As Object, ByVal e As EventArgs)

        Dim firmaDigital As FirmaDigital
        Try

            ' Renewal needs at least one certificate row and exactly one renewal row; with any
            ' other counts the requisites message is shown and Renovar is not called.
            If m_frmGestionCertificados.WinDataGridCertificados.Binder.RecordCount > 0 And m_frmGestionCertificados.WinDataGridCertificadosRenovacion.Binder.RecordCount = 1 Then
                firmaDigital = New FirmaDigital
                Dim idcertificado As Integer
                Dim iExisteRenovante As Integer
                ' The value sent to Renovar is grid column 2 of the first data row, the column
                ' RowInserting fills with m_iIdentidad.
                idcertificado = m_frmGestionCertificados.WinDataGridCertificados.Item(1, 2).Text
                iExisteRenovante = firmaDigital.Renovar(idcertificado, EstadoDeUsuario.UsuarioConectado)
                ' Only -1 and 1 are handled; for any other result no message is shown and the
                ' grids are not reloaded.
                If iExisteRenovante = -1 Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageFaltaRequisitosSolicitarNuevoCertificado"))
                ElseIf iExisteRenovante = 1 Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCertificadoRenovado"))
                    Refrescar(m_frmGestionCertificados.textboxColegiado.Text)
                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageFaltaRequisitosSolicitarNuevoCertificado"))
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            firmaDigital = New FirmaDigital

        End Try

    End Sub

#End Region


    ''' <summary>
    ''' Runs once when the form loads: hides the renewal controls or reads the folder, loads the
    ''' first data, sets m_bFormLoad, then applies the permission lock.
    ''' </summary>
    Friend Sub FormGestionCertificados_Load()
        Dim firmaDigital As FirmaDigital

        Try

            'ocultamos capas renovacion
            If TORNERA Then
                m_frmGestionCertificados.WinDataGridCertificadosRenovacion.Visible = False
                m_frmGestionCertificados.PanelRedondo2.Visible = False
                m_frmGestionCertificados.Labelregistrosrrev.Visible = False
                m_frmGestionCertificados.textboxregistrosrev.Visible = False
            Else
                firmaDigital = New FirmaDigital
                ' The certificate root folder is read from config only outside TORNERA,
                ' so m_sRutacer stays empty there.
                m_sRutacer = ConfigurationSettings.AppSettings.Get(KEY_RUTA_CERTIFICADOS_SERVIDOR)
            End If
            ' With an empty box the first load lists all members with both grids read-only, as
            ' Refrescar decides.
            Refrescar(m_frmGestionCertificados.textboxColegiado.Text)
            ' The style handlers draw no icons until this flag is set, so painting during the
            ' first bind keeps plain cells; the form Refresh below repaints with icons.
            m_bFormLoad = True

            ' Without write permission on members (outside TORNERA), both panels and the
            ' member filter are locked.
            If TORNERA OrElse PermisosUsuario.TienePermisosPara(Funcionalidades.GestionDeArquitectos) Then
            Else
                ' The lock is applied to the panels because later Refrescar calls set the save
                ' buttons and grid modes again but never change the panels' Enabled state.
                m_frmGestionCertificados.PanelRedondo1.Enabled = False
                m_frmGestionCertificados.PanelRedondo2.Enabled = False
                m_frmGestionCertificados.textboxColegiado.ChangeDisplayMode(Gui.DisplayModes.View)
            End If
            m_frmGestionCertificados.Refresh()


        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            firmaDigital = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Cancelling reloads from FirmaDigital and rebinds both grids outside TORNERA, so unsaved
    ''' edits in either grid are lost, not only the renewal ones.
    ''' </summary>
    Friend Sub buttoncancelarRev_Click()


        Try


            Refrescar(m_frmGestionCertificados.textboxColegiado.Text)


        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Same reload as buttoncancelarRev_Click, discarding edits in both grids.
    ''' </summary>
    Friend Sub buttoncancelar_Click()


        Try


            Refrescar(m_frmGestionCertificados.textboxColegiado.Text)


        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try

    End Sub

    Friend Sub buttonAceptar_Click()
        Dim firmaDigital As FirmaDigital
        Try

            ' When the date check returns False it has already shown its messages; nothing is
            ' saved and the edits stay in the grid for correction.
            If CompruebaFechasCertificadosCol() Then
                firmaDigital = New FirmaDigital
                ' Outside TORNERA the table passed here also carries the blank-named column added
                ' by AñadirColumnaExisteCer.
                firmaDigital.ActualizaCertificados(m_dset.Tables("Certificados"), EstadoDeUsuario.UsuarioConectado)
                ' Reloading after the save also recomputes m_iIdNuevoCer from the new
                ' Id_Certificado table.
                Refrescar(m_frmGestionCertificados.textboxColegiado.Text)
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            firmaDigital = Nothing
        End Try
    End Sub

    Friend Sub buttonAceptarRev_Click()
        Dim firmaDigital As FirmaDigital

        Try

            ' Every renewal row's dates must be in range, and an empty renewal grid blocks the
            ' save.
            If CompruebaFechasCertificadosColrenovacion() Then
                firmaDigital = New FirmaDigital
                ' Outside TORNERA this table also carries the blank-named column added by
                ' AñadirColumnaExistePfx.
                firmaDigital.ActualizaCertificadosRenovacion(m_dset.Tables("CertificadosRenovacion"), EstadoDeUsuario.UsuarioConectado)
                Refrescar(m_frmGestionCertificados.textboxColegiado.Text)
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            firmaDigital = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Opens a row's certificate file on double-click, only for users with the document permission
    ''' and only on column Cer + 1 of a data row.
    ''' </summary>
    Friend Sub WinDataGridCertificados_CelldoubleClick(ByVal sender As Object, ByVal e As GridCellClickEventArgs)
        Dim winDataGrid As WinDataGrid
        Try
            winDataGrid = sender
            If PermisosUsuario.TienePermisosPara(Funcionalidades.GestionYRegistroDeDocumentos) Then
                If e.RowIndex > 0 And e.ColIndex = ColumnasCer.Cer + 1 Then
                    ' The path is m_sRutacer, a backslash and grid column 9; if the file is not
                    ' found nothing happens and no message is shown.
                    If IOUtils.GetFileExists(m_sRutacer & "\" & winDataGrid.Item(e.RowIndex, 9).Text) Then
                        IOUtils.StartFile(m_sRutacer & "\" & winDataGrid.Item(e.RowIndex, 9).Text)
                    End If

                End If
                ' The form is refreshed on any double-click by a permitted user, whichever cell
                ' was clicked.
                m_frmGestionCertificados.Refresh()
            End If
        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Draws the pfx icon in grid column pfx + 1 of each renewal data row whose hidden pfx column
    ''' reads "true", in any letter case. Outside TORNERA only, and only after m_bFormLoad is set.
    ''' </summary>
    Friend Sub WinDataGridCertificadosRev_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As GridPrepareViewStyleInfoEventArgs)
        Dim winDataGrid As WinDataGrid
        Dim sValor As String

        Try

            winDataGrid = sender
            If m_bFormLoad And Not TORNERA Then
                ' And binds tighter than AndAlso, so the Nothing test guards both the record count
                ' and the header-row test.
                If Not (winDataGrid Is Nothing) AndAlso (winDataGrid.Binder.RecordCount > 0) And e.RowIndex > winDataGrid.Model.Rows.HeaderCount Then
                    If e.ColIndex = ColumnasCerRev.pfx + 1 Then
                        ' Column pfx is hidden by Configura_Columnas_Grid_CerRenovacion, so the
                        ' flag itself stays out of sight and only the icon in the next column
                        ' shows.
                        sValor = winDataGrid.Item(e.RowIndex, ColumnasCerRev.pfx).Text.ToLower
                        If sValor = "true" Then
                            e.Style.BackColor = Color.FromArgb(244, 245, 240)
                            e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoCertificadoPfx")
                        End If
                    End If
                End If

            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Same icon drawing for the certificate grid, reading the hidden Cer column and drawing in
    ''' column Cer + 1.
    ''' </summary>
    Friend Sub WinDataGridCertificados_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As GridPrepareViewStyleInfoEventArgs)
        Dim winDataGrid As WinDataGrid
        Dim sValor As String

        Try

            winDataGrid = sender
            If m_bFormLoad And Not TORNERA Then
                If Not (winDataGrid Is Nothing) AndAlso (winDataGrid.Binder.RecordCount > 0) And e.RowIndex > winDataGrid.Model.Rows.HeaderCount Then
                    If e.ColIndex = ColumnasCer.Cer + 1 Then
                        sValor = winDataGrid.Item(e.RowIndex, ColumnasCer.Cer).Text.ToLower
                        If sValor = "true" Then
                            e.Style.BackColor = Color.FromArgb(244, 245, 240)
                            e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoCertificado")
                        End If
                    End If
                End If

            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Fills defaults in a new certificate row, outside TORNERA and only when a member was
    ''' resolved. The entity goes to grid column 2 so CompruebaFechasCertificadosCol groups the row
    ''' with the member's others, and the new id comes from m_iIdNuevoCer.
    ''' </summary>
    Friend Sub WinDataGridCertificados_RowInserting(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)

        Try
            If Not TORNERA Then
                ' m_iIdentidad is -1 for the all-members list and -100000 for an unknown member,
                ' so neither gets defaults.
                If m_iIdentidad > 0 Then
                    m_frmGestionCertificados.WinDataGridCertificados.Item(e.RowIndex, 2).Text = m_iIdentidad
                    m_frmGestionCertificados.WinDataGridCertificados.Item(e.RowIndex, 1).Text = m_iIdNuevoCer
                    m_frmGestionCertificados.WinDataGridCertificados.Item(e.RowIndex, 6).Text = Now
                    m_frmGestionCertificados.WinDataGridCertificados.Item(e.RowIndex, 8).Text = 7
                    m_frmGestionCertificados.WinDataGridCertificados.Item(e.RowIndex, 5).Text = 4
                    ' The end keeps only the date part, so it is midnight of the day two years
                    ' ahead, while the start keeps the current time.
                    m_frmGestionCertificados.WinDataGridCertificados.Item(e.RowIndex, 7).Text = Now.AddYears(2).ToShortDateString
                    m_frmGestionCertificados.WinDataGridCertificados.Item(e.RowIndex, 10).Text = Now
                    m_frmGestionCertificados.WinDataGridCertificados.Item(e.RowIndex, 11).Text = EstadoDeUsuario.UsuarioConectado
                End If

            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Same defaults for a new renewal row: entity in grid column 1, start in 5 and end in 6, the
    ''' columns CompruebaFechasCertificadosColrenovacion reads.
    ''' </summary>
    Friend Sub WinDataGridCertificadosRev_RowInserting(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)

        Try
            If Not TORNERA Then
                If m_iIdentidad > 0 Then
                    m_frmGestionCertificados.WinDataGridCertificadosRenovacion.Item(e.RowIndex, 1).Text = m_iIdentidad
                    m_frmGestionCertificados.WinDataGridCertificadosRenovacion.Item(e.RowIndex, 5).Text = Now
                    m_frmGestionCertificados.WinDataGridCertificadosRenovacion.Item(e.RowIndex, 6).Text = Now.AddYears(2).ToShortDateString
                    m_frmGestionCertificados.WinDataGridCertificadosRenovacion.Item(e.RowIndex, 10).Text = Now
                    m_frmGestionCertificados.WinDataGridCertificadosRenovacion.Item(e.RowIndex, 11).Text = EstadoDeUsuario.UsuarioConectado
                    m_frmGestionCertificados.WinDataGridCertificadosRenovacion.Item(e.RowIndex, 7).Text = 7
                    m_frmGestionCertificados.WinDataGridCertificadosRenovacion.Item(e.RowIndex, 4).Text = 4

                End If
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

#Region " CargaDatos "
    ''' <summary>
    ''' Replaces m_dset with what FirmaDigital returns for the resolved entity and, outside TORNERA,
    ''' sets the id for new certificate rows. Callers must rebind the grids afterwards.
    ''' </summary>
    Public Sub CargaDatos(ByVal sIdColegiado As String, Optional ByVal bVigentes As Boolean = False)
        Dim arquitecto As Arquitecto
        Dim firmaDigital As FirmaDigital
        Try

            m_dset = New DataSet

            firmaDigital = New FirmaDigital
            arquitecto = New Arquitecto

            ' "-1" is the all-members key Refrescar substitutes for non-numeric text; other text
            ' is looked up as a member number. Example: "-1" gives -1, while a number with no
            ' match returns 0 and becomes -100000, which is passed on as the entity.
            If sIdColegiado <> "-1" Then
                m_iIdentidad = arquitecto.GetIdEntidadFromIdColegiado(sIdColegiado)
                If m_iIdentidad = 0 Then m_iIdentidad = -100000
            Else
                m_iIdentidad = -1
            End If
            If Not bVigentes Then
                m_dset = firmaDigital.DameCertificados(m_iIdentidad, False)
            Else
                m_dset = firmaDigital.DameCertificados(m_iIdentidad, True)
            End If
            If Not TORNERA Then
                ' Outside TORNERA the result must include an Id_Certificado table with at least
                ' one row; its first cell plus one becomes the new-row id, for example 57 gives
                ' 58. An empty table makes Rows(0) throw, which is logged and aborts the load.
                m_iIdNuevoCer = m_dset.Tables("Id_Certificado").Rows(0)(0) + 1
            End If
        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try


    End Sub

    ''' <summary>
    ''' Reloads the data and resets the editing state for the given member text. The load, menus and
    ''' buttons all go through here, so grid setup and permission handling live here.
    ''' </summary>
    Public Sub Refrescar(ByVal sIdColegiado As String, Optional ByVal bVigentes As Boolean = False)

        Try
            ' Both branches overwrite bVigentes, so the caller's value is never used as given.
            ' Example: "" loads all members with True, "123" loads that member with False, and
            ' TORNERA then forces False either way.
            If Not (IsNumeric(sIdColegiado)) Then
                sIdColegiado = "-1"
                bVigentes = True
            Else
                bVigentes = False
            End If
            If TORNERA Then
                bVigentes = False
            End If

            CargaDatos(sIdColegiado, bVigentes)

            If Not TORNERA Then
                ' The string is converted for this comparison, so a typed "-1" also lands in the
                ' Else branch: IsNumeric accepts it, CargaDatos treats it as all members, and both
                ' grids open read-only with saving and renewal disabled.
                If sIdColegiado <> -1 Then


                    ' The grids become editable regardless of permission, but saving follows the
                    ' document permission, so without it edits can be made and not saved.
                    Me.m_frmGestionCertificados.buttonGuardar.Enabled = PermisosUsuario.TienePermisosPara(Funcionalidades.GestionYRegistroDeDocumentos)
                    Me.m_frmGestionCertificados.WinDataGridCertificados.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    Me.m_frmGestionCertificados.WinDataGridCertificadosRenovacion.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    Me.m_frmGestionCertificados.buttonGuardarRev.Enabled = PermisosUsuario.TienePermisosPara(Funcionalidades.GestionYRegistroDeDocumentos)
                    m_MenuRenovar.Enabled = True

                Else
                    m_MenuRenovar.Enabled = False
                    Me.m_frmGestionCertificados.buttonGuardar.Enabled = False
                    Me.m_frmGestionCertificados.buttonGuardarRev.Enabled = False
                    Me.m_frmGestionCertificados.WinDataGridCertificados.ChangeDisplayMode(Gui.DisplayModes.View)
                    Me.m_frmGestionCertificados.WinDataGridCertificadosRenovacion.ChangeDisplayMode(Gui.DisplayModes.View)
                End If
                Configura_Columnas_Grid_Cer()
                Configura_Columnas_Grid_CerRenovacion()
                ' The counts are read after both grids were rebound, so they show the reloaded row
                ' totals.
                m_frmGestionCertificados.textboxRegistros.Text = m_frmGestionCertificados.WinDataGridCertificados.Binder.RecordCount
                m_frmGestionCertificados.textboxRegistros.ChangeDisplayMode(Gui.DisplayModes.View)
                m_frmGestionCertificados.textboxregistrosrev.Text = m_frmGestionCertificados.WinDataGridCertificadosRenovacion.Binder.RecordCount
                m_frmGestionCertificados.textboxregistrosrev.ChangeDisplayMode(Gui.DisplayModes.View)
            Else
                Configura_Columnas_Grid_Cer()
                ' TORNERA allows editing existing rows but never adding new ones.
                Me.m_frmGestionCertificados.buttonGuardar.Enabled = True
                Me.m_frmGestionCertificados.WinDataGridCertificados.ChangeDisplayMode(Gui.DisplayModes.Edit)
                Me.m_frmGestionCertificados.WinDataGridCertificados.EnableAddNew = False
                m_frmGestionCertificados.textboxRegistros.Text = m_frmGestionCertificados.WinDataGridCertificados.Binder.RecordCount
                m_frmGestionCertificados.textboxRegistros.ChangeDisplayMode(Gui.DisplayModes.View)
            End If
        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try


    End Sub

    ''' <summary>
    ''' Rebinds the certificate grid to the current Certificados table and reapplies its layout; it
    ''' has to follow CargaDatos, since the previous table belonged to a replaced DataSet.
    ''' </summary>
    Private Sub Configura_Columnas_Grid_Cer()
        Dim iCol As Integer
        Dim winDataGrid As WinDataGrid
        Try
            winDataGrid = m_frmGestionCertificados.WinDataGridCertificados
            ' BeginUpdate here and EndUpdate(True) below hold painting while the grid is rebound
            ' and restyled, then repaint once.
            winDataGrid.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
            ' The blank-named column is added before Bind so the grid creates a column for it.
            If Not TORNERA Then AñadirColumnaExisteCer()
            ' Clearing DataSource first drops the binding to the old table before the new one is
            ' bound.
            m_frmGestionCertificados.WinDataGridCertificados.DataSource = Nothing
            m_frmGestionCertificados.WinDataGridCertificados.Bind(m_dset.Tables("Certificados"))

            ' Every column starts as a clickable text box; outside TORNERA the block below then
            ' changes the Cer columns.
            For iCol = 0 To m_dset.Tables("Certificados").Columns.Count - 1
                winDataGrid.SetColumnCellType(iCol, WinDataGrid.CellTypes.TextBox)
                winDataGrid.Binder.InternalColumns(iCol).StyleInfo.Clickable = True
            Next

            ' Widths are set by grid column index, which is one above the table position (see
            ' ColumnasCer).
            winDataGrid.Model.ColWidths(2) = 60
            winDataGrid.Model.ColWidths(1) = 50
            winDataGrid.Model.ColWidths(3) = 220
            winDataGrid.Model.ColWidths(4) = 140
            winDataGrid.Model.ColWidths(9) = 70
            winDataGrid.Model.ColWidths(8) = 30
            winDataGrid.Model.ColWidths(5) = 30
            winDataGrid.Model.ColWidths(6) = 110
            winDataGrid.Model.ColWidths(7) = 68
            winDataGrid.Model.ColWidths(10) = 110
            winDataGrid.Model.ColWidths(11) = 70
            If Not TORNERA Then
                ' Grid column Cer is hidden and only read by the style handler, which draws the
                ' icon in column Cer + 1, set to width 20 here.
                winDataGrid.SetColHidden(ColumnasCer.Cer, ColumnasCer.Cer, True)
                winDataGrid.SetColumnCellType(ColumnasCer.Cer, WinDataGrid.CellTypes.CheckBox)
                winDataGrid.Binder.InternalColumns(ColumnasCer.Cer).StyleInfo.ReadOnly = True
                winDataGrid.Model.ColWidths(ColumnasCer.Cer + 1) = 20
            End If
            ' InternalColumns takes table positions, so the enum values apply here without the +1
            ' that grid cell access needs.
            winDataGrid.Binder.InternalColumns(ColumnasCer.Fecha_Inicio_Validez).StyleInfo.Format = "dd-MM-yyyy HH:mm:ss"
            winDataGrid.Binder.InternalColumns(ColumnasCer.Fecha_Fin_Validez).StyleInfo.Format = "dd-MM-yyyy HH:mm:ss"
            winDataGrid.Binder.InternalColumns(ColumnasCer.Ultima_Modificacion_Fecha).StyleInfo.Format = "dd-MM-yyyy HH:mm:ss"
            winDataGrid.EndUpdate(True)

            ' Captions are translated after EndUpdate, on the rebound columns.
            winDataGrid.ChangeLanguage(ResourcesPool.Manager)
            winDataGrid.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            winDataGrid = Nothing

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Same rebind and layout for the renewal grid, bound to CertificadosRenovacion; Refrescar
    ''' calls it only outside TORNERA.
    ''' </summary>
    Private Sub Configura_Columnas_Grid_CerRenovacion()
        Dim iCol As Integer
        Dim winDataGrid As WinDataGrid
        Try
            winDataGrid = m_frmGestionCertificados.WinDataGridCertificadosRenovacion
            ' Here the blank-named column is added before BeginUpdate, still ahead of Bind so the
            ' grid picks it up.
            AñadirColumnaExistePfx()
            winDataGrid.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
            m_frmGestionCertificados.WinDataGridCertificadosRenovacion.DataSource = Nothing
            winDataGrid.Bind(m_dset.Tables("CertificadosRenovacion"))

            For iCol = 0 To m_dset.Tables("CertificadosRenovacion").Columns.Count - 1
                winDataGrid.SetColumnCellType(iCol, WinDataGrid.CellTypes.TextBox)
            Next

            winDataGrid.Model.ColWidths(1) = 52
            winDataGrid.Model.ColWidths(2) = 220
            winDataGrid.Model.ColWidths(3) = 140
            winDataGrid.Model.ColWidths(8) = 70
            winDataGrid.Model.ColWidths(7) = 30
            winDataGrid.Model.ColWidths(4) = 30
            winDataGrid.Model.ColWidths(5) = 110
            winDataGrid.Model.ColWidths(6) = 68
            winDataGrid.Model.ColWidths(9) = 60
            winDataGrid.Model.ColWidths(10) = 110
            winDataGrid.Model.ColWidths(11) = 70
            If Not TORNERA Then
                winDataGrid.SetColumnCellType(ColumnasCerRev.pfx, WinDataGrid.CellTypes.CheckBox)
                winDataGrid.Binder.InternalColumns(ColumnasCerRev.pfx).StyleInfo.ReadOnly = True 'ponemos esta columna como solo lectura ya que no se permite editar el acceso directo desde el programa, debe venir en pfx 
                winDataGrid.SetColHidden(ColumnasCerRev.pfx, ColumnasCerRev.pfx, True) 'Ocultamos la columna referente al archivo lógico
                winDataGrid.Model.ColWidths(ColumnasCerRev.pfx + 1) = 20
            End If
            winDataGrid.Binder.InternalColumns(ColumnasCerRev.Fecha_Inicio_Validez).StyleInfo.Format = "dd-MM-yyyy HH:mm:ss"
            winDataGrid.Binder.InternalColumns(ColumnasCerRev.Fecha_Fin_Validez).StyleInfo.Format = "dd-MM-yyyy HH:mm:ss"
            winDataGrid.Binder.InternalColumns(ColumnasCerRev.Ultima_Modificacion_Fecha).StyleInfo.Format = "dd-MM-yyyy HH:mm:ss"
            winDataGrid.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle

            winDataGrid.ChangeLanguage(ResourcesPool.Manager)
            winDataGrid.EndUpdate(True)
            winDataGrid = Nothing

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub
#End Region

#Region "Comprobadores"
    ''' <summary>
    ''' Table column positions of the Certificados table. Grid cell access adds one:
    ''' Fecha_Inicio_Validez is 5 and its grid column is 6, which RowInserting fills with Now and
    ''' CompruebaFechasCertificadosCol reads as the start.
    ''' </summary>
    Private Enum ColumnasCer
        Id_Certificado
        Id_Entidad
        NombreContenedor
        Numero_Serie
        Id_Autoridad_Certificacion
        Fecha_Inicio_Validez
        Fecha_Fin_Validez
        Id_Tipo_Uso_Certificado
        Ruta_Certificado
        Ultima_Modificacion_Fecha
        Ultima_Modificacion_Usuario
        ExisteCer
        Cer
    End Enum

    ''' <summary>
    ''' Positions for CertificadosRenovacion, which has no Id_Certificado and includes Password.
    ''' Id_Entidad 0 is grid column 1 and Ruta_Certificado 7 is grid column 8, the name CompruebaPfx
    ''' reads.
    ''' </summary>
    Private Enum ColumnasCerRev
        Id_Entidad
        NombreContenedor
        Numero_Serie
        Id_Autoridad_Certificacion
        Fecha_Inicio_Validez
        Fecha_Fin_Validez
        Id_Tipo_Uso_Certificado
        Ruta_Certificado
        Password
        Ultima_Modificacion_Fecha
        Ultima_Modificacion_Usuario
        Existepfx
        pfx
    End Enum

    ''' <summary>
    ''' Returns True only when every renewal row is in range at this moment; it guards
    ''' buttonAceptarRev_Click.
    ''' </summary>
    Private Function CompruebaFechasCertificadosColrenovacion() As Boolean
        Dim dFechaFin As Date
        Dim dFechaInicio As Date
        Dim dFechaActual As Date
        Dim iGrid As Integer
        Dim winDataGrid As WinDataGrid

        Try

            winDataGrid = m_frmGestionCertificados.WinDataGridCertificadosRenovacion
            For iGrid = 0 To winDataGrid.Binder.RecordCount - 1
                ' Each date is cut to its short date string and converted back, which drops the
                ' time of day; the bounds are midnight, so on the end day any time after midnight
                ' is already past dFechaFin. Text that CDate cannot parse throws, which is logged
                ' and stops the save.
                dFechaInicio = CDate(winDataGrid.Item(iGrid + 1, 5).Text).ToShortDateString
                dFechaFin = CDate(winDataGrid.Item(iGrid + 1, 6).Text).ToShortDateString
                dFechaActual = Now
                ' The first out-of-range row ends the check with False. With no rows the
                ' function returns False.
                If dFechaActual >= dFechaInicio And dFechaActual <= dFechaFin Then
                    CompruebaFechasCertificadosColrenovacion = True
                Else
                    CompruebaFechasCertificadosColrenovacion = False
                    Exit For
                End If
            Next
            winDataGrid = Nothing

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function
    ''' <summary>
    ''' Returns True unless a member has two or more rows current right now, or a row whose start or
    ''' end text is not a date. Rows are grouped by grid column 2, the entity; each failing group
    ''' gets its own message and the scan goes on. An empty grid returns True.
    ''' </summary>
    Private Function CompruebaFechasCertificadosCol() As Boolean
        Dim dFechaFin As Date
        Dim dFechaInicio As Date
        Dim dFechaActual As Date
        Dim iIdCer As Integer = -1
        Dim iCertificadosVigentes As Integer
        Dim sCertificadosVig As String

        Dim iGrid As Integer
        Dim winDataGrid As WinDataGrid
        Try
            'comprobamos si solo hay un certificado vigente por colegiado
            CompruebaFechasCertificadosCol = True
            winDataGrid = m_frmGestionCertificados.WinDataGridCertificados
            For iGrid = 0 To winDataGrid.Binder.RecordCount - 1
                ' An unparsable date sets the tally to -1, which fails the check; later current
                ' rows in the same tally leave it at -1.
                If Not IsDate(winDataGrid.Item(iGrid + 1, 6).Text) OrElse Not IsDate(winDataGrid.Item(iGrid + 1, 7).Text) Then
                    iCertificadosVigentes = -1
                Else
                    ' Here dates keep their time of day, and both bounds are strict, so a row
                    ' starting exactly now is not counted.
                    dFechaInicio = winDataGrid.Item(iGrid + 1, 6).Text
                    dFechaFin = winDataGrid.Item(iGrid + 1, 7).Text
                    dFechaActual = Now
                    If dFechaActual > dFechaInicio And dFechaActual < dFechaFin Then
                        If iCertificadosVigentes <> -1 Then iCertificadosVigentes = iCertificadosVigentes + 1
                        sCertificadosVig = sCertificadosVig & " " & winDataGrid.Item(iGrid + 1, 9).Text
                    End If
                End If
                ' Rows are read in grid order. The tally is evaluated and reset at the final row and
                ' whenever the next row's column 2 differs from this row's, so it relies on one
                ' member's rows being adjacent.
                If iGrid + 1 = winDataGrid.Binder.RecordCount OrElse winDataGrid.Item(iGrid + 2, 2).Text <> winDataGrid.Item(iGrid + 1, 2).Text Then
                    ' The number at the start of the message is the group's column 2 value.
                    iIdCer = winDataGrid.Item(iGrid + 1, 2).Text
                    ' A tally of 0 or 1 passes. Example: three rows for one member, two current,
                    ' end the group at 2, so the message lists those two rows' column 9 texts; a
                    ' tally of -1 fails the same way.
                    If iCertificadosVigentes <> 1 And iCertificadosVigentes <> 0 Then
                        CompruebaFechasCertificadosCol = False
                        WinMsgForm.ShowMsg(iIdCer.ToString & " " & ResourcesPool.GetString("TextMessageSoloUnCertificadoVigente") & " " & sCertificadosVig)
                        ' The cursor goes to grid column 7, the end date, of the group's last row.
                        winDataGrid.CurrentCell.MoveTo(iGrid + 1, 7)
                    End If
                    ' Nothing assigned to an Integer is 0, so each member's tally starts again
                    ' from zero.
                    iCertificadosVigentes = Nothing
                    sCertificadosVig = ""
                End If
            Next
            winDataGrid = Nothing



        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function
    ''' <summary>
    ''' Checks for a pfx file per renewal row in the pfx subfolder of m_sRutacer, named after grid
    ''' column 8 with ".cer" replaced by ".pfx". Example: " x.cer " is trimmed and checked as
    ''' m_sRutacer &amp; "/pfx/x.pfx". The replace is case-sensitive, so ".CER" stays as is. An
    ''' empty grid returns True without a message.
    ''' </summary>
    Private Function CompruebaPfx() As Boolean
        Dim sPfxNoexiste As String

        Dim iGrid As Integer
        Dim sCompletoPfx As String

        Dim winDataGrid As WinDataGrid
        Try

            'No se pide que requiera comprobacion si no existe Pfx ya que en muchos casos no se podrá guardar si no existe. 
            CompruebaPfx = True
            winDataGrid = m_frmGestionCertificados.WinDataGridCertificadosRenovacion
            For iGrid = 0 To winDataGrid.Binder.RecordCount - 1
                sCompletoPfx = m_sRutacer & "/pfx/" & winDataGrid.Item(iGrid + 1, 8).Text.Trim.Replace(".cer", ".pfx")
                If Not System.IO.File.Exists(sCompletoPfx) Then
                    sPfxNoexiste = sPfxNoexiste & winDataGrid.Item(iGrid + 1, 8).Text.Trim.Replace(".cer", ".pfx") & "," & vbCrLf
                End If
                If iGrid + 1 = winDataGrid.Binder.RecordCount Then
                    ' The message appears when any pfx file is missing and lists every missing
                    ' name.
                    If sPfxNoexiste <> "" Then
                        CompruebaPfx = False
                        WinMsgForm.ShowMsg("Pfx no disponibles " & sPfxNoexiste)
                        winDataGrid.CurrentCell.MoveTo(iGrid + 1, 7)
                    End If
                End If
            Next
            winDataGrid = Nothing
        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Checks that each certificate row's grid column 9 names a file directly under m_sRutacer;
    ''' unlike CompruebaPfx the name is not trimmed. An empty grid returns True without a message.
    ''' </summary>
    Private Function CompruebaCer() As Boolean
        Dim sCerNoexiste As String

        Dim iGrid As Integer
        Dim sCompleto As String

        Dim winDataGrid As WinDataGrid
        Try
            CompruebaCer = True
            winDataGrid = m_frmGestionCertificados.WinDataGridCertificados
            For iGrid = 0 To winDataGrid.Binder.RecordCount - 1
                sCompleto = m_sRutacer & "/" & winDataGrid.Item(iGrid + 1, 9).Text
                If Not System.IO.File.Exists(sCompleto) Then
                    sCerNoexiste = sCerNoexiste & winDataGrid.Item(iGrid + 1, 9).Text & "," & vbCrLf
                End If
                If iGrid + 1 = winDataGrid.Binder.RecordCount Then
                    ' As in CompruebaPfx, any missing file shows the message with every missing
                    ' name.
                    If sCerNoexiste <> "" Then
                        CompruebaCer = False
                        WinMsgForm.ShowMsg("Cer no disponibles  " & sCerNoexiste)
                        winDataGrid.CurrentCell.MoveTo(iGrid + 1, 7)
                    End If
                End If
            Next
            winDataGrid = Nothing

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

#End Region

#Region " AñadirColumnaExisteCer "
    ''' <summary>
    ''' Adds a string column named with one space, defaulting to "", to the renewal table; the
    ''' Contains test stops a second call on the same DataSet from adding a duplicate name, which
    ''' Columns.Add would reject.
    ''' </summary>
    Private Sub AñadirColumnaExistePfx()
        Try


            If Not m_dset.Tables("CertificadosRenovacion").Columns.Contains(" ") Then
                m_dset.Tables("CertificadosRenovacion").Columns.Add(" ", Type.GetType("System.String"))
                m_dset.Tables("CertificadosRenovacion").Columns(" ").DefaultValue = ""
            End If
        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Same blank-named column for the Certificados table, called only outside TORNERA.
    ''' </summary>
    Private Sub AñadirColumnaExisteCer()
        Try


            If Not m_dset.Tables("Certificados").Columns.Contains(" ") Then
                m_dset.Tables("Certificados").Columns.Add(" ", Type.GetType("System.String"))
                m_dset.Tables("Certificados").Columns(" ").DefaultValue = ""
            End If
        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

#End Region
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

    Private m_frmGestionCertificados As FormGestionCertificados
    ''' <summary>
    ''' Replaced on every CargaDatos; the grids are bound to its Certificados and
    ''' CertificadosRenovacion tables, so grid edits land there and the save buttons send them.
    ''' </summary>
    Private m_dset As DataSet
    ''' <summary>
    ''' Stays False until the first Refrescar in FormGestionCertificados_Load has finished.
    ''' </summary>
    Private m_bFormLoad As Boolean
    ''' <summary>
    ''' Kept so Refrescar can enable renewal only while one member is loaded; it stays Nothing under
    ''' TORNERA.
    ''' </summary>
    Private m_MenuRenovar As WinXPContextMenuItem
    ''' <summary>
    ''' Certificate root folder from appSettings, used by the double-click opener, CompruebaCer and
    ''' CompruebaPfx.
    ''' </summary>
    Private m_sRutacer As String
    Private m_bvigentes As Boolean
    ''' <summary>
    ''' Entity id set by CargaDatos: -1 for the all-members key, -100000 for an unknown member,
    ''' otherwise the resolved id.
    ''' </summary>
    Private m_iIdentidad As Integer
    ''' <summary>
    ''' First cell of the Id_Certificado table plus one, recomputed on each load outside TORNERA;
    ''' RowInserting writes it into grid column 1 of new certificate rows.
    ''' </summary>
    Private m_iIdNuevoCer As Integer
    ''' <summary>
    ''' This is the appSettings key for the certificate root folder, read only outside
    ''' TORNERA.
    ''' </summary>
    Private Const KEY_RUTA_CERTIFICADOS_SERVIDOR As String = "RutaCertificadosServidor"

End Class
