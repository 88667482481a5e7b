' Shows a modal list of checkboxes built from a caller's DataTable and returns the Ids the user
' checked. The caller sets Elementos (copied) and optionally Encabezado, Pie, ShowCancel,
' ShowImage and IconImage, then shows the form. The Load handler creates the selection list and
' result table, and CrearControlesCheckBox lays out one checkbox per row and sizes the form. Each
' check change runs WinCheckBox_CheckedChanged, which keeps the selected-Id list current and
' enables or disables the other boxes according to each row's Excluyente flag. Accept copies the
' list into ElementosSeleccionados and returns OK; an empty selection or Cancel returns Cancel.
Imports Generic.Log
Imports Generic.Log.Client

Imports Gui.Forms

''' <summary>
''' Implements IResourceKeys so the icon and button texts are assigned through resource keys;
''' SetResourceKeys runs once from the constructor.
''' </summary>
Public Class FormSeleccion
    Inherits WinForm
    Implements Generic.Resources.IResourceKeys

    ''' <summary>
    ''' Combines the direction of the change (checked or unchecked) with whether the changed row is
    ''' exclusive (Excluyente = 1); WinCheckBox_CheckedChanged picks one case and applies it to
    ''' every other checkbox.
    ''' </summary>
    Private Enum CasosCheck
        CheckExcluyente = 0
        CheckNoExcluyente = 1
        DescheckExcluyente = 2
        DescheckNoExcluyente = 3
    End Enum

    'Constante para identificar a los CheckBox
    Private Const NOMBRE_CHECKBOXES As String = "CheckBox_"
    'Constante tamaño inicial del formulario
    Private Const TAMANO_INICIAL_FORM As Integer = 180

    ''' <summary>
    ''' Background colour for the form and title label, and the header panel colour, both applied in
    ''' the Load handler.
    ''' </summary>
    Private m_COLOR_FONDO As Color = Color.FromArgb(239, 244, 246)
    Private m_COLOR_CABECERA As Color = Color.FromArgb(111, 134, 165)

    ''' <summary>
    ''' When True, Load makes the Cancel button visible and shifts both buttons 35 pixels left.
    ''' </summary>
    Private m_bMostrarCancel As Boolean = True

    Private m_sIconImage As String
    Private m_sTitulo As String
    Private m_bMostrarImagen As Boolean = True
    ''' <summary>
    ''' Read only in Load, where a positive value sets the height; CrearControlesCheckBox then
    ''' overwrites the height from the laid-out content.
    ''' </summary>
    Private m_lHeightFormulario As Long

    ''' <summary>
    ''' Working copy of the caller's rows: each row needs an Id column, an Excluyente column
    ''' compared with 1 and 0, the same Id in column 0 (used in checkbox names) and the display text
    ''' in column 1.
    ''' </summary>
    Private m_dtElementos As DataTable
    ''' <summary>
    ''' Result table with a single Id column, rebuilt in Load and filled only by Accept.
    ''' </summary>
    Private m_dtElementosSeleccionados As DataTable
    ''' <summary>
    ''' Ids of the currently checked boxes, kept free of duplicates by the check handler.
    ''' </summary>
    Private m_oIdsElementosSeleccionados As ArrayList

    Private m_sEncabezado As String = ""
    Private m_sPie As String = ""

    ''' <summary>
    ''' The title is stored before InitializeComponent but reaches LabelTitulo only in Load;
    ''' SetResourceKeys must follow InitializeComponent because it assigns keys to designer-created
    ''' controls.
    ''' </summary>
    Public Sub New(ByVal sTitulo As String)
        MyBase.New()
        m_sTitulo = sTitulo
        'Este appel es necesario para el Diseñador de Windows Form.
        InitializeComponent()
        'Inicializa las referencias de recursos
        Me.SetResourceKeys()
    End Sub

#Region "Implementación de IResourceKeys"

    Public Sub SetResourceKeys() Implements Resources.IResourceKeys.SetResourceKeys
        ' In the constructor m_sIconImage is still Nothing, which Visual Basic treats as equal to
        ' an empty string here, so the default info icon applies unless IconImage is set later.
        If m_sIconImage = "" Then
            PictInfo.ResourceKeyForImage = "imgIconoInfo32"
        Else
            PictInfo.ResourceKeyForImage = m_sIconImage
        End If
        Me.Text = Resources.ResourcesPool.GetString("Información")
        btnAceptar.ResourceKeyForText = "TextAceptar"
        btnCancelar.ResourceKeyForText = "TextCancelar"
        LabelTitulo.ResourceKeyForText = "TextVacio"
    End Sub

