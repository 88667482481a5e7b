Option Strict Off
Option Explicit On
Imports Gui.Forms.WinForm
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Log.Client.LogClient
Imports Generic.Windows.Forms
Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid

Public Class FormAnticiposCode
    '-----------------------------------------------------------
    'Declaracion de variables y constantes y objetos
    '-----------------------------------------------------------
    Private m_oForm As FormAnticipos
    Private m_oCache As CacheBDCliente
    Private m_dTableMinutas As DataTable
    Private m_iIdResumen As Integer
    Private m_sMinutaNum As String
    Private m_sMinutaEstatus As String
    Private m_dImporteAnticipos As Double
    Private m_bMinutaCobrada As Boolean
    Private m_dSetAnticipos As DataSet

    Private m_dTableAnticipos As DataTable

    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

    '---------------------------------------------------------
    Private Const TABLA_ANTICIPOS As String = "Anticipos"
    ''' <summary>
    ''' Name of the table read from the data set the server returns.
    ''' </summary>
    Private Const ANTICIPOS_RESUMEN As String = "Anticipos_Resumen"
    Private Const NOMBRE As String = "Nombre"
    Private Const ID_ENTIDAD_TORTAFEN As String = "0"
    Private Const FORMATO_GRID_CELDA_MONETARIA As String = "#,##0.00"
    '-------------------------------------------------------
    'Constantes de Proyeccion de anchura de columenas del grid
    '-------------------------------------------------------
    Private Enum iColumnsAnticiposWidth As Integer
        Importe = 80
        Fecha = 80

    End Enum

    '--------------------------------------------------------------
    'Constantes de Proyeccion de columnas del grid anticipos
    '--------------------------------------------------------------
    Private Enum iColumnsAnticipos As Integer
        id_Anticipo = 0
        id_Resumen = 1
        Importe = 2
        Fecha = 3
    End Enum
    
    '--------------------------------------------------------------
    'Constantes de estatus del resumen
    '--------------------------------------------------------------
    Private Const CODIGO_ESTATUS_RESUMEN_PROVISIONAL As String = "P"
    Private Const CODIGO_ESTATUS_RESUMEN_CONFIRMADO As String = "C"
    Private Const CODIGO_ESTATUS_RESUMEN_COBRADO As String = "Z"
    Private Const CODIGO_ESTATUS_RESUMEN_TRANSFERIDO As String = "T"

    '-----------------------------------------------------------
    'Rutinas del Formulario
    '-----------------------------------------------------------

    Public Sub New(ByRef frmForm As FormAnticipos)

        MyBase.New()

        Try
            'Guardamos la referencia al formulario
            m_oForm = frmForm

        Catch ex As LogSavedException
            ' Already logged at a lower level, so it is passed on unchanged and logged only once.
            Throw ex

        Catch ex As Exception
            'Guardamos la excepción en el log
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Indicamos que se ha guardado la excepción
            'para que el llamador no tenga que guardarla
            Throw New LogSavedException()
        End Try

    End Sub


    Friend Sub Form_Load()
        'La inicialización del formulario se llama desde Form_Load
        Try
            ' These form properties must already be set when Load runs, since they drive the whole
            ' load.
            m_iIdResumen = m_oForm.IdResumen
            m_sMinutaNum = m_oForm.MinutaNum
            m_sMinutaEstatus = m_oForm.MinutaEstatus

            m_oForm.textBoxNumMinuta.Text = m_sMinutaNum

            ' Any status other than "P" (confirmed, paid, transferred or anything unrecognised)
            ' opens the window read-only. The flag is only ever set here, never cleared.
            If m_sMinutaEstatus <> CODIGO_ESTATUS_RESUMEN_PROVISIONAL Then
                m_bMinutaCobrada = True
            End If

            'Se comprueba si hay anticipos del resumen
            DameAnticiposMinuta()
            CompruebaAnticipos()

            ' Edit mode is set before the grid is filled and the read-only mode after it, because
            ' rellenarGridAnticipos switches add, edit and remove on whatever the status;
            ' reversing the order would leave those settings last.
            If m_bMinutaCobrada = False Then
                ModoEdicion()
            End If

            MuestraAnticipos()

            If m_bMinutaCobrada = True Then
                ModoConsulta()
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            'Guardamos la excepción en el log
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Indicamos que se ha guardado la excepción
            'para que el llamador no tenga que guardarla
            Throw New LogSavedException()
        End Try

    End Sub


    Friend Sub buttonGuardar_Click()
        'Anticipos
        Try
            'Botón que guarda los anticipos en la BBDD
            Dim oCobrosPagos As New ComponentesDeServidor.GestionEconomica.CobrosPagos
            ' The returned data set replaces the loaded one, and CompruebaAnticipos then rebuilds
            ' the table and total from it.
            m_dSetAnticipos = oCobrosPagos.ActualizaAnticipos(m_oForm.IdResumen, m_dTableAnticipos, EstadoDeUsuario.UsuarioConectado)
            'Hay que volver a cargar el Form
            CompruebaAnticipos()
            MuestraAnticipos()

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            'Guardamos la excepción en el log
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Indicamos que se ha guardado la excepción
            'para que el llamador no tenga que guardarla
            Throw New LogSavedException()
        End Try

    End Sub


    Friend Sub buttonCancelar_Click()

        Try
            'Botón que cancela la ventana actual
            m_oForm.Close()

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            'Guardamos la excepción en el log
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Indicamos que se ha guardado la excepción
            'para que el llamador no tenga que guardarla
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Grid column numbers are the enum values plus one, so columns 1 to 4 hold id, summary id,
    ''' amount and date. Any blank cell in the inserted row gets a default: -1, this statement's
    ''' summary id, 0, or today's date as a short date string.
    ''' </summary>
    Friend Sub GridAnticipos_RowInserting(ByVal sender As System.Object, ByVal e As GridRowEventArgs)
        Try
            If m_oForm.GridAnticipos(e.RowIndex, 1).Text = "" Then
                m_oForm.GridAnticipos(e.RowIndex, 1).Text = -1
            End If

            If m_oForm.GridAnticipos(e.RowIndex, 2).Text = "" Then
                m_oForm.GridAnticipos(e.RowIndex, 2).Text = m_iIdResumen
            End If

            If m_oForm.GridAnticipos(e.RowIndex, 3).Text = "" Then
                m_oForm.GridAnticipos(e.RowIndex, 3).Text = 0
            End If

            If m_oForm.GridAnticipos(e.RowIndex, 4).Text = "" Then
                m_oForm.GridAnticipos(e.RowIndex, 4).Text = Now.ToShortDateString
            End If     

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            'Guardamos la excepción en el log
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Indicamos que se ha guardado la excepción
            'para que el llamador no tenga que guardarla
            Throw New LogSavedException()
        End Try

    End Sub

    Private Sub ControlesModoEdicion()
        ' Modifica los controles para ajustarlos al modo de edicion
        Try
            m_oForm.textBoxNumMinuta.ChangeDisplayMode(Gui.DisplayModes.Edit)
            m_oForm.labelNumMinuta.ChangeDisplayMode(Gui.DisplayModes.Edit)
            ' Lets the grid add, edit and remove rows, and enables both buttons, so advances can
            ' be entered and saved.
            m_oForm.GridAnticipos.EnableAddNew = True
            m_oForm.GridAnticipos.EnableEdit = True
            m_oForm.GridAnticipos.EnableRemove = True
            m_oForm.buttonCancelar.Enabled = True
            m_oForm.buttonGuardar.Enabled = True

        Catch ex As Generic.Log.LogSavedException
            'Desde este nivel propago la excepcion debido a 
            'que los siguientes son de mas alto nivel
            Throw ex

        Catch ex As Exception
            'Guardamos la excepción en el log
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Indicamos que se ha guardado la excepción
            'para que el llamador no tenga que guardarla
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    Private Sub ModoEdicion()
        'Pone todos los controles q correspondan en modo Edicion, y los deja listos
        'para q se puedan introducir los anticipos
        Try
            'ajusto la interface de formulario a modo de edicion
            m_oForm.SuspendLayout()
            m_oForm.ChangeDisplayMode(Gui.DisplayModes.Edit)
            ControlesModoEdicion()
            'Se ha acabado el modo edición
            m_oForm.ResumeLayout()

        Catch ex As Generic.Log.LogSavedException
            'Desde este nivel propago la excepcion debido a 
            'que los siguientes son de mas alto nivel
            Throw ex

        Catch ex As Exception
            'Guardamos la excepción en el log
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Indicamos que se ha guardado la excepción
            'para que el llamador no tenga que guardarla
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    Private Sub ModoConsulta()
        Try
            'La minuta esta cobrada, no se puede modificar los anticipos
            m_oForm.SuspendLayout()
            m_oForm.ChangeDisplayMode(Gui.DisplayModes.View)
            ' The button panel and Cancel stay enabled so the window can still be closed. Only
            ' Save is turned off.
            m_oForm.panelBotones.Enabled = True
            m_oForm.buttonCancelar.Enabled = True
            m_oForm.buttonGuardar.Enabled = False
            m_oForm.ResumeLayout()
        Catch ex As Generic.Log.LogSavedException
            'Desde este nivel propago la excepcion debido a 
            'que los siguientes son de mas alto nivel
            Throw ex
        Catch ex As Exception
            'Guardamos la excepción en el log
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Indicamos que se ha guardado la excepción
            'para que el llamador no tenga que guardarla
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    Private Sub DameAnticiposMinuta()

        Try
            Dim oCobrosPagos As New ComponentesDeServidor.GestionEconomica.CobrosPagos
            m_dSetAnticipos = oCobrosPagos.dSetGetAnticiposResumen(m_iIdResumen)
         
        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            'Guardamos la excepción en el log
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Indicamos que se ha guardado la excepción
            'para que el llamador no tenga que guardarla
            Throw New LogSavedException()
        End Try

    End Sub

    Private Sub MuestraAnticipos()
        Try
            ' The table is Nothing only if it was never built. An empty table is still bound, so
            ' the grid shows its columns.
            If Not IsNothing(m_dTableAnticipos) Then
                'Existen anticipos los mostramos
                rellenarGridAnticipos(m_dTableAnticipos)
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            'Guardamos la excepción en el log
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Indicamos que se ha guardado la excepción
            'para que el llamador no tenga que guardarla
            Throw New LogSavedException()
        End Try

    End Sub
    Private Sub rellenarGridAnticipos(ByVal dtable As DataTable)
        Try
            With m_oForm.GridAnticipos
                .SuspendLayout()

                'Se habilitan todas las propiedades a true de manera general, modificandolas al estado requerido
                'columna a columna
                .EnableAddNew = True
                .EnableEdit = True
                .EnableRemove = True

                'binder data source
                .Binder.DataSource = dtable

                'Se establece el tipo de lacelda
                .SetColumnCellType(3, Gui.Forms.WinDataGrid.CellTypes.MonthCalendar)
                .SetColumnCellType(2, Gui.Forms.WinDataGrid.CellTypes.TextBox)

                ' Amounts are shown with thousands separators and two decimals, e.g. 1234.5
                ' displays as 1,234.50.
                .Binder.InternalColumns(2).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA

                'Ocultar la columna del identificador
                .SetColHidden(iColumnsAnticipos.id_Anticipo + 1, iColumnsAnticipos.id_Resumen + 1, True)

                'Mostramos las otras columnas
                .SetColHidden(iColumnsAnticipos.Importe + 1, iColumnsAnticipos.Fecha + 1, False)

                'Ajuste automático de la anchura de la celda a la anchura del grid (por defecto es true)
                .AllowResizeToFit = False

                .SetColWidth(iColumnsAnticipos.Fecha + 1, iColumnsAnticipos.Fecha + 1, iColumnsAnticiposWidth.Fecha)
                .SetColWidth(iColumnsAnticipos.Importe + 1, iColumnsAnticipos.Importe + 1, iColumnsAnticiposWidth.Importe)

                'Establecemos el formato de la celda importe
                .Binder.InternalColumns(iColumnsAnticipos.Importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
                'Titulos automáticos a las columnas
                .Properties.RowHeaders = True
                .ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                .ResumeLayout()

            End With

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            'Guardamos la excepción en el log
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Indicamos que se ha guardado la excepción
            'para que el llamador no tenga que guardarla
            Throw New LogSavedException()
        End Try


    End Sub

    Private Sub CreaTablaAnticipos()
        Try
            m_dTableAnticipos = New DataTable
            m_dTableAnticipos.TableName = "TablaAnticipos"
            ' Column order must match iColumnsAnticipos, because the grid hides and sizes columns
            ' by position.
            m_dTableAnticipos.Columns.Add("Id_Anticipo", Type.GetType("System.String"))
            m_dTableAnticipos.Columns.Add("Id_Resumen", Type.GetType("System.String"))
            m_dTableAnticipos.Columns.Add("Importe", Type.GetType("System.Double"))
            m_dTableAnticipos.Columns.Add("Fecha", Type.GetType("System.DateTime"))

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            'Guardamos la excepción en el log
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Indicamos que se ha guardado la excepción
            'para que el llamador no tenga que guardarla
            Throw New LogSavedException()
        End Try

    End Sub
    Private Sub CompruebaAnticipos()
        Dim i As Integer
        Dim datarowAnticipos As DataRow
        Dim dtable As DataTable

        Try
            ' The total and the table are rebuilt from scratch on every call, so calling again
            ' after a save does not add to the old figures.
            m_dImporteAnticipos = 0.0
            CreaTablaAnticipos()

            ' With no data set the table stays empty and the form receives a total of 0.
            If Not IsNothing(m_dSetAnticipos) Then
                dtable = m_dSetAnticipos.Tables(ANTICIPOS_RESUMEN)
                ' Source columns are read by position, so the server table must keep id, summary
                ' id, amount and date in columns 0 to 3.
                For i = 0 To dtable.Rows.Count - 1
                    'Crear fila de la tabla para enlazar al grid
                    datarowAnticipos = m_dTableAnticipos.NewRow

                    'Rellenar data row
                    datarowAnticipos("Id_Anticipo") = dtable.Rows(i).Item(0)
                    ' DataRow lookups by name ignore case, so "Id_resumen" and "importe" reach the
                    ' columns named "Id_Resumen" and "Importe" created in CreaTablaAnticipos.
                    datarowAnticipos("Id_resumen") = dtable.Rows(i).Item(1)
                    datarowAnticipos("Importe") = dtable.Rows(i).Item(2)
                    datarowAnticipos("Fecha") = dtable.Rows(i).Item(3)

                    'Añadir el data row a la tabla en memoria
                    m_dTableAnticipos.Rows.Add(datarowAnticipos)
                    ' Running total of the loaded amounts, e.g. 150.00 and 50.25 give 200.25.
                    m_dImporteAnticipos = m_dImporteAnticipos + datarowAnticipos("importe")
                Next
                ' Loaded rows are marked unchanged, so afterwards only grid edits carry Added,
                ' Modified or Deleted state.
                m_dTableAnticipos.AcceptChanges()
                dtable = Nothing
            End If
            ' The form receives the total even when it is 0.
            m_oForm.ImporteAnticipos = m_dImporteAnticipos


        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            'Guardamos la excepción en el log
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Indicamos que se ha guardado la excepción
            'para que el llamador no tenga que guardarla
            Throw New LogSavedException()
        End Try

    End Sub

    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try


        Catch ex As Generic.Log.LogSavedException
            'Desde este nivel propago la excepcion debido a 
            'que los siguientes son de mas alto nivel
            Throw ex

        Catch ex As Exception
            'Guardamos la excepción en el log
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Indicamos que se ha guardado la excepción
            'para que el llamador no tenga que guardarla
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

End Class
