' A date picker that can switch between an editable picker and a read-only label showing the date,
' for screens that toggle between edit and view. ChangeDisplayMode, the Visible property and
' OnCreateControl all work through one companion label, which BuildLabel refreshes from the
' picker's position, size, font and date. The label is added to the picker's parent the first time
' a parent exists. The edition mode colours the background, and ChangeColor re-applies colours
' from the parent and the user colour settings.
Option Strict On
Option Explicit On


Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.Log
Public Class WinDateTimePicker
   Inherits System.Windows.Forms.DateTimePicker
   Implements Generic.Resources.IMultiLanguage
   Implements Gui.IMultiModeDisplayable
   Implements Gui.Forms.IColorChanged
   ''' <summary>
   ''' Creates the companion label before setting the edition mode. The picker starts in Edit mode
   ''' with the NotMandatory (white) background.
   ''' </summary>
   Sub New()
      MyBase.New()
      Try
         Me.Font = New System.Drawing.Font("Tahoma", 10)
         m_labelReadOnly = New WinLabel
         Me.CurrentEditionMode = EditionModes.NotMandatory
         m_iDisplayMode = DisplayModes.Edit
      Catch objException As Generic.Log.LogSavedException
         ' An exception that is already a LogSavedException is rethrown unchanged so it is not
         ' logged twice. Any other exception is logged remotely and replaced by a new
         ' LogSavedException, so callers get that type rather than the original.
         Throw objException
      Catch objException As Exception
         Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
         Throw New Generic.Log.LogSavedException
      End Try
   End Sub

   Public Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool) Implements Generic.Resources.IMultiLanguage.ChangeLanguage
   End Sub


   Private m_iEditionMode As EditionModes
   Public Property CurrentEditionMode() As EditionModes
      Get
         Try
            Return m_iEditionMode
         Catch objException As Generic.Log.LogSavedException
            Throw objException
         Catch objException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New Generic.Log.LogSavedException
         End Try
      End Get
      Set(ByVal value As EditionModes)
         Try
            ' Only Mandatory and NotMandatory change the background, to pale orange and white. Any
            ' other value keeps the current colour but is still stored.
            Select Case value
               Case EditionModes.Mandatory
                  Me.BackColor = System.Drawing.Color.FromArgb(252, 221, 180)
               Case EditionModes.NotMandatory
                  Me.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
            End Select


            Me.Refresh()
            m_iEditionMode = value
         Catch objException As Generic.Log.LogSavedException
            Throw objException
         Catch objException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New Generic.Log.LogSavedException
         End Try
      End Set
   End Property


   Private m_iDisplayMode As DisplayModes
   ''' <summary>
   ''' Created in the constructor and reused for every rebuild, so the same label instance stays in
   ''' the parent's Controls.
   ''' </summary>
   Dim m_labelReadOnly As WinLabel

   ''' <summary>
   ''' The mode is stored only after the switch. BuildLabel therefore still sees the previous mode,
   ''' and the Checked test below overrides the label visibility it sets.
   ''' </summary>
   Public Sub ChangeDisplayMode(ByVal iMode As DisplayModes) Implements IMultiModeDisplayable.ChangeDisplayMode
      Try
         Select Case iMode
            Case DisplayModes.Edit
               Me.Show()
               m_labelReadOnly.Visible = False

            Case DisplayModes.View
               BuildLabel()

               ' An unchecked picker has no meaningful date, so View mode shows nothing. For
               ' example, if ShowCheckBox is on and the box is cleared, both label and picker end
               ' up hidden.
               If Me.Checked = True Then
                  m_labelReadOnly.Visible = True
               Else
                  m_labelReadOnly.Visible = False
               End If

               Me.Hide()

         End Select
         m_iDisplayMode = iMode
      Catch objException As Generic.Log.LogSavedException
         Throw objException
      Catch objException As Exception
         Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
         Throw New Generic.Log.LogSavedException
      End Try

   End Sub

   ''' <summary>
   ''' Copies layout and the short-date text onto the label on every call, so it matches the picker
   ''' at the moment of the call rather than tracking later moves or value changes.
   ''' </summary>
   Private Sub BuildLabel()
      Try
         m_labelReadOnly.EmbeddedInControl = True
         m_labelReadOnly.Location = Me.Location
         m_labelReadOnly.Name = "label" + Me.Name
         m_labelReadOnly.Size = Me.Size
         m_labelReadOnly.TabIndex = Me.TabIndex
         m_labelReadOnly.Visible = m_iDisplayMode <> DisplayModes.Edit
         m_labelReadOnly.Anchor = Me.Anchor
         m_labelReadOnly.Font = Me.Font
         ' Uses Value, not Text, so the label uses the short date format of the current culture
         ' whatever the picker's own Format is.
         m_labelReadOnly.Text = Me.Value.ToShortDateString
         ' The label is added only while it has no parent. Later calls re-position it but never
         ' add it again. If the picker has no parent yet, adding is deferred to a later call.
         If m_labelReadOnly.Parent Is Nothing AndAlso Not Me.Parent Is Nothing AndAlso Not Me.Parent.Controls Is Nothing Then
            Me.Parent.Controls.Add(m_labelReadOnly)
         End If

         If Not Me.Parent Is Nothing Then
            ' The label blends into the parent's background, and its text colour comes from the
            ' user's configured view colour.
            m_labelReadOnly.BackColor = Me.Parent.BackColor
            m_labelReadOnly.ForeColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxView)
         End If

         m_labelReadOnly.TextAlign = System.Windows.Forms.HorizontalAlignment.Left

      Catch objException As Generic.Log.LogSavedException
         Throw objException
      Catch objException As Exception
         Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
         Throw New Generic.Log.LogSavedException
      End Try
   End Sub

   ''' <summary>
   ''' Builds the label when the control's handle is first created, which is usually when it first
   ''' has a parent. The base OnCreateControl is not called here.
   ''' </summary>
   Protected Overrides Sub OnCreateControl()
      Try
         BuildLabel()
      Catch objException As Generic.Log.LogSavedException
         Throw objException
      Catch objException As Exception
         Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
         Throw New Generic.Log.LogSavedException
      End Try
   End Sub

   Public Overrides Property Text() As String
      Get
         Try
            Return MyBase.Text
         Catch objException As Generic.Log.LogSavedException
            Throw objException
         Catch objException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New Generic.Log.LogSavedException
         End Try
      End Get
      Set(ByVal value As String)
         Try
            MyBase.Text = value
            ' Guards against calls made before the constructor has created the label.
            If Not m_labelReadOnly Is Nothing Then
               m_labelReadOnly.Text = value
            End If
         Catch objException As Generic.Log.LogSavedException
         Catch objException As Exception
            ' Only logged, not rethrown: screens set Text right after Value with the same date
            ' (FormGCEdicion, FormCFOTramitacion), and the base may refuse that string.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)

         End Try
      End Set
   End Property

   ''' <summary>
   ''' Overloads hides the base Visible member, so this logic applies only through a
   ''' WinDateTimePicker reference. Code reaching the control as a base Control uses the picker's
   ''' own Visible. In View mode the getter reports the label's visibility.
   ''' </summary>
   Public Overloads Property Visible() As Boolean
      Get
         Try
            If m_iDisplayMode = DisplayModes.Edit Then
               Return MyBase.Visible
            Else
               Return m_labelReadOnly.Visible
            End If
         Catch objException As Generic.Log.LogSavedException
            Throw objException
         Catch objException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New Generic.Log.LogSavedException
         End Try
      End Get
      Set(ByVal bVisible As Boolean)
         Try
            ' Showing the control shows exactly one of picker and label, chosen by the current
            ' display mode. Hiding it hides both.
            If bVisible = True Then
               If Me.m_iDisplayMode = DisplayModes.Edit Then
                  MyBase.Visible = True
                  If Not Me.m_labelReadOnly Is Nothing Then
                     Me.m_labelReadOnly.Visible = False
                  End If
               Else
                  If Not Me.m_labelReadOnly Is Nothing Then
                     Me.m_labelReadOnly.Visible = True
                  End If
                  MyBase.Visible = False
               End If
            Else
               MyBase.Visible = False
               If Not Me.m_labelReadOnly Is Nothing Then
                  Me.m_labelReadOnly.Visible = False
               End If
            End If
         Catch objException As Generic.Log.LogSavedException
            Throw objException
         Catch objException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New Generic.Log.LogSavedException
         End Try
      End Set
   End Property

   Private m_AllowChangeColor As Boolean
   Public Property AllowChangeColor() As Boolean
      Get
         Try
            Return m_AllowChangeColor
         Catch objException As Generic.Log.LogSavedException
            Throw objException
         Catch objException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New Generic.Log.LogSavedException
         End Try
      End Get
      Set(ByVal value As Boolean)
         Try
            m_AllowChangeColor = value
         Catch objException As Generic.Log.LogSavedException
            Throw objException
         Catch objException As Exception
            ' Passes the new value as text along with the logged error.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException, CType(value, String))
            Throw New Generic.Log.LogSavedException
         End Try
      End Set
   End Property

   Public Sub ChangeColor() Implements IColorChanged.ChangeColor
      Try
         ' A failure while copying the parent's background is ignored, for example when there is
         ' no parent, so the label's text colour is still refreshed.
         Try
            Me.BackColor = Me.Parent.BackColor
         Catch ex As Exception

         End Try
         m_labelReadOnly.ForeColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxView)
      Catch objException As Generic.Log.LogSavedException
         Throw objException
      Catch objException As Exception
         Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objException)
         Throw New Generic.Log.LogSavedException
      End Try
   End Sub

End Class
