Option Strict Off

Imports System.Text
Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.DataManager
Imports Generic.DataManager.Client
Imports Generic.DataManager.Server
Imports Generic.Resources
Imports Generic.Security
Imports Generic.Log.Client
Imports Generic.Log
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Seguridad.Permisos

Public Class FormExpedientesSuperficiesCode

#Region " Enumerações "

    ''' <summary>
    ''' Enumeración sobre las columnas de los GRIDs
    ''' </summary>
    ''' <remarks></remarks>
    Enum iColumnasSuperficies
        ''' <summary>
        ''' Positions of the columns in the surfaces DataTable. They are fixed by the order of
        ''' the AddColumn calls in ConfiguracionConsultaDinamicaSuperficies, and
        ''' AgregarColumnaOperacion appends Operacion last as index 13. DataRow.Item and
        ''' Binder.InternalColumns use these values as they are. Grid cell coordinates (Item,
        ''' ColIndex, SetColHidden, SetColWidth) add 1 because grid column 0 is the row header.
        ''' Example: Superficie is table column 9 and grid column 10.
        ''' </summary>
        Id_Superficie = 0
        Id_Expediente = 1
        Planta = 2
        Id_Tipo_Planta = 3
        Id_Coeficiente_Uso_Ct = 4
        Ct = 5
        Id_Coeficiente_Uso_Cu = 6
        Cu = 7
        Numero_Plantas = 8
        Superficie = 9
        Id_Historico = 10
        Id_Tipo_Superficie = 11
        Doc = 12
        Id_Operacion = 13
    End Enum


    ''' <summary>
    ''' Enumeración sobre las columnas de los GRIDs
    ''' </summary>
    ''' <remarks></remarks>
    Enum iColumnasSuperficiesPlanta
        ''' <summary>
        ''' Column positions of the per-floor grid; grid coordinates add 1 to these values, as
        ''' in the main grid.
        ''' </summary>
        Fila = 0
        Planta = 1
        Id_Tipo_Planta = 2
        Id_Coeficiente_Uso_Ct = 3
        Ct = 4
        Numero_Plantas = 5
    End Enum


    ''' <summary>
    ''' The members take the implicit values 0, 1 and 2. Those numbers are stored in
    ''' Id_Historico and written into the row filters, e.g. "Id_Historico=0" for the current
    ''' view. Reordering the members changes which rows each view and AnularSuperficies treat as
    ''' current.
    ''' </summary>
    Enum iTipoSuperficieHistorico
        'Dejar en sentido correcto, respecto a los datos de tipos_expedientes_superficies

        '  1  | ACTUAL
        '  2  | HISTÓRICA
        '  3  | ANULADA

        Actual              '= 0
        Historica          '= 1
        Anulada            '= 2

    End Enum


    ''' <summary>
    ''' Implicit values 0 to 3, in the order of the listed operation types. The same numbers go
    ''' into the Operacion column and, from SuperficieToHistorico and CrearFilaModificada, into
    ''' Id_Tipo_Superficie. Both combos take their values from Id_Tipo_Superficie in
    ''' Tipos_Expedientes_Superficies.
    ''' </summary>
    Enum iTipoSuperficieOperacion
        'Dejar en sentido correcto, respecto a los datos de tipos_expedientes_superficies

        'Tipos_Expedientes_Operaciones 
        '1
        'Id_Tipo_Operacion	Nombre_Tipo_Operacion
        '0	Original
        '1	Alta
        '2	Modificación
        '3	Eliminación

        Original    '= 0
        Añadir     '= 1
        Modificar '= 2
        Eliminar    '= 3

    End Enum

    ''' <summary>
    ''' Sizes passed to SetColWidth in ConfiguracionGridSuperficies, not column positions.
    ''' Historico is applied to the Id_Historico column.
    ''' </summary>
    Enum iColumnasSuperficiesWidth
        Planta = 35
        Id_Tipo_Planta = 85
        Id_Coeficiente_Uso_Ct = 150
        Ct = 30
        Id_Coeficiente_Uso_Cu = 140
        Cu = 30
        Numero_Plantas = 30
        Superficie = 50
        Doc = 62
        Historico = 30
    End Enum

#End Region

#Region " Constantes "

    ' Nombre de la Tabla para leer los datos técnicos de un expediente----------------------
    Private Const TABLA_EXPEDIENTE_DATOSTECNICOS As String = "Calc_Expedientes_Datos"
    ' Nombre de la Tabla para leer los datos técnicos de un expediente----------------------

    ' Nombre de la Tabla para leer las superficies de un expediente----------------------
    Private Const TABLA_SUPERFICIES As String = "Expedientes_Superficies"
    Private Const TIPOS_CT_CU As String = "Tipos_Baremacion_Coeficientes_Uso_Valores"
    Private Const TIPOS_CT_CU_IDIOMAS As String = "Tipos_Baremacion_Coeficientes_Uso_Valores_Idiomas"
    Private Const TIPOS_PLANTAS As String = "Tipos_Baremacion_Plantas"
    Private Const TIPOS_PLANTAS_IDIOMAS As String = "Tipos_Baremacion_Plantas_Idiomas"
    Private Const TIPOS_SUPERFICIES As String = "Tipos_Expedientes_Superficies"
    Private Const DOCUMENTOS As String = "Documentos"
    Private Const TIPOS_CT As String = "Tipos_Ct"
    Private Const TIPOS_CU As String = "Tipos_Cu"

    Private Const EXPEDIENTE_HONORARIOS As String = "Expedientes_Honorarios"

    Private Const ID_SUPERFICIE As String = "Id_Superficie"
    Private Const ID_EXPEDIENTE As String = "Id_Expediente"
    Private Const ID_HISTORICO As String = "Id_Historico"
    Private Const ID_TIPO_SUPERFICIE As String = "Id_Tipo_Superficie"
    Private Const NUMERO_PLANTAS As String = "Numero_Plantas"
    Private Const PLANTA As String = "Planta"
    Private Const ID_TIPO_PLANTA As String = "Id_Tipo_Planta"

    Private Const ID_COEFICIENTE_CT As String = "Id_coeficiente_Uso_ct"
    Private Const ID_COEFICIENTE_CU As String = "Id_coeficiente_Uso_cu"
    Private Const CT As String = "Ct"
    Private Const CU As String = "Cu"
    Private Const SUPERFICIE As String = "Superficie"
    Private Const ID_DOCUMENTO_IMPORTADO As String = "Doc_Ord"

    Private Const ID_TIPO_SUPERFICIE_ALIAS As String = "Tipo"
    Private Const PLANTA_ALIAS As String = "Nivel"
    Private Const ID_COEFICIENTE_CT_ALIAS As String = "CoeficienteCt"
    Private Const ID_COEFICIENTE_CU_ALIAS As String = "CoeficienteCu"

    Private Const ID_TIPO_PLANTA_ALIAS As String = "TipoPlanta"
    Private Const NUMERO_PLANTAS_ALIAS As String = "Num"

    Private Const PMB As String = "PMb"
    Private Const PEM As String = "PEM"
    Private Const NUMERO_VIVIENDAS As String = "Numero_Viviendas"
    Private Const NOMBRE As String = "Nombre"
    Private Const ID_TIPO_COEFICIENTE_USO As String = "Id_Tipo_coeficiente_Uso"
    Private Const ID_COEFICIENTE_USO As String = "Id_coeficiente_Uso"
    Private Const VALOR As String = "Valor"

    Private Const NOMBRE_OPERACION As String = "Nombre_Operacion"
    Private Const NOMBRE_ESTADO As String = "Nombre_Estado"


    Private Const HONORARIOS_REC As String = "Honorarios_Referencia"
    Private Const HONORARIOS_FINALES As String = "Honorarios_Finales"
    Private Const HONORARIOS_REALES As String = "Honorarios_Reales"

    ''' <summary>
    ''' These match the literals Id_Tipo_Coeficiente_Uso = 1 and = 2 written in sQuerySelectCt
    ''' and sQuerySelectCu.
    ''' </summary>
    Private Const CODIGO_CT As String = "1"
    Private Const CODIGO_CU As String = "2"

    Private Const m_MESSAGE_SAVE_CHANGES_OK_KEY As String = "TextMessageSaveChangesOk"
    Private Const m_MESSAGE_ERROR_PKS_KEY As String = "TextErrorPks"
    Private Const m_MESSAGE_SAVE_CHANGES_ERROR_KEY As String = "TextMessageSaveChangesError"

#End Region

#Region " Variables "

    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    Private m_frmFormExpedientesSuperficies As FormExpedientesSuperficies
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

    Private m_oCache As CacheBDCliente

    Private m_dSetTipos As DataSet

    Private m_dSetSuperficies As DataSet
    Private m_dSetSuperficiesTransformado As DataSet

    Private oTablesManagerData As TablesManagerData

    Private TablesSuperficies As SortedList
    Private ColumnsSuperficies As ArrayList

    'Variables para gestionar la transformación de superficies
    Private m_bVistaPlantasActiva As Boolean
    ''' <summary>
    ''' Used while m_bVistaPlantasActiva is True. Every use except the one in
    ''' GridsuperficiesPlanta_CurrentCellChanged is guarded by that flag rather than by a null
    ''' check.
    ''' </summary>
    Private m_oSuperficiesTransformacion As SuperficiesTransformacion

    ' variables para el control de 
    Private m_dSetExpedienteDatosTecnicos As DataSet
    ''' <summary>
    ''' Raised by DameExpedienteDatosTecnicos when a technical-data row exists and by a
    ''' successful insert. It decides between update and insert on save, and which values fill
    ''' the text boxes. Nothing in this class sets it back to False.
    ''' </summary>
    Private m_bHayExpedienteDatosTecnicos As Boolean

    Private m_bHaCambiado As Boolean
    ''' <summary>
    ''' Row filter for the surfaces grid. The ModoPresentacion methods set it, and it takes
    ''' effect only when ConfiguracionGridSuperficies rebuilds the DataView.
    ''' </summary>
    Private m_sFiltro As String

#End Region

