' Click handlers that let the user choose colors for parts of the interface, using sample labels
' on the form as the place where each chosen color is held. Each color button opens a ColorDialog
' that starts at the current BackColor of its label, and copies the picked color back only when
' the user confirms. Some handlers also copy the choice onto related labels, so the order of picks
' matters. A reset handler writes fixed RGB strings to every label, with one branch on a server
' constant. All handlers share one error path: LogSavedException shows its own message, and any
' other exception is sent to the remote log before a generic message is shown.
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Gui
Imports SolteVan.ComponentesDeServidor.Sincronizacion
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Syncfusion.Windows.Forms
Imports System.Xml.Serialization
Imports System.IO.Path
Imports SolteVan.ComponentesDeServidor.RegistroDocumental


Partial Public Class FormColoresUsuario
    Inherits WinForm
    Implements IResourceKeys


#Region "Métodos"


    ''' <summary>
    ''' The form's own color. This handler sets the pattern that every other color button follows.
    ''' The label's BackColor is both the value shown in the dialog and the value that receives the
    ''' user's choice, so no separate field holds the color.
    ''' </summary>
    Private Sub ButtonColorForm_Click(sender As Object, e As EventArgs) Handles ButtonColorForm.Click
        ' The dialog is created before the Try so that the Finally block can always reach it and
        ' dispose it.
        Dim frm As New ColorDialog()

        Try
            ' FullOpen opens the dialog with the custom-color section already expanded, so the
            ' user can pick any RGB value rather than only the basic palette.
            frm.FullOpen = True
            ' Starting the dialog at the label's current color means that pressing OK without
            ' changing anything keeps the existing value.
            frm.Color = labelColorForm.BackColor

            ' Only OK writes back. Cancel or closing the dialog leaves the label untouched, so the
            ' earlier choice is kept.
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then

                labelColorForm.BackColor = frm.Color

            End If

        Catch ex As LogSavedException
            ' This catch must come before the general Exception catch, or it would never run. This
            ' branch does not call the remote log, and it passes the exception's message to the
            ' user.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Every other failure is written to the remote log first, and then only the generic
            ' error text is shown, with no exception details.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' The dialog is released whether the user pressed OK, cancelled, or an exception was
            ' raised.
            frm.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' This handler affects only labelColorTextboxView. No other handler in this file writes to it
    ''' except the reset.
    ''' </summary>
    Private Sub buttonColorTextboxView_Click(sender As Object, e As EventArgs) Handles buttonColorTextboxView.Click
        Dim frm As New ColorDialog()

        Try

            frm.FullOpen = True
            frm.Color = labelColorTextboxView.BackColor
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then

                labelColorTextboxView.BackColor = frm.Color

            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' This handler changes only labelColorTextboxMan. The reset gives it 252,221,180, which
    ''' differs from the white given to labelColorTextboxNotMan.
    ''' </summary>
    Private Sub buttonColorTextboxMan_Click(sender As Object, e As EventArgs) Handles buttonColorTextboxMan.Click

        Dim frm As New ColorDialog()

        Try
            frm.FullOpen = True
            frm.Color = labelColorTextboxMan.BackColor

            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then

                labelColorTextboxMan.BackColor = frm.Color

            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' This is the counterpart of the previous handler, for labelColorTextboxNotMan; the two are
    ''' set independently.
    ''' </summary>
    Private Sub buttonColorTextboxNotMan_Click(sender As Object, e As EventArgs) Handles buttonColorTextboxNotMan.Click
        Dim frm As New ColorDialog()

        Try

            frm.FullOpen = True

            frm.Color = labelColorTextboxNotMan.BackColor

            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then

                labelColorTextboxNotMan.BackColor = frm.Color

            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Choosing the left panel color also overwrites the round panel and progress bar samples. For
    ''' example, if the user sets the progress bar to red and then picks blue here, the progress bar
    ''' becomes blue too. Those two labels should therefore be adjusted after this one.
    ''' </summary>
    Private Sub buttonColorPanelIzq_Click(sender As Object, e As EventArgs) Handles buttonColorPanelIzq.Click

        Dim frm As New ColorDialog()
        Try
            frm.FullOpen = True
            frm.Color = labelColorPanelIzq.BackColor
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then

                ' The three assignments all copy the same frm.Color. Removing the extra two would
                ' make the round panel and progress bar keep their own values when the left panel
                ' changes.
                labelColorPanelIzq.BackColor = frm.Color
                labelColorPanelRedondo.BackColor = frm.Color
                labelColorProgressBar.BackColor = frm.Color


            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The gradient color of the left panel is set on its own. Unlike the left panel handler, it
    ''' does not change any other label.
    ''' </summary>
    Private Sub buttonColorPanelIzqDegradado_Click(sender As Object, e As EventArgs) Handles buttonColorPanelIzquierdaDegradado.Click

        Dim frm As New ColorDialog()
        Try
            frm.FullOpen = True
            frm.Color = labelColorPanelIzquierdaDegradado.BackColor
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Only the gradient label changes here. The reset puts 223,231,236 on it in both
                ' branches of the server constant.
                labelColorPanelIzquierdaDegradado.BackColor = frm.Color
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' This handler changes only the context menu background sample. Its reset value depends on
    ''' Constantes.TORNERA.
    ''' </summary>
    Private Sub buttonColorMenuContext_Click(sender As Object, e As EventArgs) Handles buttonColorMenuContext.Click
        Dim frm As New ColorDialog()
        Try
            frm.FullOpen = True
            frm.Color = labelColorMenuContext.BackColor
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                labelColorMenuContext.BackColor = frm.Color
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' This is the context menu label text color. Reset sets it to 77,103,130, the same value used
    ''' for labelColorlabel.
    ''' </summary>
    Private Sub buttonColorLabelMenuContext_Click(sender As Object, e As EventArgs) Handles buttonColorLabelMenuContext.Click
        Dim frm As New ColorDialog()

        Try
            frm.FullOpen = True
            frm.Color = labelColorLabelMenuContext.BackColor
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                labelColorLabelMenuContext.BackColor = frm.Color
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' This handler changes only the context menu border sample. Its reset value depends on
    ''' Constantes.TORNERA.
    ''' </summary>
    Private Sub buttonColorMenuContextBordes_Click(sender As Object, e As EventArgs) Handles buttonColorMenuContextBordes.Click
        Dim frm As New ColorDialog()

        Try
            frm.FullOpen = True
            frm.Color = labelColorMenuContextBordes.BackColor
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                labelColorMenuContextBordes.BackColor = frm.Color
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' This handler changes only the panel border sample. Reset gives it 150,171,188 or
    ''' 137,157,171, depending on Constantes.TORNERA.
    ''' </summary>
    Private Sub buttonColorPanelesBordes_Click(sender As Object, e As EventArgs) Handles buttonColorPanelesBordes.Click
        Dim frm As New ColorDialog()
        Try
            frm.FullOpen = True
            frm.Color = labelColorPanelesBordes.BackColor
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                labelColorPanelesBordes.BackColor = frm.Color
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The round panel color chosen here lasts only until the left panel color is picked again,
    ''' because that handler overwrites this label.
    ''' </summary>
    Private Sub buttonColorPanelRedondo_Click(sender As Object, e As EventArgs) Handles buttonColorPanelRedondo.Click
        Dim frm As New ColorDialog()

        Try


            frm.FullOpen = True


            frm.Color = labelColorPanelRedondo.BackColor
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then

                labelColorPanelRedondo.BackColor = frm.Color


            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' This handler changes only the group box title sample. Reset sets it to pure blue, 0,0,255.
    ''' </summary>
    Private Sub buttonColorTituloGroupBox_Click(sender As Object, e As EventArgs) Handles buttonColorTituloGroupBox.Click
        Dim frm As New ColorDialog()

        Try


            frm.FullOpen = True


            frm.Color = labelColorTituloGroupBox.BackColor
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then

                labelColorTituloGroupBox.BackColor = frm.Color


            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The toolbar choice spreads to the tab, separator and explorer samples, but not to
    ''' LabelColorPanelSeparadorToolbarSolapas. Only the tab handler reaches that label.
    ''' </summary>
    Private Sub buttonColorPanelToolbar_Click(sender As Object, e As EventArgs) Handles buttonColorPanelToolbar.Click
        Dim frm As New ColorDialog()

        Try


            frm.FullOpen = True


            frm.Color = labelColorPanelToolbar.BackColor
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then

                ' If only the toolbar label were set, the other three would stay at their earlier
                ' color. After a reset all four start at the same gray, 230,230,230.
                labelColorPanelToolbar.BackColor = frm.Color
                LabelColorPanelPestanas.BackColor = frm.Color
                LabelColorPanelSeparador.BackColor = frm.Color
                LabelColorPanelExplorador.BackColor = frm.Color


            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The tab color is also overwritten whenever the toolbar color is chosen. Picking it after the
    ''' toolbar lets it differ from the toolbar.
    ''' </summary>
    Private Sub buttonColorPanelPestanas_Click(sender As Object, e As EventArgs) Handles buttonColorPanelPestanas.Click
        Dim frm As New ColorDialog()

        Try


            frm.FullOpen = True


            frm.Color = LabelColorPanelPestanas.BackColor
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then

                ' Unlike the toolbar handler, this one also updates the toolbar/tab separator. For
                ' example, choosing green here turns the tab, separator, explorer and toolbar/tab
                ' separator samples green, while the toolbar sample keeps its color.
                LabelColorPanelPestanas.BackColor = frm.Color

                LabelColorPanelSeparador.BackColor = frm.Color
                LabelColorPanelExplorador.BackColor = frm.Color
                LabelColorPanelSeparadorToolbarSolapas.BackColor = frm.Color

            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The separator is overwritten by both the toolbar and the tab handlers. A separate value must
    ''' be chosen after those.
    ''' </summary>
    Private Sub buttonColorPanelSeparador_Click(sender As Object, e As EventArgs) Handles buttonColorPanelSeparador.Click
        Dim frm As New ColorDialog()

        Try


            frm.FullOpen = True
            frm.Color = LabelColorPanelSeparador.BackColor
            ' SolidColorOnly limits the dialog to solid colors. Of the handlers here, only the
            ' separator, progress bar, explorer and toolbar/tab separator handlers set it.
            frm.SolidColorOnly = True
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then

                LabelColorPanelSeparador.BackColor = frm.Color


            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The progress bar sample is also overwritten by the left panel handler, so a specific
    ''' progress bar color should be picked after the left panel.
    ''' </summary>
    Private Sub buttonColorProgressBar_Click(sender As Object, e As EventArgs) Handles buttonColorProgressBar.Click
        Dim frm As New ColorDialog()

        Try


            frm.FullOpen = True
            frm.Color = labelColorProgressBar.BackColor
            ' The progress bar is restricted to solid colors, like the other three handlers that
            ' set this flag.
            frm.SolidColorOnly = True
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then

                labelColorProgressBar.BackColor = frm.Color


            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The explorer sample is overwritten by both the toolbar and the tab handlers. Picking it last
    ''' keeps a distinct color.
    ''' </summary>
    Private Sub buttonColorPanelExplorador_Click(sender As Object, e As EventArgs) Handles buttonColorPanelExplorador.Click
        Dim frm As New ColorDialog()

        Try


            frm.FullOpen = True
            frm.Color = LabelColorPanelExplorador.BackColor
            ' This restricts the explorer color to solid colors, the same as the separator.
            frm.SolidColorOnly = True
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then

                LabelColorPanelExplorador.BackColor = frm.Color


            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Restores the default colors by parsing fixed "R,G,B" strings with
    ''' Utilities.ColorStringToRGB. It also resets labelColorlabel and labelColorMenu, which no
    ''' handler in this file otherwise changes. No dialog is created here, so there is no Finally
    ''' block.
    ''' </summary>
    Private Sub buttonValoresIniciales_Click(sender As Object, e As EventArgs) Handles buttonValoresIniciales.Click

        Try

            ' The default strings mix spaced and unspaced forms, for example "252, 253, 253" and
            ' "77,103,130". A new default should follow one of the forms already used here.
            labelColorForm.BackColor = Utilities.ColorStringToRGB("252, 253, 253")
            labelColorlabel.BackColor = Utilities.ColorStringToRGB("77,103,130")
            labelColorTextboxView.BackColor = Utilities.ColorStringToRGB("0, 0, 0")
            labelColorTextboxMan.BackColor = Utilities.ColorStringToRGB("252, 221, 180")
            labelColorTextboxNotMan.BackColor = Utilities.ColorStringToRGB("255, 255, 255")
            ' The two branches set the same values for the left panel, its gradient and the round
            ' panel. They differ only for the panel borders, the context menu borders and the
            ' context menu background. For example, the panel borders get 150,171,188 when TORNERA
            ' is False and 137,157,171 otherwise.
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                ' The left panel and the round panel share 121,148,172, which matches the copy the
                ' left panel handler makes between them.
                labelColorPanelIzq.BackColor = Utilities.ColorStringToRGB("121,148,172")
                labelColorPanelIzquierdaDegradado.BackColor = Utilities.ColorStringToRGB("223,231,236")
                labelColorPanelRedondo.BackColor = Utilities.ColorStringToRGB("121,148,172")
                labelColorPanelesBordes.BackColor = Utilities.ColorStringToRGB("150, 171, 188")
                labelColorMenuContextBordes.BackColor = Utilities.ColorStringToRGB("235,243,250")
                labelColorMenuContext.BackColor = Utilities.ColorStringToRGB("240,247,250")
            Else
                labelColorPanelIzq.BackColor = Utilities.ColorStringToRGB("121,148,172")
                labelColorPanelIzquierdaDegradado.BackColor = Utilities.ColorStringToRGB("223,231,236")
                labelColorPanelRedondo.BackColor = Utilities.ColorStringToRGB("121,148,172")
                ' In this branch the context menu borders, 250,252,254, are lighter than the menu
                ' background, 237,243,245. The other branch has 235,243,250 for the borders and
                ' 240,247,250 for the background, so the borders are the darker of the two there.
                labelColorPanelesBordes.BackColor = Utilities.ColorStringToRGB("137,157,171")
                labelColorMenuContextBordes.BackColor = Utilities.ColorStringToRGB("250,252,254")
                labelColorMenuContext.BackColor = Utilities.ColorStringToRGB("237,243,245")
            End If

            ' The values from here to the end do not depend on Constantes.TORNERA.
            labelColorLabelMenuContext.BackColor = Utilities.ColorStringToRGB("77,103,130")
            labelColorTituloGroupBox.BackColor = Utilities.ColorStringToRGB("0, 0, 255")
            ' Each label in the toolbar group is set directly, instead of relying on the cascades
            ' in the toolbar and tab handlers. This is why all five get the same 230,230,230 gray,
            ' including the toolbar/tab separator.
            LabelColorPanelPestanas.BackColor = Utilities.ColorStringToRGB("230,230, 230")
            labelColorPanelToolbar.BackColor = Utilities.ColorStringToRGB("230,230, 230")
            LabelColorPanelSeparador.BackColor = Utilities.ColorStringToRGB("230,230, 230")
            LabelColorPanelExplorador.BackColor = Utilities.ColorStringToRGB("230,230,230")
            ' The progress bar default, 129,158,182, differs from the left panel's 121,148,172. A
            ' reset can therefore produce a pair of colors that the left panel cascade would not
            ' produce.
            labelColorProgressBar.BackColor = Utilities.ColorStringToRGB("129,158,182")
            LabelColorPanelSeparadorToolbarSolapas.BackColor = Utilities.ColorStringToRGB("230,230,230")
            labelColorMenu.BackColor = Utilities.ColorStringToRGB("206,218,225")

        Catch ex As LogSavedException
            ' This uses the same error split as the dialog handlers. An exception from any
            ' assignment stops the reset part way, leaving earlier labels already changed.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The toolbar/tab separator is reached by the tab cascade but not by the toolbar cascade. A
    ''' pick made here survives toolbar changes but is lost on the next tab change.
    ''' </summary>
    Private Sub buttonColorPanelSeparadorToolbarSolap_Click(sender As Object, e As EventArgs) Handles buttonColorPanelSeparadorToolbarSolap.Click
        Dim frm As New ColorDialog()

        Try


            frm.FullOpen = True
            frm.Color = LabelColorPanelSeparadorToolbarSolapas.BackColor
            ' This restricts the toolbar/tab separator to solid colors, matching the other
            ' separator and explorer handlers.
            frm.SolidColorOnly = True
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then

                LabelColorPanelSeparadorToolbarSolapas.BackColor = frm.Color


            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            frm.Dispose()
        End Try
    End Sub
#End Region

End Class
