' Drives the predefined texts window. A combo of text types, loaded from the client cache in the
' current language, chooses which texts are fetched into the list. The row picked in the list sets
' the id, name and format that the edit and delete menu actions use. Load must run first so the
' combo has a data source, and each type change reloads the list and disables edit and delete
' until a text is picked again. Editor windows are not shown here but handed to the host through
' FormShow. Unexpected exceptions are logged remotely and rethrown as LogSavedException, while an
' already logged LogSavedException passes through unchanged, so each error is logged once.
Imports Gui.Forms
Imports Generic.DataManager
Imports SolteVan.ComponentesDeServidor
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Client

Friend Class FormTextosPredefinidosCode

    Private m_frmMeFormTextosPredefinidos As FormTextosPredefinidos
    ''' <summary>
    ''' Holds the full rows returned for the current type, including columns hidden from the list;
    ''' the selection handler reads these rows by the list item's position.
    ''' </summary>
    Private m_dSetTextos As DataSet
    ''' <summary>
    ''' These three keep the values of the last selected list row and are written only by
    ''' ListViewTextos_SelectedIndexChanged.
    ''' </summary>
    Private m_iId_Texto_Seleccionado As Integer
    Private m_iId_Formato As Integer
    Private m_sNombreTexto As String
    Private m_dSetTiposTextos As DataSet
    ''' <summary>
    ''' Copied from the combo on each type change, passed to the editor and kept across a language
    ''' change.
    ''' </summary>
    Private m_iTipoTextoSeleccionado As Integer
    Private Const TIPOS_TEXTOS_PREDEFINIDOS As String = "TIPOS_Textos_Predefinidos"

