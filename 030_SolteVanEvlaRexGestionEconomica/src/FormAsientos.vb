' Shows two tables of a supplied DataSet, "Asiento_Cobro" and "Asiento_Liquidacion", in two
' read-only grids, and records whether the user left the window through the accept button. Only
' the constructor that takes a DataSet gives the grids data, because Form_Load reads
' m_dsetAsientos. Each constructor creates the FormAsientosCode companion before the designer
' controls exist. Language changes go to the base form first and then to the companion. Every
' handler catches a LogSavedException and shows its message; any other exception is logged
' remotely and then reported as the default error.
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui.Forms

Public Class FormAsientos
    Inherits WinForm
    Implements IResourceKeys

    Friend m_oFormCode As FormAsientosCode
    ''' <summary>
    ''' Set to True only by the accept button, just before closing, so the caller can read it after
    ''' the window is gone; any other way of closing leaves it False.
    ''' </summary>
    Friend m_bAceptar As Boolean
    Private m_dsetAsientos As DataSet
    Private Const CAMPO_COMENTARIO_INDEX As Integer = 4

    'Constructor sin parametros
    Public Sub New()
        MyBase.New()

        'Creación del código de esta ventana
        Me.m_oFormCode = New FormAsientosCode(Me)

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Establecemos las constantes de visualización
        Me.SetResourceKeys()

    End Sub

    Public Sub New(ByVal dSetAsientos As DataSet)
        MyBase.New()

        'Creación del código de esta ventana
        Me.m_oFormCode = New FormAsientosCode(Me)

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        ' The tables are bound in Form_Load rather than here, so the DataSet only needs to be
        ' filled by the time the window loads.
        Me.m_dsetAsientos = dSetAsientos

        'Establecemos las constantes de visualización
        Me.SetResourceKeys()

    End Sub

    Friend Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        ' Only the accept button's text is tied to a resource key.
        Me.buttonAceptar.ResourceKeyForText = "TextAceptar"
    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            ' The companion runs after the base form has applied the new language, and its
            ' LogSavedException is caught here.
            Me.m_oFormCode.ChangeLanguage(oMultiLanguage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            'Bind aplication data
            Me.GridCobro.EnableEdit = False
            ' Editing, adding and removing are all turned off, so the user cannot change the
            ' DataSet's rows through either grid.
            Me.GridLiquidacion.EnableEdit = False
            Me.GridCobro.EnableAddNew = False
            Me.GridLiquidacion.EnableAddNew = False
            Me.GridCobro.EnableRemove = False
            Me.GridLiquidacion.EnableRemove = False


            ' Tables looked up by a name that is not in the DataSet return Nothing, which leaves
            ' that grid without rows.
            Me.GridCobro.DataSource = Me.m_dsetAsientos.Tables("Asiento_Cobro")
            Me.GridLiquidacion.DataSource = Me.m_dsetAsientos.Tables("Asiento_Liquidacion")

            Me.GridLiquidacion.SetColWidth(5, 5, 150) 'Comentario
            Me.GridCobro.SetColWidth(5, 5, 150) 'Comentario

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            ' The flag is set before Close so that it already holds True when the closing code and
            ' the caller check it.
            Me.m_bAceptar = True
            Me.Close()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