#Region " Eventos de FORM "

    ''' <summary>
    ''' Only keeps the form and a client cache. All loading waits for
    ''' FormExpedientesSuperficies_Load, so nothing that reads the data may run before it.
    ''' </summary>
    Public Sub New(ByRef frmFormExpedientesSuperficies As FormExpedientesSuperficies)

        ' Every method here follows this pattern. A LogSavedException has already been logged
        ' and is passed on unchanged. Anything else is written to the remote log once and
        ' replaced by a LogSavedException, so upper layers do not log it again.
        Try
            m_frmFormExpedientesSuperficies = frmFormExpedientesSuperficies
            m_oCache = New CacheBDCliente()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Función que se ejecuta al cargar form
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub FormExpedientesSuperficies_Load(ByVal sender As Object, ByVal e As Object)

        ' Each step depends on the one before. The technical data is loaded before the view is
        ' built because the Doc combo binds to its Documentos table. radioActuales is checked
        ' first because ConfiguracionGridSuperficies picks hidden columns from it, and
        ' SumaSuperficiesActuales returns 0 unless it is checked.
        Try
            'Rellenar la idExpedientes en local.
            m_iIdExpediente = m_frmFormExpedientesSuperficies.IdExpediente

            ' rellenar las tablas de tipos para los controles COMBO.
            CargarTablasTipos()

            ' Must follow the assignment of m_iIdExpediente, whose value is built into the
            ' Id_Expediente filter here. It also has to precede DameExpedienteSuperficies,
            ' which reads with this setup.
            ConfiguracionConsultaDinamicaSuperficies()

            ' Se cargan las superficies del expediente.
            DameExpedienteSuperficies()

            ' Appends the client-only Operacion column to the table just loaded, before any
            ' grid binding uses iColumnasSuperficies.Id_Operacion.
            AgregarColumnaOperacion()

            ' Cargar los Datos técnicos del expediente.
            DameExpedienteDatosTecnicos()

            ' Selecciona por Defecto Superficies Actuales
            m_frmFormExpedientesSuperficies.radioActuales.Checked = True
            ' Demostrar datos.
            ModoPresentacionSuperficiesActuales()

            'Rellenar datos técnicos del expediente
            RellenarDatosTecnicosExpediente()

            ' Pone el form en modo edición
            ModoEdicion()

            ' The delegation check applies only when TORNERA is False. It runs last
            ' so ControlesModoConsultaDelegacion overrides the panel and buttons that
            ' ModoEdicion and the presentation mode have just enabled.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' The first two characters of CodigoExpediente select the delegation. A code
                ' shorter than two characters makes Substring throw, which ends as a
                ' LogSavedException and stops the load.
                If (Not Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(m_frmFormExpedientesSuperficies.CodigoExpediente.Substring(0, 2))) Then
                    ControlesModoConsultaDelegacion()
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region " Eventos de BOTONES "


    ''' <summary>
    ''' Desencadena la función que guarda las superficies
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub buttonGuardar_Click()
        ' When the surfaces DataSet has no pending changes, nothing is saved and the total
        ' area is not recalculated.
        Try
            ' marcar la vista de plantas como guardada
            If m_bVistaPlantasActiva Then
                ' In the per-floor view the transformation object prepares its rows and is
                ' flagged as saved. Any later edit in that grid clears the flag again.
                m_oSuperficiesTransformacion.PreparaVistaPlantasParaGuardar()
                m_oSuperficiesTransformacion.bVistaPlantasGuardada = True
            End If

            ' comprobar si hay nuevas superficies 
            If Not m_dSetSuperficies.GetChanges Is Nothing Then
                ' The history step rewrites rows (copies, RejectChanges, new Id_Historico
                ' values) and must finish before the save. The reload afterwards replaces
                ' m_dSetSuperficies, so the sum below is taken over the rows just saved.
                m_frmFormExpedientesSuperficies.GridSuperficies.SuspendLayout()
                ' Se gestionan las modificaciones de datos meter en Historico
                GestionaModificacionesHistorico()
                'Se guardan los datos del grid!!
                GuardarSuperficies()
                ' The reload drops the Operacion marks and forces the current view.
                RefrescarSuperficies()
                m_frmFormExpedientesSuperficies.GridSuperficies.ResumeLayout()
                ' Only the text box changes; the stored technical data keeps its old
                ' Superficie until buttonAceptar saves it. The sum is non-zero only because
                ' RefrescarSuperficies has just checked radioActuales.
                m_frmFormExpedientesSuperficies.textBoxSuperficie.DecimalNumber = SumaSuperficiesActuales()

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    ''' <summary>
    ''' Desencadena la función que borra el foco
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub buttonBorrar_Click()
        ' The delete applies to whichever grid is visible, and removal is switched on only
        ' around DeleteSelectedRows. Rows loaded from the database become Deleted rows, which
        ' the history and sum loops skip. In the per-floor view the RowsDeleting handler
        ' passes the range to the transformation object.
        Try
            ' plasmar el borrado en el grid activo
            If Not m_bVistaPlantasActiva Then
                m_frmFormExpedientesSuperficies.GridSuperficies.EnableRemove = True
                m_frmFormExpedientesSuperficies.GridSuperficies.DeleteSelectedRows()
                m_frmFormExpedientesSuperficies.GridSuperficies.Refresh()
                m_frmFormExpedientesSuperficies.GridSuperficies.EnableRemove = False

            Else
                m_frmFormExpedientesSuperficies.GridSuperficiesPlanta.EnableRemove = True
                m_frmFormExpedientesSuperficies.GridSuperficiesPlanta.DeleteSelectedRows()
                m_frmFormExpedientesSuperficies.GridSuperficiesPlanta.Refresh()
                m_frmFormExpedientesSuperficies.GridSuperficiesPlanta.EnableRemove = False

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Cancela los cambios en los datos técnicos.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub buttonCancelar_click()
        ' Restores the text boxes from m_dSetExpedienteDatosTecnicos. It holds the last saved
        ' values because a save ends with AcceptChanges and a failed save with RejectChanges.
        ' Grid edits are left as they are.
        Try
            'Hay que tener en cuenta los datos que había
            ' Estos datos provienen en un primer paso de las superficies.
            ' Y posteriormente del usuario.
            RellenarDatosTecnicosExpediente()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Cierra las superficies del expediente.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub buttonCerrar_click()
        Try
            CerrarExpedientesSuperficies()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    Private Sub CerrarExpedientesSuperficies()
        ' The references are dropped before the form is closed and disposed. After this the
        ' object holds no form, so any further call that touches the form fails with a
        ' NullReferenceException.
        Try
            ' Liberar recursos!
            m_oCache = Nothing
            m_dSetTipos = Nothing
            m_dSetSuperficies = Nothing
            m_oSuperficiesTransformacion = Nothing
            m_frmFormExpedientesSuperficies.Close()
            m_frmFormExpedientesSuperficies.Dispose()
            m_frmFormExpedientesSuperficies = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    ''' <summary>
    ''' Calcula el valor económico de las superficies según el tipo Ct
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Gridsuperficies_CurrentCellChanged()
        ' When the current cell is a Ct or Cu name combo, the matching coefficient Valor is
        ' copied into the neighbouring Ct or Cu text column. Example: a name whose Valor is
        ' 1.20 writes "1.20" into Ct.
        Try
            Dim sVal As String
            Dim sValCu As String
            Dim m_oCurrentCell As GridCurrentCell
            m_oCurrentCell = m_frmFormExpedientesSuperficies.GridSuperficies.CurrentCell

            ' Columna del grid que es la columna de "tipo Ct", agarro el nombre seleccionado
            ' para buscar en el dataSet de tiposCT cual es el valor que le corresponde al nombre y asignarlo 
            ' en el grid.
            If m_oCurrentCell.ColIndex = iColumnasSuperficies.Id_Coeficiente_Uso_Ct + 1 Then
                Dim rowCt As DataRow()
                ' Single quotes are doubled so a name containing one still forms a valid
                ' DataTable filter literal. If no name matches, rowCt is empty and rowCt(0)
                ' throws, which surfaces as a LogSavedException. If names repeat, the first
                ' match supplies the value.
                rowCt = m_dSetTipos.Tables(TIPOS_CT).Select("Nombre ='" & Replace(Trim(m_oCurrentCell.Renderer.ControlText), "'", "''") & "'")
                sVal = CType(rowCt(0).Item(VALOR), String)
                ' Ct + 1 turns the table index into the grid column.
                m_frmFormExpedientesSuperficies.GridSuperficies.Item(m_oCurrentCell.RowIndex, iColumnasSuperficies.Ct + 1).Text = sVal

            End If

            ' Columna del grid que es la columna de "tipo Cu", agarro el nombre seleccionado
            ' para buscar en el dataSet de tiposCU cual es el valor que le corresponde al nombre y asignarlo 
            ' en el grid.
            If m_oCurrentCell.ColIndex = iColumnasSuperficies.Id_Coeficiente_Uso_Cu + 1 Then
                Dim rowCu As DataRow()
                rowCu = m_dSetTipos.Tables(TIPOS_CU).Select("Nombre ='" & Replace(Trim(m_oCurrentCell.Renderer.ControlText), "'", "''") & "'")
                sValCu = CType(rowCu(0).Item(VALOR), String)
                m_frmFormExpedientesSuperficies.GridSuperficies.Item(m_oCurrentCell.RowIndex, iColumnasSuperficies.Cu + 1).Text = sValCu

            End If

            ' Se comprueba si es necesario introducir algunos valores iniciales en el grid.
            If m_frmFormExpedientesSuperficies.GridSuperficies.Item(m_oCurrentCell.RowIndex, iColumnasSuperficies.Id_Superficie + 1).Text = "" Then RellenaValoresInicialesEnFilaGridSuperficies(m_oCurrentCell.RowIndex)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Same name-to-value copy as the main grid, but this grid has no Cu column. Any edit marks
    ''' the per-floor view as not saved until buttonGuardar.
    ''' </summary>
    Friend Sub GridsuperficiesPlanta_CurrentCellChanged()
        Try
            'grid superficies por planta
            Dim m_oCurrentCell As GridCurrentCell
            m_oCurrentCell = m_frmFormExpedientesSuperficies.GridSuperficiesPlanta.CurrentCell
            Dim sVal As String
            Dim sValcu As String
            ' Columna del grid que es la columna de "tipo Ct", agarro el nombre seleccionado
            ' para buscar en el dataSet de tiposCT cual es el valor que le corresponde al nombre y asignarlo 
            ' en el grid.
            If m_oCurrentCell.ColIndex = iColumnasSuperficiesPlanta.Id_Coeficiente_Uso_Ct + 1 Then
                Dim rowCt As DataRow()
                rowCt = m_dSetTipos.Tables(TIPOS_CT).Select("Nombre ='" & Replace(Trim(m_oCurrentCell.Renderer.ControlText), "'", "''") & "'")
                sVal = CType(rowCt(0).Item(VALOR), String)
                m_frmFormExpedientesSuperficies.GridSuperficiesPlanta.Item(m_oCurrentCell.RowIndex, iColumnasSuperficiesPlanta.Ct + 1).Text = sVal
            End If
            ' The transformation object may not exist, hence the check.
            If Not m_oSuperficiesTransformacion Is Nothing Then
                m_oSuperficiesTransformacion.bVistaPlantasGuardada = False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Desencadena la función que rellena los valores
    ''' iniciales de las filas de las superficies
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub GridSuperficies_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)
        'en esta función se pondrá los valroes iniciales a las filas que se creen en el grid, con la pulsación de la "intro"
        Try
            ' Only blank cells are filled, so a second call on the same row changes nothing.
            RellenaValoresInicialesEnFilaGridSuperficies(e.RowIndex)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Guarda los cambios en los datos técnicos.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub buttonAceptar_Click()
        Try
            ' Saves only the technical data; surface rows are saved by buttonGuardar.
            GuardarExpedienteDatosTecnicos()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    Friend Sub GridSuperficiesPlanta_RowsDeleting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs)
        Try
            ' e.From and e.To give the deleted grid row range. Outside the per-floor view
            ' nothing is recorded.
            If m_bVistaPlantasActiva Then m_oSuperficiesTransformacion.MarcaSuperficiesParaEliminar(e.From, e.To)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub MenuEditarExpedienteDatosTecnicos()
        Try
            ModoEdicion()
            m_frmFormExpedientesSuperficies.textboxPMb.Focus()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub GridSuperficies_CurrentCellKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim oCurrentCell As GridCurrentCell

        Try
            'hay que controlar que solo esté activo el cuadro de sentidos 
            'cuando ( ModoPresentacionSuperficiesActuales() )
            'Pantalla de Superficies.

            If m_frmFormExpedientesSuperficies.radioActuales.Checked Then
                'miramos si la tecla pulsada es ENTER 
                oCurrentCell = m_frmFormExpedientesSuperficies.GridSuperficies.CurrentCell
                ' Only the current view has an editable grid. Enter or Tab on the Operacion
                ' column, the last one, moves the cursor to the next row.
                If oCurrentCell.ColIndex = iColumnasSuperficies.Id_Operacion + 1 Then
                    If ((e.KeyCode = Keys.Enter) Or (e.KeyCode = Keys.Tab)) Then

                        m_frmFormExpedientesSuperficies.GridSuperficies.CurrentCell.MoveTo(oCurrentCell.RowIndex + 1, iColumnasSuperficies.Planta + 1)

                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Refresca el form
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Refrescar()
        ' Same sequence as the load, without reloading the type tables or the query setup; it
        ' relies on the ones built during the load. Unsaved grid edits are lost because the
        ' surfaces DataSet is replaced. The delegation check is not repeated.
        Try
            ' Se cargan las superficies del expediente.
            DameExpedienteSuperficies()

            AgregarColumnaOperacion()

            ' Cargar los Datos técnicos del expediente.
            DameExpedienteDatosTecnicos()

            ' Selecciona por Defecto Superficies Actuales
            m_frmFormExpedientesSuperficies.radioActuales.Checked = True
            ' Demostrar datos.
            ModoPresentacionSuperficiesActuales()

            'Rellenar datos técnicos del expediente
            RellenarDatosTecnicosExpediente()


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region " Eventos Menu Historico "

    ''' <summary>
    ''' Annuls every surface at once. Rows that are not current (historical or already annulled)
    ''' are deleted, and current rows get Id_Historico = Anulada. Example: 3 current and 2
    ''' historical rows become 3 annulled rows and 2 deletions. The result is saved straight
    ''' away without the history step of buttonGuardar. Annulled rows drop out of the current
    ''' view at once through its Id_Historico=0 filter.
    ''' </summary>
    Friend Sub AnularSuperficies()
        Dim bEnActualizacion As Boolean = False
        Try
            Dim iIndice As Integer

            ' Nothing changes unless the user answers Yes.
            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMsgAnularSuperficies"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                m_frmFormExpedientesSuperficies.GridSuperficies.BeginUpdate()
                bEnActualizacion = True

                With m_dSetSuperficies.Tables(TABLA_SUPERFICIES)


                    ' Delete on a row loaded from the database only marks it Deleted and keeps
                    ' it in Rows, so the index loop does not lose its place. Rows already
                    ' Deleted are left alone because reading their values would throw.
                    For iIndice = 0 To .Rows.Count - 1

                        If Not .Rows(iIndice).RowState = DataRowState.Deleted Then
                            If (.Rows(iIndice).Item(iColumnasSuperficies.Id_Historico) <> iTipoSuperficieHistorico.Actual) Then
                                .Rows(iIndice).Delete()
                            Else
                                .Rows(iIndice).Item(iColumnasSuperficies.Id_Historico) = iTipoSuperficieHistorico.Anulada
                            End If
                        End If
                    Next

                End With

                m_frmFormExpedientesSuperficies.GridSuperficies.EndUpdate(True)
                bEnActualizacion = False


                GuardarSuperficies()

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            If bEnActualizacion Then m_frmFormExpedientesSuperficies.GridSuperficies.EndUpdate(True)
        End Try
    End Sub