#Region "Events"
    ''' <summary>
    ''' The host is expected to show the given form; both callers pass True as the second argument.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Only keeps the form reference; no data is loaded until FormTextosPredefinidos_Load.
    ''' </summary>
    Public Sub New(ByRef frmFormTextosPredefinidos As FormTextosPredefinidos)
        MyBase.New()
        Try
            m_frmMeFormTextosPredefinidos = frmFormTextosPredefinidos
        Catch oEx As LogSavedException
            Throw

        Catch oEx As Exception
            'Pasamos la excepción generada al Log
            LogClient.SaveErrorInRemoteLogFile(oEx)

            Throw New LogSavedException()

        End Try

    End Sub
#End Region

#Region "Métodos"
    ''' <summary>
    ''' Filling the combo is the only initial step; the list itself is loaded when the combo's
    ''' selected value changes.
    ''' </summary>
    Friend Sub FormTextosPredefinidos_Load()
        Try

            'Cargar datos iniciales
            CargarComboTipos()


        Catch oEx As LogSavedException
            Throw

        Catch oEx As Exception
            'Pasamos la excepción generada al Log
            LogClient.SaveErrorInRemoteLogFile(oEx)

            Throw New LogSavedException()

        End Try

    End Sub

    Friend Sub MenuEliminar()
        Dim oTextoPredefinido As TextosPredefinidos
        Try
            If m_frmMeFormTextosPredefinidos.WinListViewTextos.SelectedItems.Count > 0 Then

                oTextoPredefinido = New TextosPredefinidos
                ' Deletes using the id from the last list selection and the type now chosen in the
                ' combo, then reloads the list so the removed text disappears.
                oTextoPredefinido.EliminaTextoPredefinido(m_iId_Texto_Seleccionado, m_frmMeFormTextosPredefinidos.WinComboBoxTipos.SelectedValue)
                CargarListaNombreDeTextos()

            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextDebeSeleccionarTexto"))
            End If

        Catch oEx As LogSavedException
            Throw

        Catch oEx As Exception
            'Pasamos la excepción generada al Log
            LogClient.SaveErrorInRemoteLogFile(oEx)

            Throw New LogSavedException()

        Finally
            oTextoPredefinido = Nothing
        End Try


    End Sub

    Friend Sub MenuEditar()
        Dim dEncriptador As TiposFormatoTexto
        Dim oForm As FormEditorTextosPredefinidos
        Dim oTextoPredefinido As TextosPredefinidos
        Dim sHTML As String

        Try
            If m_frmMeFormTextosPredefinidos.WinListViewTextos.SelectedItems.Count > 0 Then
                'Obtenemos el código html del texto predefinido.
                oTextoPredefinido = New TextosPredefinidos
                ' The HTML is fetched fresh from the service each time rather than kept in
                ' m_dSetTextos, which only carries id, name and format.
                sHTML = oTextoPredefinido.GetTextoPredefinido(m_iId_Texto_Seleccionado)

                ' The editor gets the stored id, name, type and format, so editing saves over the
                ' existing text.
                oForm = New FormEditorTextosPredefinidos(m_iId_Texto_Seleccionado, _
                                                         m_sNombreTexto, m_iTipoTextoSeleccionado, m_iId_Formato)

                oForm.SetHTML(sHTML)
                ' The HTML is set before the form is handed out, so the editor opens already
                ' filled.
                RaiseEvent FormShow(oForm, True) 'Mostramos el formulario

            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextDebeSeleccionarTexto"))
            End If

        Catch oEx As LogSavedException
            Throw

        Catch oEx As Exception
            'Pasamos la excepción generada al Log
            LogClient.SaveErrorInRemoteLogFile(oEx)

            Throw New LogSavedException()

        Finally
            oTextoPredefinido = Nothing
        End Try
    End Sub

    Friend Sub ListViewTextos_SelectedIndexChanged()
        Try
            If m_frmMeFormTextosPredefinidos.WinListViewTextos.SelectedItems.Count > 0 Then

                ' The list item index is used as a row index into m_dSetTextos, so the list order
                ' must match the table order, which holds because the list is bound from a copy of
                ' that table. Columns are read by position: 0 as the id, 1 as the name, 2 as the
                ' format.
                m_iId_Texto_Seleccionado = CType(m_dSetTextos.Tables(0).Rows(m_frmMeFormTextosPredefinidos.WinListViewTextos.SelectedItems(0).Index).Item(0), Integer)
                m_sNombreTexto = CType(m_dSetTextos.Tables(0).Rows(m_frmMeFormTextosPredefinidos.WinListViewTextos.SelectedItems(0).Index).Item(1), String)
                m_iId_Formato = CType(m_dSetTextos.Tables(0).Rows(m_frmMeFormTextosPredefinidos.WinListViewTextos.SelectedItems(0).Index).Item(2), Integer)
                m_frmMeFormTextosPredefinidos.menuEditar.Enabled = True
                m_frmMeFormTextosPredefinidos.menuBorrar.Enabled = True

            Else
                ' With nothing selected the menus are disabled, and MenuEditar and MenuEliminar
                ' also check the selection themselves.
                m_frmMeFormTextosPredefinidos.menuEditar.Enabled = False
                m_frmMeFormTextosPredefinidos.menuBorrar.Enabled = False

            End If

        Catch oEx As LogSavedException
            Throw

        Catch oEx As Exception
            'Pasamos la excepción generada al Log
            LogClient.SaveErrorInRemoteLogFile(oEx)

            Throw New LogSavedException()

        End Try
    End Sub

    Friend Sub MenuNuevo()

        Dim bAdmin As Boolean
        Dim dEncriptador As TiposFormatoTexto
        Dim oInputBox As FormInputBox
        Dim oForm As FormEditorTextosPredefinidos
        Dim oTextoPredefinido As TextosPredefinidos
        Dim sNombre As String
        Dim sHTML As String

        Try
            'En este caso creamos un formulario en blanco
            oForm = New FormEditorTextosPredefinidos

            ' Created with no id, name or type, so the editor starts a new text.
            RaiseEvent FormShow(oForm, True) 'Mostramos el formulario


        Catch oEx As LogSavedException
            Throw

        Catch oEx As Exception
            'Pasamos la excepción generada al Log
            LogClient.SaveErrorInRemoteLogFile(oEx)

            Throw New LogSavedException()

        Finally
            oTextoPredefinido = Nothing

        End Try

    End Sub
    Friend Sub WinComboBoxTipos_SelectedValueChanged()
        Try

            m_iTipoTextoSeleccionado = m_frmMeFormTextosPredefinidos.WinComboBoxTipos.SelectedValue
            ' The list is about to be cleared and reloaded, which drops any selection, so edit and
            ' delete are disabled until a new item is picked.
            m_frmMeFormTextosPredefinidos.menuEditar.Enabled = False
            m_frmMeFormTextosPredefinidos.menuBorrar.Enabled = False

            CargarListaNombreDeTextos()

        Catch oEx As LogSavedException
            Throw

        Catch oEx As Exception
            'Pasamos la excepción generada al Log
            LogClient.SaveErrorInRemoteLogFile(oEx)

            Throw New LogSavedException()

        End Try
    End Sub

    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try

            ' Rebuilding the combo's data source can reset its selection, so the previous type is
            ' saved first and written back afterwards to keep the same texts shown.
            Dim iTipoAnterior As Integer = m_iTipoTextoSeleccionado
            'Cargar el combo de tipos
            CargarComboTipos()
            m_frmMeFormTextosPredefinidos.WinComboBoxTipos.SelectedValue = iTipoAnterior

        Catch oEx As LogSavedException
            Throw

        Catch oEx As Exception
            'Pasamos la excepción generada al Log
            LogClient.SaveErrorInRemoteLogFile(oEx)

            Throw New LogSavedException()

        End Try
    End Sub

    Private Sub CargarListaNombreDeTextos()
        Dim oTextosPredefinidos As TextosPredefinidos
        Dim dtTemp As DataTable

        Try

            oTextosPredefinidos = New TextosPredefinidos
            m_frmMeFormTextosPredefinidos.WinListViewTextos.Items.Clear()
            ' Cleared before the fetch, so if the service call throws, m_dSetTextos stays Nothing
            ' and the list stays empty.
            m_dSetTextos = Nothing

            m_dSetTextos = oTextosPredefinidos.GetNombreDeTextosPredefinidos(m_frmMeFormTextosPredefinidos.WinComboBoxTipos.SelectedValue)

            'Copiamos la tabla para eliminar de la misma las columnas que no sirven
            dtTemp = m_dSetTextos.Tables(0).Copy

            'Eliminamos la columna del nombre
            Utilities.DeleteColumnsFromTable(dtTemp, New String() {"nombre"})
            ' Binding the copy hides the "nombre" column from the list while m_dSetTextos keeps
            ' every column for the selection handler.
            m_frmMeFormTextosPredefinidos.WinListViewTextos.Bind(dtTemp)

        Catch oEx As LogSavedException
            Throw

        Catch oEx As Exception
            'Pasamos la excepción generada al Log
            LogClient.SaveErrorInRemoteLogFile(oEx)

            Throw New LogSavedException()

        Finally
            oTextosPredefinidos = Nothing
            dtTemp = Nothing
        End Try

    End Sub

    Private Sub CargarComboTipos()
        Dim oCache As CacheBDCliente

        Try

            oCache = New CacheBDCliente

            ' A new DataSet is built on each call, so a language change replaces the old rows
            ' instead of adding to them.
            m_dSetTiposTextos = Nothing
            m_dSetTiposTextos = New DataSet

            ' The table is requested in ResourcesPool.ActualLanguage and must come back under the
            ' TIPOS_TEXTOS_PREDEFINIDOS name, because the next line looks it up by that name.
            oCache.DameTablaEnIdioma(m_dSetTiposTextos, TIPOS_TEXTOS_PREDEFINIDOS, "Id_Tipo_Texto", ResourcesPool.ActualLanguage)

            m_frmMeFormTextosPredefinidos.WinComboBoxTipos.DataSource = m_dSetTiposTextos.Tables(TIPOS_TEXTOS_PREDEFINIDOS)
            ' Users see "Nombre", while SelectedValue returns "Id_Tipo_Texto", which is the value
            ' later passed to the text service as the type.
            m_frmMeFormTextosPredefinidos.WinComboBoxTipos.DisplayMember = "Nombre"
            m_frmMeFormTextosPredefinidos.WinComboBoxTipos.ValueMember = "Id_Tipo_Texto"


        Catch oEx As LogSavedException
            Throw

        Catch oEx As Exception
            'Pasamos la excepción generada al Log
            LogClient.SaveErrorInRemoteLogFile(oEx)

            Throw New LogSavedException()

        Finally
            oCache = Nothing

        End Try

    End Sub

#End Region

End Class
