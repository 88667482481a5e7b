' Owner-drawn Windows Forms menu item that paints itself in one of two styles: as an entry on a
' menu bar, or as a row inside a drop-down or context menu. The style is chosen on every measure
' and draw from the type of Parent. OnMeasureItem and OnDrawItem route to a matching measure/draw
' pair, and both helpers build the displayed string through GetRealText, so size and painting
' agree. Text, icon and tick image come from resource keys that only take effect when
' ChangeLanguage runs, and ChangeLanguage and ChangeColor both walk the child items recursively.
' Every method and property logs an unexpected exception remotely and rethrows it as
' LogSavedException, while a LogSavedException passes through untouched, so each error is logged
' once.
Option Strict On
Option Explicit On

Imports Generic.Resources
Imports Generic.Log
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Collections
Imports Generic.ServiceComponents

Partial Public Class WinMenuItem
    Inherits MenuItem
    Implements IMultiLanguage
    Implements IColorChanged
    ''' <summary>
    ''' Key for the item's text; when it is Nothing or empty, ChangeLanguage keeps the current Text
    ''' and logs an error instead.
    ''' </summary>
    Private m_sKeyForText As String
    ''' <summary>
    ''' Key for the icon; an unset or empty key leaves m_imageIcon as it was.
    ''' </summary>
    Private m_sKeyForImage As String
    ''' <summary>
    ''' Icon and tick start as Nothing and are only loaded by ChangeLanguage. Until then DrawItems
    ''' shows no icon, and a checked item gets the stock checkmark.
    ''' </summary>
    Private m_imageIcon As Image
    Private m_imageTick As Bitmap
    ''' <summary>
    ''' Side bar, row background and separator colours stay fixed after construction. The border and
    ''' selection colours are derived from ColoresDeUsuario and are recomputed by ChangeColor.
    ''' </summary>
    Public m_colorSideBar As Color = Utilities.ColorStringToRGB("219,233,242")
    Public m_colorMenuBack As Color = Color.FromArgb(243, 243, 243)
    Public m_colorMenuBorder As Color = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondoBorde)
    Public m_colorMenuSeparator As Color = Color.FromArgb(197, 194, 184)
    ''' <summary>
    ''' Left and right start with the same value, so the selection gradient is a single colour until
    ''' ChangeColorMenuSeleccionado replaces the left one.
    ''' </summary>
    Public m_colorSelectedGradientLeft As Color = Utilities.SumaColor(Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda), 10)
    Public m_colorSelectedGradientRight As Color = Utilities.SumaColor(Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda), 10)
    Public m_colorBorderOver As Color = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondoBorde)
    Public Tag As Object
    ''' <summary>
    ''' Height given to separator rows by MeasureItems.
    ''' </summary>
    Private m_iMenuSeparatorWidth As Int32 = 1
    ''' <summary>
    ''' The same font is used to measure and to draw, so the measured width matches the painted
    ''' text.
    ''' </summary>
    Private m_Font As Font
    Private m_sKeyForTick As String
    ''' <summary>
    ''' When True, the item measures 0 by 0 and paints nothing, so it is hidden without being
    ''' removed from its collection.
    ''' </summary>
    Private m_bMenuHidden As Boolean

    ''' <summary>
    ''' Raised from inside MyBase.OnDrawItem through the DrawItem handler at the end of the class,
    ''' so listeners paint before this class's own drawing covers the bounds.
    ''' </summary>
    Public Event DrawMenuItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)

    ''' <summary>
    ''' Message prefix that ChangeLanguage logs, followed by the current Text, when no text key was
    ''' set.
    ''' </summary>
    Const sErrorMissingKey As String = "Falta ResourceKeyForText del menu con texto: "

    ''' <summary>
    ''' OwnerDraw must be on; otherwise Windows Forms never calls OnMeasureItem or OnDrawItem, and
    ''' the item gets the default rendering.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Try
            m_Font = New Font("Tahoma", 8)
            MyBase.OwnerDraw = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#Region "Properties"
    Public Property ResourceKeyForImage() As String
        Get
            Try
                Return m_sKeyForImage
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                m_sKeyForImage = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Read by OnMeasureItem and OnDrawItem, so a change shows on the next measure and draw.
    ''' </summary>
    Public Property IsHidden() As Boolean
        Get
            Try
                Return m_bMenuHidden
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                m_bMenuHidden = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Write-only; the key is stored until ChangeLanguage resolves it into Text.
    ''' </summary>
    Public WriteOnly Property ResourceKeyForText() As String
        Set(ByVal Value As String)
            Try
                m_sKeyForText = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Key of a bitmap that DrawItems shows instead of the stock checkmark when Checked is True.
    ''' </summary>
    Public WriteOnly Property ResourceKeyForTick() As String
        Set(ByVal Value As String)
            Try
                m_sKeyForTick = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property
