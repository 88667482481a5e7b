' A rounded panel that takes its border and fill colours from the user colour scheme, converting
' the stored colour strings to RGB when built and again whenever ChangeColor runs. Any failure in
' either routine is logged remotely once and surfaces as LogSavedException.
Imports Gui
Imports Generic
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor

Public Class PanelRedondo
    Inherits Gui.Forms.WinRoundPanel

    Public Sub New()
        Try
            ' Both branches load the same scheme colours; the panel is repainted here only when
            ' TORNERA is not True.
            If ComponentesDeServidor.Constantes.TORNERA = True Then
                m_borderColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondoBorde)
                m_fillColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)
            Else
                m_borderColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondoBorde)
                m_fillColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)
                Me.Refresh()
            End If
        Catch ex As Generic.Log.LogSavedException
            ' An exception that was already logged passes through unchanged, so it is not logged
            ' twice.
            Throw ex
        Catch ex As Exception
            ' Any other failure is logged remotely and then replaced by a new LogSavedException
            ' that does not carry the original exception.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reloads both colours from ColoresDeUsuario when the scheme changes.
    ''' </summary>
    Public Overrides Sub ChangeColor()
        Try
            m_borderColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondoBorde)
            m_fillColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)
            ' Repaints the panel so the newly loaded colours show at once.
            Me.Refresh()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

End Class