#End Region

#Region " Métodos de Validación "

    Friend Sub TextIsNotNumberException(ByVal TextboxObject As WinTextBox, ByVal sMessage As String)
        Try
            ' The whole text is then selected and focused so the user can retype the value
            ' directly.
            WinMsgForm.ShowError(sMessage)
            TextboxObject.SelectionStart = 0
            TextboxObject.SelectionLength = Len(TextboxObject.Text)
            TextboxObject.Focus()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

#End Region

#Region " Métodos Privados "


    ''' <summary>
    ''' Called when the view radio buttons change. If none of the three is checked, nothing
    ''' happens.
    ''' </summary>
    ''' <summary>
    ''' The Transformar button switches the current surfaces between the flat grid and the view by
    ''' plants (SuperficiesTransformacion builds and writes back the plants tables), then shows the view.
    ''' </summary>
    Friend Sub buttonTransformar_click()
        Try
            If m_oSuperficiesTransformacion Is Nothing Then
                m_oSuperficiesTransformacion = New SuperficiesTransformacion(m_dSetSuperficies, CByte(ResourcesPool.ActualLanguage), "DBCache")
            End If
            m_oSuperficiesTransformacion.TransformaVistaSuperficies(CByte(ResourcesPool.ActualLanguage))
            m_bVistaPlantasActiva = Not m_bVistaPlantasActiva
            ModoPresentacionVistaSuperficies()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub SeleccionaModoPresentacion()
        Try
            If m_frmFormExpedientesSuperficies.radioActuales.Checked Then
                ModoPresentacionSuperficiesActuales()
            ElseIf m_frmFormExpedientesSuperficies.radioHistorico.Checked Then
                ModoPresentacionSuperficiesHistoricas()  ' Superficies historicas
            ElseIf m_frmFormExpedientesSuperficies.radioAnuladas.Checked Then
                ModoPresentacionSuperficiesAnuladas()   ' Superficies Anuladas

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' The only view where the surfaces grid is editable, saving is allowed and the annul menu
    ''' is enabled. The filter becomes "Id_Historico=0".
    ''' </summary>
    Private Sub ModoPresentacionSuperficiesActuales()
        Try
            With m_frmFormExpedientesSuperficies

                .GridSuperficies.EnableAddNew = True
                .GridSuperficies.EnableEdit = True
                .GridSuperficies.EnableRemove = True

                ' Pone el GRID en modo sólo lectura
                .GridSuperficiesPlanta.EnableAddNew = False
                .GridSuperficiesPlanta.EnableEdit = False
                .GridSuperficiesPlanta.EnableRemove = False

                .buttonGuardar.Enabled = True

                .m_oWCMAnularSuperficies.Enabled = True

                ' Filtra por Actuales
                m_sFiltro = ID_HISTORICO & "=" & iTipoSuperficieHistorico.Actual


                ' Establece metodo de presentación de los datos
                ' si están puestas las superficies por planta aplica el método correspondiente
                ModoPresentacionVistaSuperficies()

            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Read-only, with saving and annulling off; the filter becomes "Id_Historico=2".
    ''' </summary>
    Private Sub ModoPresentacionSuperficiesAnuladas()

        Try
            With m_frmFormExpedientesSuperficies
                ' Pone el GRID en modo sólo lectura
                .GridSuperficies.EnableAddNew = False
                .GridSuperficies.EnableEdit = False
                .GridSuperficies.EnableRemove = False


                ' Pone el GRID en modo sólo lectura
                .GridSuperficiesPlanta.EnableAddNew = False
                .GridSuperficiesPlanta.EnableEdit = False
                .GridSuperficiesPlanta.EnableRemove = False

                .buttonGuardar.Enabled = False

                ' inhibe la posibilidad de Anular Superficies!
                .m_oWCMAnularSuperficies.Enabled = False

                ' Filtra por Anuladas
                m_sFiltro = ID_HISTORICO & "=" & iTipoSuperficieHistorico.Anulada

                'Establece metodo de presentación de los datos
                ModoPresentacionVistaSuperficies()

            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Read-only. Current and historical rows are shown together through "Id_Historico=1 Or
    ''' Id_Historico=0"; annulled rows never appear.
    ''' </summary>
    Private Sub ModoPresentacionSuperficiesHistoricas()
        Try
            With m_frmFormExpedientesSuperficies
                ' Pone el GRID en modo sólo lectura
                .GridSuperficies.EnableAddNew = False
                .GridSuperficies.EnableEdit = False
                .GridSuperficies.EnableRemove = False


                ' Pone el GRID en modo sólo lectura
                .GridSuperficiesPlanta.EnableAddNew = False
                .GridSuperficiesPlanta.EnableEdit = False
                .GridSuperficiesPlanta.EnableRemove = False

                .buttonGuardar.Enabled = False

                ' inhibe la posibilidad de Anular Superficies!
                .m_oWCMAnularSuperficies.Enabled = False

                ' Filtra por Historico o Actual (no aparecen las anuladas)
                m_sFiltro = ID_HISTORICO & "=" & iTipoSuperficieHistorico.Historica & " Or " & ID_HISTORICO & "=" & iTipoSuperficieHistorico.Actual

                ' Establece metodo de presentación de los datos
                ModoPresentacionVistaSuperficies()

            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Must run after the caller has set buttonGuardar and the annul menu, since the per-floor
    ''' branch switches both off again. That branch also disables the Anuladas and Historico
    ''' radios, so only the current view is reachable while it is shown. m_sFiltro is not
    ''' applied to the per-floor grid.
    ''' </summary>
    Private Sub ModoPresentacionVistaSuperficies()
        Try
            If Me.m_bVistaPlantasActiva Then

                Me.ConfiguracionGridSuperficiesPlanta()
                Me.m_frmFormExpedientesSuperficies.buttonGuardar.Enabled = False
                Me.m_frmFormExpedientesSuperficies.m_oWCMAnularSuperficies.Enabled = False
                Me.m_frmFormExpedientesSuperficies.GridSuperficies.Visible = False
                Me.m_frmFormExpedientesSuperficies.GridSuperficiesPlanta.Visible = True
                Me.m_frmFormExpedientesSuperficies.radioAnuladas.Enabled = False
                Me.m_frmFormExpedientesSuperficies.radioHistorico.Enabled = False

            Else

                Me.ConfiguracionGridSuperficies()
                Me.m_frmFormExpedientesSuperficies.GridSuperficies.Visible = True
                Me.m_frmFormExpedientesSuperficies.GridSuperficiesPlanta.Visible = False
                Me.m_frmFormExpedientesSuperficies.radioAnuladas.Enabled = True
                Me.m_frmFormExpedientesSuperficies.radioHistorico.Enabled = True

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Configura el Grid de Superficies
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ConfiguracionGridSuperficies()
        ' SetColumnCellType and InternalColumns take table indices, while SetColHidden and
        ' SetColWidth take grid columns, hence the + 1 on the latter.
        Try

            With Me.m_frmFormExpedientesSuperficies.GridSuperficies


                .BeginUpdate()

                ' A new DataView over m_dSetSuperficies is built on each call, so every
                ' presentation change starts from the full table and then applies m_sFiltro.
                .Binder.DataSource = New DataView(m_dSetSuperficies.Tables(TABLA_SUPERFICIES))

                .SetColumnCellType(iColumnasSuperficies.Id_Superficie, WinDataGrid.CellTypes.TextBox) 'Superficie
                .SetColumnCellType(iColumnasSuperficies.Id_Expediente, WinDataGrid.CellTypes.TextBox) 'Expediente
                .SetColumnCellType(iColumnasSuperficies.Id_Historico, WinDataGrid.CellTypes.TextBox) 'Historico
                .SetColumnCellType(iColumnasSuperficies.Id_Tipo_Superficie, WinDataGrid.CellTypes.ComboBox)
                .SetColumnCellType(iColumnasSuperficies.Numero_Plantas, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasSuperficies.Planta, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasSuperficies.Id_Tipo_Planta, WinDataGrid.CellTypes.ComboBox)
                .SetColumnCellType(iColumnasSuperficies.Id_Coeficiente_Uso_Ct, WinDataGrid.CellTypes.ComboBox)
                .SetColumnCellType(iColumnasSuperficies.Id_Coeficiente_Uso_Cu, WinDataGrid.CellTypes.ComboBox)
                .SetColumnCellType(iColumnasSuperficies.Ct, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasSuperficies.Cu, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasSuperficies.Doc, WinDataGrid.CellTypes.ComboBox)
                .SetColumnCellType(iColumnasSuperficies.Id_Operacion, WinDataGrid.CellTypes.ComboBox)


                .Binder.InternalColumns(iColumnasSuperficies.Id_Superficie).StyleInfo.Clickable = False
                .Binder.InternalColumns(iColumnasSuperficies.Id_Expediente).StyleInfo.Clickable = False
                .Binder.InternalColumns(iColumnasSuperficies.Id_Historico).StyleInfo.Clickable = False
                .Binder.InternalColumns(iColumnasSuperficies.Id_Tipo_Superficie).StyleInfo.Clickable = False


                ' cargar diferentes combos de la pantalla Expedientes > Superficies
                .Binder.InternalColumns(iColumnasSuperficies.Id_Tipo_Superficie).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_SUPERFICIES)
                .Binder.InternalColumns(iColumnasSuperficies.Id_Tipo_Superficie).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_SUPERFICIES).Columns(NOMBRE_ESTADO).ColumnName
                .Binder.InternalColumns(iColumnasSuperficies.Id_Tipo_Superficie).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_SUPERFICIES).Columns(ID_TIPO_SUPERFICIE).ColumnName

                ' The Operacion combo uses the same table and value column as the state combo
                ' and only shows a different name column. Its stored values are
                ' Id_Tipo_Superficie numbers read as operations.
                .Binder.InternalColumns(iColumnasSuperficies.Id_Operacion).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_SUPERFICIES)
                .Binder.InternalColumns(iColumnasSuperficies.Id_Operacion).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_SUPERFICIES).Columns(NOMBRE_OPERACION).ColumnName
                .Binder.InternalColumns(iColumnasSuperficies.Id_Operacion).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_SUPERFICIES).Columns(ID_TIPO_SUPERFICIE).ColumnName

                .Binder.InternalColumns(iColumnasSuperficies.Id_Tipo_Planta).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_PLANTAS)
                .Binder.InternalColumns(iColumnasSuperficies.Id_Tipo_Planta).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_PLANTAS).Columns(NOMBRE).ColumnName
                .Binder.InternalColumns(iColumnasSuperficies.Id_Tipo_Planta).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_PLANTAS).Columns(ID_TIPO_PLANTA).ColumnName

                .Binder.InternalColumns(iColumnasSuperficies.Id_Coeficiente_Uso_Ct).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_CT)
                .Binder.InternalColumns(iColumnasSuperficies.Id_Coeficiente_Uso_Ct).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_CT).Columns(NOMBRE).ColumnName
                .Binder.InternalColumns(iColumnasSuperficies.Id_Coeficiente_Uso_Ct).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_CT).Columns(ID_COEFICIENTE_USO).ColumnName

                .Binder.InternalColumns(iColumnasSuperficies.Id_Coeficiente_Uso_Cu).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_CU)
                .Binder.InternalColumns(iColumnasSuperficies.Id_Coeficiente_Uso_Cu).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_CU).Columns(NOMBRE).ColumnName
                .Binder.InternalColumns(iColumnasSuperficies.Id_Coeficiente_Uso_Cu).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_CU).Columns(ID_COEFICIENTE_USO).ColumnName

                ' m_dSetExpedienteDatosTecnicos must already be loaded and carry a Documentos
                ' table with Titulo and ID_documento columns.
                .Binder.InternalColumns(iColumnasSuperficies.Doc).StyleInfo.DataSource = m_dSetExpedienteDatosTecnicos.Tables(DOCUMENTOS)
                .Binder.InternalColumns(iColumnasSuperficies.Doc).StyleInfo.DisplayMember = m_dSetExpedienteDatosTecnicos.Tables(DOCUMENTOS).Columns("Titulo").ColumnName
                .Binder.InternalColumns(iColumnasSuperficies.Doc).StyleInfo.ValueMember = m_dSetExpedienteDatosTecnicos.Tables(DOCUMENTOS).Columns("ID_documento").ColumnName

                'coef Ct - barra de scrooll 
                If m_frmFormExpedientesSuperficies.radioActuales.Checked Then
                    ' The current view shows Operacion for the user to mark edits and hides
                    ' state and Historico. The other views show the state and Historico
                    ' instead.
                    .SetColHidden(iColumnasSuperficies.Id_Operacion + 1, iColumnasSuperficies.Id_Operacion + 1, False)
                    .SetColHidden(iColumnasSuperficies.Id_Tipo_Superficie + 1, iColumnasSuperficies.Id_Tipo_Superficie + 1, True)
                    .SetColHidden(iColumnasSuperficies.Id_Historico + 1, iColumnasSuperficies.Id_Historico + 1, True)
                Else
                    .SetColHidden(iColumnasSuperficies.Id_Operacion + 1, iColumnasSuperficies.Id_Operacion + 1, True)
                    .SetColHidden(iColumnasSuperficies.Id_Tipo_Superficie + 1, iColumnasSuperficies.Id_Tipo_Superficie + 1, False)
                    .SetColHidden(iColumnasSuperficies.Id_Historico + 1, iColumnasSuperficies.Id_Historico + 1, False)

                End If


                ' elimino el valor de expediente
                .SetColHidden(iColumnasSuperficies.Id_Superficie + 1, iColumnasSuperficies.Id_Expediente + 1, True)

                ' Mimenizar el ancho de columnas
                .AllowResizeToFit = False

                ' Establecer ancho columnas 
                .SetColWidth(iColumnasSuperficies.Planta + 1, iColumnasSuperficies.Planta + 1, iColumnasSuperficiesWidth.Planta)
                .SetColWidth(iColumnasSuperficies.Id_Tipo_Planta + 1, iColumnasSuperficies.Id_Tipo_Planta + 1, iColumnasSuperficiesWidth.Id_Tipo_Planta)
                .SetColWidth(iColumnasSuperficies.Ct + 1, iColumnasSuperficies.Ct + 1, iColumnasSuperficiesWidth.Ct)
                .SetColWidth(iColumnasSuperficies.Cu + 1, iColumnasSuperficies.Cu + 1, iColumnasSuperficiesWidth.Cu)
                .SetColWidth(iColumnasSuperficies.Id_Coeficiente_Uso_Ct + 1, iColumnasSuperficies.Id_Coeficiente_Uso_Ct + 1, iColumnasSuperficiesWidth.Id_Coeficiente_Uso_Ct)
                .SetColWidth(iColumnasSuperficies.Id_Coeficiente_Uso_Cu + 1, iColumnasSuperficies.Id_Coeficiente_Uso_Cu + 1, iColumnasSuperficiesWidth.Id_Coeficiente_Uso_Cu)
                .SetColWidth(iColumnasSuperficies.Numero_Plantas + 1, iColumnasSuperficies.Numero_Plantas + 1, iColumnasSuperficiesWidth.Numero_Plantas)
                .SetColWidth(iColumnasSuperficies.Superficie + 1, iColumnasSuperficies.Superficie + 1, iColumnasSuperficiesWidth.Superficie)
                .SetColWidth(iColumnasSuperficies.Doc + 1, iColumnasSuperficies.Doc + 1, iColumnasSuperficiesWidth.Doc)
                .SetColWidth(iColumnasSuperficies.Id_Historico + 1, iColumnasSuperficies.Id_Historico + 1, iColumnasSuperficiesWidth.Historico)

                ' Filtra por campo Histórico
                CType(.DataSource, DataView).RowFilter = m_sFiltro

                ' Cambio de idioma
                .ChangeLanguage(ResourcesPool.Manager)

                ' Puts the cursor in the Planta column of the row after the last record, so
                ' typing starts a new surface. Example: with 5 records it activates grid row
                ' 6, row 0 being the header.
                .CurrentCell.Activate(.Binder.RecordCount + 1, iColumnasSuperficies.Planta + 1)

                ' end update to grid.
                .EndUpdate(True)

            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Configura el Grid de Superficies por planta
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ConfiguracionGridSuperficiesPlanta()
        ' Sets only cell types, the two combos and the hidden Fila column; the data source of
        ' this grid is not set here.
        Try

            With Me.m_frmFormExpedientesSuperficies.GridSuperficiesPlanta

                ' begin update to grid.

                .BeginUpdate()

                .SetColumnCellType(iColumnasSuperficiesPlanta.Fila, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasSuperficiesPlanta.Numero_Plantas, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasSuperficiesPlanta.Planta, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasSuperficiesPlanta.Id_Tipo_Planta, WinDataGrid.CellTypes.ComboBox)
                .SetColumnCellType(iColumnasSuperficiesPlanta.Id_Coeficiente_Uso_Ct, WinDataGrid.CellTypes.ComboBox)
                .SetColumnCellType(iColumnasSuperficiesPlanta.Ct, WinDataGrid.CellTypes.TextBox)

                ' cargar diferentes combos de la pantalla Expedientes > Superficies

                .Binder.InternalColumns(iColumnasSuperficiesPlanta.Id_Tipo_Planta).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_PLANTAS)
                .Binder.InternalColumns(iColumnasSuperficiesPlanta.Id_Tipo_Planta).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_PLANTAS).Columns(NOMBRE).ColumnName
                .Binder.InternalColumns(iColumnasSuperficiesPlanta.Id_Tipo_Planta).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_PLANTAS).Columns(ID_TIPO_PLANTA).ColumnName

                .Binder.InternalColumns(iColumnasSuperficiesPlanta.Id_Coeficiente_Uso_Ct).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_CT)
                .Binder.InternalColumns(iColumnasSuperficiesPlanta.Id_Coeficiente_Uso_Ct).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_CT).Columns(NOMBRE).ColumnName
                .Binder.InternalColumns(iColumnasSuperficiesPlanta.Id_Coeficiente_Uso_Ct).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_CT).Columns(ID_COEFICIENTE_USO).ColumnName

                ' Fila stays in the grid but is never shown.
                .SetColHidden(iColumnasSuperficiesPlanta.Fila + 1, iColumnasSuperficiesPlanta.Fila + 1, True)


                ' end update to grid.
                .EndUpdate(True)

            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Carga los datos técnicos del Expediente.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DameExpedienteDatosTecnicos()
        Dim oDatosTecnicos As DatosTecnicos

        ' The returned DataSet must hold the Calc_Expedientes_Datos, Documentos and
        ' Expedientes_Honorarios tables. The save, the Doc combo and the fee fields read them.
        Try
            oDatosTecnicos = New DatosTecnicos

            ' Estos datos serán almacenados en la tabla
            ' expedientes_datos_tecnicos
            m_dSetExpedienteDatosTecnicos = New DataSet
            m_dSetExpedienteDatosTecnicos = oDatosTecnicos.dSetGetExpedienteDatosTecnicos(m_iIdExpediente)

            ' Comprueba si existe expediente datos Técnicos
            If m_dSetExpedienteDatosTecnicos.Tables(TABLA_EXPEDIENTE_DATOSTECNICOS).Rows.Count > 0 Then
                ' The flag is only ever raised here. A reload that finds no row leaves it as
                ' it was.
                m_bHayExpedienteDatosTecnicos = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDatosTecnicos = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Guarda los datos técnicos del Expediente.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GuardarExpedienteDatosTecnicos()
        'Declaraciones
        Dim oTablaExpedientesDatosTecnicos As DataTable
        Dim oFilaExpedientesDatosTecnicos As DataRow
        Dim oDatosTecnicos As DatosTecnicos

        ' Writes the text boxes into the single technical-data row: row 0 is updated when one
        ' exists, otherwise a new row is inserted. A blank box becomes DBNull.
        Try
            oDatosTecnicos = New DatosTecnicos


            'Rellenar datos en DATATABLE EXPEDIENTES
            With m_dSetExpedienteDatosTecnicos

                ' Tabla Expediente_datos_tecnicos.
                oTablaExpedientesDatosTecnicos = .Tables(TABLA_EXPEDIENTE_DATOSTECNICOS)

                ' si existía--> Actualizar registro
                If m_bHayExpedienteDatosTecnicos Then

                    If m_frmFormExpedientesSuperficies.textboxPMb.Text.Trim <> "" Then
                        oTablaExpedientesDatosTecnicos.Rows(0).Item(PMB) = m_frmFormExpedientesSuperficies.textboxPMb.DecimalNumber
                    Else
                        oTablaExpedientesDatosTecnicos.Rows(0).Item(PMB) = DBNull.Value
                    End If

                    If m_frmFormExpedientesSuperficies.textboxPEM.Text.Trim <> "" Then
                        oTablaExpedientesDatosTecnicos.Rows(0).Item(PEM) = m_frmFormExpedientesSuperficies.textboxPEM.DecimalNumber
                    Else
                        oTablaExpedientesDatosTecnicos.Rows(0).Item(PEM) = DBNull.Value
                    End If

                    If m_frmFormExpedientesSuperficies.textboxNumeroViviendas.Text.Trim <> "" Then
                        oTablaExpedientesDatosTecnicos.Rows(0).Item(NUMERO_VIVIENDAS) = m_frmFormExpedientesSuperficies.textboxNumeroViviendas.DecimalNumber
                    Else
                        oTablaExpedientesDatosTecnicos.Rows(0).Item(NUMERO_VIVIENDAS) = DBNull.Value
                    End If

                    ' Superficie has no blank check, unlike the three fields above, so it is
                    ' never stored as DBNull here.
                    oTablaExpedientesDatosTecnicos.Rows(0).Item(SUPERFICIE) = m_frmFormExpedientesSuperficies.textBoxSuperficie.DecimalNumber

                    ' AcceptChanges after the server call makes these values the baseline that
                    ' buttonCancelar restores.
                    oDatosTecnicos.UpdateExpedienteDatosTecnicos(m_dSetExpedienteDatosTecnicos, EstadoDeUsuario.UsuarioConectado)
                    m_dSetExpedienteDatosTecnicos.AcceptChanges()


                Else
                    oFilaExpedientesDatosTecnicos = oTablaExpedientesDatosTecnicos.NewRow
                    'Rellenar la nueva fila.
                    oFilaExpedientesDatosTecnicos.Item(ID_EXPEDIENTE) = m_iIdExpediente

                    If m_frmFormExpedientesSuperficies.textboxPMb.Text.Trim <> "" Then
                        oFilaExpedientesDatosTecnicos.Item(PMB) = m_frmFormExpedientesSuperficies.textboxPMb.DecimalNumber
                    Else
                        oFilaExpedientesDatosTecnicos.Item(PMB) = DBNull.Value
                    End If
                    If m_frmFormExpedientesSuperficies.textboxPEM.Text.Trim <> "" Then
                        oFilaExpedientesDatosTecnicos.Item(PEM) = m_frmFormExpedientesSuperficies.textboxPEM.DecimalNumber
                    Else
                        oFilaExpedientesDatosTecnicos.Item(PEM) = DBNull.Value
                    End If

                    If m_frmFormExpedientesSuperficies.textboxNumeroViviendas.Text.Trim <> "" Then
                        oFilaExpedientesDatosTecnicos.Item(NUMERO_VIVIENDAS) = m_frmFormExpedientesSuperficies.textboxNumeroViviendas.DecimalNumber
                    Else
                        oFilaExpedientesDatosTecnicos.Item(NUMERO_VIVIENDAS) = DBNull.Value
                    End If

                    oFilaExpedientesDatosTecnicos.Item(SUPERFICIE) = m_frmFormExpedientesSuperficies.textBoxSuperficie.DecimalNumber

                    'Añadimos la nueva fila a la tabla, ANTES que hacer N-EXISTE!!
                    oTablaExpedientesDatosTecnicos.Rows.Add(oFilaExpedientesDatosTecnicos)

                    ' The row was added to the table before this call, so the DataSet passed
                    ' carries it as Added.
                    oDatosTecnicos.InsertExpedienteDatosTecnicos(m_dSetExpedienteDatosTecnicos, EstadoDeUsuario.UsuarioConectado)
                    m_dSetExpedienteDatosTecnicos.AcceptChanges()

                    ' From now on saves update row 0 instead of inserting a second row.
                    m_bHayExpedienteDatosTecnicos = True

                End If

            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' On failure the DataSet returns to the last accepted values, which also drops a
            ' row added above.
            m_dSetExpedienteDatosTecnicos.RejectChanges()
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDatosTecnicos = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Guarda las superficies.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GuardarSuperficies()

        Try
            'Utilizar la document table desde la clase oTablesManagerData e intentar la llamada de NewSave().
            oTablesManagerData.dTable = CType(m_frmFormExpedientesSuperficies.GridSuperficies.Binder.DataSource, DataView).Table
            ' The connected user is passed as the audit value for the save.
            oTablesManagerData.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}
            oTablesManagerData.SaveTable("DBCentral")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Agrega la columna Operación que no proviene del servidor
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AgregarColumnaOperacion()
        Try
            ' Byte column appended as index 13 (Id_Operacion), holding the operation values 0
            ' to 3. Adding it twice to the same table throws DuplicateNameException. That is
            ' why it is called right after each DameExpedienteSuperficies, which replaces the
            ' DataSet.
            m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Columns.Add("Operacion", System.Type.GetType("System.Byte"))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Configura la consulta DINÁMICA de las superficies del expediente.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ConfiguracionConsultaDinamicaSuperficies()

        ' The AddColumn order below fixes the table positions listed in iColumnasSuperficies.
        ' Inserting, removing or reordering a column shifts every index this class uses.
        oTablesManagerData = New Generic.DataManager.Client.TablesManagerData()
        Dim oTablesManagerColumn As TablesManagerColumn
        Try
            'Superficies del expediente
            'Asi el id de las planta es el alias

            oTablesManagerData.AddTable(TABLA_SUPERFICIES, TABLA_SUPERFICIES, 1)

            'Columna PK (ID_Superficie).
            oTablesManagerColumn = New TablesManagerColumn
            ' Id_Superficie, Id_Expediente, Planta, Id_Tipo_Planta and both coefficient ids
            ' are declared as the key passed to the manager.
            With oTablesManagerColumn
                .ColumnName = ID_SUPERFICIE
                .IsPK = True
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oTablesManagerColumn)

            'Columna PK-FK (ID_Expediente).
            oTablesManagerColumn = New TablesManagerColumn
            With oTablesManagerColumn
                .ColumnName = ID_EXPEDIENTE
                .IsPK = True
                .TableName = TABLA_SUPERFICIES
                ' Restricts the query to this record. The id is read when this line runs.
                .Filter = "= " & m_iIdExpediente
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oTablesManagerColumn)

            'Columna PK (Planta).
            oTablesManagerColumn = New TablesManagerColumn
            With oTablesManagerColumn
                .ColumnName = PLANTA
                .ColumnAlias = PLANTA_ALIAS
                .IsPK = True
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
                ' Planta, the plant type and Id_Historico are the columns flagged OrderBy for
                ' the loaded rows.
                .OrderBy = True
            End With
            oTablesManagerData.AddColumn(oTablesManagerColumn)

            'Columna PK (id_Tipo_Planta).
            oTablesManagerColumn = New TablesManagerColumn
            With oTablesManagerColumn
                .ColumnName = ID_TIPO_PLANTA
                .ColumnAlias = ID_TIPO_PLANTA_ALIAS
                .IsPK = True
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
                .OrderBy = True
            End With
            oTablesManagerData.AddColumn(oTablesManagerColumn)

            'Columna PK (Id_Coeficiente_Uso_Ct).
            oTablesManagerColumn = New TablesManagerColumn
            With oTablesManagerColumn
                .ColumnName = ID_COEFICIENTE_CT
                .ColumnAlias = ID_COEFICIENTE_CT_ALIAS
                .IsPK = True
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oTablesManagerColumn)

            oTablesManagerColumn = New TablesManagerColumn
            With oTablesManagerColumn
                .ColumnName = CT
                .IsPK = False
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oTablesManagerColumn)

            'Columna PK (Id_Coeficiente_Uso_Cu).
            oTablesManagerColumn = New TablesManagerColumn
            With oTablesManagerColumn
                .ColumnName = ID_COEFICIENTE_CU
                .ColumnAlias = ID_COEFICIENTE_CU_ALIAS
                .IsPK = True
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New TablesManagerColumn
            With oTablesManagerColumn
                .ColumnName = CU
                .IsPK = False
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oTablesManagerColumn)

            'Columna Numero_Plantas
            oTablesManagerColumn = New TablesManagerColumn
            With oTablesManagerColumn
                .ColumnName = NUMERO_PLANTAS
                .ColumnAlias = NUMERO_PLANTAS_ALIAS
                .IsPK = False
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
                ' Same default of 1 that RellenaValoresInicialesEnFilaGridSuperficies writes
                ' into a new grid row.
                .DefaultValue = "1"
            End With
            oTablesManagerData.AddColumn(oTablesManagerColumn)

            'Columna Superficies
            oTablesManagerColumn = New TablesManagerColumn
            With oTablesManagerColumn
                .ColumnName = SUPERFICIE
                .IsPK = False
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False

            End With
            oTablesManagerData.AddColumn(oTablesManagerColumn)

            'Columna Historico
            oTablesManagerColumn = New TablesManagerColumn
            With oTablesManagerColumn
                .ColumnName = ID_HISTORICO
                .IsPK = False
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
                .OrderBy = True
            End With
            oTablesManagerData.AddColumn(oTablesManagerColumn)
            'Columna Tipo de superficie
            oTablesManagerColumn = New TablesManagerColumn
            With oTablesManagerColumn
                .ColumnName = ID_TIPO_SUPERFICIE
                .ColumnAlias = ID_TIPO_SUPERFICIE_ALIAS
                .IsPK = False
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oTablesManagerColumn)

            'Columna Documento importado
            oTablesManagerColumn = New TablesManagerColumn
            With oTablesManagerColumn
                .ColumnName = ID_DOCUMENTO_IMPORTADO
                ' Doc_Ord is read under the alias Doc, at position 12
                ' (iColumnasSuperficies.Doc).
                .ColumnAlias = "Doc"
                .IsPK = False
                .TableName = TABLA_SUPERFICIES
                .Filter = ""
                .IsIdentity = False

            End With
            oTablesManagerData.AddColumn(oTablesManagerColumn)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oTablesManagerColumn = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Carga las superficies del Expediente.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function DameExpedienteSuperficies()
        Dim oTablesManagerServer As TablesManagerServer

        Try
            m_dSetSuperficies = New DataSet
            oTablesManagerServer = New TablesManagerServer()
            ' Reads this record's rows through the query set up in
            ' ConfiguracionConsultaDinamicaSuperficies, which must already have run.
            m_dSetSuperficies.Tables.Add(oTablesManagerServer.GetTable( _
                                            "DBCentral", _
                                            TABLA_SUPERFICIES, _
                                            oTablesManagerData.Tables, _
                                            oTablesManagerData.TablesOnlyForFilter, _
                                            oTablesManagerData.Columns, _
                                            oTablesManagerData.ColumnsOnlyForFilter, _
                                            100, _
                                            1))
            oTablesManagerData.dTable = m_dSetSuperficies.Tables(TABLA_SUPERFICIES)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oTablesManagerServer = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Carga las tablas de tipos que se utilizan en las comboBox.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function CargarTablasTipos()
        Dim strSelect As StringBuilder

        ' Builds a new DataSet on each call, holding plant types, Ct and Cu coefficients and
        ' surface states in the current language. The table names are the ones the combos and
        ' name lookups use. Grids keep pointing at the previous tables until they are
        ' configured again.
        Try

            'Crear dataset
            m_dSetTipos = New DataSet

            Dim iIdioma As Generic.Resources.LanguagesClass.Languages

            iIdioma = ResourcesPool.ActualLanguage

            ' tipos de planta 
            m_oCache.DameTablaSelect(m_dSetTipos, TIPOS_PLANTAS, sQuerySelectPlantas(iIdioma))

            ' tipos baremacion Ct
            m_oCache.DameTablaSelect(m_dSetTipos, TIPOS_CT, sQuerySelectCt(iIdioma))

            'tipos baremacion Cu
            m_oCache.DameTablaSelect(m_dSetTipos, TIPOS_CU, sQuerySelectCu(iIdioma))

            ' tipos de estados de superficie
            m_oCache.DameTablaSelect(m_dSetTipos, TIPOS_SUPERFICIES, sQuerySelectTiposSuperficies(iIdioma))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function


    ''' <summary>
    ''' Rellena los valores iniciales de la nueva fila insertada en el Grid de Superficies.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RellenaValoresInicialesEnFilaGridSuperficies(ByVal IdFila As Integer)
        Dim oTableManager As TablesManagerServer = New TablesManagerServer

        ' Fills only blank cells of the given grid row. Defaults: a new Id_Superficie from the
        ' server sequence, this record's id, Id_Historico 0 (current), Numero_Plantas 1 and
        ' Id_Tipo_Superficie 0. Each blank-id row takes a number from the sequence, even if it
        ' is never saved.
        Try

            oTableManager = New TablesManagerServer

            ' asigar el identificador de la superficie N-EXISTE
            If (m_frmFormExpedientesSuperficies.GridSuperficies.Item(IdFila, iColumnasSuperficies.Id_Superficie + 1).Text = "") Then m_frmFormExpedientesSuperficies.GridSuperficies.Item(IdFila, iColumnasSuperficies.Id_Superficie + 1).Text = oTableManager.GetNextSequence("DBCentral", TABLA_SUPERFICIES)
            ' asignar el valor de id_expediente
            If (m_frmFormExpedientesSuperficies.GridSuperficies.Item(IdFila, iColumnasSuperficies.Id_Expediente + 1).Text = "") Then m_frmFormExpedientesSuperficies.GridSuperficies.Item(IdFila, iColumnasSuperficies.Id_Expediente + 1).Text = m_iIdExpediente

            'Historico
            If (m_frmFormExpedientesSuperficies.GridSuperficies.Item(IdFila, iColumnasSuperficies.Id_Historico + 1).Text = "") Then m_frmFormExpedientesSuperficies.GridSuperficies.Item(IdFila, iColumnasSuperficies.Id_Historico + 1).Text = iTipoSuperficieHistorico.Actual

            If (m_frmFormExpedientesSuperficies.GridSuperficies.Item(IdFila, iColumnasSuperficies.Numero_Plantas + 1).Text = "") Then m_frmFormExpedientesSuperficies.GridSuperficies.Item(IdFila, iColumnasSuperficies.Numero_Plantas + 1).Text = "1"

            ' 0 is iTipoSuperficieOperacion.Original.
            If (m_frmFormExpedientesSuperficies.GridSuperficies.Item(IdFila, iColumnasSuperficies.Id_Tipo_Superficie + 1).Text = "") Then m_frmFormExpedientesSuperficies.GridSuperficies.Item(IdFila, iColumnasSuperficies.Id_Tipo_Superficie + 1).Text = 0

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oTableManager = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Función que refresca las superficies del expediente.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub RefrescarSuperficies()
        ' Replaces the surfaces DataSet, so unsaved grid edits are dropped, and always returns
        ' to the current view.
        Try
            ' Se cargan las superficies del expediente.
            DameExpedienteSuperficies()
            AgregarColumnaOperacion()

            m_frmFormExpedientesSuperficies.radioActuales.Checked = True

            ' Demostrar datos.
            ModoPresentacionSuperficiesActuales()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    '''     Comprueba si los datos del expediente se han cambiado.
    '''     Devuelve un True si los datos han cambiado del expediente.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Function bCompruebaSiHayCambiosExpedienteDatosTecnicos() As Boolean

        ' Returns True at the first text box that differs from the stored row, or, with no
        ' stored row, at the first non-empty box. If nothing differs, the function ends
        ' without Return and yields False.
        Try
            With m_dSetExpedienteDatosTecnicos

                ' si existía--> comparar con el registro
                If m_bHayExpedienteDatosTecnicos Then

                    If m_frmFormExpedientesSuperficies.textboxPMb.Text.Trim <> .Tables(TABLA_EXPEDIENTE_DATOSTECNICOS).Rows(0).Item(PMB) Then
                        Return True
                    End If

                    If m_frmFormExpedientesSuperficies.textboxPEM.Text.Trim <> .Tables(TABLA_EXPEDIENTE_DATOSTECNICOS).Rows(0).Item(PEM) Then
                        Return True
                    End If

                    If m_frmFormExpedientesSuperficies.textboxNumeroViviendas.Text.Trim <> .Tables(TABLA_EXPEDIENTE_DATOSTECNICOS).Rows(0).Item(NUMERO_VIVIENDAS) Then
                        Return True
                    End If

                    If m_frmFormExpedientesSuperficies.textBoxSuperficie.Text.Trim <> .Tables(TABLA_EXPEDIENTE_DATOSTECNICOS).Rows(0).Item(SUPERFICIE) Then
                        Return True
                    End If
                Else
                    ' si NO existe, tomar valores de expediente

                    If m_frmFormExpedientesSuperficies.textboxPMb.Text.Trim <> "" Then
                        Return True
                    End If

                    If m_frmFormExpedientesSuperficies.textboxPEM.Text.Trim <> "" Then
                        Return True
                    End If

                    If m_frmFormExpedientesSuperficies.textboxNumeroViviendas.Text.Trim <> "" Then
                        Return True
                    End If

                    If m_frmFormExpedientesSuperficies.textBoxSuperficie.Text.Trim <> "" Then
                        Return True
                    End If
                End If
            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function


    ''' <summary>
    '''     Rellena los datos técnicos del expediente.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub RellenarDatosTecnicosExpediente()
        ''Declaraciones
        Dim oTablaExpedienteDatosTecnicos As DataTable
        Dim oTablaExpedienteHonorarios As DataTable

        ' With a stored row the boxes show its values, with DBNull as blank text (0 for the
        ' area). Without one
        ' they are blank, and the total area defaults to the sum of current surfaces.
        Try
            If m_bHayExpedienteDatosTecnicos Then

                oTablaExpedienteDatosTecnicos = m_dSetExpedienteDatosTecnicos.Tables(TABLA_EXPEDIENTE_DATOSTECNICOS)

                m_frmFormExpedientesSuperficies.textboxPMb.Text = CType(IsNull(oTablaExpedienteDatosTecnicos.Rows(0).Item(PMB), ""), String)
                m_frmFormExpedientesSuperficies.textboxPEM.Text = CType(IsNull(oTablaExpedienteDatosTecnicos.Rows(0).Item(PEM), ""), String)
                m_frmFormExpedientesSuperficies.textboxNumeroViviendas.Text = CType(IsNull(oTablaExpedienteDatosTecnicos.Rows(0).Item(NUMERO_VIVIENDAS), ""), String)
                m_frmFormExpedientesSuperficies.textBoxSuperficie.DecimalNumber = CType(IsNull(oTablaExpedienteDatosTecnicos.Rows(0).Item(SUPERFICIE), CStr(0)), Double)


                oTablaExpedienteDatosTecnicos = Nothing
            Else
                m_frmFormExpedientesSuperficies.textboxPMb.Text = ""
                m_frmFormExpedientesSuperficies.textboxPEM.Text = ""
                m_frmFormExpedientesSuperficies.textboxNumeroViviendas.Text = ""
                ' SumaSuperficiesActuales returns 0 unless radioActuales is checked.
                m_frmFormExpedientesSuperficies.textBoxSuperficie.DecimalNumber = SumaSuperficiesActuales()
            End If

            'Una superficie por defecto en caso de ser un exp. nuevo (con un solo Id) será el total de superficie de la planta


            oTablaExpedienteHonorarios = m_dSetExpedienteDatosTecnicos.Tables(EXPEDIENTE_HONORARIOS)
            ' Null fees show as 0. With no fee row, the fee boxes keep whatever they showed
            ' before.
            If oTablaExpedienteHonorarios.Rows.Count > 0 Then

                m_frmFormExpedientesSuperficies.textboxHonRec.DecimalNumber = CType(IsNull(oTablaExpedienteHonorarios.Rows(0).Item(HONORARIOS_REC), CStr(0)), Double)
                m_frmFormExpedientesSuperficies.textboxHonFinales.DecimalNumber = CType(IsNull(oTablaExpedienteHonorarios.Rows(0).Item(HONORARIOS_FINALES), CStr(0)), Double)
                m_frmFormExpedientesSuperficies.textboxHonReales.DecimalNumber = CType(IsNull(oTablaExpedienteHonorarios.Rows(0).Item(HONORARIOS_REALES), CStr(0)), Double)

            End If
            oTablaExpedienteHonorarios = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Detecta si los datos de las superficies han variado y si existe en el historico y ademas no ha sido un insert toma lo valores originales 
    ''' para introducir la copia en el historico
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GestionaModificacionesHistorico()
        ' Turns the Operacion marks of current rows into history before saving, and only in
        ' the current view. Each handled row has Operacion reset to Original so a later save
        ' does not handle it twice.
        Try
            If m_frmFormExpedientesSuperficies.radioActuales.Checked Then
                Dim iFila As Integer

                With m_dSetSuperficies.Tables(TABLA_SUPERFICIES)

                    ' The loop bound is evaluated once, so rows that CrearFilaModificada
                    ' appends during the loop are not visited. Deleted rows are skipped
                    ' because reading their values would throw.
                    For iFila = 0 To .Rows.Count - 1
                        'Para Modificadas
                        If Not .Rows(iFila).RowState = DataRowState.Deleted Then
                            ' AndAlso keeps the comparison with Original from running on a
                            ' DBNull Operacion value.
                            If (.Rows(iFila).Item(iColumnasSuperficies.Id_Historico) = iTipoSuperficieHistorico.Actual And
                                Not .Rows(iFila).Item(iColumnasSuperficies.Id_Operacion) Is DBNull.Value) AndAlso
                                Not .Rows(iFila).Item(iColumnasSuperficies.Id_Operacion) = iTipoSuperficieOperacion.Original Then
                                Me.SuperficieToHistorico(.Rows(iFila).Item(iColumnasSuperficies.Id_Operacion), iFila)
                                .Rows(iFila).Item(iColumnasSuperficies.Id_Operacion) = iTipoSuperficieOperacion.Original
                            End If
                        End If
                        'Para añadidas, mirar en la rellena.
                        'Para anuladas, son un caso determinado.
                    Next

                End With
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' What each mark does depends on the row state. Añadir: a new (Added) row gets
    ''' Id_Tipo_Superficie = Añadir, and an edited loaded row is left as it is. Eliminar: an
    ''' edited loaded row moves to history (Id_Historico = 1) instead of being deleted.
    ''' Modificar: an edited loaded row is split into a new current copy with the edited values,
    ''' and the old row is restored and made historical; a new row gets Id_Tipo_Superficie =
    ''' Original. Any other state or mark changes nothing.
    ''' </summary>
    Private Sub SuperficieToHistorico(ByVal idTipoSuperficieOperacion As Integer, ByVal IdFila As Integer)
        Dim oNuevaFila As DataRow

        Dim iCtFila As Integer
        Try
            With m_dSetSuperficies.Tables(TABLA_SUPERFICIES)


                Select Case idTipoSuperficieOperacion
                    Case iTipoSuperficieOperacion.Añadir

                        'Hay dos casos 1- la pasamos a modificación (que es como un añadir más),
                        '2º - la añadimos y luego la eliminamos (caso a tratar cuando se implementen borrados)
                        '3º - la añadimos y la modificamos posteriormente sobre el grid (mismo registro añadido).
                        If (.Rows(IdFila).RowState = DataRowState.Added) Then
                            .Rows(IdFila).Item(iColumnasSuperficies.Id_Tipo_Superficie) = iTipoSuperficieOperacion.Añadir
                        ElseIf (.Rows(IdFila).RowState = DataRowState.Modified) Then
                            'Lo que usha se haya cargado en la tabla, estará modificado
                            'La dejamos tal cual en el servidor con el id_tipo_superficie=Añadir
                            'Nos salimos e ignoramos las fases posteriores del Case.
                        End If
                        Exit Select

                    Case iTipoSuperficieOperacion.Eliminar
                        ' Marking a removal keeps the row and only moves it to history; Added
                        ' rows stay current.
                        If .Rows(IdFila).RowState = DataRowState.Modified Then
                            'Actualizamos el historico
                            .Rows(IdFila).Item(iColumnasSuperficies.Id_Historico) = iTipoSuperficieHistorico.Historica
                        End If
                        Exit Select

                    Case iTipoSuperficieOperacion.Modificar
                        ' Example: row 10, loaded with 100 and edited to 120, ends as row 10
                        ' at 100 with Id_Historico 1, plus a new row with a fresh id, 120 and
                        ' Id_Historico 0.
                        If .Rows(IdFila).RowState = DataRowState.Modified Then
                            'Añadimos la fila con los datos modificados
                            CrearFilaModificada(IdFila)
                            ' The copy has to be taken before RejectChanges, which puts back
                            ' the loaded values. RejectChanges leaves the row Unchanged, so
                            ' setting Id_Historico right after makes it Modified again and the
                            ' save sends it. It also restores the earlier Operacion value,
                            ' which GestionaModificacionesHistorico then overwrites with
                            ' Original.
                            .Rows(IdFila).RejectChanges()
                            'Actualizamos el historico
                            .Rows(IdFila).Item(iColumnasSuperficies.Id_Historico) = iTipoSuperficieHistorico.Historica
                        ElseIf .Rows(IdFila).RowState = DataRowState.Added Then
                            'validar que el estado no sea modificar en la rellena o modificaciones posteriores
                            'Lo que usha se haya cargado en la tabla, estará modificado
                            'La dejamos tal cual en el servidor. Nos salimos e ignoramos las fases posteriores del Case.
                            .Rows(IdFila).Item(iColumnasSuperficies.Id_Tipo_Superficie) = iTipoSuperficieOperacion.Original
                        End If
                        Exit Select

                End Select

            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Appends a copy of every column of the row, including Id_Historico and Operacion, so the
    ''' copy stays current. Column 0, Id_Superficie, gets a fresh server sequence value so the
    ''' copy does not reuse the key of its source. Id_Tipo_Superficie = Modificar tells it apart
    ''' from rows typed in by the user.
    ''' </summary>
    Private Sub CrearFilaModificada(ByVal idFila As Integer)
        Dim iCtFila As Integer
        Dim oNuevaFila As DataRow

        Try
            Dim oTableManager As Generic.DataManager.Server.TablesManagerServer

            oTableManager = New Generic.DataManager.Server.TablesManagerServer
            With m_dSetSuperficies.Tables(TABLA_SUPERFICIES)
                oNuevaFila = .NewRow

                For iCtFila = 0 To .Columns.Count - 1
                    oNuevaFila.Item(iCtFila) = .Rows(idFila).Item(iCtFila)
                Next


                'Creo un nuevo id superficie para la nueva fila de la tabla
                oNuevaFila.Item(0) = oTableManager.GetNextSequence("DBCentral", TABLA_SUPERFICIES)
                'diferenciar de forma clara las modificaciones sobre registros cargados
                'de los añadidos.
                oNuevaFila.Item(iColumnasSuperficies.Id_Tipo_Superficie) = iTipoSuperficieOperacion.Modificar

                .Rows.Add(oNuevaFila)

            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Calcula el valor total de las superficies Actuales
    '''  Se utiliza para poner un valor
    '''  por defecto en las superficies cuando no tiene puesto valor.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function SumaSuperficiesActuales() As Double
        'Declaraciones
        Dim iCtFila As Integer
        ' Returns 0 when the current view is not selected. Otherwise it sums Superficie over
        ' rows that are not Deleted and have Id_Historico = 0. Example: current rows of 100
        ' and 30 plus a historical 50 give 130.
        Dim iSuperfice As Double
        Try
            If m_frmFormExpedientesSuperficies.radioActuales.Checked Then
                With m_dSetSuperficies.Tables(TABLA_SUPERFICIES)

                    For iCtFila = 0 To .Rows.Count - 1

                        If Not .Rows(iCtFila).RowState = DataRowState.Deleted Then
                            ' comprueba si la fila a sumar está marcado, en caso de superficies actuales, para borrarla de forma lógica
                            If (.Rows(iCtFila).Item(iColumnasSuperficies.Id_Historico) = iTipoSuperficieHistorico.Actual) Then
                                iSuperfice = iSuperfice + .Rows(iCtFila).Item(iColumnasSuperficies.Superficie)
                            End If
                        End If

                    Next

                End With
            End If

            Return iSuperfice

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function


    ''' <summary>
    ''' Función que controla el primer nulo en el valor que pueda tener una columna
    ''' </summary>
    ''' <param name="objeto">Objeto a comprobar si es nulo</param>
    ''' <param name="ValorSiEsNulo">Valor a retornar si es nulo</param> 
    ''' <returns>Valor devuelto</returns>
    ''' <remarks></remarks>
    Private Function IsNull(ByVal objeto As Object, ByVal ValorSiEsNulo As String) As Object
        ' Only DBNull is replaced; Nothing and any other value come back unchanged.
        If Not IsDBNull(objeto) Then Return objeto Else Return ValorSiEsNulo
    End Function

    ''' <summary>
    ''' The form-wide Query mode is applied first, then the radio group and grid are set to
    ''' Normal. This order decides their final mode.
    ''' </summary>
    Private Sub ModoConsulta()
        Try
            ' pasar al FORM en modo consulta
            m_frmFormExpedientesSuperficies.SuspendLayout()
            m_frmFormExpedientesSuperficies.ChangeDisplayMode(Gui.DisplayModes.View)

            ' pasar el grupo de radio-buttons en modo consulta
            m_frmFormExpedientesSuperficies.groupVer.ChangeDisplayMode(Gui.DisplayModes.Edit)

            ' pasar el GRID en modo sólo lectura
            m_frmFormExpedientesSuperficies.GridSuperficies.ChangeDisplayMode(Gui.DisplayModes.Edit)
            m_frmFormExpedientesSuperficies.ResumeLayout()

            ' en caso que sea modo sólo consulta, bloquear edición de los datos técnicos
            m_frmFormExpedientesSuperficies.WinRoundPanel2.Enabled = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Read-only state for a user without edit permission on the record's delegation. It
    ''' disables the annul menu, save and cancel, both panels, and the PEM, PMb and dwellings
    ''' boxes.
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacion()
        Try
            ' pasar el GRID en modo sólo lectura
            m_frmFormExpedientesSuperficies.GridSuperficies.ChangeDisplayMode(Gui.DisplayModes.View)


            ' en caso que sea modo sólo consulta, bloquear edición de los datos técnicos
            m_frmFormExpedientesSuperficies.WinRoundPanel2.Enabled = False


            m_frmFormExpedientesSuperficies.m_oWCMAnularSuperficies.Enabled = False
            ' bloquear botón guardar
            m_frmFormExpedientesSuperficies.buttonGuardar.Enabled = False

            ' bloquear botón cancelar
            m_frmFormExpedientesSuperficies.buttonCancelar.Enabled = False

            m_frmFormExpedientesSuperficies.WinRoundPanel1.Enabled = False

            m_frmFormExpedientesSuperficies.textboxPEM.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmFormExpedientesSuperficies.textboxPMb.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmFormExpedientesSuperficies.textboxNumeroViviendas.ChangeDisplayMode(Gui.DisplayModes.View)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Fee amounts and total area stay in Query mode in every case; only the technical-data
    ''' panel becomes editable. Because this enables WinRoundPanel2, the delegation check must
    ''' run after it.
    ''' </summary>
    Private Sub ModoEdicion()
        Try
            ' pasar los importes calculados a modo consulta
            m_frmFormExpedientesSuperficies.SuspendLayout()
            m_frmFormExpedientesSuperficies.textboxHonRec.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmFormExpedientesSuperficies.textboxHonFinales.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmFormExpedientesSuperficies.textboxHonReales.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmFormExpedientesSuperficies.textBoxSuperficie.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmFormExpedientesSuperficies.ResumeLayout()

            ' habilitar la edición de los datos técnicos
            m_frmFormExpedientesSuperficies.WinRoundPanel2.Enabled = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region " Métodos Privados: Selects "

    ''' <summary>
    '''     sentencia select para obtener los Tipos Ct
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Function sQuerySelectCt(ByVal iIdiomaActual As Integer) As String
        ' Ct values are the coefficient rows with Id_Tipo_Coeficiente_Uso = 1, in the current
        ' language and without a Fecha_Final. The Nombre returned is the key the cell-change
        ' handlers search on, so names must be unique within a language for the right Valor to
        ' be picked. 377 is only the builder's starting capacity.
        Try
            Dim strSelect As StringBuilder

            strSelect = New StringBuilder(377)

            strSelect.Append("SELECT T.Id_Tipo_Coeficiente_Uso,T.id_coeficiente_uso, I.Nombre, T.Valor ")
            strSelect.Append(" FROM Tipos_Baremacion_Coeficientes_Uso_Valores T,Tipos_Baremacion_Coeficientes_Uso_Valores_Idiomas I")
            strSelect.Append(" WHERE ")
            strSelect.Append(" T.Id_Tipo_Coeficiente_Uso =  I.Id_Tipo_Coeficiente_Uso ")
            strSelect.Append(" AND T.Id_Coeficiente_Uso =  I.Id_Coeficiente_Uso ")
            strSelect.Append(" AND T.Id_Tipo_Coeficiente_Uso = 1")
            strSelect.Append(" AND Id_Idioma = " & Database.Item("DBCache").QueryLiteral.FromNumber(iIdiomaActual))
            strSelect.Append(" AND Fecha_Final Is Null ")

            strSelect.Append(" ORDER BY I.nombre ")
            Return strSelect.ToString()

        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    '''     sentencia select para obtener los Tipos Cu
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Function sQuerySelectCu(ByVal iIdiomaActual As Integer) As String
        ' Same as sQuerySelectCt with Id_Tipo_Coeficiente_Uso = 2, plus Nombre_Corto and
        ' orden; still ordered by name.
        Try
            Dim strSelect As StringBuilder

            strSelect = New StringBuilder(377)

            strSelect.Append("SELECT T.Id_Tipo_Coeficiente_Uso,T.Id_coeficiente_uso, I.Nombre  , T.Valor, I.Nombre_Corto,T.orden  ")
            strSelect.Append(" FROM Tipos_Baremacion_Coeficientes_Uso_Valores T,Tipos_Baremacion_Coeficientes_Uso_Valores_Idiomas I")

            strSelect.Append(" WHERE ")
            strSelect.Append(" T.Id_Tipo_Coeficiente_Uso =  I.Id_Tipo_Coeficiente_Uso ")
            strSelect.Append(" AND T.Id_Coeficiente_Uso =  I.Id_Coeficiente_Uso ")
            strSelect.Append(" AND T.Id_Tipo_Coeficiente_Uso = 2")
            strSelect.Append(" AND Id_Idioma = " & Database.Item("DBCache").QueryLiteral.FromNumber(iIdiomaActual))
            strSelect.Append(" AND Fecha_Final Is Null ")

            strSelect.Append(" ORDER BY I.nombre ")
            Return strSelect.ToString()

        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    '''   sentencia select para obtener los Tipos de plantas
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Function sQuerySelectPlantas(ByVal iIdiomaActual As Integer) As String

        'Declaraciones

        Dim strSelect As StringBuilder
        ' Plant types in the current language without a Fecha_Final, ordered by name. The
        ' combo shows nombre and stores id_Tipo_Planta.
        Try

            strSelect = New StringBuilder(168)

            strSelect.Append("SELECT T.id_Tipo_Planta, I.nombre    ")
            strSelect.Append(" FROM Tipos_Baremacion_Plantas T,Tipos_Baremacion_Plantas_Idiomas I")
            strSelect.Append(" WHERE ")
            strSelect.Append(" T.Id_Tipo_Planta =  I.Id_Tipo_Planta")
            strSelect.Append(" AND Id_Idioma = " & Database.Item("DBCache").QueryLiteral.FromNumber(iIdiomaActual))
            strSelect.Append(" AND Fecha_Final Is Null ")
            strSelect.Append(" ORDER BY I.nombre ")

            Return strSelect.ToString()

        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


    Public Function sQuerySelectTiposSuperficies(ByVal iIdiomaActual As Integer) As String

        'Declaraciones
        Dim strSelect As StringBuilder

        ' One row per surface type, carrying both the operation name and the state name,
        ' because the Operacion and state combos share this table. There is no ORDER BY, so
        ' the combo order is whatever the database returns.
        Try

            strSelect = New StringBuilder(255)


            strSelect.Append("SELECT t.id_tipo_superficie , nombre_operacion, nombre_estado ")
            strSelect.Append("FROM tipos_expedientes_superficies t , tipos_expedientes_superficies_idiomas i ")
            strSelect.Append("WHERE i.id_tipo_superficie = t.id_tipo_superficie ")
            strSelect.Append(" AND id_Idioma = " & Database.Item("DBCache").QueryLiteral.FromNumber(iIdiomaActual))
            strSelect.Append(" AND Fecha_Final Is Null ")

            Return strSelect.ToString
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

#End Region

#Region " Métodos de IMultiLanguages "

    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        ' Reloads the type tables in the new language, but the grids are not rebound here, so
        ' the combos show the new names only after the next presentation change. The record
        ' code is appended to whatever the title holds on each call.
        Try

            CargarTablasTipos()

            m_frmFormExpedientesSuperficies.Text &= " (" & m_frmFormExpedientesSuperficies.CodigoExpediente & ")"

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

End Class
