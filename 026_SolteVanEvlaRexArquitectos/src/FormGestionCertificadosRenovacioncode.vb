' Runs a certificate-renewal screen: it loads certificates due for renewal into one grid and
' renewal records into a second grid, and lets the user register a renewal from files in a chosen
' local folder. Refrescar is the central path: it turns the member box and the date picker into a
' query through CargaDatos, then rebinds both grids and updates the record counters.
' MenuHabilitarRenovacion copies the selected row's .cer and .pfx files to the server folder and
' records the renewal through Arquitecto. m_dset and the two folder paths are shared by the grid
' painters, the double-click handlers and the renewal action, so the form load must read the
' server path before any of these run. Each method logs unexpected exceptions remotely and
' rethrows them as LogSavedException, and passes an existing LogSavedException through unchanged
' so it is logged only once.
Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.Resources
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Gui
Imports System.IO
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Log


Public Class FormGestionCertificadosRenovacioncode

    ''' <summary>
    ''' Indica la clave de la que se obtiene la ruta certificados Servidor
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KEY_RUTA_CERTIFICADOS_SERVIDOR As String = "RutaCertificadosServidor"

    ''' <summary>
    ''' Local folder where the .cer and .pfx files are looked up by name. It starts at the drive
    ''' root, and MenuEstablecerDirectorio replaces it with the folder the user picks.
    ''' </summary>
    Private m_sRutaCerCliente As String = "C:\"
    Private Const DURACION_VIGENCIA_CERTIFICADOS As Integer = 2


    ''' <summary>
    ''' Evento FormShow
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)


    ''' <summary>
    ''' The form whose controls this class reads and writes; it is set once in the constructor.
    ''' </summary>
    Private m_frmGestionCertificadosRenovacion As FormGestionCertificadosRenovacion
    ''' <summary>
    ''' Result of the last CargaDatos call. It holds the "Certificados" and "CertificadosRenovacion"
    ''' tables that both grids bind to, and it is replaced on every refresh.
    ''' </summary>
    Private m_dset As DataSet
    ''' <summary>
    ''' Set only after the first Refrescar in form load, so the main grid's icon painter does
    ''' nothing while the grid is first being bound.
    ''' </summary>
    Private m_bFormLoad As Boolean
    Private m_MenuRenovar As WinXPContextMenuItem
    ''' <summary>
    ''' Server folder read from the application settings. Renewed .cer files are copied to its root
    ''' and .pfx files to its "pfx" subfolder.
    ''' </summary>
    Private m_sRutaCerServidor As String

    Private m_bvigentes As Boolean

    ''' <summary>
    ''' Positions of the main grid's columns, used both as cell column indexes (for example Cer) and
    ''' as binder column indexes for formats and read-only flags.
    ''' </summary>
    Private Enum ColumnasCer
        id_colegiado
        Nombre
        Mail
        Iden
        DiasParaCaducidad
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
        numeroserienuevo
        fechafinnueva
        ruta_certificado_nuevo
        Cer
        Pfx
    End Enum

    ''' <summary>
    ''' Positions of the renewal grid's columns, used as binder column indexes for date formats and
    ''' to hide the pfx flag column.
    ''' </summary>
    Private Enum ColumnasCerRev
        Nombre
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
        ExisteCer
        Existepfx
        Cer
        pfx

    End Enum

    ''' <summary>
    ''' Entity filter passed to GetCertificadosRenovar: -1 when no member number is given, the
    ''' looked-up entity id otherwise, or -100000 when that lookup returns 0.
    ''' </summary>
    Private m_iIdentidad As Integer
    Private m_iIdNuevoCer As Integer

#Region "Constructora"

    ''' <summary>
    ''' Only stores the form. The menus, data and grids are set up later by InitWXPContextMenu and
    ''' FormGestionCertificadosRenovacion_Load.
    ''' </summary>
    Friend Sub New(ByVal frmGestionCertificadosRenovar As FormGestionCertificadosRenovacion)
        Try

            m_frmGestionCertificadosRenovacion = frmGestionCertificadosRenovar


        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub


#End Region


#Region "Carga"

    ''' <summary>
    ''' Inicializa los menús contextuales del formulario
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub InitWXPContextMenu()

        Try

            ' The same local variable holds the general menu first and is then reused for the
            ' renewal menu.
            Dim fEntrillada As WinXPContextMenu

            m_frmGestionCertificadosRenovacion.WXPcontextMenuGroup = New WinXPContextMenuGroup

            fEntrillada = New WinXPContextMenu

            fEntrillada.ResourceKeyForText = "TextGeneral"


            ' In TORNERA mode no renewal menu is built, so m_MenuRenovar stays
            ' Nothing; code that uses it checks the same flag.
            If (ComponentesDeServidor.Constantes.TORNERA) Then
                fEntrillada.AddMenuItem("TextVerCertificados", AddressOf MenuVerCertificados)
            Else
                ' Outside TORNERA mode the general menu offers a refresh and a folder choice
                ' instead of the plain view item.
                fEntrillada.AddMenuItem("TextRefrescar", AddressOf MenuVerCertificadosVigentes)
                fEntrillada.AddMenuItem("TextDirectorio", AddressOf MenuEstablecerDirectorio)
            End If

            m_frmGestionCertificadosRenovacion.WXPcontextMenuGroup.AddContextMenu(fEntrillada)

            'RENOVAR
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                fEntrillada = New WinXPContextMenu
                fEntrillada.ResourceKeyForText = "TextRenovacion"

                ' The item is kept so Refrescar can enable it after each reload.
                m_MenuRenovar = fEntrillada.AddMenuItem("TextCertificadosRenovar", AddressOf MenuHabilitarRenovacion)

                m_frmGestionCertificadosRenovacion.WXPcontextMenuGroup.AddContextMenu(fEntrillada)
            End If

        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub

#End Region


    Private Sub MenuVerCertificados(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' A non-numeric member number is cleared so the box matches what Refrescar queries,
            ' which in that case is all members.
            If Not IsNumeric(m_frmGestionCertificadosRenovacion.textboxColegiado.Text) Then
                m_frmGestionCertificadosRenovacion.textboxColegiado.Text = ""
            End If

            Refrescar()

        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub

    Friend Sub MenuVerCertificadosVigentes(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' Same behaviour as MenuVerCertificados: clears a non-numeric member number, then
            ' reloads both grids.
            If Not IsNumeric(m_frmGestionCertificadosRenovacion.textboxColegiado.Text) Then
                m_frmGestionCertificadosRenovacion.textboxColegiado.Text = ""
            End If

            Refrescar()
        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub


    ''' <summary>
    ''' Lets the user choose the local folder that holds the certificate files. Cancelling the
    ''' dialog leaves the previous folder in place.
    ''' </summary>
    Friend Sub MenuEstablecerDirectorio()
        Try

            Dim fbdDialogo As New System.Windows.Forms.FolderBrowserDialog

            m_frmGestionCertificadosRenovacion.Cursor = Cursors.WaitCursor

            fbdDialogo.Description = ResourcesPool.GetString("TextSeleccioneUbicacionDestino")
            ' Only an OK result changes the folder, updates the label and moves the current cell
            ' to column 0 of the same row.
            If fbdDialogo.ShowDialog() = Windows.Forms.DialogResult.OK Then

                m_sRutaCerCliente = fbdDialogo.SelectedPath
                m_frmGestionCertificadosRenovacion.Labelcarpeta.Text = m_sRutaCerCliente
                m_frmGestionCertificadosRenovacion.WinDataGridCertificados.CurrentCell.MoveTo(m_frmGestionCertificadosRenovacion.WinDataGridCertificados.CurrentCell.RowIndex, 0)
            End If


        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally
            ' Restoring the cursor in Finally means it is reset even when the dialog or the grid
            ' throws.
            m_frmGestionCertificadosRenovacion.Cursor = Cursors.Default

        End Try
    End Sub


    ''' <summary>
    ''' Runs on every activation and rewrites the labels, replacing the shorter heading set during
    ''' load.
    ''' </summary>
    Friend Sub Activated()
        Try


            m_frmGestionCertificadosRenovacion.Labelcarpeta.Text = m_sRutaCerCliente

            m_frmGestionCertificadosRenovacion.WinLabelRenovados.Text = "Alta Renovación"
            m_frmGestionCertificadosRenovacion.WinLabelCertificados.Text = "Certificados pendientes renovación Entidad Ejemplo"
            m_frmGestionCertificadosRenovacion.LabelColegiado.Text = "Último certificado Col."

        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Registers the renewal of the selected main-grid row. It requires the row's .cer and .pfx
    ''' files to be in the local folder and a new serial number to be entered. It then copies both
    ''' files to the server, sends the old and new data to ActualizaCertificadosRenovar and reloads
    ''' if the renewal succeeded.
    ''' </summary>
    Private Sub MenuHabilitarRenovacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim objArquitecto As Arquitecto
        Dim sIdentificacion As String
        Dim nIdentidad As Integer
        Dim nidcolegiado As Integer
        Dim dtFechaAlta As Date
        Dim sNumeroSerieNuevo As String
        Dim sArchivoCer As String
        Dim sArchivoPfx As String
        Dim iIdCertificado As Integer
        Dim nSerie As String
        Dim iresult As Integer
        Try

            ' Commits any pending edit in the current cell so the new serial number and date typed
            ' there are read below.
            m_frmGestionCertificadosRenovacion.WinDataGridCertificados.CurrentCell.ConfirmChanges()

            ' The row index is captured before the move below, and all later reads use this
            ' captured row, not the row the cursor ends on.
            Dim iRowSiguiente As Integer = m_frmGestionCertificadosRenovacion.WinDataGridCertificados.CurrentCell.RowIndex
            ' Moving to the next row can fail, for example on the last row. The failure is ignored
            ' because the renewal still uses the captured row.
            Try
                m_frmGestionCertificadosRenovacion.WinDataGridCertificados.CurrentCell.MoveTo(m_frmGestionCertificadosRenovacion.WinDataGridCertificados.CurrentCell.RowIndex + 1, 1)
            Catch exnull As Exception

            End Try



            With m_frmGestionCertificadosRenovacion.WinDataGridCertificados

                If .Binder.RecordCount > 0 Then
                    objArquitecto = New Arquitecto()
                    sArchivoCer = .Item(iRowSiguiente, ColumnasCer.Cer).Text
                    ' The .pfx name is the .cer name lowercased with the extension swapped, so
                    ' "ABC123.CER" becomes "abc123.pfx".
                    sArchivoPfx = sArchivoCer.ToLower.Replace(".cer", ".pfx")
                    ' The new serial number is taken from grid column 17 with spaces removed, so
                    ' "01 A3 FF" becomes "01A3FF". An empty result blocks the renewal.
                    sNumeroSerieNuevo = .Item(iRowSiguiente, 17).Text.Replace(" ", "").Replace(" ", "")

                    If File.Exists(m_sRutaCerCliente & "\" & sArchivoCer) AndAlso _
                            File.Exists(m_sRutaCerCliente & "\" & sArchivoPfx) And _
                                sNumeroSerieNuevo <> "" Then

                        ' Both copies overwrite existing files: the .cer goes to the server root
                        ' and the .pfx to its "pfx" subfolder, keeping the same file names.
                        File.Copy(m_sRutaCerCliente & "\" & sArchivoCer, m_sRutaCerServidor & "\" & sArchivoCer, True)
                        File.Copy(m_sRutaCerCliente & "\" & sArchivoPfx, m_sRutaCerServidor & "\pfx\" & sArchivoPfx, True)
                        ' Fixed grid columns supply the values sent to the server: column 7 the
                        ' certificate id, 13 the entity, 10 the member and 18 the start date. CInt
                        ' or CDate on an empty or malformed cell throws, and that exception is
                        ' logged and rethrown.
                        iIdCertificado = CType(.Item(iRowSiguiente, 7).Text, Integer)
                        nSerie = .Item(iRowSiguiente, ColumnasCer.Numero_Serie).Text

                        nIdentidad = CInt(.Item(iRowSiguiente, 13).Text)

                        nidcolegiado = CInt(.Item(iRowSiguiente, 10).Text)

                        dtFechaAlta = CDate(.Item(iRowSiguiente, 18).Text)
                        sNumeroSerieNuevo = .Item(iRowSiguiente, 17).Text.Replace(" ", "")


                        iresult = objArquitecto.ActualizarCertificadosRenovar(iIdCertificado, nSerie, sNumeroSerieNuevo, _
                                         nidcolegiado, Now, dtFechaAlta, nIdentidad, sArchivoCer, "tortafen", _
                                         EstadoDeUsuario.UsuarioConectado, Now)

                        ' A result of -1 means the server side rejected the request for missing
                        ' requirements. A result of 1 means success and triggers a reload. Any
                        ' other value shows no message.
                        If iresult = -1 Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageFaltaRequisitosSolicitarNuevoCertificado"))
                        ElseIf iresult = 1 Then
                            WinMsgForm.ShowMsg("Renovacion lista")

                            Refrescar()

                        End If
                    Else

                        ' Also reached when only one of the two files exists, because both files
                        ' and the serial number must be present.
                        WinMsgForm.ShowMsg("No hay .cer,.pfx para copiar al servidor o bien no se indicó el nuevo número de serie")

                    End If

                End If

            End With


        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally
            objArquitecto = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Sets the picker to today and reads the server folder before the first Refrescar. The icon
    ''' painter is enabled only after that first load.
    ''' </summary>
    Friend Sub FormGestionCertificadosRenovacion_Load()
        Dim objfirma As FirmaDigital
        Try


            m_frmGestionCertificadosRenovacion.WinDateTimePickerAlta.Value = Now
            m_frmGestionCertificadosRenovacion.Labelcarpeta.Text = m_sRutaCerCliente
            m_frmGestionCertificadosRenovacion.WinLabelCertificados.Text = "Entidad Ejemplo"

            objfirma = New FirmaDigital

            ' If the key is missing, the server path stays empty, and later copies or file opens
            ' build paths from that empty prefix.
            m_sRutaCerServidor = Configuration.ConfigurationSettings.AppSettings.Get(KEY_RUTA_CERTIFICADOS_SERVIDOR)

            Refrescar()

            m_bFormLoad = True

            ' Without the BuscarPorColegiado permission the member box is read-only, except in
            ' TORNERA mode.
            If Not (ComponentesDeServidor.Constantes.TORNERA) AndAlso Not (Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.GestionDeArquitectos)) Then
                m_frmGestionCertificadosRenovacion.textboxColegiado.ChangeDisplayMode(Gui.DisplayModes.View)
            End If

            m_frmGestionCertificadosRenovacion.Refresh()
        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally
            objfirma = Nothing
        End Try
    End Sub



    ''' <summary>
    ''' Cancelling discards unsaved grid edits by reloading both tables from the server.
    ''' </summary>
    Friend Sub buttoncancelarRev_Click()
        Try

            Refrescar()

        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally
        End Try
    End Sub

    Friend Sub buttoncancelar_Click()
        Try

            Refrescar()

        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Saves the edited "Certificados" table only when the date check passes. A failed check leaves
    ''' the edits in the grid so the user can correct them.
    ''' </summary>
    Friend Sub buttonAceptar_Click()
        Dim objFirma As FirmaDigital
        Try

            If (CompruebaFechasCertificadosCol()) Then

                objFirma = New FirmaDigital
                ' The whole table is passed, so every edited row is sent in one call before the
                ' grid is reloaded.
                objFirma.ActualizaCertificados(m_dset.Tables("Certificados"), EstadoDeUsuario.UsuarioConectado)

                Refrescar()
            End If

        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally
            objFirma = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Paints the main grid's icon columns: column 20 shows a certificate icon when the row's .cer
    ''' exists in the local folder, and column 21 shows a pfx icon when the matching .pfx exists.
    ''' </summary>
    Friend Sub WinDataGridCertificados_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Dim ocolor As Color

        Dim winGrid As WinDataGrid
        Dim sArchivocer As String
        Dim sArchivoPfx As String

        Try

            winGrid = sender

            ' Painting is skipped before the first load and in TORNERA mode, so the file checks
            ' run only once data is bound.
            If (m_bFormLoad) And Not (ComponentesDeServidor.Constantes.TORNERA) Then
                If (winGrid IsNot Nothing) AndAlso winGrid.Binder.RecordCount > 0 Then

                    If (e.ColIndex = 20) Then
                        ocolor = Color.FromArgb(244, 245, 240)
                        sArchivocer = m_frmGestionCertificadosRenovacion.WinDataGridCertificados.Item(e.RowIndex, ColumnasCer.Cer).Text
                        ' The check runs each time the cell is painted, so the icon appears as
                        ' soon as the file is placed in the folder and the cell is redrawn.
                        If File.Exists(m_sRutaCerCliente & "\" & sArchivocer) Then
                            e.Style.BackColor = ocolor
                            e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoCertificado")

                        End If

                    End If

                    If (e.ColIndex = 21) Then

                        ocolor = Color.FromArgb(244, 245, 240)
                        sArchivocer = m_frmGestionCertificadosRenovacion.WinDataGridCertificados.Item(e.RowIndex, ColumnasCer.Cer).Text
                        ' The pfx name is derived the same way as in MenuHabilitarRenovacion, so
                        ' the icon and the renewal look for the same file.
                        sArchivoPfx = sArchivocer.ToLower.Replace(".cer", ".pfx")
                        If File.Exists(m_sRutaCerCliente & "\" & sArchivoPfx) Then
                            e.Style.BackColor = ocolor
                            e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoCertificadoPfx")
                        End If
                    End If

                End If

            End If


        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub

    ''' <summary>
    ''' Paints the renewal grid's icon columns from its hidden flag columns: column 16 gets the pfx
    ''' icon when column 14 reads "true", and column 15 gets the certificate icon when column 13
    ''' reads "true", ignoring case.
    ''' </summary>
    Friend Sub WinDataGridCertificadosRenovacion_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Dim winGrid As WinDataGrid
        Dim ocolor As Color
        Dim sArchivocer As String


        Try
            winGrid = sender

            ' Header rows are excluded by comparing against the model's header row count, so only
            ' data rows are painted.
            If (winGrid IsNot Nothing) AndAlso winGrid.Binder.RecordCount > 0 And e.RowIndex > winGrid.Model.Rows.HeaderCount Then


                If e.ColIndex = 16 Then
                    If winGrid.Item(e.RowIndex, 14).Text.ToLower = "true" Then

                        ocolor = Color.FromArgb(244, 245, 240)

                        e.Style.BackColor = ocolor
                        e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoCertificadoPfx")


                    End If

                End If
                If e.ColIndex = 15 Then
                    If winGrid.Item(e.RowIndex, 13).Text.ToLower = "true" Then

                        ocolor = Color.FromArgb(244, 245, 240)

                        e.Style.BackColor = ocolor
                        e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoCertificado")


                    End If


                End If
            End If


        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub

#Region "Refresco Datos"

    ''' <summary>
    ''' Fills m_dset with both tables from GetCertificadosRenovar, using the entity filter, the day
    ''' count typed in TextBoxDias, the only-endorsed check box and the given date.
    ''' </summary>
    Public Sub CargaDatos(ByVal sIdColegiado As String, ByVal dtFecha As Date)
        Dim objArquitecto As Arquitecto
        Dim objfirma As FirmaDigital

        Try
            m_dset = New DataSet

            objfirma = New FirmaDigital
            objArquitecto = New Arquitecto


            ' "-1" is the marker Refrescar sends when the member box is not numeric, and it means
            ' no member filter.
            If Not (sIdColegiado = "-1") Then
                m_iIdentidad = objArquitecto.GetIdEntidadFromIdColegiado(CInt(sIdColegiado))

                ' A member with no entity gets -100000 instead of 0, which keeps it distinct from
                ' the -1 that means no filter.
                If m_iIdentidad = 0 Then
                    m_iIdentidad = -100000
                End If


            Else
                m_iIdentidad = -1
            End If

            ' CInt throws on a non-numeric days box, and the exception is logged and rethrown as
            ' LogSavedException.
            m_dset = objArquitecto.GetCertificadosRenovar(m_iIdentidad, CInt(m_frmGestionCertificadosRenovacion.TextBoxDias.Text), m_frmGestionCertificadosRenovacion.CheckBoxsolovisados.Checked, dtFecha)

        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try

    End Sub


    ''' <summary>
    ''' Reloads the data and, outside TORNERA mode, rebinds both grids, enables the renewal item and
    ''' shows each grid's record count in a read-only box.
    ''' </summary>
    Public Sub Refrescar()
        Dim sidColegiado As String

        Try
            m_frmGestionCertificadosRenovacion.Cursor = Cursors.WaitCursor


            If Not IsNumeric(m_frmGestionCertificadosRenovacion.textboxColegiado.Text) Then
                sidColegiado = "-1"
            Else
                sidColegiado = m_frmGestionCertificadosRenovacion.textboxColegiado.Text
            End If

            ' The picker value goes through ToShortDateString and back, which drops the time, so
            ' 14:35 on a day is sent as midnight of that day.
            CargaDatos(sidColegiado, CDate(m_frmGestionCertificadosRenovacion.WinDateTimePickerAlta.Value.ToShortDateString))

            If Not (ComponentesDeServidor.Constantes.TORNERA) Then

                ' The renewal menu item exists only outside TORNERA mode, and this
                ' block runs under the same condition.
                m_MenuRenovar.Enabled = True

                Configura_Columnas_Grid_Cer()
                Configura_Columnas_Grid_CerRenovacion()

                m_frmGestionCertificadosRenovacion.textboxRegistros.Text = m_frmGestionCertificadosRenovacion.WinDataGridCertificados.Binder.RecordCount
                m_frmGestionCertificadosRenovacion.textboxRegistros.ChangeDisplayMode(DisplayModes.View)

                m_frmGestionCertificadosRenovacion.textboxregistrosrev.Text = m_frmGestionCertificadosRenovacion.WinDataGridCertificadosRenovacion.Binder.RecordCount
                m_frmGestionCertificadosRenovacion.textboxregistrosrev.ChangeDisplayMode(DisplayModes.View)

            End If

            m_frmGestionCertificadosRenovacion.Cursor = Cursors.Default

        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Binds the renewal table, makes every column a text box and sets fixed widths. Outside
    ''' TORNERA mode it hides the flag columns 13 and 14 and narrows columns 15 and 16 to 20 pixels
    ''' for the icons.
    ''' </summary>
    Private Sub Configura_Columnas_Grid_CerRenovacion()
        Dim i As Integer
        Try

            With m_frmGestionCertificadosRenovacion.WinDataGridCertificadosRenovacion

                ' The "C" and "P" columns are added to the table before binding so the grid
                ' creates columns for them.
                AñadirColumnaExisteCerRenovacion()
                AñadirColumnaExistePfxRenovacion()

                .DataSource = m_dset.Tables("CertificadosRenovacion")

                For i = 0 To m_dset.Tables("CertificadosRenovacion").Columns.Count - 1
                    .SetColumnCellType(i, WinDataGrid.CellTypes.TextBox)
                Next


                .Model.ColWidths.Item(1) = 180
                .Model.ColWidths.Item(2) = 52
                .Model.ColWidths.Item(3) = 220
                .Model.ColWidths.Item(4) = 140
                .Model.ColWidths.Item(9) = 70
                .Model.ColWidths.Item(8) = 30
                .Model.ColWidths.Item(5) = 30
                .Model.ColWidths.Item(6) = 110
                .Model.ColWidths.Item(7) = 68


                .Model.ColWidths.Item(10) = 60
                .Model.ColWidths.Item(11) = 110
                .Model.ColWidths.Item(12) = 70
                If Not (ComponentesDeServidor.Constantes.TORNERA) Then

                    ' Column 15 becomes a read-only static cell, so a double-click there opens the
                    ' file instead of starting an edit.
                    .SetColumnCellType(15, WinDataGrid.CellTypes.[Static])
                    .Binder.InternalColumns(15).StyleInfo.ReadOnly = True
                    .SetColHidden(14, 14, True)
                    .SetColHidden(ColumnasCerRev.Existepfx, ColumnasCerRev.Existepfx, True)
                    .Model.ColWidths.Item(16) = 20
                    .Model.ColWidths.Item(15) = 20
                End If

                ' The renewal grid shows full date and time, while the main grid shows dates only.
                .Binder.InternalColumns(ColumnasCerRev.Fecha_Inicio_Validez).StyleInfo.Format = "dd-MM-yyyy HH:mm:ss"
                .Binder.InternalColumns(ColumnasCerRev.Fecha_Fin_Validez).StyleInfo.Format = "dd-MM-yyyy HH:mm:ss"
                .Binder.InternalColumns(ColumnasCerRev.Ultima_Modificacion_Fecha).StyleInfo.Format = "dd-MM-yyyy HH:mm:ss"

                .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                .ChangeLanguage(ResourcesPool.Manager)
                m_frmGestionCertificadosRenovacion.WinDataGridCertificadosRenovacion.ChangeDisplayMode(DisplayModes.Edit)
            End With

        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub

    ''' <summary>
    ''' Rebinds the main grid inside BeginUpdate/EndUpdate so the many width changes are drawn once.
    ''' A width of 0 hides a column, which leaves only the name, days, dates, new-data and icon
    ''' columns visible.
    ''' </summary>
    Private Sub Configura_Columnas_Grid_Cer()
        Dim i As Integer
        Try
            With m_frmGestionCertificadosRenovacion.WinDataGridCertificados
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                AñadirColumnaExisteCer()
                AñadirColumnaExistePfx()

                ' Clearing the data source before Bind drops the previous table's columns before
                ' the new table is attached.
                m_frmGestionCertificadosRenovacion.WinDataGridCertificados.DataSource = Nothing
                m_frmGestionCertificadosRenovacion.WinDataGridCertificados.Bind(m_dset.Tables("Certificados"))

                For i = 0 To m_dset.Tables("Certificados").Columns.Count - 1
                    .SetColumnCellType(i, WinDataGrid.CellTypes.TextBox)
                Next

                .Model.ColWidths.Item(1) = 0
                .Model.ColWidths.Item(2) = 200
                .Model.ColWidths.Item(4) = 130
                .Model.ColWidths.Item(3) = 0
                .Model.ColWidths.Item(7) = 0
                .Model.ColWidths.Item(6) = 0
                .Model.ColWidths.Item(8) = 0
                .Model.ColWidths.Item(9) = 0
                .Model.ColWidths.Item(14) = 70
                .Model.ColWidths.Item(13) = 0
                .Model.ColWidths.Item(10) = 0
                .Model.ColWidths.Item(11) = 0
                .Model.ColWidths.Item(12) = 68

                .Model.ColWidths.Item(15) = 75
                .Model.ColWidths.Item(16) = 0
                .Model.ColWidths.Item(5) = 30

                .Model.ColWidths.Item(19) = 95
                .Model.ColWidths.Item(18) = 80
                .Model.ColWidths.Item(17) = 180
                .Model.ColWidths.Item(20) = 20
                .Model.ColWidths.Item(21) = 20

                If Not (ComponentesDeServidor.Constantes.TORNERA) Then

                    ' The Cer column is read-only outside TORNERA mode because its file name
                    ' drives the icons and the renewal.
                    .Binder.InternalColumns(ColumnasCer.Cer).StyleInfo.ReadOnly = True

                    .Model.ColWidths.Item(20) = 20

                End If

                .Binder.InternalColumns(ColumnasCer.Fecha_Inicio_Validez).StyleInfo.Format = "dd-MM-yyyy"
                .Binder.InternalColumns(ColumnasCer.Fecha_Fin_Validez).StyleInfo.Format = "dd-MM-yyyy"
                .Binder.InternalColumns(ColumnasCer.Ultima_Modificacion_Fecha).StyleInfo.Format = "dd-MM-yyyy"

                .EndUpdate(True)
                .ChangeLanguage(ResourcesPool.Manager)

                .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                m_frmGestionCertificadosRenovacion.WinDataGridCertificados.ChangeDisplayMode(DisplayModes.Edit)
            End With

        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub


    ''' <summary>
    ''' Walks the grid rows in order and groups consecutive rows that share the value in column 7.
    ''' In each group it counts rows whose start date in column 11 is before now and whose end date
    ''' in column 12 is after now. A group passes only with a count of 0 or 1. Grid rows are read at
    ''' iCount + 1 because row 0 is the header.
    ''' </summary>
    Private Function CompruebaFechasCertificadosCol() As Boolean
        'Comprueba que ninguna entidad tenga más de un certificado vigente a la fecha actual ni fechas de validez incorrectas.

        Dim dtFechaAlta As Date
        Dim dtFechaInicioValidez As Date
        Dim dtFechaFinValidez As Date

        Dim iCount As Integer
        Dim iIdEntidad As Integer
        Dim iEstuvo As Integer
        Dim sValor As String

        Try
            iIdEntidad = -1

            CompruebaFechasCertificadosCol = True

            With m_frmGestionCertificadosRenovacion.WinDataGridCertificados
                For iCount = 0 To .Binder.RecordCount - 1

                    ' A new value in column 7 closes the previous group. Its result is checked
                    ' before the counters reset. On the first row the counter is still 0, so
                    ' nothing is reported.
                    If iIdEntidad <> CDbl(.Item(iCount + 1, 7).Text) Then
                        ' For example, two rows of the same entity both valid today leave iEstuvo
                        ' at 2, so the check fails and the message lists both rows' column-14
                        ' values.
                        If Not (iEstuvo = 1 Or iEstuvo = 0) Then
                            CompruebaFechasCertificadosCol = False
                            WinMsgForm.ShowMsg(iIdEntidad.ToString & " " & ResourcesPool.GetString("TextMessageSoloUnCertificadoVigente") & " " & sValor)
                            .CurrentCell.MoveTo(iCount, 12)
                        End If
                        iIdEntidad = CInt(.Item(iCount + 1, 7).Text)
                        iEstuvo = 0
                        sValor = ""
                    End If

                    If IsDate(.Item(iCount + 1, 11).Text) AndAlso _
                            IsDate(.Item(iCount + 1, 12).Text) Then
                        dtFechaInicioValidez = CDate(.Item(iCount + 1, 11).Text)
                        dtFechaFinValidez = CDate(.Item(iCount + 1, 12).Text)
                        dtFechaAlta = Now

                        ' The comparisons are strict, so a certificate whose start or end equals
                        ' the current moment is not counted as valid.
                        If dtFechaAlta > dtFechaInicioValidez _
                            And dtFechaAlta < dtFechaFinValidez Then

                            ' Once a row with an unreadable date sets -1, the count stays at -1
                            ' for the rest of that group, and the group fails.
                            If iEstuvo <> -1 Then iEstuvo = iEstuvo + 1
                            sValor = sValor & " " & .Item(iCount + 1, 14).Text
                        End If
                    Else
                        ' A missing or non-date value in either date column marks the whole group
                        ' as invalid.
                        iEstuvo = -1

                    End If

                    ' The last row has no following row to close its group, so the same check is
                    ' repeated here.
                    If iCount + 1 = .Binder.RecordCount Then
                        If Not (iEstuvo = 1 Or iEstuvo = 0) Then
                            CompruebaFechasCertificadosCol = False
                            WinMsgForm.ShowMsg(iIdEntidad.ToString & " " & ResourcesPool.GetString("TextMessageSoloUnCertificadoVigente") & " " & sValor)
                            .CurrentCell.MoveTo(iCount + 1, 12)
                        End If
                        iIdEntidad = CInt(.Item(iCount + 1, 7).Text)
                        iEstuvo = 0
                        sValor = ""
                    End If

                Next
            End With


        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try

    End Function

    ''' <summary>
    ''' With the GestionDeArquitectos permission, double-clicking column 20 of a data row opens that
    ''' row's .cer file from the local folder when it exists. The form is redrawn on any
    ''' double-click.
    ''' </summary>
    Friend Sub WinDataGridCertificados_CelldoubleClick(ByVal sender As Object, ByVal e As GridCellClickEventArgs)
        Try
            Dim frmGrid As WinDataGrid


            frmGrid = sender
            If Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.GestionDeArquitectos) Then
                If e.RowIndex > 0 And e.ColIndex = 20 Then
                    If IOUtils.GetFileExists(m_sRutaCerCliente & "\" & frmGrid.Item(e.RowIndex, ColumnasCer.Cer).Text) Then
                        IOUtils.StartFile(m_sRutaCerCliente & "\" & frmGrid.Item(e.RowIndex, ColumnasCer.Cer).Text)
                    End If
                End If
                m_frmGestionCertificadosRenovacion.Refresh()
            End If

        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub

    ''' <summary>
    ''' With the same permission, double-clicking column 15 opens the file named in column 9 from
    ''' the server folder when it exists.
    ''' </summary>
    Friend Sub WinDataGridCertificadosrenovacion_CelldoubleClick(ByVal sender As Object, ByVal e As GridCellClickEventArgs)
        Try
            Dim frmGrid As WinDataGrid


            frmGrid = sender
            If Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.GestionDeArquitectos) Then
                If e.RowIndex > 0 And e.ColIndex = 15 Then
                    If IOUtils.GetFileExists(m_sRutaCerServidor & "\" & frmGrid.Item(e.RowIndex, 9).Text) Then
                        IOUtils.StartFile(m_sRutaCerServidor & "\" & frmGrid.Item(e.RowIndex, 9).Text)
                    End If
                End If
                m_frmGestionCertificadosRenovacion.Refresh()
            End If

        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub


    ''' <summary>
    ''' Adds an empty string column "P" to the certificates table unless it is already there.
    ''' Calling it twice on the same table is harmless.
    ''' </summary>
    Private Sub AñadirColumnaExistePfx()
        Try
            If Not m_dset.Tables("Certificados").Columns.Contains("P") Then
                m_dset.Tables("Certificados").Columns.Add("P", System.Type.GetType("System.String"))
                m_dset.Tables("Certificados").Columns.Item("P").DefaultValue = ""
            End If
        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub

    ''' <summary>
    ''' Adds an empty string column "C" to the certificates table unless it is already there.
    ''' </summary>
    Private Sub AñadirColumnaExisteCer()
        Try
            If Not m_dset.Tables("Certificados").Columns.Contains("C") Then
                m_dset.Tables("Certificados").Columns.Add("C", System.Type.GetType("System.String"))
                m_dset.Tables("Certificados").Columns.Item("C").DefaultValue = ""
            End If
        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub

    ''' <summary>
    ''' Adds column "C" to the renewal table. It runs on each refresh because CargaDatos replaces
    ''' m_dset with tables that may lack it.
    ''' </summary>
    Private Sub AñadirColumnaExisteCerRenovacion()
        Try
            If Not m_dset.Tables("CertificadosRenovacion").Columns.Contains("C") Then
                m_dset.Tables("CertificadosRenovacion").Columns.Add("C", System.Type.GetType("System.String"))
                m_dset.Tables("CertificadosRenovacion").Columns.Item("C").DefaultValue = ""
            End If
        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub


    ''' <summary>
    ''' Adds column "P" to the renewal table, with the same rule as the other added columns.
    ''' </summary>
    Private Sub AñadirColumnaExistePfxRenovacion()
        Try

            If Not m_dset.Tables("CertificadosRenovacion").Columns.Contains("P") Then
                m_dset.Tables("CertificadosRenovacion").Columns.Add("P", System.Type.GetType("System.String"))
                m_dset.Tables("CertificadosRenovacion").Columns.Item("P").DefaultValue = ""
            End If

        Catch exReg As LogSavedException
            Throw exReg
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub

End Class
