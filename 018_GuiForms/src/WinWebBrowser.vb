' Wraps an ActiveX web browser that is created in the constructor and docked to fill this control;
' Navigate and ActualUrl pass straight through to it.
Imports AxSHDocVw


Partial Public Class WinWebBrowser
    Inherits System.Windows.Forms.UserControl

#Region "Champs"

    Private m_oBrowser As AxSHDocVw.AxWebBrowser

#End Region

#Region "Propriétés"

    Public Sub New()
        MyBase.New()

        'Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Call InitBrowser()
    End Sub

    ReadOnly Property ActualUrl() As String
        Get
            Return m_oBrowser.LocationURL
        End Get
    End Property

    Private Sub InitBrowser()

        m_oBrowser = New AxSHDocVw.AxWebBrowser
        m_oBrowser.Location = New Point(0, 0)
        m_oBrowser.Size = Me.Size
        ' Fill docking keeps the browser resized with this control after the initial size copy.
        m_oBrowser.Dock = System.Windows.Forms.DockStyle.Fill

        Me.Controls.Add(m_oBrowser)

    End Sub

#End Region

#Region "Méthodes"

    Public Sub Navigate(ByVal sUrl As String)
        m_oBrowser.Navigate(sUrl)

    End Sub

#End Region

End Class