#End Region

    Public WriteOnly Property Elementos() As DataTable
        Set(ByVal dtElementos As DataTable)
            ' Copy keeps the form's rows independent of later edits to the caller's table; passing
            ' Nothing throws here.
            m_dtElementos = dtElementos.Copy
        End Set
    End Property

    Public ReadOnly Property ElementosSeleccionados() As DataTable
        Get
            ' Nothing until Load runs; has rows only after Accept with at least one checked box.
            Return m_dtElementosSeleccionados
        End Get
    End Property

    Public Property ShowCancel() As Boolean
        Get
            Return m_bMostrarCancel
        End Get
        Set(ByVal Value As Boolean)
            m_bMostrarCancel = Value
        End Set
    End Property

    Public Property ShowImage() As Boolean
        Get
            Return m_bMostrarImagen
        End Get
        Set(ByVal bMostrar As Boolean)
            m_bMostrarImagen = bMostrar
        End Set
    End Property

    Public Property IconImage() As String
        Get
            Return m_sIconImage
        End Get
        Set(ByVal Value As String)
            m_sIconImage = Value
            ' Setting the key directly lets the icon change after the constructor has already
            ' called SetResourceKeys.
            PictInfo.ResourceKeyForImage = m_sIconImage
        End Set
    End Property

    Public Property Encabezado() As String
        Get
            Return m_sEncabezado
        End Get
        Set(ByVal Value As String)
            m_sEncabezado = Value
        End Set
    End Property

    Public Property Pie() As String
        Get
            Return m_sPie
        End Get
        Set(ByVal Value As String)
            m_sPie = Value
        End Set
    End Property

    Private Sub FormSeleccion_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            PictInfo.Visible = True
            PictInfo.BringToFront()
            PictInfo.Refresh()

            ' Any height applied here is replaced by the content-based height that
            ' CrearControlesCheckBox sets further down.
            If m_lHeightFormulario > 0 Then
                MyBase.Height = CInt(m_lHeightFormulario)
            End If

            If m_bMostrarCancel = True Then
                Me.btnCancelar.Visible = True
                Me.btnAceptar.Left = Me.btnAceptar.Left - 35
                Me.btnCancelar.Left = Me.btnCancelar.Left - 35
            End If

            LabelTitulo.Text = m_sTitulo
            PictInfo.Visible = m_bMostrarImagen

            ' The list and table are recreated on every Load, so each showing starts with no
            ' selection; Columns.Add with only a name creates a String column, so Ids are stored
            ' as text.
            m_oIdsElementosSeleccionados = New ArrayList

            m_dtElementosSeleccionados = New DataTable("ElementosSeleccionados")
            m_dtElementosSeleccionados.Columns.Add("Id")

            'Pintar elementos en el panel
            CrearControlesCheckBox()

            Me.BackColor = m_COLOR_FONDO
            LabelTitulo.BackColor = m_COLOR_FONDO
            WinPanel.BackColor = Color.White

            PanelCabecera.BackColor = m_COLOR_CABECERA
            ' The header panel is pinned to the top-left corner and brought in front of the other
            ' controls.
            PanelCabecera.Location = New Point(0, 0)
            PanelCabecera.BringToFront()

            Exit Sub
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        End Try
    End Sub

#Region "Métodos Públicos"

    ''' <summary>
    ''' Replaces the title and shows the form modally; the new title reaches LabelTitulo because
    ''' Load runs during ShowDialog.
    ''' </summary>
    Public Sub ShowInfo(ByVal sTitulo As String, ByVal sTexto As String)
        Try
            Me.m_sTitulo = sTitulo
            Me.ShowDialog()
            Exit Sub
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        End Try
    End Sub

#End Region

