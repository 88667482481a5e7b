Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Generic
Imports Generic.Log
Imports Generic.Security
Imports Generic.Log.Client
Imports Generic.DataManager
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports System.Text
Imports Generic.Forms
Imports System.Globalization
Imports Generic.Databases

Partial Friend Class FormFiltrosPredefinidosCode
    Implements IDisposable

#Region "Constantes"

    Private Const ANCHURA_INICIAL_FORMULARIO As Integer = 500
    Private Const ANCHURA_PANEL_EN_EDICION As Integer = 327
    Private Const CLAVE_TEXTO_AVISO_FILTRO_NUM_VACIO As String = "TextAvisoFiltroCampoNumericoVacio"

#End Region

#Region "Declaraciones"

    Private m_Formulario As FormFiltrosPredefinidos
    Private m_oFPS As ComponentesDeServidor.FiltrosPredefinidosServidor
    Private m_iLastSelectedRow As Integer
    Private m_iPosicionIzquierdaGroupBoxNuevoFiltro As Integer
    Private m_iAnchoFormulario As Integer
    Private m_iEntidad As Integer
    Private m_dTableFiltros As DataTable
    Private m_dTableCampos As DataTable
    Private m_oArrayListValoresPredefinidos As ArrayList  ' contiene arraylists con los valores predefinidos
    Private m_sConsultaReal As String                     ' consulta que se construye y contiene caracteres extra
    Private m_bAniadirOperador As Boolean                 ' indica si se puede añadir un operador OR ó AND
    Private m_bAniadirOperadorEnReal As Boolean           ' indica si se puede añadir un operador OR ó AND
    Private m_iCuentaParentesisAbiertos As Integer        ' determina cuantos parentesis abiertos quedan por cerrar
    Private m_sUsuario As String                          ' usuario actual
    Private m_bModificando As Boolean                     ' indica si se está modificando la consulta de un filtro ya guardado con anterioridad
    Private m_bHayCambios As Boolean                      ' determina si ha habido cambios en la consulta desde la última operación guardarDefinicion
    Private m_iIdFiltro As Integer                        ' id del filtro cuya consulta se está modificando
    Private m_iTamanioPagina As Integer
    Private m_sOrdenarPorColumna As String

#End Region

#Region "Eventos"

    ' definiciones para los manejadores
    Public Event Busqueda(ByVal sConsultaReal As String, ByVal sConsultaMostradaAlUsuario As String)
    Public Event Cerrar()

#End Region

#Region "Constructores"

    Friend Sub New(ByVal Formulario As FormFiltrosPredefinidos)
        Try
            m_Formulario = Formulario
            m_oFPS = New ComponentesDeServidor.FiltrosPredefinidosServidor()
            Call InicializacionComun()

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub New(ByVal Formulario As FormFiltrosPredefinidos, _
                              ByVal iEntidad As TiposEntidadesBuscables, _
                              ByVal sUsuarioActual As String)
        Try
            ' guardar el formulario
            m_Formulario = Formulario
            ' instanciar
            m_oFPS = New ComponentesDeServidor.FiltrosPredefinidosServidor()
            ' asignar la entidad
            EntidadDelFiltro = iEntidad
            ' llamar a la inicialización
            Call InicializacionComun()
            ' asignar usuario
            UsuarioActual = sUsuarioActual

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

#End Region

#Region "Métodos"

    Friend Sub InicializacionComun()
        Try
            ' valores iniciales de algunas variables
            m_bAniadirOperador = False
            m_bAniadirOperadorEnReal = False
            ' mover el grupo del filtro fuera de la pantalla 
            m_iPosicionIzquierdaGroupBoxNuevoFiltro = m_Formulario.groupBoxNuevoFiltro.Left
            m_iAnchoFormulario = m_Formulario.Width
            m_Formulario.groupBoxNuevoFiltro.Left = m_Formulario.Width + 20
            m_Formulario.Width = ANCHURA_INICIAL_FORMULARIO
            ' dar un valor al ancho del panel inicial
            m_Formulario.panelSeleccionFiltros.Width = m_Formulario.ClientRectangle.Width
            ' inicializar variables
            m_iLastSelectedRow = 1
            RellenarComboOperadores()
            ' inicializar variables
            m_sConsultaReal = ""
            m_sUsuario = ""
            ' inicializar estado botones
            m_Formulario.buttonAceptar.Enabled = False
            m_Formulario.buttonCancelar.Enabled = True
            m_Formulario.buttonContar.Enabled = False
            m_Formulario.buttonModificarFiltro.Enabled = False
            m_Formulario.buttonEliminarFiltro.Enabled = False
            m_Formulario.buttonAniadir.Enabled = False
            m_Formulario.buttonParentesisIzquierdo.Enabled = True
            m_Formulario.buttonParentesisDerecho.Enabled = False
            m_Formulario.buttonPreguntar.Enabled = False
            m_Formulario.buttonGuardarFiltro.Enabled = False
            m_Formulario.buttonLimpiarFiltro.Enabled = False
            m_Formulario.buttonNuevoFiltro.Enabled = True
            ' Asignar los textos al formulario
            m_Formulario.SetResourceKeys()

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

#Region "Propiedades"

    Friend ReadOnly Property ColumnasBasicas() As ArrayList
        Get

            Try
                Return m_oFPS.ObtenerColumnasBasicas(CType(m_iEntidad, TiposEntidadesBuscables))

            Catch ex As LogSavedException

                Throw ex

            Catch ex As Exception

                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException

            End Try

        End Get
    End Property

    Friend Property UsuarioActual() As String
        Get

            Try
                Return m_sUsuario

            Catch ex As LogSavedException

                Throw ex

            Catch ex As Exception

                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException

            End Try

        End Get

        Set(ByVal value As String)
            Try
                ' guardar el usuario actual
                m_sUsuario = value

            Catch ex As LogSavedException

                Throw ex

            Catch ex As Exception

                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException

            End Try
        End Set

    End Property
    Friend Property EntidadDelFiltro() As Integer
        Get

            Try
                Return m_iEntidad

            Catch ex As LogSavedException

                Throw ex

            Catch ex As Exception

                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException

            End Try

        End Get

        Set(ByVal value As Integer)
            Try
                ' guardar el valor
                m_iEntidad = value

                ' obtener los nombres de los campos de la tabla que se van a usar para la búsqueda
                m_dTableCampos = m_oFPS.ObtenerCamposBusqueda(CType(m_iEntidad, TiposEntidadesBuscables))

                ' buscar los filtros existentes y rellenar el grid
                ActualizarGridFiltros()

            Catch ex As LogSavedException

                Throw ex

            Catch ex As Exception

                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException

            End Try

        End Set
    End Property

    Friend ReadOnly Property FilasSeleccionadas() As ArrayList
        Get
            Dim oFilasSDR As ArrayList
            Dim oFila As DataRow
            Dim ii As Integer

            oFilasSDR = New ArrayList

            Try
                For ii = 0 To m_Formulario.oWinDataGridFiltros.SelectedItems.Count - 1
                    oFila = CType(m_Formulario.oWinDataGridFiltros.SelectedItems(ii).Tag, DataRow)
                    oFilasSDR.Add(oFila)
                Next ii

            Catch ex As LogSavedException

                Throw ex

            Catch ex As Exception

                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException

            End Try

            Return oFilasSDR
        End Get
    End Property

