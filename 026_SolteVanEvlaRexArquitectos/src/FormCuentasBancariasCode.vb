Imports System.Text
Imports Gui
Imports Gui.Forms
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor
Imports Generic.DataManager

''' <summary>
''' Code behind FormCuentasBancarias. It holds all accounts of one entity and splits them into an
''' active table (no Fecha_Final) and a closed table. It shows one of them in the editable grid and
''' sends the one on show to the server when saving.
''' </summary>
Public Class FormCuentasBancariasCode

    'Estas constantes son el nombre de la tabla que se va a traer todo incluso las que estan dadas de baja
    Private Const ENTIDAD_CUENTAS As String = "EntidadCuentas"
    'Estos dos filtros nos servirán para sacar las cuentas actuales o eliminadas de la tabla
    Private Const FILTRO_ACTUALES As String = "Fecha_Final is null"
    Private Const FILTRO_ELIMINADAS As String = "Fecha_Final is NOT null"

    'Constantes para validar los nºs de cuentas
    'Estas constantes definen el tamaño de los nºs
    Private Const LONGITUD_ENTIDAD As Integer = 4
    Private Const LONGITUD_OFICINA As Integer = 4
    Private Const LONGITUD_DC As Integer = 2
    Private Const LONGITUD_CUENTA As Integer = 10

    'variables privadas donde se guardaran los datos del registro
    Private m_oForm As FormCuentasBancarias

    'Nos guardamos en estas variables el tipo de entidad y su id
    Private m_sEntidad As Integer
    Private m_iIdEntidad As Integer

    'variables privadas donde se guardaran la tablas que nos servirán para rellenar los tipos de bancos y oficinas
    Private m_dSetTipos As DataSet
    'Esta dtable contendra todas las cuentas (Activas e inactivas) para posteriormente en el grid filtrar por
    'las activas o inactivas
    Private m_dSetCuentasBancarias As DataSet

    'Estos dos datatables seran la referencia de los gris en caso de incluir o modificar nuevas cuentas
    'o deshabilitar o rehabilitar cuentas
    Private m_dTableCuentasActuales As DataTable
    Private m_dTableCuentasEliminadas As DataTable

    'Para controlar que no se produzcan enventos por todas partes
    'esta variable controla cuando se va a cargar el evento Current_cell_control_lost_focus
    'y si esta a true no dejara que se lance el evento de OK
    'en el propio formulario tambien se realizara la misma comprobacion pero con esta
    'comprobacion nodeja que se lance el acceptchanges cuando no esta terminado de cargar el grid y
    'produce un error
    Private m_bFormLoad As Boolean

    'Con esta variable nos guardamos si estamos mostrando las cuentas actuales o las inactivas,
    'porque necesitaremos sabe si deshabilitar una cuenta activa o rehabilitarla
    Private m_bMostrarActuales As Boolean

    'con esta variable obligaremos a lanzarel evento correspondiente al checkedChanged al cargar la forma
    'Y evitaremos que se lance cuando estamos cargando los datos
    Private m_bLanzarEvento As Boolean

    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

    'Metodo Constructor que recibe como parametro el formulario que puede ser el alta o la entidad la cual tiene hijos
    Public Sub New(ByRef frmForm As FormCuentasBancarias)
        Try
            m_oForm = frmForm
        Catch exLogged As LogSavedException
            ' An error that has already been logged is rethrown unchanged, so it is not logged
            ' twice.
            Throw exLogged
        Catch Exc As Exception
            ' Any other error is written to the remote log and replaced by LogSavedException, so
            ' its details remain only in the log.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try

    End Sub

#Region "Handles"
    ''' <summary>
    ''' Load order: read all accounts, split them into active and closed tables, bind the active
    ''' ones, then enable editing. m_bFormLoad is set last so CurrentCellControlLostFocus ignores
    ''' cell events raised while binding.
    ''' </summary>
    Friend Sub Form_Load()
        Try
            'Desue aqui hasta donde pone cargamos todas las combos a traves de sql lo cual
            'requiere que hayamos conectado con la base de datos, por lo tanto llamaremos a cargaformulario
            'cuando el evento Login se haya producido correctamente


            'iniciamos todo a false
            m_bFormLoad = False
            m_bLanzarEvento = False

            'Nos guardamos el tipo de entidad
            m_sEntidad = m_oForm.Entidad
            m_iIdEntidad = m_oForm.IdEntidad

            ' m_sEntidad is an Integer, so the box shows its decimal text.
            m_oForm.textboxEntidad.Text = m_sEntidad
            'Por defecto esta a true
            m_bMostrarActuales = True

            'Creamos las dtables para utilizarlas en el grid
            Me.DameCuentasBancarias()

            'Rellenamos las tablas de las cuentas actuales y eliminadas
            Me.RellenaTablasCuentas()

            'Mostramos las cunetas
            Me.MuestraCuentasBancarias()

            'Activamos el modo edicion
            Me.ModoEdicion()

            'Permitmos que se produzcan eventos
            m_bLanzarEvento = True

            'Le decimos que ya el formulario a cargado
            m_bFormLoad = True

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub buttonGuardar_Click()
        'Llamaremos solo a la funcion de actualizar porque no sabemos si ha habido inserciones,
        'modificaciones o borrados de estas.

        'Al actualizar se sacaran las tablas actualizadas si no hay errores
        Dim oEntidad As Entidad

        Try
            oEntidad = New Entidad()

            'Segun estemos mostrando las refrescamos y sino las borramos
            If m_bMostrarActuales Then
                'Actualizamos la tabla de cuentas activas con los datos
                'Pasamos un objetos estadodeusuario en el array de objetos
                m_dSetCuentasBancarias = oEntidad.ActualizaCuentasBancariasEntidad(CInt(m_oForm.IdEntidad), m_dTableCuentasActuales, New Object() {EstadoDeUsuario.UsuarioConectado})
            Else
                'Esta pasamos la tabla viejas
                m_dSetCuentasBancarias = oEntidad.ActualizaCuentasBancariasEntidad(CInt(m_oForm.IdEntidad), m_dTableCuentasEliminadas, New Object() {EstadoDeUsuario.UsuarioConectado})
            End If

            'nos ponemos a mostrar actuales
            m_bMostrarActuales = True

            'rellenamos las tablas
            Me.RellenaTablasCuentas()

            'La cargamos con las actuales y nos aseguramos que no se lance el evento de current cell
            m_bLanzarEvento = False
            m_oForm.radioShowCurrent.Checked = True
            m_bLanzarEvento = True
            'Refrescamos el grid con las nuevas
            rellenarGridCuentasBancarias(m_dTableCuentasActuales)

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try
    End Sub

    Friend Sub buttonCancelar_Click()
        Try
            ' The flag is turned off before closing, so radio changes raised while the form closes
            ' do not rebind the grid.
            m_bLanzarEvento = False
            m_oForm.Close()
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try
    End Sub
    Friend Sub CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
        'Esta función se invocará al salir de cualquier celda del grid
        'Pues nos servirá para rellenar con los textos de los padres,
        'es decir en la posición 3 (numero_entidad) se guardará el código de la entidad

        Dim oWinDatagrid As WinDataGrid
        Dim GCelda As Syncfusion.Windows.Forms.Grid.GridCurrentCell
        Dim Rows() As System.Data.DataRow
        Try
            'Como solo podremos editar estas cuentas y la información 
            'de estas cuentas se nos carga cuando se carga el formulario,
            'no dejaremos que se genere ningún evento si no ha cargado previamente
            If m_bFormLoad Then
                oWinDatagrid = m_oForm.GridCuentasBancarias
                'sacaremos el valor (codigo) de la celda editada en el grid
                'después sacaremos el textos
                'y lo guardaremos en la columna del grid que nos corresponda
                GCelda = oWinDatagrid.CurrentCell

                'Si la columna que ha cambiado es la de entidad, ponemos el nombre del banco
                If GCelda.ColIndex = CInt(iColumnsCuentasBancarias.numero_entidad) + 1 Then
                    ' The typed text is compared as a string with Numero_entidad, so "21" and
                    ' "0021" are different codes. With no match the bank name keeps its old text;
                    ' with several matches the first one wins.
                    Rows = m_dSetTipos.Tables("Tipos_Bancos").Select("Numero_entidad='" & GCelda.Renderer.ControlText & "'")
                    If Rows.GetLength(0) > 0 Then
                        oWinDatagrid.Item(GCelda.RowIndex, CInt(iColumnsCuentasBancarias.banco) + 1).Text = CType(Rows(0)("Nombre"), String)
                    End If
                End If

                'Si la columna que ha cambiado es la de oficina, ponemos el nombre de la oficina
                If GCelda.ColIndex = CInt(iColumnsCuentasBancarias.numero_oficina) + 1 Then
                    ' The office table holds the offices of every bank, so the match also needs
                    ' this row's bank code. While the bank column is empty no office matches, and
                    ' the office name keeps its old text.
                    Rows = m_dSetTipos.Tables("Tipos_Oficinas").Select("numero_oficina= '" _
                    & GCelda.Renderer.ControlText & "' And numero_entidad ='" _
                    & m_oForm.GridCuentasBancarias.Item(GCelda.RowIndex, CInt(iColumnsCuentasBancarias.numero_entidad) + 1).Text & "'")
                    If Rows.GetLength(0) > 0 Then
                        oWinDatagrid.Item(GCelda.RowIndex, CInt(iColumnsCuentasBancarias.oficina) + 1).Text = CType(Rows(0)("Nombre"), String)
                    End If
                End If

                ' Aquí se meterá el numero de cuenta
                ' Siempre y cuando que los campos a ingresar no estén en blanco
                If ((GCelda.ColIndex = CInt(iColumnsCuentasBancarias.numero_entidad) + 1) Or (GCelda.ColIndex = CInt(iColumnsCuentasBancarias.numero_oficina) + 1) Or (GCelda.ColIndex = CInt(iColumnsCuentasBancarias.numero_dc) + 1) Or (GCelda.ColIndex = CInt(iColumnsCuentasBancarias.numero_cuenta) + 1)) And (oWinDatagrid.Item(GCelda.RowIndex, CInt(iColumnsCuentasBancarias.numero_entidad) + 1).Text <> "" Or oWinDatagrid.Item(GCelda.RowIndex, CInt(iColumnsCuentasBancarias.Cuenta_Completa) + 1).Text <> "") Then
                    ' Cuenta_Completa joins the four parts, each padded with spaces to 4, 4, 2 and
                    ' 10 characters, which gives 20 characters when no part is longer than its
                    ' MaxLength. Example: entidad "21", oficina "100", dc "4", cuenta "12345" give
                    ' "21  100 4 12345     ". PadRight never cuts, so a longer part would push the
                    ' rest to the right.
                    oWinDatagrid.Item(GCelda.RowIndex, CInt(iColumnsCuentasBancarias.Cuenta_Completa) + 1).Text = oWinDatagrid.Item(GCelda.RowIndex, CInt(iColumnsCuentasBancarias.numero_entidad) + 1).Text.PadRight(LONGITUD_ENTIDAD, CType(" ", Char)) + _
                                                       oWinDatagrid.Item(GCelda.RowIndex, CInt(iColumnsCuentasBancarias.numero_oficina) + 1).Text.PadRight(LONGITUD_OFICINA, CType(" ", Char)) + _
                                                       oWinDatagrid.Item(GCelda.RowIndex, CInt(iColumnsCuentasBancarias.numero_dc) + 1).Text.PadRight(LONGITUD_DC, CType(" ", Char)) + _
                                                       oWinDatagrid.Item(GCelda.RowIndex, CInt(iColumnsCuentasBancarias.numero_cuenta) + 1).Text.PadRight(LONGITUD_CUENTA, CType(" ", Char))

                End If

                'Si la columna que ha cambiado es la de baja,
                If GCelda.ColIndex = CInt(iColumnsCuentasBancarias.Fecha_Final) + 1 Then
                    'Si estamos mostrando actuales cuando se eliminan estas deben pasar la tabla guardada de 
                    'cuentas eliminadas
                    If Not m_bMostrarActuales Then
                        'Lo que haremos simplemente sera poner la fecha de baja vacia, ya que cuando guardemos 
                        'las cuentas se bajaran conforme no tenga fecha
                        If oWinDatagrid.Item(GCelda.RowIndex, CInt(iColumnsCuentasBancarias.Fecha_Final) + 1).Text.Trim = "" Then
                            m_dTableCuentasEliminadas.Rows(GCelda.RowIndex - 1).Item(CInt(iColumnsCuentasBancarias.Fecha_Final)) = DBNull.Value
                        End If
                    End If

                End If

                oWinDatagrid = Nothing

            End If

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Both radio buttons land here and only the checked one rebinds. m_bMostrarActuales records
    ''' which table a later save will send.
    ''' </summary>
    Friend Sub checkedChanged()
        'Lo que haremos sera cargar el grid con o todos los cuentas activas, inactivas o las nuevas que pretende insertar el usuario

        Try
            'Si permitimos que radio buttons lancen todos los eventos
            If m_bLanzarEvento Then
                If m_oForm.radioShowCurrent.Checked Then
                    'Mostramos las cuentas actuales y ponemos el boton de mostrar actuales a        true y traemos el grid
                    m_bMostrarActuales = True
                    Me.rellenarGridCuentasBancarias(m_dTableCuentasActuales)
                End If
                If m_oForm.radioShowDeleted.Checked Then
                    'Mostramos las cuentas anteriores y ponemos el boton de mostrar actuales a false  y traemos el grid
                    m_bMostrarActuales = False
                    Me.rellenarGridCuentasBancarias(m_dTableCuentasEliminadas)

                End If
            End If

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub GridCuentasBancarias_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)
        ' Each default is set only when its cell is blank, so values the user already typed are
        ' kept.
        Try
            'Al crear cuentas, si no tiene identificador le ponemos -1
            If m_oForm.GridCuentasBancarias.Item(e.RowIndex, CInt(iColumnsCuentasBancarias.id_cuenta) + 1).Text.Trim() = "" Then
                m_oForm.GridCuentasBancarias.Item(e.RowIndex, CInt(iColumnsCuentasBancarias.id_cuenta) + 1).CellValue = -1
            End If
            'Nos aseguramos que el codigo de entidad sera el mismo que estamos mostrando
            If (m_oForm.GridCuentasBancarias.Item(e.RowIndex, CInt(iColumnsCuentasBancarias.Id_Entidad) + 1).Text.Trim() = "") Then
                ' New rows belong to the entity this form was opened for, read from the form at
                ' load.
                m_oForm.GridCuentasBancarias.Item(e.RowIndex, CInt(iColumnsCuentasBancarias.Id_Entidad) + 1).CellValue = m_iIdEntidad
            End If
            'La primera vez que se realiza una insercion la fecha inicial debe ser la actual del equipo
            If (m_oForm.GridCuentasBancarias.Item(e.RowIndex, CInt(iColumnsCuentasBancarias.Fecha_inicial) + 1).Text.Trim() = "") Then
                ' The value stored is today's date as short-date text in the current culture, with
                ' no time part.
                m_oForm.GridCuentasBancarias.Item(e.RowIndex, CInt(iColumnsCuentasBancarias.Fecha_inicial) + 1).CellValue = Now.ToShortDateString
            End If
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try

    End Sub
