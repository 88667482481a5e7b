' Shows a modal dialog where the user classifies modifications and turns that choice into a short
' bracketed code and a longer localized text. The choices are: they affect the building (and then
' whether they are substantial or not), they do not affect it, or they add documentation. On Load
' the form builds a three-row tree, and each row carries a CheckBox or RadioButton plus a link
' label whose description is truncated to fit its column; clicking the link shows the full text.
' Checkbox and radio events keep five Boolean fields in step with the controls, making the two
' building options exclusive and enabling the substantial choices only under the first. The caller
' may preset those flags before showing the form, because the tree reads them when built, and
' reads RespuestaCorta and RespuestaLarga after an OK result.
Imports SolteVan.ComponentesDeServidor.Entidades
Imports System.Windows.Forms
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Avisos
Imports Gui.Forms
Imports Gui.Forms.WinForm
Imports WinControls.ListView
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Avisos

''' <summary>
''' Dialog form; the Boolean properties act both as the initial state shown in the tree and as the
''' user's final selection.
''' </summary>
Public Class FormDocumentoTipoModificaciones
    Implements IResourceKeys

    ''' <summary>
    ''' Holds the tree typed as ContainerListView, so GeneralArbol can set its look and bracket the
    ''' node building with BeginUpdate and EndUpdate.
    ''' </summary>
    Private ContainerListViewModificaciones As ContainerListView = Nothing

#Region "Constructor"
    ''' <summary>
    ''' InitializeComponent must run first, because SetResourceKeys assigns keys to the accept and
    ''' cancel buttons that it creates.
    ''' </summary>
    Public Sub New()

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' Establecer Resource Keys en el nuevo formulario
        SetResourceKeys()

        ' Change Color
        ChangeColor()

    End Sub

#End Region

#Region "Implementación de la interfaz IResourceKeys"

    ''' <summary>
    ''' Overridable, so a derived form can choose its own keys.
    ''' </summary>
    Public Overridable Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        ' The title key is filled only when still empty, so a key assigned earlier is kept.
        If ResourceKeyForText = "" Then ResourceKeyForText = "TextModificacionesDocumentacionVisada"
        WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        WinButtonCancelar.ResourceKeyForText = "TextCancel"
    End Sub

#End Region

#Region "Propiedades"
    ''' <summary>
    ''' True when the user picks modifications that affect the building; exclusive with
    ''' m_bNoAfectanEdificacion through TreeModificaciones_CheckedChanged.
    ''' </summary>
    Private m_bAfectanEdificacion As Boolean = False
    Public Property AfectanEdificacion() As Boolean
        Get
            Return m_bAfectanEdificacion
        End Get
        Set(ByVal Value As Boolean)
            m_bAfectanEdificacion = Value
        End Set
    End Property

    ''' <summary>
    ''' True when the modifications do not affect the building; checking it clears
    ''' m_bAfectanEdificacion and both substantial flags.
    ''' </summary>
    Private m_bNoAfectanEdificacion As Boolean = False
    Public Property NoAfectanEdificacion() As Boolean
        Get
            Return m_bNoAfectanEdificacion
        End Get
        Set(ByVal Value As Boolean)
            m_bNoAfectanEdificacion = Value
        End Set
    End Property

    ''' <summary>
    ''' Independent of the other two top-level options; set directly from its checkbox.
    ''' </summary>
    Private m_bDocumentacionAdicional As Boolean = False
    Public Property DocumentacionAdicional() As Boolean
        Get
            Return m_bDocumentacionAdicional
        End Get
        Set(ByVal Value As Boolean)
            m_bDocumentacionAdicional = Value
        End Set
    End Property

    ''' <summary>
    ''' Meaningful only when m_bAfectanEdificacion is True; it is reset to False each time either
    ''' building checkbox changes.
    ''' </summary>
    Private m_bSustanciales As Boolean = False
    Public Property CambiosSustanciales() As Boolean
        Get
            Return m_bSustanciales
        End Get
        Set(ByVal Value As Boolean)
            m_bSustanciales = Value
        End Set
    End Property

    ''' <summary>
    ''' Counterpart of m_bSustanciales; the radio handler keeps the two opposite after any radio
    ''' event.
    ''' </summary>
    Private m_bNoSustanciales As Boolean = False
    Public Property CambiosNoSustanciales() As Boolean
        Get
            Return m_bNoSustanciales
        End Get
        Set(ByVal Value As Boolean)
            m_bNoSustanciales = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled only by WinButtonAceptar_Click, so it stays empty when the dialog is cancelled.
    ''' </summary>
    Private m_sRespuestaCorta As String = ""
    Public ReadOnly Property RespuestaCorta() As String
        Get
            Return m_sRespuestaCorta
        End Get
    End Property

    ''' <summary>
    ''' Localized counterpart of m_sRespuestaCorta, filled at the same moment.
    ''' </summary>
    Private m_sRespuestaLarga As String = ""
    Public ReadOnly Property RespuestaLarga() As String
        Get
            Return m_sRespuestaLarga
        End Get
    End Property