#Region "Botones"

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' No checked box is treated as a cancel, so the caller gets Cancel and an empty result
            ' table instead of OK.
            If m_oIdsElementosSeleccionados Is Nothing OrElse m_oIdsElementosSeleccionados.Count = 0 Then
                Me.DialogResult = DialogResult.Cancel
                Me.Close()
            Else
                Dim nId As Integer
                Dim drElemento As DataRow

                ' Each Id becomes one row, in the order the boxes were checked; the list is then
                ' cleared and released.
                For Each nId In m_oIdsElementosSeleccionados
                    drElemento = m_dtElementosSeleccionados.NewRow()
                    drElemento("Id") = nId
                    Call m_dtElementosSeleccionados.Rows.Add(drElemento)
                Next
                Call m_oIdsElementosSeleccionados.Clear()
                m_oIdsElementosSeleccionados = Nothing

                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Try
            ' Cancel returns DialogResult.Cancel, leaving ElementosSeleccionados with the empty
            ' table created in Load.
            m_oIdsElementosSeleccionados.Clear()
            m_oIdsElementosSeleccionados = Nothing

            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        End Try
    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Stacks an optional header, one checkbox per element and an optional footer down the panel at
    ''' x = 12, starting at y = 18. dPosY grows by 50 for the header, 77 per checkbox and 10 + 50
    ''' for the footer, and the form height becomes 180 + dPosY. Example: a header, three elements
    ''' and a footer place the boxes at y 68, 145 and 222, the footer at 309, and set the height to
    ''' 180 + 341 = 521.
    ''' </summary>
    Private Sub CrearControlesCheckBox()
        Try
            Dim dFijoX As Integer = 12
            Dim dFijoY As Integer = 18
            Dim dPosY As Integer = 0

            If m_sEncabezado <> "" Then
                Dim LabelEncabezado = New Gui.Forms.WinLabel
                LabelEncabezado.AllowChangeColor = False
                LabelEncabezado.BackColor = Color.FromArgb(251, 251, 253)
                LabelEncabezado.BorderStyle = BorderStyle.None
                LabelEncabezado.Font = New Font("Tahoma", 10.0!)
                LabelEncabezado.Location = New Point(dFijoX, dFijoY + dPosY)
                LabelEncabezado.Multiline = True
                LabelEncabezado.Name = "lblEncabezado"
                LabelEncabezado.ReadOnly = True
                LabelEncabezado.ResourceKeyForTooltip = Nothing
                LabelEncabezado.Size = New System.Drawing.Size(582, 40)
                LabelEncabezado.TabIndex = 0
                LabelEncabezado.TabStop = False
                LabelEncabezado.Text = m_sEncabezado
                WinPanel.Controls.Add(LabelEncabezado)

                dPosY = dPosY + 50
            End If

            If Not m_dtElementos Is Nothing AndAlso m_dtElementos.Rows.Count > 0 Then
                Dim CheckBoxElem As Gui.Forms.WinCheckBox

                For Each drElemento As DataRow In m_dtElementos.Rows
                    CheckBoxElem = New Gui.Forms.WinCheckBox
                    CheckBoxElem.AutoSize = False
                    CheckBoxElem.FlatStyle = FlatStyle.System
                    CheckBoxElem.Font = New Font("Tahoma", 10.0!)
                    CheckBoxElem.Location = New Point(dFijoX, dFijoY + dPosY)
                    ' The name carries the value of column 0 after the CheckBox_ prefix. The check
                    ' handler parses it back as an integer and looks boxes up through the Id
                    ' column, so column 0 must hold the integer Id.
                    CheckBoxElem.Name = NOMBRE_CHECKBOXES & drElemento.Item(0)
                    CheckBoxElem.ResourceKeyForTooltip = Nothing
                    CheckBoxElem.Size = New System.Drawing.Size(582, 70)
                    CheckBoxElem.TabIndex = 0
                    CheckBoxElem.Text = drElemento.Item(1)
                    CheckBoxElem.TextAlign = ContentAlignment.TopLeft
                    CheckBoxElem.UseVisualStyleBackColor = True
                    ' All boxes share one handler, which tells them apart only by their names.
                    AddHandler CheckBoxElem.CheckedChanged, AddressOf WinCheckBox_CheckedChanged
                    WinPanel.Controls.Add(CheckBoxElem)

                    dPosY = dPosY + 77
                Next
            Else
                ' With no elements the dialog sets Cancel and closes itself while still loading,
                ' so the caller gets Cancel without any user action.
                Me.DialogResult = DialogResult.Cancel
                Me.Close()
            End If

            If m_sPie <> "" Then
                dPosY = dPosY + 10

                Dim LabelPie = New Gui.Forms.WinLabel
                LabelPie.AllowChangeColor = False
                LabelPie.BackColor = Color.FromArgb(251, 251, 253)
                LabelPie.BorderStyle = BorderStyle.None
                LabelPie.Font = New Font("Tahoma", 10.0!)
                LabelPie.Location = New Point(dFijoX, dFijoY + dPosY)
                LabelPie.Multiline = True
                LabelPie.Name = "lblPie"
                LabelPie.ReadOnly = True
                LabelPie.ResourceKeyForTooltip = Nothing
                LabelPie.Size = New System.Drawing.Size(582, 50)
                LabelPie.TabIndex = 0
                LabelPie.TabStop = False
                LabelPie.Text = m_sPie
                WinPanel.Controls.Add(LabelPie)

                dPosY = dPosY + 50
            End If

            ' The content-based height replaces both the designer height and any height set
            ' earlier in Load.
            MyBase.Height = FormSeleccion.TAMANO_INICIAL_FORM + dPosY

            Exit Sub
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the selection list for the changed box, classifies the change, then applies it to
    ''' every other box. Checking an exclusive element unchecks and disables all the others.
    ''' Checking a non-exclusive one disables only the exclusive ones. Unchecking an exclusive one
    ''' re-enables all. Unchecking a non-exclusive one re-enables all only if no non-exclusive
    ''' element remains checked.
    ''' </summary>
    Private Sub WinCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim hayElemExcluyente As Boolean
        Try
            Dim CheckBoxModif As WinCheckBox = sender
            ' Example: a box named CheckBox_42 yields 42; a non-numeric suffix makes CInt throw,
            ' which ends in the catch blocks.
            Dim nIdModif As Integer = CInt(CheckBoxModif.Name.Substring(FormSeleccion.NOMBRE_CHECKBOXES.Length, CheckBoxModif.Name.Length - FormSeleccion.NOMBRE_CHECKBOXES.Length))
            Dim CasoCheck As CasosCheck

            'Tipo de trabajo necesario segun se seleccione o se deseleccione
            If CheckBoxModif.Checked = True Then
                If m_oIdsElementosSeleccionados.Contains(nIdModif) = False Then
                    m_oIdsElementosSeleccionados.Add(nIdModif)
                End If

                ' Select returns the rows matching the Id; if the Id is missing from the table,
                ' index 0 fails and control passes to the catch blocks.
                If m_dtElementos.Select("Id = " & nIdModif)(0).Item("Excluyente") = 1 Then
                    CasoCheck = CasosCheck.CheckExcluyente
                Else
                    CasoCheck = CasosCheck.CheckNoExcluyente
                End If
            Else
                If m_oIdsElementosSeleccionados.Contains(nIdModif) = True Then
                    m_oIdsElementosSeleccionados.Remove(nIdModif)
                End If

                If m_dtElementos.Select("Id = " & nIdModif)(0).Item("Excluyente") = 1 Then
                    CasoCheck = CasosCheck.DescheckExcluyente
                Else
                    CasoCheck = CasosCheck.DescheckNoExcluyente

                    'Comprueba si queda algún elemento no excluyente seleccionado
                    hayElemExcluyente = False
                    Dim nIdElemProc As Integer

                    ' hayElemExcluyente ends True when any still-selected Id has Excluyente = 0,
                    ' meaning a non-exclusive element is still checked. It is assigned only in
                    ' this branch and read only for DescheckNoExcluyente.
                    For Each nIdElemProc In m_oIdsElementosSeleccionados
                        If m_dtElementos.Select("Id = " & nIdElemProc)(0).Item("Excluyente") = 0 Then
                            hayElemExcluyente = True
                        End If
                    Next
                End If
            End If

            'Comprobacion de controles a actualizar segun el tipo de trabajo anterior
            Dim oControlAct As WinCheckBox
            Dim ObjControlesCollection As System.Windows.Forms.Control.ControlCollection
            Dim drElemento As DataRow

            For Each drElemento In m_dtElementos.Rows
                ' The changed box itself is skipped; other boxes are found in the panel by the
                ' same prefix-plus-Id name used when they were created.
                If drElemento("Id") <> nIdModif Then
                    ObjControlesCollection = WinPanel.Controls
                    If Not ObjControlesCollection.Item(NOMBRE_CHECKBOXES & drElemento("Id")) Is Nothing Then
                        oControlAct = ObjControlesCollection.Item(NOMBRE_CHECKBOXES & drElemento("Id"))
                        ' The handler is detached while the box is changed, so setting Checked =
                        ' False does not re-enter this method and reclassify the change; it is
                        ' reattached after the Select Case.
                        RemoveHandler oControlAct.CheckedChanged, AddressOf WinCheckBox_CheckedChanged

                        Select Case CasoCheck
                            Case CasosCheck.CheckExcluyente
                                'Desactiva todos los controles que quedan
                                oControlAct.Checked = False
                                oControlAct.Enabled = False
                            Case CasosCheck.CheckNoExcluyente
                                'Desactiva los elementos que son excluyentes
                                If drElemento("Excluyente") = 1 Then
                                    oControlAct.Enabled = False
                                End If
                            Case CasosCheck.DescheckExcluyente
                                'Activa todos los controles
                                oControlAct.Enabled = True
                            Case CasosCheck.DescheckNoExcluyente
                                'Activa todos los controles si no queda ningún elemento no excluyente seleccionado
                                If Not hayElemExcluyente Then
                                    oControlAct.Enabled = True
                                End If
                        End Select

                        AddHandler oControlAct.CheckedChanged, AddressOf WinCheckBox_CheckedChanged
                    End If
                End If
            Next

            Exit Sub
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        End Try
    End Sub

#End Region


End Class
