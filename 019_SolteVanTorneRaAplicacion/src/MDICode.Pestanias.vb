Imports Generic
Imports Generic.ServiceComponents
Imports Generic.Security
Imports Generic.Resources
Imports System.Windows
Imports Generic.DataManager
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.TorneRa.Arquitectos
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.TorneRa.ColasTrabajo
Imports SolteVan.TorneRa.RegistroDocumental
Imports Gui
Imports Generic.Log
Imports Generic.Exceptions
Imports Gui.Toolkit
Imports Generic.UpdateFramework
Imports Generic.AppUpdater
Imports Generic.Log.Client
Imports SolteVan.TorneRa.Utilidades
Imports SolteVan.EvlaRex.Utilidades
Imports SolteVan.TorneRa.Avisos
Imports System.Configuration
Imports Gui.Forms
Imports SolteVan.TorneRa.InformesAspel
Imports SolteVan.ComponentesDeServidor.Sincronizacion
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Avisos


Partial Public Class MDICode

#Region "Declaraciones"
#End Region

#Region "Variables privadas"
#End Region

#Region "Métodos Públicos"
    Friend Function CerrarTodasPestanias() As Boolean
        ' The result is True when no tab was open or the user confirmed, and False when the user
        ' declined or a LogSavedException was caught.
        Dim bCapturaOk As Boolean = False
        Try
            'Si hay alguna pestaña abierta
            If m_frmMeMDI.tabctlpestanias.TabCount > 0 Then
                'logica para quitar preguntar si desea cerrar 
                'todas las pestañas si es un admin general, se cierra justo al seleccionar quitar todo en el explorador
                If CDbl(EstadoDeUsuario.IdEntidadUsuario) < 0 OrElse _
                    WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextCerrarTodo"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    ' Reached without a question when the user's entity id is negative, otherwise
                    ' only after a Yes.
                    m_frmMeMDI.Refresh()
                    'Cursor modo espera
                    m_frmMeMDI.Cursor = Cursors.WaitCursor
                    bCapturaOk = True
                    ' While this is False, the before-change handler takes no new screenshot for
                    ' each tab switch and the after-change handler leaves this overlay in place.
                    ' The Finally block restores it to True on every path.
                    m_bCapturaPantalla = False
                    ' The capture is narrower than the client area by the explorer panel width
                    ' plus 2. For example, a client width of 1200 and a panel of 250 give a 948 px
                    ' wide image.
                    Dim imgCapturaAnterior As Image = Utilities.FormCapture(m_frmMeMDI.Handle, m_frmMeMDI.ClientRectangle.Width - m_frmMeMDI.WinPanelExplorador.Width - 2, m_frmMeMDI.ClientRectangle.Height)
                    'Mostramos la imagen electrónica del formulario, es para dar lugar a los formularios de cerrado
                    m_frmMeMDI.imgCaptura = New WinPictureBox
                    m_frmMeMDI.imgCaptura.Image = imgCapturaAnterior

                    m_frmMeMDI.imgCaptura.Top = 0
                    m_frmMeMDI.imgCaptura.Left = 0
                    m_frmMeMDI.imgCaptura.Visible = True
                    m_frmMeMDI.imgCaptura.Size = imgCapturaAnterior.Size
                    m_frmMeMDI.Controls.Add(m_frmMeMDI.imgCaptura)
                    m_frmMeMDI.imgCaptura.BringToFront()

                    m_bCerrando = True      'Para que nos muestre la captura no nos vaya a mostrar el formulario que se estuviese cerrando
                    'Cerrar todas las pestañas con el parámetro True
                    CerrarTodasPestanias(True)
                    m_bCerrando = False

                    m_frmMeMDI.Controls.Remove(m_frmMeMDI.imgCaptura)
                    m_frmMeMDI.imgCaptura.Visible = False

                    m_bCapturaPantalla = True
                    'Cursor modo normal
                    m_frmMeMDI.Cursor = Cursors.Default
                End If
                m_frmMeMDI.Refresh()
            Else
                bCapturaOk = True
            End If
            '----------------------------------------------------------

            Return bCapturaOk

        Catch ex As LogSavedException
            'Cursor modo normal
            m_frmMeMDI.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            'Cursor modo normal
            m_frmMeMDI.Cursor = Cursors.Default
            'Guardamos el error en el archivo log
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Other errors are logged once here and rethrown as LogSavedException, so the caller
            ' shows the generic error without logging again.
            Throw New LogSavedException()
        Finally
            ' Runs even if closing fails, so the overlay never stays over the window and both
            ' flags return to their resting values.
            m_bCerrando = False
            If m_frmMeMDI.Controls.Contains(m_frmMeMDI.imgCaptura) Then m_frmMeMDI.Controls.Remove(m_frmMeMDI.imgCaptura)
            If Not m_frmMeMDI.imgCaptura Is Nothing Then m_frmMeMDI.imgCaptura.Visible = False
            m_bCapturaPantalla = True   'Siempre quitarlo porq este boolean se va a usar en cerrar todo pestañas y debe estar en true
        End Try
    End Function

    ''' <summary>
    ''' Same sequence as CerrarTodasPestanias; only the confirmation text differs.
    ''' </summary>
    Friend Function CerrarTodasPestaniasParaSincro() As Boolean
        Dim bCapturaOk As Boolean = False
        Try
            'Si hay alguna pestaña abierta
            If m_frmMeMDI.tabctlpestanias.TabCount > 0 Then
                'logica para quitar preguntar si desea cerrar 
                'todas las pestañas si es un admin general, se cierra justo al seleccionar quitar todo en el explorador
                If CDbl(EstadoDeUsuario.IdEntidadUsuario) < 0 OrElse _
                    WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextCerrarTodoSincro"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    m_frmMeMDI.Refresh()
                    'Cursor modo espera
                    m_frmMeMDI.Cursor = Cursors.WaitCursor
                    bCapturaOk = True
                    m_bCapturaPantalla = False
                    Dim imgCapturaAnterior As Image = Utilities.FormCapture(m_frmMeMDI.Handle, m_frmMeMDI.ClientRectangle.Width - m_frmMeMDI.WinPanelExplorador.Width - 2, m_frmMeMDI.ClientRectangle.Height)
                    'Mostramos la imagen electrónica del formulario, es para dar lugar a los formularios de cerrado
                    m_frmMeMDI.imgCaptura = New WinPictureBox
                    m_frmMeMDI.imgCaptura.Image = imgCapturaAnterior

                    m_frmMeMDI.imgCaptura.Top = 0
                    m_frmMeMDI.imgCaptura.Left = 0
                    m_frmMeMDI.imgCaptura.Visible = True
                    m_frmMeMDI.imgCaptura.Size = imgCapturaAnterior.Size
                    m_frmMeMDI.Controls.Add(m_frmMeMDI.imgCaptura)
                    m_frmMeMDI.imgCaptura.BringToFront()

                    m_bCerrando = True      'Para que nos muestre la captura no nos vaya a mostrar el formulario que se estuviese cerrando
                    'Cerrar todas las pestañas con el parámetro True
                    CerrarTodasPestanias(True)
                    m_bCerrando = False

                    m_frmMeMDI.Controls.Remove(m_frmMeMDI.imgCaptura)
                    m_frmMeMDI.imgCaptura.Visible = False

                    m_bCapturaPantalla = True
                    'Cursor modo normal
                    m_frmMeMDI.Cursor = Cursors.Default
                End If
                m_frmMeMDI.Refresh()
            Else
                bCapturaOk = True
            End If
            '----------------------------------------------------------

            Return bCapturaOk

        Catch ex As LogSavedException
            'Cursor modo normal
            m_frmMeMDI.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            'Cursor modo normal
            m_frmMeMDI.Cursor = Cursors.Default
            'Guardamos el error en el archivo log
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            m_bCerrando = False
            If m_frmMeMDI.Controls.Contains(m_frmMeMDI.imgCaptura) Then m_frmMeMDI.Controls.Remove(m_frmMeMDI.imgCaptura)
            If Not m_frmMeMDI.imgCaptura Is Nothing Then m_frmMeMDI.imgCaptura.Visible = False
            m_bCapturaPantalla = True   'Siempre quitarlo porq este boolean se va a usar en cerrar todo pestañas y debe estar en true
        End Try
    End Function

    'método que cierra todas las pestañas
    Friend Sub CerrarTodasPestanias(ByVal bCerrar As Boolean)
        Try
            If m_frmMeMDI.tabctlpestanias.TabCount > 0 Then
                'Cerramos todas las pestañas abiertas
                If bCerrar Then
                    m_frmMeMDI.SuspendLayout()
                    Dim intIteraciones As Integer
                    Dim intIteraConta As Integer
                    Dim wtpPestaniaContador As WinTabPage
                    ' The bound is read once, so the loop runs once per tab open at the start, and
                    ' each pass closes whatever page is first at that moment. This relies on
                    ' closing a form removing its page from the control.
                    For intIteraciones = 0 To (m_frmMeMDI.tabctlpestanias.TabCount - 1)
                        m_frmMeMDI.Tag = "ClosingTabs"
                        ' Every remaining page is marked "Closed" and the window "ClosingTabs"
                        ' before each close, so handlers fired by the close can see that a
                        ' close-all is in progress.
                        For intIteraConta = 0 To (m_frmMeMDI.tabctlpestanias.TabCount - 1)
                            wtpPestaniaContador = m_frmMeMDI.tabctlpestanias.TabPages(intIteraConta)
                            wtpPestaniaContador.Tag = "Closed"
                        Next

                        Dim wtpPestania As WinTabPage = m_frmMeMDI.tabctlpestanias.TabPages(0)
                        wtpPestania.FormToShow.Close()
                        wtpPestania.FormToShow.Dispose()
                        ' Collects every generation up to the one holding the disposed form.
                        GC.Collect(GC.GetGeneration(wtpPestania.FormToShow))
                        ' "Close" is set only once the last page has gone. The Finally block
                        ' always clears the tag back to an empty string.
                        If m_frmMeMDI.tabctlpestanias.TabCount = 0 Then m_frmMeMDI.Tag = "Close"
                        'Disposeamos la pestaña objeto
                        wtpPestania.Dispose()
                        GC.Collect(GC.GetGeneration(wtpPestania))
                    Next
                    m_frmMeMDI.ResumeLayout(True)
                End If
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub
        Catch ex As Exception
            'Guardamos el error en el archivo log
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            m_frmMeMDI.Tag = ""
        End Try
    End Sub

    Friend Sub tabCtlPestanias_AfterVisibleFormChanged(ByVal visibleForm As WinForm)
        Try 'Esta función únicamente oculta o muestra los menús contextuales
            If Not visibleForm Is Nothing Then
                ' The previous form's menu group is removed before the new one is added, so the
                ' panel holds at most one group.
                m_frmMeMDI.panelMenuContextual.Controls.Remove(m_frmMeMDI.GrupoMenusContextuales)
                If TypeOf visibleForm Is IContextMenuProvider Then
                    m_frmMeMDI.imgNoMenuContextual.Visible = False
                    'Buscamos cual es el menú del formulario activo
                    Dim provider As IContextMenuProvider = CType(visibleForm, IContextMenuProvider)
                    m_frmMeMDI.GrupoMenusContextuales = provider.WinContextMenu
                    m_frmMeMDI.panelMenuContextual.Controls.Add(m_frmMeMDI.GrupoMenusContextuales)
                    ' Applied after the new group is added so that its texts are also translated.
                    m_frmMeMDI.panelMenuContextual.ChangeLanguage(ResourcesPool.Manager)

                    m_frmMeMDI.GrupoMenusContextuales.Dock = DockStyle.None
                    m_frmMeMDI.GrupoMenusContextuales.Top = 0
                    m_frmMeMDI.GrupoMenusContextuales.Left = 0
                    If TypeOf m_frmMeMDI.GrupoMenusContextuales Is WinXPContextMenuGroup Then
                        CType(m_frmMeMDI.GrupoMenusContextuales, WinXPContextMenuGroup).ExpandSpeed = CInt(ConfigurationSettings.AppSettings.Get(KEY_CONSTANTE_DESPLAZAMIENTO))
                    End If

                    m_frmMeMDI.GrupoMenusContextuales.Show()

                    ' FormDatosTecnicos gets the language applied again after its menu is shown.
                    If TypeOf (visibleForm) Is FormDatosTecnicos Then
                        visibleForm.ChangeLanguage(ResourcesPool.Manager)
                    End If

                    'Quitamos la captura de pantalla
                    If m_bCapturaPantalla Then
                        If m_frmMeMDI.Controls.Contains(m_frmMeMDI.imgCaptura) Then m_frmMeMDI.Controls.Remove(m_frmMeMDI.imgCaptura)
                        m_frmMeMDI.imgCaptura.Visible = False
                    End If
                Else
                    m_frmMeMDI.GrupoMenusContextuales.Hide()
                    'Quitamos la captura de pantalla
                    If m_bCapturaPantalla Then
                        If m_frmMeMDI.Controls.Contains(m_frmMeMDI.imgCaptura) Then m_frmMeMDI.Controls.Remove(m_frmMeMDI.imgCaptura)
                        If Not m_frmMeMDI.imgCaptura Is Nothing Then m_frmMeMDI.imgCaptura.Visible = False
                    End If
                    'Si no tiene menu contextual se oculta el mismo
                    If m_frmMeMDI.tabctlpestanias.TabCount = 0 Then
                        ' Both sides go through the same string conversion, so the colours are
                        ' compared in one format.
                        If Utilities.RGBToColorString(m_frmMeMDI.panelMenuContextual.BackColor) = Utilities.RGBToColorString(Utilities.ColorStringToRGB("162,183, 201")) Then
                            m_frmMeMDI.imgNoMenuContextual.Visible = True
                        End If
                    End If
                End If

            End If
            ' Runs even when no form became visible.
            GenerarMenuVentana()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub
        Catch ex As Exception
            'Guardamos el error en el archivo log
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Sub
    Friend Sub tabCtlPestanias_BeforeVisibleFormChanged(ByVal visibleForm As WinForm)
        Try
            If Not (visibleForm Is Nothing) Then

                ' The image of the outgoing form covers the window until the after-change handler
                ' removes it. No overlay is created when the capture returns Nothing.
                If m_bCapturaPantalla Then
                    'Mandamos un bitblt a la clase de componentes de servidor.
                    Dim imgCapturaAnterior As Image = Utilities.FormCapture(m_frmMeMDI.Handle, m_frmMeMDI.ClientRectangle.Width - m_frmMeMDI.WinPanelExplorador.Width - 2, m_frmMeMDI.ClientRectangle.Height)
                    'Mostramos la imagen electrónica del formulario, es para dar lugar a los formularios de cerrado
                    If Not imgCapturaAnterior Is Nothing Then
                        m_frmMeMDI.imgCaptura = New WinPictureBox
                        m_frmMeMDI.imgCaptura.Image = imgCapturaAnterior
                        m_frmMeMDI.imgCaptura.Top = 0
                        m_frmMeMDI.imgCaptura.Left = 0
                        m_frmMeMDI.imgCaptura.Visible = True
                        m_frmMeMDI.imgCaptura.Size = imgCapturaAnterior.Size
                        m_frmMeMDI.Controls.Add(m_frmMeMDI.imgCaptura)
                        m_frmMeMDI.imgCaptura.BringToFront()
                    End If
                End If
                visibleForm.ChangeLanguage(ResourcesPool.Manager)
                visibleForm.ChangeColor()
                m_frmMeMDI.GrupoMenusContextuales.ChangeColor()
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub
        Catch ex As Exception
            'Guardamos el error en el archivo log
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    'Función que oculta el menú contextual
    Friend Sub HideContextMenu()
        'Moviemiento hacia la izquierda para ocultarlo
        Try

            Dim iWidth As Integer
            Dim i As Integer
            Dim iVelocidad As Integer

            iWidth = m_frmMeMDI.GrupoMenusContextuales.Width
            iVelocidad = CInt(ConfigurationSettings.AppSettings.Get(KEY_DESPLAZAMIENTO_MENU_CONTEXTUAL))

            ' The speed must be a positive pixel step. For example, width 200 and speed 25 give
            ' Left values 0, -25, … -200, which is nine repaints.
            For i = 0 To (0 - iWidth) Step (0 - iVelocidad)
                m_frmMeMDI.GrupoMenusContextuales.Left = i
                ' Refresh repaints at each position so the slide is visible rather than a single
                ' jump.
                m_frmMeMDI.GrupoMenusContextuales.Refresh()
            Next
            'Cerramos definitivamente
            m_frmMeMDI.GrupoMenusContextuales.Hide()
            ' Left is reset after hiding so that the next Show places the group at its normal
            ' position.
            m_frmMeMDI.GrupoMenusContextuales.Left = 0

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub
        Catch ex As Exception
            'Guardamos el error en el archivo log
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region


End Class