#End Region

#Region "IMultiLanguage Members"

    ''' <summary>
    ''' Keys are looked up through ResourcesPool's shared GetString and GetObject. The
    ''' oMultiLanguage argument is only passed on to the children.
    ''' </summary>
    Public Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool) Implements Generic.Resources.IMultiLanguage.ChangeLanguage
        Try
            If m_sKeyForText IsNot Nothing AndAlso m_sKeyForText <> "" Then
                ' Visible is switched off for the text change and back on afterwards, so the item
                ' ends up visible after every language change that has a text key.
                Me.Visible = False
                Text = CStr(ResourcesPool.GetString(m_sKeyForText))
                Me.Visible = True
            Else
                ' Without a text key, the gap is logged with the active language, and processing
                ' still continues with the image, the tick and the children.
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(WinMenuItem.sErrorMissingKey & Me.Text, CStr(ResourcesPool.ActualLanguage))
            End If

            If m_sKeyForImage IsNot Nothing AndAlso m_sKeyForImage <> "" Then
                ' CType throws if the resource is not an Image; the general catch then logs it and
                ' rethrows a LogSavedException.
                m_imageIcon = CType(ResourcesPool.GetObject(m_sKeyForImage), Image)
            End If

            If m_sKeyForTick IsNot Nothing AndAlso m_sKeyForTick <> "" Then
                m_imageTick = CType(ResourcesPool.GetObject((m_sKeyForTick)), Bitmap)
            End If

            ' Recurses depth-first, so the whole submenu tree follows the language change.
            ChangeLanguageInChildMenuItems(oMultiLanguage, Me.MenuItems)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CStr(ResourcesPool.ActualLanguage))
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Each child must be a WinMenuItem. Any other MenuItem makes the cast fail, which stops the
    ''' walk and surfaces as a LogSavedException.
    ''' </summary>
    Private Sub ChangeLanguageInChildMenuItems(ByVal oMultiLanguage As ResourcesPool, ByRef colMenuItems As System.Windows.Forms.Menu.MenuItemCollection)
        Try
            Dim oEnum As System.Collections.IEnumerator
            oEnum = colMenuItems.GetEnumerator

            Dim oColItem As WinMenuItem
            While oEnum.MoveNext
                oColItem = CType(oEnum.Current, WinMenuItem)
                oColItem.ChangeLanguage(oMultiLanguage)
            End While
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Dim saConArgumentos(0) As String
            saConArgumentos(0) = CStr(ResourcesPool.ActualLanguage)
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, saConArgumentos)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Builds the string that is both measured and drawn in drop-down rows. It is Text, followed by
    ''' a tab, three spaces and the KeysConverter name of the shortcut, but only when ShowShortcut
    ''' is on and Shortcut is not None. For example, "&amp;Open" with Shortcut.CtrlO becomes
    ''' "&amp;Open", a tab, three spaces, then the converter's name for Control+O.
    ''' </summary>
    Private Function GetRealText() As String
        Dim sTexto As String = Text
        Try
            If (ShowShortcut And Not (Shortcut = Shortcut.None)) Then
                ' Shortcut values share their bits with Keys, so the cast maps, for example, CtrlO
                ' to Keys.Control Or Keys.O.
                Dim myKey As System.Windows.Forms.Keys = CType(Shortcut, System.Windows.Forms.Keys)
                sTexto &= Convert.ToChar(vbTab) & "   " & TypeDescriptor.GetConverter(GetType(Keys)).ConvertToString(myKey)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        GetRealText = sTexto
    End Function

    ''' <summary>
    ''' Drop-down row size. The height is 23, or m_iMenuSeparatorWidth when the real text is exactly
    ''' "-". The width is the measured real text plus 25. For example, a measured 80.6 becomes CInt
    ''' 81, giving an ItemWidth of 106.
    ''' </summary>
    Private Sub MeasureItems(ByVal EvMeasureItem As MeasureItemEventArgs)
        Dim oString As New StringFormat()
        Try
            oString.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show
            ' Same format settings as DrawItems, so the shortcut column after the tab is included
            ' in the measured width.
            oString.SetTabStops(60, New Single() {0.0F})

            Dim sTexto As String = GetRealText()

            If sTexto <> "-" Then
                EvMeasureItem.ItemHeight = 23
            Else
                EvMeasureItem.ItemHeight = m_iMenuSeparatorWidth
            End If

            EvMeasureItem.ItemWidth = CInt(EvMeasureItem.Graphics.MeasureString(GetRealText(), m_Font, 10000, oString).Width) + 25

            oString.Dispose()
            oString = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Bar entries are a fixed 25 high, and their width is the measured real text minus 2. For
    ''' example, a measured 40.3 gives 40 - 2 = 38.
    ''' </summary>
    Private Sub MeasureMenuBarItems(ByVal EvMeasureItem As MeasureItemEventArgs)
        Dim oString As New StringFormat
        Try
            oString.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show
            oString.SetTabStops(60, New Single() {0.0F})

            EvMeasureItem.ItemHeight = 25
            EvMeasureItem.ItemWidth = CInt(EvMeasureItem.Graphics.MeasureString(GetRealText(), m_Font, 10000, oString).Width) - 2
            oString.Dispose()
            oString = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    'Dibujado de un MenuItem de un submenú o menú contextual: barra lateral con el icono o la
    'marca, fondo degradado cuando está seleccionado y el texto con su atajo.
    Private Sub DrawItems(ByVal e As DrawItemEventArgs)
        Dim oString As New StringFormat()
        Try
            ' Width of the icon column. The separator line starts 4 pixels past it, and the text
            ' starts 6 pixels past it, at Left + 30.
            Dim iSideBar As Integer = 24
            e.Graphics.FillRectangle(New SolidBrush(m_colorMenuBack), e.Bounds)
            ' Background and side bar are painted on every row, separators included, and later
            ' steps draw on top of them.
            e.Graphics.FillRectangle(New SolidBrush(m_colorSideBar), e.Bounds.X, e.Bounds.Y, iSideBar, e.Bounds.Height)

            ' A separator is one line along the top of its bounds, which MeasureItems made 1 pixel
            ' high. It skips the icon and the text.
            If GetRealText() = "-" Then
                e.Graphics.DrawLine(New Pen(m_colorMenuSeparator), e.Bounds.Left + iSideBar + 4, e.Bounds.Top, e.Bounds.Right, e.Bounds.Top)
                Return
            End If

            ' Disabled rows get no highlight, even when selected.
            If (e.State And DrawItemState.Selected) <> 0 AndAlso Me.Enabled Then
                ' Inset by 1 and shrunk by 3, so bounds of 0,0,150,23 give a highlight of
                ' 1,1,147,20, and its outline stays inside the row.
                Dim oRect As New Rectangle(e.Bounds.X + 1, e.Bounds.Y + 1, e.Bounds.Width - 3, e.Bounds.Height - 3)
                e.Graphics.FillRectangle(New LinearGradientBrush(e.Bounds, m_colorSelectedGradientLeft, m_colorSelectedGradientRight, 0.0F), oRect)
                e.Graphics.DrawRectangle(New Pen(m_colorMenuBorder), oRect)
            End If

            ' Priority order: the tick bitmap when checked and loaded, then the stock 16x16
            ' checkmark when checked without one, otherwise the icon. A checked item therefore
            ' never shows its icon. The tick is centred by its own height, so a 16-pixel tick in a
            ' 23-pixel row sits 3 pixels down.
            If Me.Checked AndAlso Not m_imageTick Is Nothing Then
                e.Graphics.DrawImage(m_imageTick, e.Bounds.X + 4, e.Bounds.Y + (e.Bounds.Height - m_imageTick.Height) \ 2)
            ElseIf Me.Checked Then
                ControlPaint.DrawMenuGlyph(e.Graphics, e.Bounds.X + 4, e.Bounds.Y + 4, 16, 16, MenuGlyph.Checkmark)
            ElseIf Not m_imageIcon Is Nothing Then
                ' The icon is scaled to 16x16 and centred vertically: (23 - 16) \ 2 = 3 pixels
                ' down in a normal row.
                e.Graphics.DrawImage(m_imageIcon, e.Bounds.X + 4, e.Bounds.Y + (e.Bounds.Height - 16) \ 2, 16, 16)
            End If

            oString.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show
            oString.SetTabStops(60, New Single() {0.0F})
            ' Disabled items draw their text with the system gray-text brush.
            Dim oBrushText As Brush = If(Me.Enabled, Brushes.Black, SystemBrushes.GrayText)
            e.Graphics.DrawString(GetRealText(), m_Font, oBrushText, e.Bounds.Left + iSideBar + 6, e.Bounds.Top + 5, oString)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oString.Dispose()
        End Try
    End Sub

    'Dibujado de un MenuItem de una MenuBar (WinMainMenu)
    Private Sub DrawMenuBarItems(ByVal e As DrawItemEventArgs)
        Try
            ' Mono first lays the bar out with no height: there is nothing to paint yet (a gradient can't be empty).
            If e.Bounds.Height <= 0 Then Return
            ' The bar's items are measured with their mnemonic shown as an underline, and drawn so.
            Dim oFormatoBarra As New StringFormat With {.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show}
            ' Hover state: a gradient fill inset by one pixel, plus an outline in the hover border
            ' colour. The early return keeps the idle background from being painted over it.
            If (e.State And DrawItemState.HotLight) <> 0 Then
                Dim oPenBorder As New Pen(m_colorBorderOver)
                e.Graphics.FillRectangle(New System.Drawing.Drawing2D.LinearGradientBrush(e.Bounds, m_colorSelectedGradientLeft, m_colorSelectedGradientRight, 0), e.Bounds.X + 1, e.Bounds.Y + 1, e.Bounds.Width - 1, e.Bounds.Height - 2)
                e.Graphics.DrawRectangle(oPenBorder, e.Bounds.X, e.Bounds.Y + 1, e.Bounds.Width, e.Bounds.Height - 2)
                ' Bar entries draw Me.Text rather than GetRealText, so no shortcut is shown on the
                ' bar.
                e.Graphics.DrawString(Me.Text, m_Font, Brushes.Black, e.Bounds.Left + 6, e.Bounds.Top + 3, oFormatoBarra)
                oPenBorder.Dispose()
                Return
            End If

            ' Selected state: the entry is filled with the side bar colour and framed on the left,
            ' right and top only.
            If (e.State And DrawItemState.Selected) <> 0 Then
                Dim oPenMenuBorder As New Pen(m_colorMenuBorder)
                Dim oPenMenuBack As New Pen(m_colorMenuBack)

                e.Graphics.FillRectangle(New SolidBrush(m_colorSideBar), e.Bounds.X + 1, e.Bounds.Y + 1, e.Bounds.Width - 1, e.Bounds.Height)
                e.Graphics.DrawLine(oPenMenuBorder, e.Bounds.Left, e.Bounds.Top + 1, e.Bounds.Left, e.Bounds.Bottom) 'Izq
                e.Graphics.DrawLine(oPenMenuBorder, e.Bounds.Left + e.Bounds.Width, e.Bounds.Top + 1, e.Bounds.Left + e.Bounds.Width, e.Bounds.Bottom) 'Der
                e.Graphics.DrawLine(oPenMenuBorder, e.Bounds.Left, e.Bounds.Top + 1, e.Bounds.Left + e.Bounds.Width, e.Bounds.Top + 1) 'Top
                e.Graphics.DrawString(Me.Text, m_Font, Brushes.Black, e.Bounds.Left + 6, e.Bounds.Top + 3, oFormatoBarra)

                ' The bottom edge is drawn in the colour DrawItems uses for drop-down backgrounds,
                ' so no border line shows there.
                e.Graphics.DrawLine(oPenMenuBack, e.Bounds.Left, e.Bounds.Bottom, e.Bounds.Right, e.Bounds.Bottom)

                oPenMenuBorder.Dispose()
                oPenMenuBack.Dispose()
                Return
            End If
            ' Idle state: a vertical gradient from a fixed light colour to
            ' ColoresDeUsuario.ColorMenuItem, one pixel wider than the bounds, with the text in a
            ' fixed dark colour.
            Dim oBackBrush As System.Drawing.Drawing2D.LinearGradientBrush
            Dim oRectBrush As Rectangle = New Rectangle(e.Bounds.X, e.Bounds.Y, e.Bounds.Width + 1, e.Bounds.Height)

            oBackBrush = New System.Drawing.Drawing2D.LinearGradientBrush(oRectBrush, _
                        Utilities.ColorStringToRGB("252, 253, 253"), Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuItem), LinearGradientMode.Vertical)

            e.Graphics.FillRectangle(oBackBrush, e.Bounds.X, e.Bounds.Y, e.Bounds.Width + 1, e.Bounds.Height)
            e.Graphics.DrawString(Me.Text, m_Font, New SolidBrush(Utilities.ColorStringToRGB("63,84,105")), e.Bounds.Left + 6, e.Bounds.Top + 3, oFormatoBarra)

            oBackBrush.Dispose()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Nothing is painted for a hidden item. Otherwise MyBase.OnDrawItem raises DrawItem, and so
    ''' DrawMenuItem, before this class paints. A WinMenuItem or WinContextMenu parent means a
    ''' drop-down row; any other parent gets the bar style.
    ''' </summary>
    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        Try
            'Si se trata de un Item Visible... dibujamos
            If Not m_bMenuHidden Then
                MyBase.OnDrawItem(e)

                ' 09-05-05 Modificado para que los items de menús de hijos de menús de ventana
                '	en vez de los submenús de un MainMenu sean de un diseño y color diferente.
                If TypeOf Me.Parent Is WinMenuItem OrElse TypeOf Me.Parent Is WinContextMenu Then
                    DrawItems(e)
                Else
                    DrawMenuBarItems(e)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' A hidden item is sized 0 by 0 so it takes no room. Otherwise the base raises MeasureItem
    ''' first, and the helper then overwrites whatever the handlers set. The Parent test is the same
    ''' as in OnDrawItem, so size and painting always pick the same style.
    ''' </summary>
    Protected Overrides Sub OnMeasureItem(ByVal e As System.Windows.Forms.MeasureItemEventArgs)
        Try
            If m_bMenuHidden Then
                e.ItemHeight = 0
                e.ItemWidth = 0
            Else
                MyBase.OnMeasureItem(e)
                ' 09-05-05 Modificado para que los items de menús de hijos de menús de ventana
                '	en vez de los submenús de un MainMenu sean de un diseño y color diferente.
                If TypeOf Me.Parent Is WinMenuItem OrElse TypeOf Me.Parent Is WinContextMenu Then
                    MeasureItems(e)
                Else
                    MeasureMenuBarItems(e)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#Region "Cambio de color"
    ''' <summary>
    ''' Recomputes only the four colours derived from ColoresDeUsuario, which also resets a left
    ''' gradient changed by ChangeColorMenuSeleccionado. Then it recurses into the children, each of
    ''' which must be a WinMenuItem.
    ''' </summary>
    Public Sub ChangeColor() Implements IColorChanged.ChangeColor
        Try
            m_colorSelectedGradientLeft = Utilities.SumaColor(Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda), 10)
            m_colorSelectedGradientRight = Utilities.SumaColor(Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda), 10)
            m_colorMenuBorder = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondoBorde)
            m_colorBorderOver = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondoBorde)

            For i As Integer = 0 To Me.MenuItems.Count - 1
                CType(Me.MenuItems(i), WinMenuItem).ChangeColor()
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Sets the left selection colour to ColorPanelIzquierda without SumaColor, then paints in the
    ''' bar style whatever the parent is. The new colour stays until ChangeColor recomputes it.
    ''' </summary>
    Public Sub ChangeColorMenuSeleccionado(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        Try
            m_colorSelectedGradientLeft = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda)
            DrawMenuBarItems(e)


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Forwards the base DrawItem event as DrawMenuItem, with the same sender and arguments.
    ''' </summary>
    Private Sub WinMenuItem_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles MyBase.DrawItem
        Try
            RaiseEvent DrawMenuItem(sender, e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
End Class