#End Region

    ''' <summary>
    ''' rellenarGridCuentasBancarias sets the same three grid flags again on every bind.
    ''' </summary>
    Private Sub ControlesModoEdicion()
        Try
            m_oForm.textboxEntidad.ChangeDisplayMode(DisplayModes.View)
            m_oForm.textboxEntidad.Visible = False
            m_oForm.labelEntidad.Visible = False

            'Ponemos el Grid en modo edicion
            m_oForm.GridCuentasBancarias.EnableAddNew = True
            m_oForm.GridCuentasBancarias.EnableEdit = True
            m_oForm.GridCuentasBancarias.EnableRemove = True

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try
    End Sub

    Private Sub ModoEdicion()

        Try
            m_oForm.SuspendLayout()

            'Llamamos al metodo del padre
            m_oForm.ChangeDisplayMode(DisplayModes.Edit)

            'Ponemos en modo edicion los controles
            ControlesModoEdicion()

            m_oForm.ResumeLayout()

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try
    End Sub

    Private Sub ModoConsulta()

        Try
            m_oForm.SuspendLayout()

            'Llamamos al metodo del padre
            m_oForm.ChangeDisplayMode(DisplayModes.View)

            m_oForm.ResumeLayout()

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Trae de la BD en un DataSet todas las cuentas bancarias de la entidad,
    ''' tanto las activas como las inactivas
    ''' </summary>
    Private Sub DameCuentasBancarias()
        Dim oEntidad As Entidad

        Try
            oEntidad = New Entidad()
            'Obtenemos la tablas
            Me.m_dSetCuentasBancarias = oEntidad.dSetGetEntidadCuentasBancarias(m_iIdEntidad)

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try

    End Sub

    Private Sub MuestraCuentasBancarias()
        Try

            'Mostraremos solo las cuentas actuales
            rellenarGridCuentasBancarias(m_dTableCuentasActuales)

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try
    End Sub

    Private Sub CreaTablaCuentasActuales()

        ' Función que crea los metadatos de la tabla que ha creado desde el objeto Entidad y 
        ' la salva para mantener el orden inicial
        Try
            m_dTableCuentasActuales = New DataTable

            'Le decimos los valores que puede contener
            m_dTableCuentasActuales.Columns.Add("Id_Cuenta", Type.GetType("System.Int32"))
            m_dTableCuentasActuales.Columns.Add("Id_Entidad", Type.GetType("System.Int32"))
            m_dTableCuentasActuales.Columns.Add("Numero_Entidad", Type.GetType("System.String"))
            m_dTableCuentasActuales.Columns.Add("Numero_Oficina", Type.GetType("System.String"))
            m_dTableCuentasActuales.Columns.Add("Numero_Dc", Type.GetType("System.String"))
            m_dTableCuentasActuales.Columns.Add("Numero_Cuenta", Type.GetType("System.String"))
            m_dTableCuentasActuales.Columns.Add("Banco", Type.GetType("System.String"))
            m_dTableCuentasActuales.Columns.Add("Oficina", Type.GetType("System.String"))
            m_dTableCuentasActuales.Columns.Add("Cuenta_Completa", Type.GetType("System.String"))
            m_dTableCuentasActuales.Columns.Add("Fecha_Inicial", Type.GetType("System.DateTime"))
            m_dTableCuentasActuales.Columns.Add("Fecha_Final", Type.GetType("System.DateTime"))

            'Nos aseguramos que no se permitan nulos los campos que son clave
            m_dTableCuentasActuales.Columns("Numero_Entidad").AllowDBNull = False
            ' Column lookup by name ignores case, so "Numero_oficina" finds "Numero_Oficina".
            m_dTableCuentasActuales.Columns("Numero_oficina").AllowDBNull = False
            m_dTableCuentasActuales.Columns("Numero_Dc").AllowDBNull = False
            m_dTableCuentasActuales.Columns("Numero_Cuenta").AllowDBNull = False


        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try
    End Sub
    Private Sub RellenaTablasCuentas()
        Try
            'Aquí saco las dos tablas iniciales la de las actuales y la de las borradas
            'Nota: teniendo en cuenta que las borradas no se han cargado previamente
            CreaTablaCuentasActuales()
            RellenaTablaCuentasActuales()
            CreaTablaCuentasEliminadas()
            RellenaTablaCuentasEliminadas()
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try

    End Sub

    Private Sub RellenaTablaCuentasActuales()
        ' Proceso que carga el Grid con las cuentas Actuales
        Dim dtablePhantom As DataTable
        Dim drAux As DataRow
        Dim iCont As Integer
        Try

            'Sacamos la tabla original de la entidad en el dataset y creamos una tabla con los mismos datos que
            'va a estar sincronizada con el grid cuando se guarden las cosas este grid solo va a mostrar las cuentas actuales
            'Por lo tanto habra que filtrar las que tienen fecha de baja
            'Como voy a filtrar por las que no tiene fecha de baja 
            'Realmente son las que cumplen el filtro de la where
            'Traemos las cuentas actuales cuando la fecha de baja no esta establecidas
            dtablePhantom = m_dSetCuentasBancarias.Tables(ENTIDAD_CUENTAS)

            For iCont = 0 To dtablePhantom.Rows.Count - 1
                ' Reading Item on a Deleted row throws, so those rows are skipped before
                ' Fecha_Final is checked.
                If dtablePhantom.Rows(iCont).RowState <> DataRowState.Deleted Then
                    'Si no tiene fecha de baja son iguales
                    If dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.Fecha_Final)) Is DBNull.Value Then
                        'Creamos una nueva fila
                        drAux = Me.m_dTableCuentasActuales.NewRow()
                        'Las pasmos todas, lo dejo asi para que sea facil añadir mas columnas a visualizar
                        drAux(CInt(iColumnsCuentasBancarias.id_cuenta)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.id_cuenta))
                        drAux(CInt(iColumnsCuentasBancarias.Id_Entidad)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.Id_Entidad))
                        drAux(CInt(iColumnsCuentasBancarias.numero_entidad)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.numero_entidad))
                        drAux(CInt(iColumnsCuentasBancarias.numero_oficina)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.numero_oficina))
                        drAux(CInt(iColumnsCuentasBancarias.numero_dc)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.numero_dc))
                        drAux(CInt(iColumnsCuentasBancarias.numero_cuenta)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.numero_cuenta))
                        drAux(CInt(iColumnsCuentasBancarias.banco)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.banco))
                        drAux(CInt(iColumnsCuentasBancarias.oficina)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.oficina))
                        drAux(CInt(iColumnsCuentasBancarias.Cuenta_Completa)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.Cuenta_Completa))
                        drAux(CInt(iColumnsCuentasBancarias.Fecha_inicial)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.Fecha_inicial))
                        drAux(CInt(iColumnsCuentasBancarias.Fecha_Final)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.Fecha_Final))
                        'Añadimos la fila a la tabla de cuentas actuales
                        m_dTableCuentasActuales.Rows.Add(drAux)

                    End If
                End If
            Next

            'Para eliminar los estados de las filas en la ttable pasada
            'para que me la clone como si reciviera los datos directamente de la bd
            'sin tocar en nignun momento la m_dTableCuentasActuales, solo me basare en ellas
            m_dTableCuentasActuales.AcceptChanges()

            dtablePhantom = Nothing
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try
    End Sub


    Private Sub RellenaTablaCuentasEliminadas()
        'Proceso que carga el DataTable con las cuentas eliminadas
        Dim dtablePhantom As DataTable
        Dim drAux As DataRow
        Dim iCont As Integer

        Try
            dtablePhantom = m_dSetCuentasBancarias.Tables(ENTIDAD_CUENTAS)
            'Lo que haremos sera sacar de la table todas las que tengan fecha de baja
            For iCont = 0 To dtablePhantom.Rows.Count - 1
                If dtablePhantom.Rows(iCont).RowState <> DataRowState.Deleted Then
                    'si las cuentas han sido dadas de baja
                    If Not dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.Fecha_Final)) Is DBNull.Value Then
                        'Creamos una nueva fila
                        drAux = Me.m_dTableCuentasEliminadas.NewRow()
                        'Las pasmos todas, lo dejo asi para que sea facil añadir mas columnas a visualizar
                        drAux(CInt(iColumnsCuentasBancarias.id_cuenta)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.id_cuenta))
                        drAux(CInt(iColumnsCuentasBancarias.Id_Entidad)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.Id_Entidad))
                        drAux(CInt(iColumnsCuentasBancarias.numero_entidad)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.numero_entidad))
                        drAux(CInt(iColumnsCuentasBancarias.numero_oficina)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.numero_oficina))
                        drAux(CInt(iColumnsCuentasBancarias.numero_dc)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.numero_dc))
                        drAux(CInt(iColumnsCuentasBancarias.numero_cuenta)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.numero_cuenta))
                        drAux(CInt(iColumnsCuentasBancarias.banco)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.banco))
                        drAux(CInt(iColumnsCuentasBancarias.oficina)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.oficina))
                        drAux(CInt(iColumnsCuentasBancarias.Cuenta_Completa)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.Cuenta_Completa))
                        drAux(CInt(iColumnsCuentasBancarias.Fecha_inicial)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.Fecha_inicial))
                        drAux(CInt(iColumnsCuentasBancarias.Fecha_Final)) = dtablePhantom.Rows(iCont).Item(CInt(iColumnsCuentasBancarias.Fecha_Final))
                        'Añadimos la fila a la tabla de cuentas eliminadas
                        m_dTableCuentasEliminadas.Rows.Add(drAux)

                    End If
                End If
            Next

            'Para eliminar los estados de las filas en la ttable pasada
            'para que me la clone como si reciviera los datos directamente de la bd
            'sin tocar en nignun momento la m_dTableCuentasEliminadas, solo me basare en ellas
            m_dTableCuentasEliminadas.AcceptChanges()

            dtablePhantom = Nothing
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try
    End Sub
    Private Sub CreaTablaCuentasEliminadas()

        ' Función que crea los metadatos de la tabla que ha creado desde el objeto Entidad
        Try
            m_dTableCuentasEliminadas = New DataTable

            'Le decimos los valores que puede containener
            m_dTableCuentasEliminadas.Columns.Add("Id_Cuenta", Type.GetType("System.Int32"))
            m_dTableCuentasEliminadas.Columns.Add("Id_Entidad", Type.GetType("System.Int32"))
            m_dTableCuentasEliminadas.Columns.Add("Numero_Entidad", Type.GetType("System.String"))
            m_dTableCuentasEliminadas.Columns.Add("Numero_Oficina", Type.GetType("System.String"))
            m_dTableCuentasEliminadas.Columns.Add("Numero_Dc", Type.GetType("System.String"))
            m_dTableCuentasEliminadas.Columns.Add("Numero_Cuenta", Type.GetType("System.String"))
            m_dTableCuentasEliminadas.Columns.Add("Banco", Type.GetType("System.String"))
            m_dTableCuentasEliminadas.Columns.Add("Oficina", Type.GetType("System.String"))
            m_dTableCuentasEliminadas.Columns.Add("Cuenta_Completa", Type.GetType("System.String"))
            m_dTableCuentasEliminadas.Columns.Add("Fecha_Inicial", Type.GetType("System.DateTime"))
            m_dTableCuentasEliminadas.Columns.Add("Fecha_Final", Type.GetType("System.DateTime"))

            'Nos aseguramos que no se permitan nulos los campos que son clave
            m_dTableCuentasEliminadas.Columns("Numero_Entidad").AllowDBNull = False
            m_dTableCuentasEliminadas.Columns("Numero_oficina").AllowDBNull = False
            m_dTableCuentasEliminadas.Columns("Numero_Dc").AllowDBNull = False
            m_dTableCuentasEliminadas.Columns("Numero_Cuenta").AllowDBNull = False


        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try
    End Sub

    Private Sub rellenarGridCuentasBancarias(ByVal dtable As DataTable)
        Try

            Dim oWinDatagrid As WinDataGrid
            oWinDatagrid = m_oForm.GridCuentasBancarias

            ' Quitamos el DataSource del grid mientras lo rellenamos
            m_oForm.GridCuentasBancarias.Binder.DataSource = Nothing

            oWinDatagrid.SuspendLayout()

            'Dejamos todo a enable en el grid
            oWinDatagrid.EnableAddNew = True
            oWinDatagrid.EnableEdit = True
            oWinDatagrid.EnableRemove = True

            ' Cambiamos el datasource del Grid
            oWinDatagrid.Bind(dtable)

            'Tipos de celda de las columnas
            oWinDatagrid.SetColumnCellType(CInt(iColumnsCuentasBancarias.numero_dc), 2)
            oWinDatagrid.SetColumnCellType(CInt(iColumnsCuentasBancarias.numero_cuenta), 2)
            oWinDatagrid.SetColumnCellType(CInt(iColumnsCuentasBancarias.numero_entidad), 2)
            oWinDatagrid.SetColumnCellType(CInt(iColumnsCuentasBancarias.numero_oficina), 2)
            oWinDatagrid.SetColumnCellType(CInt(iColumnsCuentasBancarias.banco), 1)
            oWinDatagrid.SetColumnCellType(CInt(iColumnsCuentasBancarias.oficina), 1)
            oWinDatagrid.SetColumnCellType(CInt(iColumnsCuentasBancarias.Cuenta_Completa), 1)


            'Ponemos los anchos de los textos
            oWinDatagrid.Binder.InternalColumns.Item(CInt(iColumnsCuentasBancarias.numero_dc)).StyleInfo.MaxLength = LONGITUD_DC
            oWinDatagrid.Binder.InternalColumns.Item(CInt(iColumnsCuentasBancarias.numero_cuenta)).StyleInfo.MaxLength = LONGITUD_CUENTA
            oWinDatagrid.Binder.InternalColumns.Item(CInt(iColumnsCuentasBancarias.numero_entidad)).StyleInfo.MaxLength = LONGITUD_ENTIDAD
            oWinDatagrid.Binder.InternalColumns.Item(CInt(iColumnsCuentasBancarias.numero_oficina)).StyleInfo.MaxLength = LONGITUD_OFICINA

            'Hacemos que en estas columnas solo puedan ir nºs
            oWinDatagrid.SetColumnCellType(CInt(iColumnsCuentasBancarias.numero_dc), 2)
            oWinDatagrid.SetColumnCellType(CInt(iColumnsCuentasBancarias.numero_entidad), 2)
            oWinDatagrid.SetColumnCellType(CInt(iColumnsCuentasBancarias.numero_oficina), 2)

            'Ocultamos Columnas 
            oWinDatagrid.SetColHidden(1, CInt(iColumnsCuentasBancarias.Id_Entidad) + 1, True)

            ' Ponemos los anchos de las columnas
            oWinDatagrid.AllowResizeToFit = False
            ' These grid column numbers count the row header, so each one is the enum value plus
            ' one. The widths come from iColumnsCuentasBancariasWidth.
            oWinDatagrid.SetColWidth(CInt(iColumnsCuentasBancarias.numero_dc) + 1, CInt(iColumnsCuentasBancarias.numero_dc) + 1, CInt(iColumnsCuentasBancariasWidth.numero_dc))
            oWinDatagrid.SetColWidth(CInt(iColumnsCuentasBancarias.numero_cuenta) + 1, CInt(iColumnsCuentasBancarias.numero_cuenta) + 1, CInt(iColumnsCuentasBancariasWidth.numero_cuenta))
            oWinDatagrid.SetColWidth(CInt(iColumnsCuentasBancarias.numero_entidad) + 1, CInt(iColumnsCuentasBancarias.numero_entidad) + 1, CInt(iColumnsCuentasBancariasWidth.numero_entidad))
            oWinDatagrid.SetColWidth(CInt(iColumnsCuentasBancarias.numero_oficina) + 1, CInt(iColumnsCuentasBancarias.numero_oficina) + 1, CInt(iColumnsCuentasBancariasWidth.numero_oficina))
            oWinDatagrid.SetColWidth(CInt(iColumnsCuentasBancarias.Cuenta_Completa) + 1, CInt(iColumnsCuentasBancarias.Cuenta_Completa) + 1, CInt(iColumnsCuentasBancariasWidth.Cuenta_Completa))
            oWinDatagrid.SetColWidth(CInt(iColumnsCuentasBancarias.Fecha_Final) + 1, CInt(iColumnsCuentasBancarias.Fecha_Final) + 1, CInt(iColumnsCuentasBancariasWidth.Fecha_Final))
            oWinDatagrid.SetColWidth(CInt(iColumnsCuentasBancarias.Fecha_inicial) + 1, CInt(iColumnsCuentasBancarias.Fecha_inicial) + 1, CInt(iColumnsCuentasBancariasWidth.Fecha_inicial))
            oWinDatagrid.SetColWidth(CInt(iColumnsCuentasBancarias.banco) + 1, CInt(iColumnsCuentasBancarias.banco) + 1, CInt(iColumnsCuentasBancariasWidth.banco))
            oWinDatagrid.SetColWidth(CInt(iColumnsCuentasBancarias.oficina) + 1, CInt(iColumnsCuentasBancarias.oficina) + 1, CInt(iColumnsCuentasBancariasWidth.oficina))
            oWinDatagrid.Properties.RowHeaders = True

            ' Cambiamos el lenguaje del grid 
            oWinDatagrid.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)

            'Para que lo dibuje en pantalla
            oWinDatagrid.ResumeLayout()

            oWinDatagrid = Nothing

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try

    End Sub

    Private Sub CargarTablasTipos()
        ' Proceso para caragr los dataset cuando estos estan vacio

        Dim dataBases As CacheBDCliente

        Try

            dataBases = New CacheBDCliente

            m_dSetTipos = New DataSet

            'Cargamos las tablas completas de bancos y oficinas para luego las rellenamos
            dataBases.DameTablaSelect(m_dSetTipos, "Tipos_Bancos", sQuerySelectBancos())
            ' Each call fills a named table in m_dSetTipos, and the cell lookups select from these
            ' exact names.
            dataBases.DameTablaSelect(m_dSetTipos, "Tipos_Oficinas", sQuerySelectOficinas())

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        Finally
            dataBases = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Grid column i+1 shows table column i. The result starts True and becomes False when any
    ''' column with AllowDBNull set shows blank text. It keeps looping after the first one, and
    ''' nothing resets it back to True.
    ''' </summary>
    Private Function ComprobarFilaGridIntroducida(ByVal iIdFila As Integer) As Boolean
        Dim i As Integer

        Try
            ComprobarFilaGridIntroducida = True
            For i = 0 To m_oForm.GridCuentasBancarias.Binder.InternalColumns.Count - 1
                If CBool(m_oForm.GridCuentasBancarias.Binder.DataSource.Table.Columns(i).AllowDBNull) AndAlso _
                        m_oForm.GridCuentasBancarias.Item(iIdFila, i + 1).Text.Trim = "" Then

                    ComprobarFilaGridIntroducida = False
                End If
            Next

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try
    End Function

    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            'Comprobamos que el formulario ha cargado y si no lo ha cargado cargamos las tablas de tipos
            If Not m_bFormLoad Then
                CargarTablasTipos()
            Else
                'Cargamos los grid con las tablas correspondientes
                If m_bMostrarActuales Then
                    Me.rellenarGridCuentasBancarias(m_dTableCuentasActuales)
                Else
                    Me.rellenarGridCuentasBancarias(m_dTableCuentasEliminadas)
                End If
            End If

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Bank reference query: bank code plus the name from datos_entidades_organismos, joined on
    ''' Id_entidad. The bank lookup reads its Nombre column.
    ''' </summary>
    Private Function sQuerySelectBancos() As String
        'nos retornara la select de los bancos para asignar con ella el grid
        Dim sSQL As StringBuilder

        Try
            ' 277 is only the starting capacity; the builder grows if the text is longer.
            sSQL = New StringBuilder(277)

            sSQL.Append(" SELECT datos_entidades_bancos.id_Entidad_banco, datos_entidades_bancos.Numero_Entidad,datos_entidades_organismos.Nombre ")
            sSQL.Append(" FROM  datos_entidades_bancos,datos_entidades_organismos")
            sSQL.Append(" WHERE ")
            sSQL.Append(" datos_entidades_bancos.Id_entidad_banco =  datos_entidades_organismos.Id_entidad ")

            Return sSQL.ToString

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Office reference query: every office of every bank with its bank code and name. The lookup
    ''' filters it by both codes.
    ''' </summary>
    Private Function sQuerySelectOficinas() As String
        'nos retornara la select de las oficinas para asignar con ella el grid,se traera todas 
        'las oficinas de todos todos los bancos
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(277)

            sSQL.Append(" SELECT datos_entidades_bancos.id_entidad_banco,datos_entidades_bancos.numero_entidad,datos_entidades_bancos_oficinas.id_Entidad_oficina, datos_entidades_bancos_oficinas.Numero_Oficina,datos_entidades_organismos.Nombre ")
            sSQL.Append(" FROM  datos_entidades_bancos_oficinas,datos_entidades_organismos,datos_entidades_bancos")
            sSQL.Append(" WHERE ")
            sSQL.Append(" datos_entidades_bancos_oficinas.Id_entidad_oficina =  datos_entidades_organismos.Id_entidad ")
            sSQL.Append(" AND datos_entidades_bancos_oficinas.Id_entidad_banco =  datos_entidades_bancos.Id_entidad_banco ")
            Return sSQL.ToString
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Throw New LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Ordinals of the account table columns; grid column numbers are these plus one. Reordering
    ''' them means changing both CreaTabla methods, the copying code and the grid setup together.
    ''' </summary>
    Private Enum iColumnsCuentasBancarias
        id_cuenta = 0
        id_Entidad = 1
        numero_entidad = 2
        numero_oficina = 3
        numero_dc = 4
        numero_cuenta = 5
        banco = 6
        oficina = 7
        Cuenta_Completa = 8
        Fecha_inicial = 9
        Fecha_Final = 10
    End Enum

    ''' <summary>
    ''' Widths passed to SetColWidth, keyed by the same names as the column enum.
    ''' </summary>
    Private Enum iColumnsCuentasBancariasWidth
        numero_entidad = 60
        numero_oficina = 60
        numero_dc = 30
        numero_cuenta = 80
        cuenta_completa = 120
        Fecha_inicial = 80
        Fecha_Final = 80
        banco = 120
        oficina = 120
    End Enum
End Class