#End Region

    Friend Sub RellenarComboOperadores()
        Try
            ' borrar el combo
            m_Formulario.ComboBoxOperador.Items.Clear()
            ' añadir items
            m_Formulario.ComboBoxOperador.Items.Add(ResourcesPool.GetString("TextOperador="))
            m_Formulario.ComboBoxOperador.Items.Add(ResourcesPool.GetString("TextOperador>"))
            m_Formulario.ComboBoxOperador.Items.Add(ResourcesPool.GetString("TextOperador<"))
            m_Formulario.ComboBoxOperador.Items.Add(ResourcesPool.GetString("TextOperador>="))
            m_Formulario.ComboBoxOperador.Items.Add(ResourcesPool.GetString("TextOperador<="))
            m_Formulario.ComboBoxOperador.Items.Add(ResourcesPool.GetString("TextOperadorComienceCon"))
            m_Formulario.ComboBoxOperador.Items.Add(ResourcesPool.GetString("TextOperadorContengaA"))
            m_Formulario.ComboBoxOperador.Items.Add(ResourcesPool.GetString("TextOperadorTermineEn"))
            ' seleccionar el primer item
            m_Formulario.ComboBoxOperador.SelectedIndex = 0

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    Friend Sub RellenarListBoxCampos()
        Dim iRows As Integer
        Dim iCampo As Integer
        Dim dTableValoresPredefinidos As DataTable
        Dim oArrayNombresValores As ArrayList
        Dim sClaveTextoCampo As String

        Try
            ' borrar el listbox
            m_Formulario.listBoxCampos.Items.Clear()
            ' borrar la lista de valores posibles para cada campo
            If m_oArrayListValoresPredefinidos IsNot Nothing Then
                For iRows = 0 To m_oArrayListValoresPredefinidos.Count - 1
                    ' llamar al garbage collector para los ArrayLists con valores predefinidos
                    If m_oArrayListValoresPredefinidos(iRows) IsNot Nothing Then
                        GC.Collect(GC.GetGeneration(m_oArrayListValoresPredefinidos(iRows)))
                    End If
                    ' NOTA: el array de NombreValor no hay que borrarlo porque el 
                    '       garbage collector lo borra solo (si llamo al GC se quedan sin borrar)
                Next iRows
                GC.Collect(GC.GetGeneration(m_oArrayListValoresPredefinidos))
            End If
            ' crear un array con una posición por cada campo de nuestra tabla maestra
            m_oArrayListValoresPredefinidos = New ArrayList(m_dTableCampos.Rows.Count)
            ' iteraciones
            For iCampo = 0 To m_dTableCampos.Rows.Count - 1
                ' añadir el item al listBox de columnas
                sClaveTextoCampo = CStr("CAMPO." & m_dTableCampos.Rows(iCampo).Item("nombre_campo_real"))
                m_Formulario.listBoxCampos.Items.Add(ResourcesPool.GetString(sClaveTextoCampo))
                ' ver si este campo tiene valores predefinidos
                If (Not m_dTableCampos.Rows(iCampo).Item("tabla_maestra_de_tipos") Is DBNull.Value) Then
                    ' existen los valores predefinidos, cargar los disponibles
                    dTableValoresPredefinidos = m_oFPS.ObtenerValoresPredefinidos(CType(m_dTableCampos.Rows(iCampo).Item("tabla_maestra_de_tipos"), String), CType(m_dTableCampos.Rows(iCampo).Item("nombre_id_en_tabla_de_tipos"), String), ResourcesPool.ActualLanguage)
                    ' crear un ArrayList para poder añadirlo al ArrayList con elementos ArrayList
                    oArrayNombresValores = New ArrayList(dTableValoresPredefinidos.Rows.Count)
                    ' rellenar el ArrayList con los nombres y valores
                    For iRows = 0 To dTableValoresPredefinidos.Rows.Count - 1
                        oArrayNombresValores.Insert(iRows, New NombreValor(Trim(CType(dTableValoresPredefinidos.Rows(iRows).Item("nombre"), String)), _
                                                             dTableValoresPredefinidos.Rows(iRows).Item(0)))
                    Next iRows
                    ' añadir la lista de valores al Array final
                    m_oArrayListValoresPredefinidos.Insert(iCampo, oArrayNombresValores)
                Else
                    ' no existen valores predefinidos
                    m_oArrayListValoresPredefinidos.Insert(iCampo, Nothing)
                End If
            Next iCampo

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    Friend Sub MostrarPanelEdicion()
        Dim iDiferenciaX As Integer
        Dim iDiferenciaY As Integer
        Dim oControl As Control

        Try
            ' rellenar la lista de campos
            RellenarListBoxCampos()

            ' mostrar el formulario edición que está fuera de la vista
            If m_Formulario.Width <> m_iAnchoFormulario Then
                ' ajustamos el tamaño del formulario
                m_Formulario.Width = m_iAnchoFormulario
                ' lo centramos según el ancho del formulario
                m_Formulario.CentrarFormulario()
                ' refrescar el formulario
                m_Formulario.Refresh()
                ' animar la aparición y desaparición del panel de edicion
                iDiferenciaX = m_Formulario.groupBoxNuevoFiltro.Left - m_iPosicionIzquierdaGroupBoxNuevoFiltro
                iDiferenciaY = m_Formulario.panelSeleccionFiltros.Width - ANCHURA_PANEL_EN_EDICION
                Do While iDiferenciaX > 0 Or iDiferenciaY > 0
                    iDiferenciaX = m_Formulario.groupBoxNuevoFiltro.Left - m_iPosicionIzquierdaGroupBoxNuevoFiltro
                    iDiferenciaY = m_Formulario.panelSeleccionFiltros.Width - ANCHURA_PANEL_EN_EDICION
                    If iDiferenciaY > 150 Then
                        oControl = m_Formulario.panelSeleccionFiltros
                        oControl.Width -= 80
                    ElseIf iDiferenciaY > 10 Then
                        oControl = m_Formulario.panelSeleccionFiltros
                        oControl.Width -= 40
                    ElseIf iDiferenciaY > 0 Then
                        oControl = m_Formulario.panelSeleccionFiltros
                        oControl.Width -= 1
                    End If
                    If iDiferenciaX > 150 Then
                        oControl = m_Formulario.groupBoxNuevoFiltro
                        oControl.Left -= 10
                    ElseIf iDiferenciaX > 25 Then
                        oControl = m_Formulario.groupBoxNuevoFiltro
                        oControl.Left -= 5
                    ElseIf iDiferenciaX > 0 Then
                        oControl = m_Formulario.groupBoxNuevoFiltro
                        oControl.Left -= 1
                    End If
                    m_Formulario.panelSeleccionFiltros.Refresh()
                    m_Formulario.groupBoxNuevoFiltro.Refresh()
                Loop
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub AniadirParteDeClausula(ByVal sCampo As String, ByVal sOperador As String, ByVal sValor As String)
        Dim sConsulta As String
        Dim oSB As New StringBuilder(250)
        Dim iStart As Integer

        Try
            ' obtener la consulta e iniciar el constructor
            sConsulta = m_Formulario.richTextConsulta.Text
            iStart = Me.m_Formulario.richTextConsulta.Text.Length
            ' ver que sea posible añadir la parte seleccionada
            If m_Formulario.listBoxCampos.SelectedIndex <> -1 Then
                ' iniciar el constructor
                oSB.Append(sConsulta)
                ' ver si hay que añadir un operador
                If m_bAniadirOperador Then
                    oSB.Append(" ")
                    If m_Formulario.radioButtonOperadorAND.Checked Then
                        oSB.Append(ResourcesPool.GetString("TextY"))
                    Else
                        oSB.Append(ResourcesPool.GetString("TextO"))
                    End If
                End If
                If m_Formulario.checkBoxOperadorNOT.Checked Then
                    oSB.Append(" ")
                    oSB.Append(ResourcesPool.GetString("TextNO"))
                End If
                oSB.Append(" [")
                oSB.Append(sCampo)
                oSB.Append(" ")
                oSB.Append(sOperador)
                oSB.Append(" '")
                oSB.Append(sValor)
                oSB.Append("']")
                ' poner variable a true para indicar que hay que añadir un operador
                ' a la próxima que añadamos una clausula
                m_bAniadirOperador = True
                ' poner el texto en el control RichTextBox
                m_Formulario.richTextConsulta.Text = oSB.ToString
                m_Formulario.richTextConsulta.SelectionStart = m_Formulario.richTextConsulta.TextLength
                ' poner var. miembro a True
                m_bHayCambios = True
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub AniadirParteDeClausulaReal(ByVal iCampoSeleccionado As Integer, ByVal iOperadorSeleccionado As Integer, ByVal sValor As String)
        '
        ' iCampoSeleccionado --> la posición del campo dentro del combo
        ' iOperadorSeleccionado --> la posición del operador dentro del combo
        ' sValor --> el valor que se va a poner en la condición
        '
        Dim oSB As New StringBuilder(250)
        Dim bTipoNumerico As Boolean
        Dim sNombresCampos As String
        Dim sNombreCampo() As String
        Dim sNombreCampoEnIteracion As String
        Dim ii As Integer
        Dim oCultureEs As CultureInfo
        Dim dtFecha As Date
        Dim bEsFecha As Boolean

        Try
            ' ver que sea posible añadir la parte seleccionada
            If iCampoSeleccionado <> -1 Then
                ' crear formato así en el caso se quiera crear una fecha
                oCultureEs = New CultureInfo("es-ES", True)
                ' iniciar el constructor con la consulta
                oSB.Append(m_sConsultaReal)
                ' ver si hay que añadir un operador
                If m_bAniadirOperadorEnReal Then
                    If m_Formulario.radioButtonOperadorAND.Checked Then
                        oSB.Append(" AND")
                    Else
                        oSB.Append(" OR")
                    End If
                End If
                ' ver si vamos a negar la clausula
                If m_Formulario.checkBoxOperadorNOT.Checked Then
                    oSB.Append(" NOT")
                End If
                ' Empezamos una clausula, la cual formará por la unión de los campos
                ' (separados por ; en la tabla de campos)
                ' Cogeremos las condiciones de dichos campos y los uniremos con OR's.
                ' De esta manera podremos tener un mismo filtro en varios campos en la consulta,
                ' sin necesidad que ellos se hayan definido manualmente en la columna
                ' nombre_campo_real de la tabla de campos
                ' Ej: codigo;nif;documento
                '
                ' Comprobar segun el campo si realmente nuestro valor es numerico o corresponde
                ' a un ID de una tabla paramétrica que almacena ID.
                '
                ' La idea de hacer búsquedas en varios campos, sólo es buena en el caso que 
                ' aunque sean varios campos, sean del mismo tipo y con la misma longitud.
                '
                sNombresCampos = CType(m_dTableCampos.Rows(iCampoSeleccionado).Item("nombre_campo_real"), String)
                sNombreCampo = sNombresCampos.Split(CChar(";"))
                oSB.Append(" (")
                For ii = 0 To sNombreCampo.Length - 1
                    If ii > 0 Then oSB.Append(" OR ")
                    sNombreCampoEnIteracion = sNombreCampo(ii)
                    oSB.Append(" (")
                    oSB.Append(sNombreCampoEnIteracion)
                    oSB.Append(" ")

                    bTipoNumerico = CType(m_dTableCampos.Rows(iCampoSeleccionado).Item("esnumerico"), Boolean)
                    If Not bTipoNumerico Then
                        Try
                            bEsFecha = True
                            dtFecha = Date.Parse(sValor, oCultureEs)
                        Catch ex As Exception
                            bEsFecha = False
                        End Try
                    End If

                    ' segun el operador seleccionado se añadirá una parte de la cláusula
                    Select Case iOperadorSeleccionado
                        Case 0
                            oSB.Append("= ")
                        Case 1
                            oSB.Append("> ")
                        Case 2
                            oSB.Append("< ")
                        Case 3
                            oSB.Append(">= ")
                        Case 4
                            oSB.Append("<= ")
                        Case 5
                            oSB.Append("LIKE '")
                            bEsFecha = False
                        Case 6
                            oSB.Append("LIKE '%")
                            bEsFecha = False
                        Case 7
                            oSB.Append("LIKE '%")
                            bEsFecha = False
                    End Select

                    Select Case iOperadorSeleccionado
                        Case 0, 1, 2, 3, 4
                            If (Not bTipoNumerico) And (Not bEsFecha) Then
                                ' si el valor es texto añadir comillas
                                oSB.Append("'")
                            End If
                    End Select

                    ' añadir el valor al texto
                    If bEsFecha Then
                        oSB.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
                    Else
                        oSB.Append(Replace(sValor, "'", "''"))
                    End If

                    ' cerramos la apertura del inicio de la clausula
                    Select Case iOperadorSeleccionado
                        Case 0, 1, 2, 3, 4
                            If (Not bTipoNumerico) And (Not bEsFecha) Then
                                ' si el valor es texto añadir comillas
                                oSB.Append("'")
                            End If
                            oSB.Append(")")
                        Case 7
                            oSB.Append("')")
                        Case 5
                            oSB.Append("%')")
                        Case 6
                            oSB.Append("%')")
                    End Select
                Next ii
                oSB.Append(" ) ")
                ' poner variable a true para indicar que hay que añadir un operador
                ' a la próxima que añadamos una clausula
                m_bAniadirOperadorEnReal = True
                ' poner la consulta real
                m_sConsultaReal = oSB.ToString
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub InicializarConsulta(ByVal bModoEdicion As Boolean)
        Try
            If bModoEdicion Then
                ' poner variables a true porque a priori se estará
                ' editando un filtro con todas sus partes
                m_bAniadirOperador = True
                m_bAniadirOperadorEnReal = True
                m_iCuentaParentesisAbiertos = 0
            Else
                ' poner variables a sus valores iniciales
                m_bAniadirOperador = False
                m_bAniadirOperadorEnReal = False
                ' borrar el texto de los componentes
                m_Formulario.richTextConsulta.Text = ""
                m_sConsultaReal = ""
                If Not m_bModificando Then m_Formulario.textBoxNombreNuevoFiltro.Text = ""
                m_Formulario.labelCuenta.Text = ""
                m_iCuentaParentesisAbiertos = 0
                m_Formulario.buttonAceptar.Enabled = False
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub ActualizarGridFiltros()
        Dim iRow As Integer
        Dim arrOcultar As ArrayList

        Try
            ' obtener los filtros existentes ya predefinidos
            m_dTableFiltros = m_oFPS.ObtenerFiltros(CType(m_iEntidad, TiposEntidadesBuscables))

            'Columnas a ocultar(Si queremos que las nuevas no se vean por defecto)
            arrOcultar = New ArrayList
            arrOcultar.Add(0)
            arrOcultar.Add(3)
            arrOcultar.Add(4)
            arrOcultar.Add(5)
            arrOcultar.Add(6)

            'Enlazamos y le pasamos las columnas a ocultar
            m_Formulario.oWinDataGridFiltros.Bind(m_dTableFiltros, arrOcultar)

            'Guardamos los Tags
            For iRow = 0 To m_dTableFiltros.Rows.Count - 1
                m_Formulario.oWinDataGridFiltros.Items(iRow).Tag = m_dTableFiltros.Rows(iRow)
            Next

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub GuardarCambios()
        Dim sNombreFiltro As String
        Dim sMsg As String

        Try
            ' comprobar que se ha escrito un nombre para el filtro
            sNombreFiltro = m_Formulario.textBoxNombreNuevoFiltro.Text
            If sNombreFiltro <> "" Then
                ' llamar al servidor para guardar la definición del filtro actual
                m_Formulario.textBoxNombreNuevoFiltro.Text = sNombreFiltro
                If m_bModificando Then
                    m_oFPS.ActualizarFiltro(CType(m_iEntidad, TiposEntidadesBuscables), m_iIdFiltro, EstadoDeUsuario.UsuarioConectado, sNombreFiltro, m_sConsultaReal, m_Formulario.richTextConsulta.Text)
                Else
                    m_oFPS.GuardarFiltro(CType(m_iEntidad, TiposEntidadesBuscables), EstadoDeUsuario.UsuarioConectado, sNombreFiltro, m_sConsultaReal, m_Formulario.richTextConsulta.Text)
                End If
                ' no hay cambios pendientes
                m_bHayCambios = False
                ' refrescar la tabla de filtros
                ActualizarGridFiltros()
                ' ya no se está modificando un filtro
                m_bModificando = False
                ValoresInicialesControles()
                ' limpiar el nombre del filtro para que no de error en la proxima inserción
                m_Formulario.textBoxNombreNuevoFiltro.Text = ""
                m_Formulario.buttonEliminarFiltro.Enabled = False
                m_Formulario.buttonModificarFiltro.Enabled = False
            Else
                sMsg = ResourcesPool.GetString("TextErrorNombreFiltro")
                WinMsgForm.ShowError(sMsg)
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Function PreguntarDatosOpcionales(ByVal sConsulta As String, ByVal sConsultaUsuario As String) As String
        ' utilizamos la consulta visible por el usuario para hacerle preguntas
        ' basándonos en que los parámetros que hay que sustituir en la siguiente consulta real
        ' serán los mismos que se han puestos en la consulta de cara al usuario
        Dim iFirstIndexOf As Integer
        Dim iFirstIndexOfUsuario As Integer
        Dim sValor As String
        Dim oSB As New StringBuilder(250)
        Dim iIniciaCampo As Integer
        Dim iFinCampo As Integer
        Dim sCampo As String

        Try
            ' cargar las dos constantes con la posición de los parámetros dentro de cada consulta
            iFirstIndexOf = sConsulta.IndexOf("{?}")
            iFirstIndexOfUsuario = sConsultaUsuario.IndexOf("{?}")
            ' textos de la pregunta
            Dim sTextoPregunta As String = ResourcesPool.GetString("TextPreguntaParametro")
            Dim sTituloPregunta As String = ResourcesPool.GetString("TextTituloPreguntaParametro")
            ' sólo continuamos si queda algun parametro a rellenar
            Do While iFirstIndexOf >= 0
                oSB.Length = 0
                ' buscamos el ]
                iFinCampo = sConsultaUsuario.IndexOf("]", iFirstIndexOfUsuario)
                ' volvemos hacia atrás hasta que encontremos el inicio del campo
                iIniciaCampo = iFinCampo
                Do While sConsultaUsuario.Chars(iIniciaCampo) <> "["
                    iIniciaCampo -= 1
                Loop
                ' obtenemos el campo
                sCampo = sConsultaUsuario.Substring(iIniciaCampo, (iFinCampo - iIniciaCampo) + 1)
                ' preguntamos al usuario con un Inputbox qué valor quiere poner
                Dim iboxForm As New FormInputBox()
                iboxForm.QuestionText = sTextoPregunta + sCampo
                iboxForm.Text = sTituloPregunta
                iboxForm.FormBorderStyle = FormBorderStyle.FixedDialog
                iboxForm.StartPosition = FormStartPosition.CenterScreen
                If iboxForm.ShowDialog = DialogResult.OK Then
                    sValor = iboxForm.Respuesta
                ElseIf EsParametroNumerico(sConsulta, iFirstIndexOf) Then
                    ' sin valor para un campo numérico se abandona la consulta
                    Return Nothing
                End If
                ' un parámetro sin comillas corresponde a un campo numérico
                If EsParametroNumerico(sConsulta, iFirstIndexOf) AndAlso Not IsNumeric(sValor) Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString(CLAVE_TEXTO_AVISO_FILTRO_NUM_VACIO))
                    Continue Do
                End If
                ' rellenamos los parámetros
                oSB.Append(sConsulta.Substring(0, iFirstIndexOf))
                oSB.Append(Replace(sValor, "'", "''"))
                oSB.Append(sConsulta.Substring(iFirstIndexOf + 3))
                sConsulta = oSB.ToString
                ' buscamos el siguiente parámetro
                iFirstIndexOf = sConsulta.IndexOf("{?}")
                iFirstIndexOfUsuario = sConsultaUsuario.IndexOf("{?}", iFinCampo)
            Loop

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

        Return sConsulta
    End Function

    Private Function EsParametroNumerico(ByVal sConsulta As String, ByVal iPosicion As Integer) As Boolean
        ' los valores de texto y los patrones LIKE van entre comillas o tras un %
        If iPosicion <= 0 Then Return True
        Dim cAnterior As Char = sConsulta.Chars(iPosicion - 1)
        Return cAnterior <> "'"c AndAlso cAnterior <> "%"c
    End Function

    Friend Sub Buscar()
        Dim sConsulta As String
        Dim arrParametros As ArrayList
        Dim arrCampos As ArrayList
        Dim ii As Integer
        Dim sParametro As String
        Dim sValor As String

        Try
            ' preguntar al usuario valores de postponer
            sConsulta = PreguntarDatosOpcionales(m_sConsultaReal, m_Formulario.richTextConsulta.Text)
            If sConsulta Is Nothing Then Exit Sub

            ' lanzar el evento para que el control padre realice la búsqueda
            RaiseEvent Busqueda(sConsulta, m_Formulario.richTextConsulta.Text)

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Function Contar() As Integer
        Dim sConsultaReal As String
        Dim iCount As Integer

        Try
            ' preguntar al usuario valores de postponer
            iCount = -1
            sConsultaReal = PreguntarDatosOpcionales(m_sConsultaReal, m_Formulario.richTextConsulta.Text)
            If sConsultaReal Is Nothing Then Return iCount

            iCount = m_oFPS.ObtenerCuentaResultados(CType(m_iEntidad, TiposEntidadesBuscables), sConsultaReal, ResourcesPool.ActualLanguage)
            m_Formulario.labelCuenta.Text = iCount.ToString

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

        Return iCount
    End Function

    Friend Sub buttonCancelar_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim response As DialogResult
        Dim sMsg As String

        Try
            ' preguntar si quiere guardar los cambios que tenga sin guardar
            If m_bHayCambios Then
                sMsg = ResourcesPool.GetString("TextPreguntaGuardarCambios")
                response = WinMsgForm.ShowQuestion(sMsg, MessageBoxButtons.YesNo)
                If response = DialogResult.Yes Then GuardarCambios()
            End If

            ' lanzar el evento para que el control padre sepa que hay que salir
            RaiseEvent Cerrar()

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub oWinDataGridFiltros_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' poner el estado del formulario adecuado
            If m_Formulario.oWinDataGridFiltros.SelectedItems.Count = 0 Then
                ' no hay ninguna fila seleccionada
                m_Formulario.buttonEliminarFiltro.Enabled = False
                m_Formulario.buttonModificarFiltro.Enabled = False
                m_Formulario.buttonAceptar.Enabled = False
                m_Formulario.richTextConsulta.Text = ""
                ValoresInicialesControles()
                m_Formulario.groupBoxNuevoFiltro.enabled = False
            Else
                ' hay al menos una fila seleccionada
                If m_Formulario.oWinDataGridFiltros.SelectedItems.Count > 1 Then
                    ' hay más de una fila seleccionada
                    m_Formulario.richTextConsulta.Text = ""
                    m_sConsultaReal = ""
                    m_Formulario.buttonModificarFiltro.Enabled = False
                    m_Formulario.buttonAceptar.Enabled = False
                    m_Formulario.ChangeDisplayMode(DisplayModes.View)
                    ValoresInicialesControles()
                    m_Formulario.groupBoxNuevoFiltro.enabled = False
                Else
                    ' sólo hay una fila seleccionada
                    m_Formulario.buttonModificarFiltro.Enabled = True
                    m_Formulario.buttonAceptar.Enabled = True
                    ValoresInicialesControles()
                    ' cargar los datos de la fila seleccionada, si lo hay
                    CargarDatosInicialesFiltroDesdeGrid()
                    ' poner el estado del formulario adecuado
                    m_Formulario.ChangeDisplayMode(DisplayModes.Edit)
                End If
                m_Formulario.buttonEliminarFiltro.Enabled = True
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub buttonNuevoFiltro_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim response As DialogResult
        Dim sMsg As String

        Try
            ' preguntar si quiere guardar los cambios que tenga sin guardar
            If m_bHayCambios Then
                sMsg = ResourcesPool.GetString("TextPreguntaGuardarCambios")
                response = WinMsgForm.ShowQuestion(sMsg, MessageBoxButtons.YesNo)
                If response = DialogResult.Yes Then GuardarCambios()
            End If

            ' inicializar la consulta (no se está en modo edición)
            InicializarConsulta(False)
            ' poner la variable a false porque nuevoFiltro implica que creamos uno de nuevo
            m_bModificando = False
            ' no hay cambios
            m_bHayCambios = False
            ' mostrar el panel de edición
            MostrarPanelEdicion()
            ' limpiar las selecciones actuales del grid
            m_Formulario.oWinDataGridFiltros.SelectedItems.Clear()
            ' mostrar el panel de edición
            m_Formulario.groupBoxNuevoFiltro.ChangeDisplayMode(DisplayModes.Edit)

            m_Formulario.groupBoxNuevoFiltro.enabled = True
            ' inicializar los valores de los controles
            ValoresInicialesControles()
            m_Formulario.textBoxNombreNuevoFiltro.Text = ""
            m_Formulario.textBoxNombreNuevoFiltro.Focus()

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub buttonModificarFiltro_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' inicializar la consulta en estado edición
            InicializarConsulta(True)
            ' poner variable a true
            m_bModificando = True
            m_bHayCambios = False
            ' si no hay consultas de nuevo, cargar las originales
            If m_Formulario.richTextConsulta.Text = "" Then
                ' cargar la consulta con las expresiones actuales
                CargarDatosInicialesFiltroDesdeGrid()
            End If
            ' mostrar el panel de edición
            MostrarPanelEdicion()
            ' enfatizar el nombre del filtro
            ValoresInicialesControles()
            m_Formulario.ChangeDisplayMode(DisplayModes.Edit)

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub buttonEliminarFiltro_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim iCodigo As Integer
        Dim iCont As Integer
        Dim sIdUsuario As String
        Dim oRow As DataRow

        Try
            For iCont = 0 To m_Formulario.oWinDataGridFiltros.SelectedItems.Count - 1
                oRow = CType(m_Formulario.oWinDataGridFiltros.SelectedItems(iCont).Tag, DataRow)
                ' obtener el código y el usuario de la fila seleccionada
                iCodigo = CInt(oRow.Item("id_filtro"))
                sIdUsuario = CStr(oRow.Item("id_usuario"))
                ' eliminar el filtro
                m_oFPS.EliminarFiltro(CType(m_iEntidad, TiposEntidadesBuscables), iCodigo)
            Next

            ' cancelar las acciones del usuario y cerrar la edición
            ' ponemos el estado de sin selección con nuevoFiltro bloqueado
            InicializarConsulta(False)

            ' refrescar el grid
            ActualizarGridFiltros()

            ' escondemos el panelEdicion
            EsconderPanelEdicion()

            ' bloqueamos el panel de nuevo filtro
            m_Formulario.groupBoxNuevoFiltro.enabled = False
            ' bloqueamos botonModificar
            m_Formulario.buttonModificarFiltro.Enabled = False
            ' bloquear botón de eliminar
            m_Formulario.buttonEliminarFiltro.Enabled = False
            ' no hay cambios
            m_bHayCambios = False

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    Friend Sub buttonAniadir_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim sOperadorSeleccionado As String
        Dim sCampoSeleccionado As String
        Dim oArrayValoresPred As ArrayList
        Dim oNombreValor As NombreValor

        Try
            If m_Formulario.listBoxCampos.SelectedIndex >= 0 Then
                ' comprobar si es numérico y el valor vacio
                If CBool(m_dTableCampos.Rows(m_Formulario.listBoxCampos.SelectedIndex).Item("esnumerico")) AndAlso _
                        (m_Formulario.textBoxValor.Text.Trim = "" Or _
                        (Not IsNumeric(m_Formulario.textBoxValor.Text)) And (Not m_Formulario.listBoxPosiblesValores.Visible)) Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString(CLAVE_TEXTO_AVISO_FILTRO_NUM_VACIO))
                Else
                    ' obtener los valores reales para componer la segunda consulta
                    ' tratamiento para obtener el valor real
                    oArrayValoresPred = CType(m_oArrayListValoresPredefinidos(m_Formulario.listBoxCampos.SelectedIndex), ArrayList)
                    If oArrayValoresPred IsNot Nothing AndAlso m_Formulario.listBoxPosiblesValores.SelectedIndex = -1 Then Exit Sub
                    ' rellenando la consulta visible por el usuario
                    sCampoSeleccionado = m_Formulario.listBoxCampos.SelectedItem.ToString
                    sOperadorSeleccionado = m_Formulario.ComboBoxOperador.SelectedItem.ToString
                    Call AniadirParteDeClausula(sCampoSeleccionado, sOperadorSeleccionado, m_Formulario.textBoxValor.Text)
                    ' rellenando la consulta para la obtención definitiva
                    '
                    ' obtener el valor que se va a poner en la expresión
                    '
                    ' si oArrayValoresPred es nulo significa que no hay valores posibles
                    ' para ese campo y que somos libres de teclear un valor sin posibilidad de 
                    ' escoger de una lista de valores
                    '
                    ' si por el contrario este array de valores tiene algún elemento
                    ' significa que cada elemento corresponde a un valor que deberemos
                    ' seleccionar del listado que nos aparece
                    '
                    If oArrayValoresPred Is Nothing Then
                        ' no hay valores posibles, esta utilizando un valor tecleado
                        ' por el usuario libremente
                        AniadirParteDeClausulaReal(m_Formulario.listBoxCampos.SelectedIndex, _
                                               m_Formulario.ComboBoxOperador.SelectedIndex, _
                                               m_Formulario.textBoxValor.Text)
                    Else
                        ' el código del campo hay que cogerlo de la lista de 
                        ' posibles valores y no del 'textBoxValor' porque ahí 
                        ' se muestra el nombre y no el código que es el que 
                        ' se usa para obtener el filtro
                        oNombreValor = CType(oArrayValoresPred.Item(m_Formulario.listBoxPosiblesValores.SelectedIndex), NombreValor)
                        AniadirParteDeClausulaReal(m_Formulario.listBoxCampos.SelectedIndex, _
                                               m_Formulario.ComboBoxOperador.SelectedIndex, _
                                               CType(oNombreValor.Valor, String))
                    End If

                    ' habilitar los botones especiales
                    m_Formulario.buttonAceptar.Enabled = True
                    ValoresInicialesNuevoCampo()

                End If
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub buttonPreguntar_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim sOperadorSeleccionado As String
        Dim sCampoSeleccionado As String

        Try
            ' obtener los valores reales para componer la segunda consulta
            '
            ' rellenando la consulta visible por el usuario
            sCampoSeleccionado = m_Formulario.listBoxCampos.SelectedItem.ToString
            sOperadorSeleccionado = m_Formulario.ComboBoxOperador.SelectedItem.ToString
            Call AniadirParteDeClausula(sCampoSeleccionado, sOperadorSeleccionado, "{?}")
            ' rellenando la consulta para la obtención definitiva
            '
            ' El usuario nos dejará un parámetro indicado con {?} y el programa lo preguntará
            ' cuando se produzca una busqueda
            '
            Call AniadirParteDeClausulaReal(m_Formulario.listBoxCampos.SelectedIndex, _
                                   m_Formulario.ComboBoxOperador.SelectedIndex, _
                                   "{?}")
            ' habilitar los botones especiales
            m_Formulario.buttonAceptar.Enabled = True
            m_Formulario.textBoxValor.Text = ""

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub buttonParentesisIzquierdo_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim sConsultaVisibleUsuario As String
        Dim oSBUsuario As New StringBuilder(250)
        Dim oSBReal As New StringBuilder(250)

        Try
            ' obtener la consultas e iniciar los constructores
            sConsultaVisibleUsuario = m_Formulario.richTextConsulta.Text
            oSBUsuario.Append(sConsultaVisibleUsuario)
            oSBReal.Append(m_sConsultaReal)
            ' ver si hay que añadir un operador
            If m_bAniadirOperador Then
                oSBUsuario.Append(" ")
                If m_Formulario.radioButtonOperadorAND.Checked Then
                    oSBUsuario.Append(ResourcesPool.GetString("TextY"))
                    oSBReal.Append(" AND")
                Else
                    oSBUsuario.Append(ResourcesPool.GetString("TextO"))
                    oSBReal.Append(" OR")
                End If
            End If
            If m_Formulario.checkBoxOperadorNOT.Checked Then
                oSBUsuario.Append(" ")
                oSBUsuario.Append(ResourcesPool.GetString("TextNO"))
                oSBReal.Append(" NOT")
            End If
            ' añadimos la apertura de paréntesis
            m_bAniadirOperador = False
            m_bAniadirOperadorEnReal = False
            oSBUsuario.Append(" (")
            oSBReal.Append(" (")
            m_iCuentaParentesisAbiertos += 1
            ' habilitamos el botón para cerrar parentesis
            m_Formulario.buttonParentesisDerecho.Enabled = True
            ' poner el texto en el control RichTextBox
            m_Formulario.richTextConsulta.Text = oSBUsuario.ToString
            m_sConsultaReal = oSBReal.ToString
            m_bHayCambios = True

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub buttonParentesisDerecho_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim sConsultaVisibleUsuario As String
        Dim oSBUsuario As New StringBuilder(250)
        Dim oSBReal As New StringBuilder(250)

        Try
            ' obtener la consulta e iniciar el constructor
            sConsultaVisibleUsuario = m_Formulario.richTextConsulta.Text
            oSBUsuario.Append(sConsultaVisibleUsuario)
            oSBReal.Append(m_sConsultaReal)
            ' ver si acabamos de abrir parentesis
            If oSBUsuario.Length > 0 Then
                If oSBUsuario.Chars(oSBUsuario.Length - 1) = "(" Then
                    ' acabamos de abrir un parentesis, quitar los dos last chars en vez de uno
                    oSBUsuario.Remove(oSBUsuario.Length - 2, 2)
                    oSBReal.Remove(oSBReal.Length - 2, 2)
                    ' restamos al contador de paréntesis abiertos
                    m_iCuentaParentesisAbiertos -= 1
                    ' ver si el buffer que queda tiene algun carácter, porque poner un parentesis entre 
                    ' corchetes o detrás de uno cerrado seria incorrecto; poner un parentesis antes de un
                    ' valor sería incorrecto como siempre
                    If oSBUsuario.Length <> 0 Then
                        ' el buffer no está vacio, buscar el primer cierre de parentesis para
                        ' borrar hasta él, ya que poner un parentesis tiene sentido hasta que
                        ' se cierra con otro (Ej: cod='100' AND (val=200 OR )
                        ' estaríamos quitando el paréntesis extra
                        Do While oSBUsuario.Length > 0 AndAlso oSBUsuario.Chars(oSBUsuario.Length - 1) <> ")" AndAlso oSBUsuario.Chars(oSBUsuario.Length - 1) <> "]"
                            ' borrar todos los parentesis de apertura
                            If oSBUsuario.Chars(oSBUsuario.Length - 1) = "(" Then m_iCuentaParentesisAbiertos -= 1
                            oSBUsuario.Remove(oSBUsuario.Length - 1, 1)
                        Loop
                        Do While oSBReal.Length > 0 AndAlso oSBReal.Chars(oSBReal.Length - 1) <> ")"
                            oSBReal.Remove(oSBReal.Length - 1, 1)
                        Loop
                        ' habilitar y deshabilitar controles
                        If oSBUsuario.Length > 0 Then
                            ' permitir añadir un operador
                            m_bAniadirOperador = True
                            m_bAniadirOperadorEnReal = True
                        Else
                            m_bAniadirOperador = False
                            m_bAniadirOperadorEnReal = False
                        End If
                    End If
                Else
                    ' simplemente cerramos el paréntesis
                    oSBUsuario.Append(" )")
                    oSBReal.Append(" )")
                    m_iCuentaParentesisAbiertos -= 1
                    ' permitir añadir un operador
                    m_bAniadirOperador = True
                    m_bAniadirOperadorEnReal = True
                End If
            End If
            If m_iCuentaParentesisAbiertos > 0 Then
                m_Formulario.buttonParentesisDerecho.Enabled = True
            Else
                m_Formulario.buttonParentesisDerecho.Enabled = False
            End If
            ' poner el texto en el control RichTextBox
            m_Formulario.richTextConsulta.Text = oSBUsuario.ToString
            m_sConsultaReal = oSBReal.ToString
            m_bHayCambios = True

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub buttonLimpiarFiltro_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' llamar a la inicialización
            InicializarConsulta(False)

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub listBoxCampos_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Obtener los valores disponibles (si los hay) para el campo elegido
        Dim ii As Integer
        Dim oArrayValores As ArrayList
        Dim oValor As NombreValor

        Try
            If m_Formulario.listBoxCampos.SelectedIndex <> -1 Then
                If m_oArrayListValoresPredefinidos(m_Formulario.listBoxCampos.SelectedIndex) Is Nothing Then
                    ' no hay valores predefinidos
                    m_Formulario.listBoxPosiblesValores.Visible = False
                    m_Formulario.textBoxValor.Enabled = True
                Else
                    ' en el caso que haya valores predefinidos
                    ' los mostramos dentro del combo para que sea meramente indicativo
                    ' y que el poner un valor no predefinido como dato, pueda dar
                    ' unos resultados de búsqueda incorrectos
                    m_Formulario.listBoxPosiblesValores.Items.Clear()
                    oArrayValores = CType(m_oArrayListValoresPredefinidos.Item(m_Formulario.listBoxCampos.SelectedIndex), ArrayList)
                    For ii = 0 To oArrayValores.Count - 1
                        oValor = CType(oArrayValores.Item(ii), NombreValor)
                        m_Formulario.listBoxPosiblesValores.Items.Add(CType(oValor.Nombre, String))
                    Next ii
                    m_Formulario.listBoxPosiblesValores.Visible = True
                    m_Formulario.textBoxValor.Enabled = False
                End If
                m_Formulario.buttonAniadir.Enabled = True
                m_Formulario.buttonPreguntar.Enabled = True

            Else
                m_Formulario.buttonAniadir.Enabled = False
                m_Formulario.buttonPreguntar.Enabled = False
                m_Formulario.textBoxValor.Enabled = True
            End If

            ValoresInicialesNuevoCampo()

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    Friend Sub listBoxPosiblesValores_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim oValor As NombreValor
        Dim oArrayValores As ArrayList

        Try
            oArrayValores = CType(m_oArrayListValoresPredefinidos.Item(m_Formulario.listBoxCampos.SelectedIndex), ArrayList)
            oValor = CType(oArrayValores.Item(m_Formulario.listBoxPosiblesValores.SelectedIndex), NombreValor)
            m_Formulario.textBoxValor.Text = CType(oValor.Nombre, String)

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub buttonAceptar_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' poner el cursor en modo reloj
            m_Formulario.Cursor = Cursors.WaitCursor
            ' realizar la búsqueda, el método es el mismo
            Call Buscar()
            ' restablecer el cursor del formulario
            m_Formulario.Cursor = Cursors.Default

        Catch ex As LogSavedException

            ' restablecer el cursor del formulario
            m_Formulario.Cursor = Cursors.Default
            Throw ex

        Catch ex As Exception

            ' restablecer el cursor del formulario
            m_Formulario.Cursor = Cursors.Default
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Function buttonContar_Click(ByVal sender As Object, ByVal e As EventArgs) As Integer
        Dim iCount As Integer

        Try
            ' poner el cursor en modo reloj
            m_Formulario.Cursor = Cursors.WaitCursor
            ' realizar la búsqueda, el método es el mismo
            iCount = Contar()
            ' mostrar el nº de resultados que devuelve la consulta
            ' restablecer el cursor del formulario
            m_Formulario.Cursor = Cursors.Default

        Catch ex As LogSavedException
            ' restablecer el cursor del formulario
            m_Formulario.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            ' restablecer el cursor del formulario
            m_Formulario.Cursor = Cursors.Default
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return iCount
    End Function

    Friend Sub buttonGuardarFiltro_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' guardar la nueva definición
            GuardarCambios()

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub richTextConsulta_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim iIniciaIndice As Integer
        Dim iFinIndice As Integer

        Try
            ' cambiar el color de los paréntesis abriendo
            iIniciaIndice = 0
            iFinIndice = m_Formulario.richTextConsulta.Text.IndexOf("(", iIniciaIndice)
            Do While iFinIndice >= 0
                m_Formulario.richTextConsulta.SelectionStart = iFinIndice
                m_Formulario.richTextConsulta.SelectionLength = 1
                m_Formulario.richTextConsulta.SelectionFont = New Drawing.Font(m_Formulario.richTextConsulta.SelectionFont, FontStyle.Bold)
                m_Formulario.richTextConsulta.SelectionColor = Drawing.Color.Red
                iIniciaIndice = iFinIndice + 1
                iFinIndice = m_Formulario.richTextConsulta.Text.IndexOf("(", iIniciaIndice)
            Loop

            ' cambiar el color de los paréntesis cerrando
            iIniciaIndice = 0
            iFinIndice = m_Formulario.richTextConsulta.Text.IndexOf(")", iIniciaIndice)
            Do While iFinIndice >= 0
                m_Formulario.richTextConsulta.SelectionStart = iFinIndice
                m_Formulario.richTextConsulta.SelectionLength = 1
                m_Formulario.richTextConsulta.SelectionFont = New Drawing.Font(m_Formulario.richTextConsulta.SelectionFont, FontStyle.Bold)
                m_Formulario.richTextConsulta.SelectionColor = Drawing.Color.Red
                iIniciaIndice = iFinIndice + 1
                iFinIndice = m_Formulario.richTextConsulta.Text.IndexOf(")", iIniciaIndice)
            Loop

            ' posicionar el cursor
            m_Formulario.richTextConsulta.SelectionStart = m_Formulario.richTextConsulta.Text.Length

            ' si hay puesta alguna condición, dar la opción de guardar o contar
            If m_Formulario.richTextConsulta.Text.Length > 0 Then
                m_Formulario.buttonGuardarFiltro.Enabled = True
                m_Formulario.buttonContar.Enabled = True
                m_Formulario.buttonLimpiarFiltro.Enabled = True
            Else
                m_Formulario.buttonGuardarFiltro.Enabled = False
                m_Formulario.buttonContar.Enabled = False
                m_Formulario.buttonLimpiarFiltro.Enabled = False
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub buttonEsconder_Click()
        Try
            ' cancelar la edición de un filtro
            InicializarConsulta(False)
            ' ocultar el formulario
            EsconderPanelEdicion()

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub EsconderPanelEdicion()
        Dim iDiferenciaX As Integer
        Dim iDiferenciaY As Integer

        Try
            ' ocultar el formulario edición fuera de la vista
            If m_Formulario.Width <> ANCHURA_INICIAL_FORMULARIO Then
                ' ajustamos el tamaño del formulario
                m_Formulario.Width = ANCHURA_INICIAL_FORMULARIO
                m_Formulario.groupBoxNuevoFiltro.Visible = False
                ' lo centramos según el ancho del formulario
                m_Formulario.CentrarFormulario()
                ' refrescar el formulario
                m_Formulario.Refresh()
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Private Sub ValoresInicialesNuevoCampo()
        Try
            m_Formulario.ComboBoxOperador.SelectedIndex = CType(0, Int32)
            m_Formulario.checkBoxOperadorNOT.Checked = False
            m_Formulario.radioButtonOperadorAND.Checked = True
            m_Formulario.textBoxValor.Text = ""

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Private Sub ValoresInicialesControles()
        Try
            ' resetear 'nuevoCampo'
            ValoresInicialesNuevoCampo()
            ' asegurarse de que el panel está activado
            If m_Formulario.Width <> ANCHURA_INICIAL_FORMULARIO Then
                m_Formulario.groupBoxNuevoFiltro.Visible = True
                m_Formulario.groupBoxNuevoFiltro.enabled = True
            Else
                m_Formulario.groupBoxNuevoFiltro.Visible = False
                m_Formulario.groupBoxNuevoFiltro.enabled = False
            End If
            ' limpiar posibles valores predefinidos
            m_Formulario.listBoxPosiblesValores.Visible = False
            ' no poder pulsar el botón
            m_Formulario.buttonAniadir.Enabled = False
            m_Formulario.buttonPreguntar.Enabled = False
            m_Formulario.richTextConsulta.ReadOnly = True
            m_Formulario.listBoxCampos.SelectedIndex = -1
            If Not m_bModificando Then
                m_Formulario.groupBoxNuevoFiltro.text = ResourcesPool.GetString("TextEdicionDeNuevoFiltro")
            Else
                m_Formulario.groupBoxNuevoFiltro.text = ResourcesPool.GetString("TextEdicionDeFiltro")
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    Private Sub CargarDatosInicialesFiltroDesdeGrid()
        ' este método se llama para poner en el estado del formulario como si
        ' el usuario hubiera seleccionado todas las partes de la modificación del filtro
        Dim oFila As DataRow

        Try
            If m_Formulario.oWinDataGridFiltros.SelectedItems.Count > 0 Then
                oFila = CType(m_Formulario.oWinDataGridFiltros.SelectedItems(0).Tag, DataRow)

                m_Formulario.richTextConsulta.Text = CType(oFila.Item("consulta_vista_usuario"), String)
                m_sConsultaReal = CType(oFila.Item("consulta"), String)
                m_iIdFiltro = CType(oFila.Item("id_filtro"), Integer)
                m_Formulario.textBoxNombreNuevoFiltro.Text = CType(oFila.Item("descripcion_filtro"), String)
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