#End Region

#Region "Métodos privados"
    ''' <summary>
    ''' The tree is built on Load rather than in the constructor, so flags a caller sets between
    ''' construction and ShowDialog are reflected in the initial checks.
    ''' </summary>
    Private Sub FormDocumentoTipoModificaciones_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Error pattern used by every handler here: an exception already logged is rethrown
        ' untouched so it is not logged twice, and any other is logged remotely and replaced by a
        ' LogSavedException.
        Try
            GeneralArbol()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Validates the flags, encodes them into the short and long answers and closes with OK; on a
    ''' validation failure the form stays open and nothing is stored.
    ''' </summary>
    Protected Overridable Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            ' At least one of the three top-level options must be chosen.
            If m_bAfectanEdificacion = False AndAlso m_bNoAfectanEdificacion = False AndAlso m_bDocumentacionAdicional = False Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextSeleccionarModificacion"))
                Exit Sub
            End If
            ' When the building option is chosen, one of the substantial radios must also be set,
            ' because the checkbox handler clears both flags on every toggle.
            If m_bAfectanEdificacion = True AndAlso m_bSustanciales = False AndAlso m_bNoSustanciales = False Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextSeleccionarModificacionSustanciales"))
                Exit Sub
            End If

            ' The short code is built from segments: for example, building affected, substantial
            ' and additional documentation gives "[m" + ".e." + "s" + ".da" + "]" = "[m.e.s.da]",
            ' while not affected alone gives "[m.ne]".
            Dim sRespuestaCorta As String = "[m"
            Dim sRespuestaLarga As String = ""
            ' If both building flags were preset to True by the caller, both segments are appended
            ' in this order, since only the UI handlers keep them exclusive.
            If m_bAfectanEdificacion = True Then
                sRespuestaCorta &= ".e."
                sRespuestaLarga &= ResourcesPool.GetString("TextModificacionesAfectanEdificacion") & " "
                If m_bSustanciales = True Then
                    sRespuestaCorta &= "s"
                    sRespuestaLarga &= ResourcesPool.GetString("TextSustanciales") & " "
                Else
                    sRespuestaCorta &= "ns"
                    sRespuestaLarga &= ResourcesPool.GetString("TextNoSustanciales") & " "
                End If
            End If
            If m_bNoAfectanEdificacion = True Then
                sRespuestaCorta &= ".ne"
                sRespuestaLarga &= ResourcesPool.GetString("TextModificacionesNoAfectanEdificacion") & " "
            End If
            If m_bDocumentacionAdicional = True Then
                sRespuestaCorta &= ".da"
                ' The additional documentation text is joined with the TextYMinus resource only
                ' when earlier text exists, so on its own it starts the answer with no connector.
                If sRespuestaLarga = "" Then
                    sRespuestaLarga &= ResourcesPool.GetString("TextDocumentacionAdicional") & " "
                Else
                    sRespuestaLarga &= ResourcesPool.GetString("TextYMinus") & ResourcesPool.GetString("TextDocumentacionAdicional")
                End If
            End If
            sRespuestaCorta &= "]"
            ' The answers are stored only after the whole string is built, so a failure above
            ' leaves the previous values untouched.
            m_sRespuestaCorta = sRespuestaCorta
            m_sRespuestaLarga = sRespuestaLarga
            ' Setting DialogResult before Close lets the caller of ShowDialog receive OK.
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Cancelling leaves the flags as the user left them but does not refresh the two answers.
    ''' </summary>
    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            DialogResult = DialogResult.Cancel
            Close()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Handles both substantial radios: the radio's Tag holds its node's FullPath, GetItemAt finds
    ''' the node again, and the node's Tag says which option it is.
    ''' </summary>
    Private Sub TreeModificaciones_rbtCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim rbtSender As RadioButton = sender
            Dim NodoTreeList As TreeListNode = CType(TreeModificaciones.GetItemAt(rbtSender.Tag), TreeListNode)
            Dim eTipoSeleccion As Selecciones = NodoTreeList.Tag
            Select Case eTipoSeleccion
                Case Selecciones.Sustanciales
                    ' The other flag is always set to the opposite, so after any radio event
                    ' exactly one of the two substantial flags is True, whatever the other radio
                    ' currently shows.
                    m_bSustanciales = rbtSender.Checked
                    m_bNoSustanciales = Not m_bSustanciales
                Case Selecciones.NoSustanciales
                    m_bNoSustanciales = rbtSender.Checked
                    m_bSustanciales = Not m_bNoSustanciales
            End Select
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Handles the three top-level checkboxes, finding the node through the checkbox Tag the same
    ''' way as the radio handler.
    ''' </summary>
    Private Sub TreeModificaciones_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim cbxSender As CheckBox = sender
            Dim NodoTreeList As TreeListNode = CType(TreeModificaciones.GetItemAt(cbxSender.Tag), TreeListNode)
            Dim eTipoSeleccion As Selecciones = NodoTreeList.Tag

            Select Case eTipoSeleccion
                ' Checking or unchecking the building checkbox walks every top-level node: it
                ' mirrors its own box, unchecks the not-affected option, and enables and clears
                ' the substantial radios.
                Case Selecciones.AfectanEdif
                    Dim NodoTreeListPadre As TreeListNode
                    Dim NodoTreeListHijo As TreeListNode
                    Dim eTipoNodoPadre As Selecciones
                    Dim cbxNodoPadre As CheckBox
                    Dim eTipoNodoHijo As Selecciones
                    Dim rbtNodoHijo As RadioButton
                    For Each NodoTreeListPadre In TreeModificaciones.Nodes
                        eTipoNodoPadre = NodoTreeListPadre.Tag
                        ' Casting SubItems(0) to CheckBox relies on GeneralArbol putting a
                        ' CheckBox first in every top-level row.
                        cbxNodoPadre = NodoTreeListPadre.SubItems(0).Control
                        ' The handler is detached while Checked is set in code, since that
                        ' assignment raises CheckedChanged and would re-enter this method.
                        RemoveHandler cbxNodoPadre.CheckedChanged, AddressOf TreeModificaciones_CheckedChanged
                        Select Case eTipoNodoPadre
                            Case Selecciones.AfectanEdif
                                cbxNodoPadre.Checked = cbxSender.Checked
                                m_bAfectanEdificacion = cbxSender.Checked
                                ' The radios are cleared on every toggle, so each time the
                                ' building option is checked the user must choose substantial or
                                ' not again before Aceptar accepts.
                                For Each NodoTreeListHijo In NodoTreeListPadre.Nodes
                                    eTipoNodoHijo = NodoTreeListHijo.Tag
                                    ' Child rows carry a RadioButton as their first subitem, set
                                    ' up in GeneralArbol.
                                    rbtNodoHijo = NodoTreeListHijo.SubItems(0).Control
                                    RemoveHandler rbtNodoHijo.CheckedChanged, AddressOf TreeModificaciones_rbtCheckedChanged
                                    Select Case eTipoNodoHijo
                                        Case Selecciones.Sustanciales
                                            rbtNodoHijo.Enabled = cbxSender.Checked
                                            rbtNodoHijo.Checked = False
                                            m_bSustanciales = False
                                        Case Selecciones.NoSustanciales
                                            rbtNodoHijo.Enabled = cbxSender.Checked
                                            rbtNodoHijo.Checked = False
                                            m_bNoSustanciales = False
                                    End Select
                                    AddHandler rbtNodoHijo.CheckedChanged, AddressOf TreeModificaciones_rbtCheckedChanged
                                Next
                            ' Unchecking the opposite option is what makes the two building
                            ' options mutually exclusive; both may still end up unchecked.
                            Case Selecciones.NoAfectanEdif
                                cbxNodoPadre.Checked = False
                                m_bNoAfectanEdificacion = False
                            ' The additional documentation row is left as it is; only its handler
                            ' is detached and reattached.
                            Case Selecciones.DocAdicional
                        End Select
                        AddHandler cbxNodoPadre.CheckedChanged, AddressOf TreeModificaciones_CheckedChanged
                    Next
                ' Mirror of the building branch: the building option is unchecked, its radios are
                ' disabled and cleared, and this checkbox's state goes to m_bNoAfectanEdificacion.
                Case Selecciones.NoAfectanEdif
                    Dim NodoTreeListPadre As TreeListNode
                    Dim NodoTreeListHijo As TreeListNode
                    Dim eTipoNodoPadre As Selecciones
                    Dim cbxNodoPadre As CheckBox
                    Dim eTipoNodoHijo As Selecciones
                    Dim rbtNodoHijo As RadioButton
                    For Each NodoTreeListPadre In TreeModificaciones.Nodes
                        eTipoNodoPadre = NodoTreeListPadre.Tag
                        cbxNodoPadre = NodoTreeListPadre.SubItems(0).Control
                        RemoveHandler cbxNodoPadre.CheckedChanged, AddressOf TreeModificaciones_CheckedChanged
                        Select Case eTipoNodoPadre
                            Case Selecciones.AfectanEdif
                                cbxNodoPadre.Checked = False
                                m_bAfectanEdificacion = False
                                For Each NodoTreeListHijo In NodoTreeListPadre.Nodes
                                    eTipoNodoHijo = NodoTreeListHijo.Tag
                                    rbtNodoHijo = NodoTreeListHijo.SubItems(0).Control
                                    RemoveHandler rbtNodoHijo.CheckedChanged, AddressOf TreeModificaciones_rbtCheckedChanged
                                    Select Case eTipoNodoHijo
                                        Case Selecciones.Sustanciales
                                            rbtNodoHijo.Enabled = False
                                            rbtNodoHijo.Checked = False
                                            m_bSustanciales = False
                                        Case Selecciones.NoSustanciales
                                            rbtNodoHijo.Enabled = False
                                            rbtNodoHijo.Checked = False
                                            m_bNoSustanciales = False
                                    End Select
                                    AddHandler rbtNodoHijo.CheckedChanged, AddressOf TreeModificaciones_rbtCheckedChanged
                                Next
                            Case Selecciones.NoAfectanEdif
                                cbxNodoPadre.Checked = cbxSender.Checked
                                m_bNoAfectanEdificacion = cbxSender.Checked
                            Case Selecciones.DocAdicional
                        End Select
                        AddHandler cbxNodoPadre.CheckedChanged, AddressOf TreeModificaciones_CheckedChanged
                    Next
                ' Additional documentation has no interaction with the other rows, so only its
                ' flag changes.
                Case Selecciones.DocAdicional
                    m_bDocumentacionAdicional = cbxSender.Checked
            End Select
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Each link label keeps the full description in its Tag while its Text shows the truncated
    ''' version; clicking opens it whole in an information dialog.
    ''' </summary>
    Private Sub LinkDescripcion_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            Dim linklabelCausa As Gui.Forms.WinLinkLabel = sender
            Dim sDescripcion As String = linklabelCausa.Tag
            Dim FormInformacion As New Generic.UtilityForms.FormInformacion("", sDescripcion)
            FormInformacion.ShowCheck = False
            FormInformacion.ShowCancel = False
            FormInformacion.ShowIcon = True
            ' Fixed height so long descriptions have room without resizing the form.
            FormInformacion.Height = 400
            FormInformacion.ChangeColor()
            FormInformacion.ChangeLanguage(ResourcesPool.Manager)
            ' The dialog is modal; it is disposed only after it closes, and this form is refreshed
            ' to repaint the area it covered.
            FormInformacion.ShowDialog()
            Me.Refresh()
            FormInformacion.Dispose()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    Private Sub TreeModificaciones_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeModificaciones.GotFocus
        Try
            'Al darle el foco al arbol de opciones, le damos el foco al boton aceptar
            WinButtonAceptar.Focus()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub
#End Region

#Region "Control arbol"
    ''' <summary>
    ''' Builds the three-column tree: node text, selection control, and description link, with each
    ''' row's controls reflecting the current flags.
    ''' </summary>
    Private Sub GeneralArbol()
        Try
            'Los arboles en estos mstros siempre van a ser de checkboxs
            TreeModificaciones.Columns.Clear()
            TreeModificaciones.ShowPlusMinus = False

            ContainerListViewModificaciones = Nothing
            ContainerListViewModificaciones = TreeModificaciones
            ' The tree's own checkboxes are turned off because selection uses the CheckBox and
            ' RadioButton controls placed in each row.
            ContainerListViewModificaciones.CheckBoxes = False
            ContainerListViewModificaciones.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            ContainerListViewModificaciones.BorderVisible = True
            ContainerListViewModificaciones.GridLinesTree = True
            ContainerListViewModificaciones.RowHeight = 17
            ContainerListViewModificaciones.RowSelectColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            ContainerListViewModificaciones.VisualStyles = False
            ContainerListViewModificaciones.ColumnHeaderColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            ContainerListViewModificaciones.ColumnHeaderTipoBoton = False
            ' Node building happens between BeginUpdate and EndUpdate so the tree does not repaint
            ' for each added row.
            ContainerListViewModificaciones.BeginUpdate()

            Dim colTextoCausa As ContainerColumnHeader
            Dim colSeleccion As ContainerColumnHeader
            With TreeModificaciones.Columns
                'Columnas que aparecen en el arbol
                .Add("", TreeModificaciones.Size.Width \ 4, HorizontalAlignment.Center)
                colSeleccion = New ContainerColumnHeader("", 30, HorizontalAlignment.Center)
                .Add(colSeleccion)
                colTextoCausa = New ContainerColumnHeader("", 3 * (TreeModificaciones.Size.Width \ 4) - 30)
                .Add(colTextoCausa)
            End With

            'Afectan edificacion
            Dim NodoNivelAfectanEdificacion As New TreeListNode(ResourcesPool.GetString("TextWizardModificacionesAfectanEdificacion"))
            NodoNivelAfectanEdificacion.CheckBoxVisible = False
            ' The Selecciones value in each node's Tag is what both change handlers switch on.
            NodoNivelAfectanEdificacion.Tag = Selecciones.AfectanEdif
            Dim cbxNodoModificacionesAfectanEdificacion As New System.Windows.Forms.CheckBox()
            cbxNodoModificacionesAfectanEdificacion.Text = ""
            cbxNodoModificacionesAfectanEdificacion.Checked = m_bAfectanEdificacion
            cbxNodoModificacionesAfectanEdificacion.Enabled = True
            cbxNodoModificacionesAfectanEdificacion.CheckAlign = ContentAlignment.MiddleLeft
            ' The checkbox stores its node's FullPath so the handlers can locate the node with
            ' GetItemAt.
            cbxNodoModificacionesAfectanEdificacion.Tag = NodoNivelAfectanEdificacion.FullPath
            AddHandler cbxNodoModificacionesAfectanEdificacion.CheckedChanged, AddressOf TreeModificaciones_CheckedChanged
            ' The selection control must be added before the link label so it is SubItems(0), as
            ' the checkbox handler expects.
            NodoNivelAfectanEdificacion.SubItems.Add(cbxNodoModificacionesAfectanEdificacion)
            Dim lbxNivelAfectanEdificacionDescripcion As New Gui.Forms.WinLinkLabel
            Dim sDescripcionAfectanEdificacion As String = ResourcesPool.GetString("TextWizardModificacionesAfectanEdificacionDescripcion")
            ' The untruncated text goes into the Tag before the Text is shortened, so the link can
            ' still show all of it.
            lbxNivelAfectanEdificacionDescripcion.Tag = sDescripcionAfectanEdificacion
            lbxNivelAfectanEdificacionDescripcion.Font = colTextoCausa.Font
            AddHandler lbxNivelAfectanEdificacionDescripcion.LinkClicked, AddressOf LinkDescripcion_LinkClicked
            ' Truncation is measured against the description column width with that column's font,
            ' which is also given to the label.
            sDescripcionAfectanEdificacion = TruncarTextoControl(sDescripcionAfectanEdificacion, colTextoCausa.Font, colTextoCausa.Width, lbxNivelAfectanEdificacionDescripcion)
            lbxNivelAfectanEdificacionDescripcion.Text = sDescripcionAfectanEdificacion
            NodoNivelAfectanEdificacion.SubItems.Add(lbxNivelAfectanEdificacionDescripcion)
            'Sustanciales
            Dim NodoNivelSustanciales As TreeListNode = NodoNivelAfectanEdificacion.Nodes.Add(ResourcesPool.GetString("TextSustanciales"))
            NodoNivelSustanciales.Tag = Selecciones.Sustanciales
            Dim rbtNodoSustanciales As New System.Windows.Forms.RadioButton()
            rbtNodoSustanciales.Text = ""
            rbtNodoSustanciales.Checked = m_bSustanciales
            ' The substantial radios start enabled only when the building option is already
            ' preset, matching what the checkbox handler does later.
            rbtNodoSustanciales.Enabled = m_bAfectanEdificacion
            rbtNodoSustanciales.CheckAlign = ContentAlignment.MiddleCenter
            ' Each radio also stores its node's FullPath, which the radio handler uses to find the
            ' node.
            rbtNodoSustanciales.Tag = NodoNivelSustanciales.FullPath
            AddHandler rbtNodoSustanciales.CheckedChanged, AddressOf TreeModificaciones_rbtCheckedChanged
            NodoNivelSustanciales.SubItems.Add(rbtNodoSustanciales)
            Dim lbxNodoSustancialesDescripcion As New Gui.Forms.WinLinkLabel
            Dim sDescripcionSustanciales As String = ResourcesPool.GetString("TextSustancialesDescripcion")
            lbxNodoSustancialesDescripcion.Tag = sDescripcionSustanciales
            lbxNodoSustancialesDescripcion.Font = colTextoCausa.Font
            AddHandler lbxNodoSustancialesDescripcion.LinkClicked, AddressOf LinkDescripcion_LinkClicked
            sDescripcionSustanciales = TruncarTextoControl(sDescripcionSustanciales, colTextoCausa.Font, colTextoCausa.Width, lbxNodoSustancialesDescripcion)
            lbxNodoSustancialesDescripcion.Text = sDescripcionSustanciales
            NodoNivelSustanciales.SubItems.Add(lbxNodoSustancialesDescripcion)
            'No sustanciales
            Dim NodoNivelNoSustanciales As TreeListNode = NodoNivelAfectanEdificacion.Nodes.Add(ResourcesPool.GetString("TextNoSustanciales"))
            NodoNivelNoSustanciales.Tag = Selecciones.NoSustanciales
            Dim rbtNodoNoSustanciales As New System.Windows.Forms.RadioButton()
            rbtNodoNoSustanciales.Text = ""
            rbtNodoNoSustanciales.Checked = m_bNoSustanciales
            rbtNodoNoSustanciales.Enabled = m_bAfectanEdificacion
            rbtNodoNoSustanciales.CheckAlign = ContentAlignment.MiddleCenter
            rbtNodoNoSustanciales.Tag = NodoNivelNoSustanciales.FullPath
            AddHandler rbtNodoNoSustanciales.CheckedChanged, AddressOf TreeModificaciones_rbtCheckedChanged
            NodoNivelNoSustanciales.SubItems.Add(rbtNodoNoSustanciales)
            Dim lbxNodoNoSustancialesDescripcion As New Gui.Forms.WinLinkLabel
            Dim sDescripcionNoSustanciales As String = ResourcesPool.GetString("TextNoSustancialesDescripcion")
            lbxNodoNoSustancialesDescripcion.Tag = sDescripcionNoSustanciales
            lbxNodoNoSustancialesDescripcion.Font = colTextoCausa.Font
            AddHandler lbxNodoNoSustancialesDescripcion.LinkClicked, AddressOf LinkDescripcion_LinkClicked
            sDescripcionNoSustanciales = TruncarTextoControl(sDescripcionNoSustanciales, colTextoCausa.Font, colTextoCausa.Width, lbxNodoNoSustancialesDescripcion)
            lbxNodoNoSustancialesDescripcion.Text = sDescripcionNoSustanciales
            NodoNivelNoSustanciales.SubItems.Add(lbxNodoNoSustancialesDescripcion)
            'Nodo
            TreeModificaciones.Nodes.Add(NodoNivelAfectanEdificacion)

            'No afectan edificacion
            Dim NodoNivelNoAfectanEdificacion As New TreeListNode(ResourcesPool.GetString("TextWizardModificacionesNoAfectanEdificacion"))
            NodoNivelNoAfectanEdificacion.CheckBoxVisible = False
            NodoNivelNoAfectanEdificacion.Tag = Selecciones.NoAfectanEdif
            Dim cbxNodoModificacionesNoAfectanEdificacion As New System.Windows.Forms.CheckBox()
            cbxNodoModificacionesNoAfectanEdificacion.Text = ""
            cbxNodoModificacionesNoAfectanEdificacion.Checked = m_bNoAfectanEdificacion
            cbxNodoModificacionesNoAfectanEdificacion.Enabled = True
            cbxNodoModificacionesNoAfectanEdificacion.CheckAlign = ContentAlignment.MiddleLeft
            cbxNodoModificacionesNoAfectanEdificacion.Tag = NodoNivelNoAfectanEdificacion.FullPath
            AddHandler cbxNodoModificacionesNoAfectanEdificacion.CheckedChanged, AddressOf TreeModificaciones_CheckedChanged
            NodoNivelNoAfectanEdificacion.SubItems.Add(cbxNodoModificacionesNoAfectanEdificacion)
            Dim lbxNivelNoAfectanEdificacionDescripcion As New Gui.Forms.WinLinkLabel
            Dim sNivelNoAfectanEdificacionDescripcion As String = ResourcesPool.GetString("TextWizardModificacionesNoAfectanEdificacionDescripcion")
            lbxNivelNoAfectanEdificacionDescripcion.Tag = sNivelNoAfectanEdificacionDescripcion
            lbxNivelNoAfectanEdificacionDescripcion.Font = colTextoCausa.Font
            AddHandler lbxNivelNoAfectanEdificacionDescripcion.LinkClicked, AddressOf LinkDescripcion_LinkClicked
            sNivelNoAfectanEdificacionDescripcion = TruncarTextoControl(sNivelNoAfectanEdificacionDescripcion, colTextoCausa.Font, colTextoCausa.Width, lbxNivelNoAfectanEdificacionDescripcion)
            lbxNivelNoAfectanEdificacionDescripcion.Text = sNivelNoAfectanEdificacionDescripcion
            NodoNivelNoAfectanEdificacion.SubItems.Add(lbxNivelNoAfectanEdificacionDescripcion)
            'Nodo
            TreeModificaciones.Nodes.Add(NodoNivelNoAfectanEdificacion)

            'Documentacion Adicional 
            Dim NodoNivelDocAdicional As New TreeListNode(ResourcesPool.GetString("TextDocAdicional"))
            NodoNivelDocAdicional.CheckBoxVisible = False
            NodoNivelDocAdicional.Tag = Selecciones.DocAdicional
            Dim cbxNodoDocAdicional As New System.Windows.Forms.CheckBox()
            cbxNodoDocAdicional.Text = ""
            cbxNodoDocAdicional.Checked = m_bDocumentacionAdicional
            cbxNodoDocAdicional.Enabled = True
            cbxNodoDocAdicional.CheckAlign = ContentAlignment.MiddleLeft
            cbxNodoDocAdicional.Tag = NodoNivelDocAdicional.FullPath
            AddHandler cbxNodoDocAdicional.CheckedChanged, AddressOf TreeModificaciones_CheckedChanged
            NodoNivelDocAdicional.SubItems.Add(cbxNodoDocAdicional)
            Dim lbxNivelDocAdicionalEdificacionDescripcion As New Gui.Forms.WinLinkLabel
            Dim sNivelDocAdicionalDescripcion As String = ResourcesPool.GetString("TextDocAdicionalDescripcion")
            lbxNivelDocAdicionalEdificacionDescripcion.Tag = sNivelDocAdicionalDescripcion
            lbxNivelDocAdicionalEdificacionDescripcion.Font = colTextoCausa.Font
            AddHandler lbxNivelDocAdicionalEdificacionDescripcion.LinkClicked, AddressOf LinkDescripcion_LinkClicked
            sNivelDocAdicionalDescripcion = TruncarTextoControl(sNivelDocAdicionalDescripcion, colTextoCausa.Font, colTextoCausa.Width, lbxNivelDocAdicionalEdificacionDescripcion)
            lbxNivelDocAdicionalEdificacionDescripcion.Text = sNivelDocAdicionalDescripcion
            NodoNivelDocAdicional.SubItems.Add(lbxNivelDocAdicionalEdificacionDescripcion)
            'Nodo
            TreeModificaciones.Nodes.Add(NodoNivelDocAdicional)

            TreeModificaciones.GridLines = ContainerListView.GridLineSelections.Both
            TreeModificaciones.ShowRootLines = False
            ' One-click activation lets a single click on a row toggle its selection control.
            TreeModificaciones.CheckBoxSelection = ItemActivation.OneClick
            ' Expanding everything keeps the substantial radios visible, since plus/minus signs
            ' are hidden and the user could not expand the node otherwise.
            TreeModificaciones.ExpandAll()

            ContainerListViewModificaciones.EndUpdate()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Shortens sTexto until its measured width fits iAnchoControl pixels. When anything was cut,
    ''' the result ends with "... [+]" to show that the full text opens on click. Text that already
    ''' fits is returned whole. It measures with a Graphics of oControl, released at the end.
    ''' </summary>
    Private Function TruncarTextoControl(ByVal sTexto As String, ByVal oFuente As Font, ByVal iAnchoControl As Integer, ByVal oControl As Control) As String
        ' The Graphics is created from the label that will show the text, and the Finally block
        ' disposes of it on every path.
        Dim oControlGrafico As System.Drawing.Graphics = Nothing
        Dim sTruncarTexto As String = String.Empty
        Dim sizeForma As SizeF
        ' Starts at -1 for every call, so measurement below decides the length.
        Dim iCharOrText As Integer = -1
        Dim iWidth As Integer
        Dim iRealLengthOrText As Integer

        Try
            oControlGrafico = oControl.CreateGraphics
            'Si no esta inicializada la columna en la que estamos trabajando, lo calculamos
            'Si ya se ha calculado la primera fila, buscamos directamente en la columna actual, y no la recalculamos
            If iCharOrText > 0 AndAlso sTexto.Length > iCharOrText Then
                'Esto nos indica que en la estructura hay una columna fija
                iRealLengthOrText = iCharOrText
            Else
                'Calculamos el ancho en pixels
                sizeForma = oControlGrafico.MeasureString(sTexto, oFuente)
                ' CInt rounds the measured float width to whole pixels for the comparison with the
                ' column width.
                iWidth = CInt(sizeForma.Width)

                'Empezamos recalculando dicho ancho hasta que quepa en la columna
                'Empezamos a restar caracter por caracter hasta que
                'que el texto quepa en la celda
                iRealLengthOrText = sTexto.Length
                ' Each pass measures the current prefix and then shortens it by one character,
                ' stopping once the last measured prefix fits or nothing is left. For example, a
                ' 10-character text of 120 pixels in a 100-pixel column with prefixes measuring
                ' 108 and 96 ends with iRealLengthOrText at 7.
                While iRealLengthOrText > 0 AndAlso iWidth > iAnchoControl
                    sizeForma = oControlGrafico.MeasureString(sTexto.Substring(0, iRealLengthOrText), oFuente)
                    iWidth = CInt(sizeForma.Width)
                    iRealLengthOrText -= 1
                End While
            End If

            'Si la longitud del texto real de la forma es menor que el texto normal, truncamos
            If iRealLengthOrText < sTexto.Length Then
                ' Seven is the length of "... [+]", so the truncated result keeps the length
                ' iRealLengthOrText: 30 fitting characters give the first 23 characters plus the
                ' marker.
                Dim i As Integer = iRealLengthOrText - 7
                If i > 0 Then
                    sTruncarTexto = sTexto.Substring(0, i) & "... [+]"
                Else
                    ' When too few characters fit to leave room for the marker, the first
                    ' character is still kept, so the label is never just the marker.
                    sTruncarTexto = sTexto.Substring(0, 1) & "... [+]"
                End If
            Else
                ' Here the whole text fits, so the full string is returned; an empty text measures
                ' zero and comes back empty.
                sTruncarTexto = sTexto.Substring(0, iRealLengthOrText)
            End If
            Return sTruncarTexto
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If oControlGrafico IsNot Nothing Then oControlGrafico.Dispose()
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Identifies each tree row's meaning through the node Tag; top-level rows use the first three
    ''' values and the children of the building row use the last two.
    ''' </summary>
    Private Enum Selecciones
        AfectanEdif
        NoAfectanEdif
        DocAdicional
        Sustanciales
        NoSustanciales
    End Enum

End Class
