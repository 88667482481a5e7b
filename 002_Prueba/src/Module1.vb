''' <summary>
''' Reads TorneRa.config, stored next to this executable, as XML into a DataSet. It takes
''' AppFolderName from the first row of the first table and launches
''' SolteVan.TorneRa.Aplicacion4.Exe from that subfolder through ProcessLauncher. A message box is
''' shown when the file or folder is missing.
''' </summary>
Module Module1

    Sub Main()
        Dim ds As New DataSet
        Try
            If System.IO.File.Exists(Application.StartupPath + "\TorneRa.config") Then
                ds.ReadXml(Application.StartupPath + "\TorneRa.config")
                Dim sAppFolderName As String = ds.Tables(0).Rows(0)("AppFolderName")
                If System.IO.Directory.Exists(Application.StartupPath + "\" + sAppFolderName) Then
                    ' Runs without waiting, with the cmd window hidden and the app folder as
                    ' working directory. Main returns right after the launch while the child keeps
                    ' running.
                    ProcessLauncher.ExecuteCommandLineApp(Application.StartupPath + "\" + sAppFolderName + "\SolteVan.TorneRa.Aplicacion4.Exe", False, Application.StartupPath + "\" + sAppFolderName, False)
                Else
                    MessageBox.Show("No se encuentra la carpeta " + sAppFolderName + " a la que hace referencia el fichero TorneRa.config ")
                End If
            Else
                MessageBox.Show("No se encuentra el archivo TorneRa.config")
            End If
        Catch ex As Exception
            ' Malformed XML or a missing AppFolderName ends here and the error message is shown.
            Dim sMsg As String
            sMsg = ex.Message
            MessageBox.Show(sMsg)
        End Try

    End Sub

End Module
