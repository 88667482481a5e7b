Imports System.Configuration

Partial Public Class FormArqAutorizadosCode

    ''' <summary>
    ''' Saves the new data folder as the application's "Path Datos" setting (its configuration file),
    ''' the value buttonGuardarPathRuta compares with; the running program keeps the old one until it
    ''' starts again.
    ''' </summary>
    Private Sub ModificarPathDatosdeTorneRa(ByVal sPathDatos As String)
        Dim oConfig As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        If oConfig.AppSettings.Settings("Path Datos") Is Nothing Then
            oConfig.AppSettings.Settings.Add("Path Datos", sPathDatos.Trim)
        Else
            oConfig.AppSettings.Settings("Path Datos").Value = sPathDatos.Trim
        End If
        oConfig.Save(ConfigurationSaveMode.Modified)
    End Sub

End Class
