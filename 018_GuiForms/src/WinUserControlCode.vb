' Helper doing the work behind WinUserControl: it walks the control's direct children and forwards
' a language or display-mode change to each child that implements the matching interface. It also
' stores the last display mode applied. Each method logs unexpected errors remotely and throws
' LogSavedException, while an existing LogSavedException passes through unchanged.
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client

Friend Class WinUserControlCode

    ''' <summary>
    ''' The owning control; its Text and its Controls collection are what the two change methods act
    ''' on.
    ''' </summary>
    Private m_form As Gui.Forms.WinUserControl
    Private m_bTabbedForm As Boolean
    Private m_iDisplayMode As Gui.DisplayModes

    Friend Sub New(ByVal frm As Gui.Forms.WinUserControl)
        MyBase.New()
        Try
            m_form = frm
            m_bTabbedForm = False

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Dim controlEnumerator As System.Collections.IEnumerator
        Dim sControl As System.Windows.Forms.Control


        Try

            ' Skipped when no key is set, so a control without a resource key keeps its designer
            ' text.
            If Not (m_form.ResourceKeyForText Is Nothing) Then
                m_form.Text = Generic.Resources.ResourcesPool.GetString(m_form.ResourceKeyForText)
            End If


            ' traite chaque sControl de la WinUserControl.
            controlEnumerator = m_form.Controls.GetEnumerator()
            ' Only the direct Controls collection is walked, not grandchildren.
            While controlEnumerator.MoveNext()
                sControl = CType(controlEnumerator.Current, Windows.Forms.Control)
                ' Children that don't implement IMultiLanguage are passed over silently.
                If (GetType(IMultiLanguage).IsInstanceOfType(sControl)) Then
                    CType(sControl, IMultiLanguage).ChangeLanguage(oMultiLanguage)
                End If
            End While
        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex, CType(Generic.Resources.ResourcesPool.ActualLanguage, String))
            Throw New LogSavedException

        End Try
    End Sub

    Friend Sub ChangeDisplayMode(ByVal iMode As DisplayModes)
        Dim controlEnumerator As System.Collections.IEnumerator
        Dim sControl As System.Windows.Forms.Control


        Try
            ' traite chaque sControl de la WinUserControl.
            controlEnumerator = m_form.Controls.GetEnumerator()
            While controlEnumerator.MoveNext()
                sControl = CType(controlEnumerator.Current, Windows.Forms.Control)
                If (GetType(IMultiModeDisplayable).IsInstanceOfType(sControl)) Then
                    CType(sControl, IMultiModeDisplayable).ChangeDisplayMode(iMode)
                End If
            End While
            ' Stored only after every child has accepted the new mode; if one throws, DisplayMode
            ' keeps the previous value.
            m_iDisplayMode = iMode
        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            ' The requested mode, converted to a string, is logged as context.
            Call LogClient.SaveErrorInRemoteLogFile(ex, CType(iMode, String))
            Throw New LogSavedException

        End Try
    End Sub

    Public ReadOnly Property DisplayMode() As Gui.DisplayModes
        Get
            Return m_iDisplayMode
        End Get
    End Property

End Class
