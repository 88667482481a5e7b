''' <summary>
''' A user control that shows a person's addresses, phone numbers and e-mail addresses as three
''' lists inside one group box. Each public load and clear method hands its work to a helper object
''' bound to this control. Any exception that is not a LogSavedException is sent to the remote error
''' log and replaced by a new LogSavedException, so callers only receive errors that have already
''' been logged. Resizing lays out the controls: addresses fill the upper half of the group box, and
''' phones and mails sit side by side below them. ChangeColor applies the user's form colour to the
''' control and passes the change on to its children.
''' </summary>
Public Class UCDirecciones
    Inherits Gui.Forms.WinUserControl
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IColorChanged

    ''' <summary>
    ''' The helper is created when the field is initialised, with a reference to this control, so it
    ''' exists before the constructor body calls InitializeComponent.
    ''' </summary>
    Private m_oMeUCDireccionesCode As UCDireccionesCode = New UCDireccionesCode(Me)
    ''' <summary>
    ''' Pixel gap between each label and the list under it, and between the address list and the
    ''' labels below it.
    ''' </summary>
    Const MARGEN_CONTROLES As Integer = 5

    Public Sub New()

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()
        ' This runs after InitializeComponent because it sets properties on controls that the
        ' designer creates.
        SetResourceKeys()
    End Sub

    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "UCFichaPersona"

        Me.WinGroupBoxDirTelMails.ResourceKeyForText = "TextDirTelMail"
        Me.WinLabelDirecciones.ResourceKeyForText = "TextDirecciones"
        Me.WinLabelTelefonos.ResourceKeyForText = "TextTelefonos"
        Me.WinLabelMails.ResourceKeyForText = "TextMails"
    End Sub

    Public Sub CargarListaDirecciones(ByVal dTableDirecciones As DataTable)
        Try
            ' A LogSavedException is rethrown unchanged so it is not logged twice; any other
            ' exception is logged once and then replaced by an empty LogSavedException.
            m_oMeUCDireccionesCode.CargarListaDirecciones(dTableDirecciones)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Public Sub CargarListaTelefonos(ByVal dTableTelefonos As DataTable)
        Try
            m_oMeUCDireccionesCode.CargarListaTelefonos(dTableTelefonos)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    Public Sub CargarListaMails(ByVal dTableMails As DataTable)
        Try
            m_oMeUCDireccionesCode.CargarListaMails(dTableMails)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Public Sub Limpiar()
        Try
            m_oMeUCDireccionesCode.Limpiar()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub UCDirecciones_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        ' The control is held to a minimum size of 250 by 150 before the layout is computed, which
        ' keeps the list heights below from shrinking to nothing.
        If Me.Width < 250 Then
            Me.Width = 250
        End If
        If Me.Height < 150 Then
            Me.Height = 150
        End If

        WinLabelDirecciones.Top = 15
        WinLabelDirecciones.Left = 5
        WinListViewDomicilios.Top = WinLabelDirecciones.Top + WinLabelDirecciones.Height + MARGEN_CONTROLES
        WinListViewDomicilios.Left = 5
        WinListViewDomicilios.Width = Me.WinGroupBoxDirTelMails.Width - 10
        ' The height is computed as a Double and converted implicitly to Integer. For example, a
        ' group box 200 high with a 13-pixel label gives 100 - 15 - 13 - 3 = 69.
        WinListViewDomicilios.Height = (Me.WinGroupBoxDirTelMails.Height / 2) - 15 - WinLabelDirecciones.Height - 3

        WinLabelTelefonos.Top = WinListViewDomicilios.Top + WinListViewDomicilios.Height + MARGEN_CONTROLES
        WinLabelTelefonos.Left = 5
        WinListViewTelefonos.Top = WinLabelTelefonos.Top + WinLabelTelefonos.Height + MARGEN_CONTROLES
        WinListViewTelefonos.Left = 5
        ' Each lower list takes half the group box width, less the outer and middle margins. For
        ' example, a width of 300 gives 142.5, which the Integer conversion rounds to the even
        ' value 142.
        WinListViewTelefonos.Width = Me.WinGroupBoxDirTelMails.Width / 2 - 7.5
        WinListViewTelefonos.Height = (Me.WinGroupBoxDirTelMails.Height / 2) - 15 - WinLabelTelefonos.Height - 3

        WinLabelMails.Top = WinLabelTelefonos.Top
        ' The mail column starts 10 pixels right of the phone list's width: the phone list's
        ' 5-pixel left offset plus a 5-pixel gap.
        WinLabelMails.Left = WinListViewTelefonos.Width + 10

        ' The mail list mirrors the phone list's top and size, so both columns stay aligned
        ' whenever the control is resized.
        WinListViewMails.Top = WinListViewTelefonos.Top
        WinListViewMails.Left = WinLabelMails.Left
        WinListViewMails.Width = WinListViewTelefonos.Width
        WinListViewMails.Height = WinListViewTelefonos.Height

    End Sub

    Private Sub WinListViewMails_ItemDblClick(ByVal sender As Object, ByVal dRow As System.Collections.ArrayList) Handles WinListViewMails.ItemDblClick
        Dim m As Integer
        Dim myDtaRow As DataRow

        Try
            ' For each row passed with the event, column 1 is treated as the address and opened as
            ' a "mailto:" link, so several rows open several mail windows.
            For m = 0 To dRow.Count - 1
                myDtaRow = CType(dRow.Item(m), DataRow)
                Generic.ServiceComponents.IOUtils.StartFile("mailto:" & myDtaRow.Item(1))
            Next
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

#Region "Ichangecolor..."
    ''' <summary>
    ''' Backing field for AllowChangeColor; it is False until a value is assigned.
    ''' </summary>
    Private m_AllowChangeColor As Boolean
    ''' <summary>
    ''' indicate if this instance is interesate inthe color changes in the bd o target.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <revision>25/04/06</revision>
    Public Property AllowChangeColor() As Boolean
        Get
            Try
                Return m_AllowChangeColor
            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                m_AllowChangeColor = Value
            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                ' The setter also passes the attempted value to the log together with the
                ' exception.
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, Value)
                Throw New Generic.Log.LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Cuando se actualiza el skin del usuario, se invoca en toda la jerarquía de contenedores que implementan la interfaz IColorChanged.
    ''' </summary>
    ''' <remarks></remarks>
    ''' <revision>25/04/06</revision>
    Public Overridable Sub ChangeColor() Implements Gui.Forms.IColorChanged.ChangeColor
        Dim myControl As Control

        Try
            ' The colour string for the user's forms is converted to RGB and applied to this
            ' control first.
            Me.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)

            ' Only direct children are visited here; nested controls are reached when each child
            ' runs its own ChangeColor.
            For Each myControl In Me.Controls
                If GetType(Gui.Forms.IColorChanged).IsInstanceOfType(myControl) Then
                    'Utilizamos la interface para llamar a todos los métodos ChangeColor en todos los controles contenedores y no contenedores
                    If Not myControl.IsDisposed Then
                        DirectCast(myControl, Gui.Forms.IColorChanged).ChangeColor()
                    End If
                Else
                    'Los controles que no la implementan no se les permite cambiar de color ya que es complejo, y puede ser anormal
                End If
            Next
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

End Class
