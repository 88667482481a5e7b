Imports Gui.Exceptions
Imports Gui
Imports System.Windows.Forms

Imports Generic.Log.Client
Imports Generic.Log
Imports Generic.Resources
'*
'* Summary:
'* Displays a windowsTooltip in a control that implements IToolTipable
'* It handles language change
'*
Public Class WinToolTip
    Inherits Control
    Implements IMultiLanguage

    '  ==================================================================================================
    '  ATTRIBUTES
    '
    Dim m_sResourceKeyForTootipMessage As Object = " Falta el ResourceKeyForTooltip "

    ''' <summary>
    ''' A single ToolTip component serves every control registered here.
    ''' </summary>
    Dim m_oTooltip As ToolTip
    ''' <summary>
    ''' Holds only controls that implement IToolTipable, because AddControl filters them.
    ''' ChangeLanguage casts every element to IToolTipable and relies on that.
    ''' </summary>
    Dim m_colControls As System.Collections.ArrayList
    ''' <summary>
    ''' This is only the starting capacity; the list grows past 10 as needed.
    ''' </summary>
    Private Const m_INITIAL_SIZE_FOR_CONTROLS_ARRAY As Integer = 10

    '  ==================================================================================================
    '  METHODS
    '
    Public Sub New()
        MyBase.New()
        Try
            ' Only this constructor sets the Tahoma 8 font; the sized one keeps the inherited
            ' font.
            Me.Font = New System.Drawing.Font("Tahoma", 8)
            Call Me.PrivateNew()
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub 'New
    Public Sub New(ByVal iInitialNumberOfControls As Integer)
        MyBase.New()

        Try
            ' A negative count makes the ArrayList constructor throw; the error is logged and
            ' rethrown as LogSavedException.
            Call Me.PrivateNew(iInitialNumberOfControls)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub 'New
    Private Sub PrivateNew(ByVal iInitialNumberOfControls As Integer)

        Try
            Me.m_oTooltip = New ToolTip
            Me.m_colControls = New System.Collections.ArrayList(iInitialNumberOfControls)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub 'New
    Private Sub PrivateNew()

        Try
            Me.m_oTooltip = New ToolTip
            Me.m_colControls = New System.Collections.ArrayList(m_INITIAL_SIZE_FOR_CONTROLS_ARRAY)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '*
    '* Summary:
    '* Add control to a list, and set the given tooltip key resource to the control.
    '*
    '* Params:
    '* @oControl - Control whose tooltip would be changed
    '* @sTooltipKey - Key of the tooltip resource that would be put in the control
    '*
    Public Sub AddControl(ByVal oControl As Control, ByVal sTooltipKey As String)

        Try
            ' Controls without IToolTipable are ignored: no key is set and they are not listed. A
            ' control added twice is listed twice, and its text is then set twice on each language
            ' change.
            If TypeOf oControl Is IToolTipable Then
                Call Me.SetToolTipKey(oControl, sTooltipKey)
                ' The key is set before the control is listed, so a failed key assignment leaves
                ' the list unchanged.
                Me.m_colControls.Add(oControl)
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex, oControl.Name, sTooltipKey)
            Throw New LogSavedException
        End Try
    End Sub

    '*
    '* Summary:
    '* Set the given tooltip key resource to the control.
    '*
    '* Params:
    '* @oControl - Control whose tooltip would be changed
    '* @sTooltipKey - Key of the tooltip resource that would be put in the control
    '*
    Public Sub ChangeToolTipKey(ByVal oControl As Control, ByVal sTooltipKey As String)

        Try
            If TypeOf oControl Is IToolTipable Then
                ' This does not register the control, and the shown text stays as it is until the
                ' next ChangeLanguage.
                Call Me.SetToolTipKey(oControl, sTooltipKey)
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex, oControl.Name, sTooltipKey)
            Throw New LogSavedException
        End Try
    End Sub

    '*
    '* Summary:
    '* Change the tooltipText in a control.
    '*
    '* Params:
    '* @oControl - Control whose tooltip would be changed
    '* @sToolTip - Text that will be shown
    Public Sub ChangeToolTipText(ByVal oControl As Control, ByVal sToolTip As String)

        Try
            ' This works on any control, registered or not. For registered controls the next
            ' ChangeLanguage replaces this text with the translated one.
            Me.m_oTooltip.SetToolTip(oControl, sToolTip)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex, oControl.Name, sToolTip)
            Throw New LogSavedException
        End Try
    End Sub

    '*
    '* Summary:
    '* Change the language of the tooltips that are in the collection
    '*
    '* Params:
    '* @oMultiLanguage - Object that contains all languages
    '*
    Public Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool) Implements IMultiLanguage.ChangeLanguage

        Dim oMultilanguage_IToolTipable As IToolTipable

        Try
            ' A missing or empty key is logged with a fixed message and skipped, so the remaining
            ' controls are still translated.
            For Each oMultilanguage_IToolTipable In Me.m_colControls
                If (oMultilanguage_IToolTipable.ResourceKeyForTooltip Is Nothing OrElse oMultilanguage_IToolTipable.ResourceKeyForTooltip = "") Then
                    Call LogClient.SaveErrorInRemoteLogFile(Me.m_sResourceKeyForTootipMessage)

                Else : Call Me.ChangeToolTipText(CType(oMultilanguage_IToolTipable, Control), ResourcesPool.GetString(oMultilanguage_IToolTipable.ResourceKeyForTooltip))
                End If
            Next
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            ' The current language is logged with the error to identify which translation failed.
            Call LogClient.SaveErrorInRemoteLogFile(ex, ResourcesPool.ActualLanguage)
            Throw New LogSavedException
        End Try
    End Sub 'ChangeLanguage

    '*
    '* Summary:
    '* Set the given tooltip key resource to the control.
    '*
    '* Params:
    '* @oControl - Control whose tooltip would be changed
    '* @sTooltipKey - Key of the tooltip resource that would be put in the control
    '*
    Private Sub SetToolTipKey(ByVal oControl As Control, ByVal sTooltipKey As String)

        Try
            ' DirectCast requires IToolTipable; both callers check it first.
            DirectCast(oControl, IToolTipable).ResourceKeyForTooltip = sTooltipKey
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex, oControl.Name, sTooltipKey)
            Throw New LogSavedException
        End Try
    End Sub

End Class
'
'*End Class WinToolTip
'
