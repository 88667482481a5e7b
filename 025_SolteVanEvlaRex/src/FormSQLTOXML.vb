' A form that builds an in-memory DataSet from query results fetched through a server component
' and shows that DataSet as XML text. The DataSet is created when the form loads. Each query run
' adds its first result table unless a table with the same name is already there. The XML buttons
' write the accumulated DataSet, with or without schema, into the text box, and the clear button
' empties it. Every handler catches errors the same way: a LogSavedException shows its own
' message, and any other exception is first saved to the remote log and then reported with the
' default error text.
Imports Gui.Forms
Imports Generic.UtilityForms
Imports Gui
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents

Public Class FormSQLTOXML
    ''' <summary>
    ''' Shared by all handlers and accumulates tables across clicks; it stays Nothing until Load
    ''' runs.
    ''' </summary>
    Private m_dset As DataSet

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub buttonToXML_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonTOXML.Click
        Try
            TextBoxXML.Text = m_dset.GetXml()
        Catch ex As LogSavedException
            TextBoxXML.Text = ""
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            TextBoxXML.Text = ""
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonXMLEsquema_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonXMLEsquema.Click
        Try
            TextBoxXML.Text = Generic.ServiceComponents.XmlUtils.GetXmlDataAndSchemaFromDataset(m_dset)
        Catch ex As LogSavedException
            TextBoxXML.Text = ""
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            TextBoxXML.Text = ""
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonClearDataSet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonClearDataSet.Click
        Try
            Dim i As Integer
            m_dset.Clear()
            ' Counting down keeps index i valid after each removal; with three tables, it removes
            ' 2, then 1, then 0.
            For i = m_dset.Tables.Count - 1 To 0 Step -1
                m_dset.Tables.Remove(m_dset.Tables(i).TableName)
            Next
        Catch ex As LogSavedException
            TextBoxXML.Text = ""
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            TextBoxXML.Text = ""
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonToDataSet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonToDataSet.Click
        Try
            Dim m_dset2 As DataSet

            Dim service2 As SolteVan.ComponentesDeServidor.FiltrosPredefinidosServidor = New SolteVan.ComponentesDeServidor.FiltrosPredefinidosServidor

            ' Only the first table of the returned DataSet is used.
            m_dset2 = service2.dSetGetConsulta(Me.TextBoxConsulta.Text, Me.TextBoxNombreTabla.Text)
            ' If a table with this name already exists, the new result is dropped and the old
            ' table is kept unchanged.
            If Not m_dset.Tables.Contains(m_dset2.Tables(0).TableName) Then
                ' The table is copied because a DataTable cannot belong to two DataSets at once.
                m_dset.Tables.Add(m_dset2.Tables(0).Copy)
            End If

        Catch ex As LogSavedException
            TextBoxXML.Text = ""
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            TextBoxXML.Text = ""
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormSQLTOXML_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_dset = New DataSet
        Catch ex As LogSavedException
            TextBoxXML.Text = ""
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            TextBoxXML.Text = ""
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
End Class
