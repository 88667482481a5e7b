Imports Gui.Forms
Imports Generic
Imports Generic.Log
Imports Generic.Resources
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor

''' <summary>
''' Loads the commissioning history of one case file into the form's list and opens the record
''' card of the clicked row.
''' </summary>
Public Class FormHistorialEncargantesCode
#Region "Atributos"
    'Variables utilizadas para recuperar la informacion de la pantalla y
    'carga de la misma del historial
    Private m_frmHistorial As FormHistorialEncargantes ' Formulario
    ''' <summary>
    ''' Replaced by the DataSet the server returns. It must contain a table named
    ''' TABLA_ENCARGANTES, or every lookup here fails.
    ''' </summary>
    Private m_dSetHistorial As System.Data.DataSet 'Dataset donde se almacenan los datos del expediente

    'Constantes
    Const TABLA_ENCARGANTES As String = "HISTO_Encargantes_Expediente"
#End Region

#Region "constructor"
    Public Sub New(ByVal frmHisto As FormHistorialEncargantes)
        'Pasamos los parámetros a los atributos de la clase
        m_frmHistorial = frmHisto
        'Realizamos los ajustes necesarios en las caracteristicas cosméticas de la pantalla
        m_frmHistorial.Text = Generic.Resources.ResourcesPool.GetString("textHistorialEncargantes") & " " & m_frmHistorial.CodigoExpediente
    End Sub
#End Region

    'Método que nos lleva desde el historial a cado uno de los encargantes que  hemos seleccionado 
    Friend Sub listViewHistorial_ItemDblClick()
        Dim idEntidad As Integer
        ' The selected item's index is used as the table row index, so list items must stay in
        ' table row order. With nothing selected, SelectedItems(0) throws and the error
        ' reaches the form as LogSavedException.
        Try
            'Recuperamos el Id de la entidad que hemos seleccionado
            idEntidad = CType(m_dSetHistorial.Tables(TABLA_ENCARGANTES).Rows(m_frmHistorial.listViewEncargantes.SelectedItems(0).Index)(0), Integer)

            ' Column tipo_entidad picks the card to open; any value other than PERSONA or
            ' ORGANISMO opens nothing.
            Select Case CType(m_dSetHistorial.Tables(TABLA_ENCARGANTES).Rows(m_frmHistorial.listViewEncargantes.SelectedItems(0).Index)(ColumnasListView.tipo_entidad), Integer)

                Case ComponentesDeServidor.Constantes.AgrupadoresTipos.Persona
                    Dim frmFichaPersona As New FormFichaPersona(idEntidad)
                    RaiseEvent FormShow(frmFichaPersona, True)
                Case ComponentesDeServidor.Constantes.AgrupadoresTipos.Organismo
                    Dim frmFichaOrganismo As New FormFichaOrganismo(idEntidad)
                    RaiseEvent FormShow(frmFichaOrganismo, True)
            End Select

        Catch exLog As Generic.Log.LogSavedException
            'El error ya fue logado,lo lanzamos para los niveles superiores
            Throw exLog
        Catch ex As System.Exception
            ' Other errors are logged once here and wrapped, so callers show only the generic
            ' message and do not log again.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    'Método que se dispara cuando se carga el formulario de historial de encargantes
    Friend Sub FormHistorialEncargantes_Load()

        ' Order matters: the DataSet must exist before binding, and the designer defines no
        ' columns, so widths can only be set after the bind.
        Try
            'Cargamos el dataset con el historial de encargantes
            CargarDataSetHistorial()

            'Una vez cargado el dataset,lo mapeamos con los controles
            CargarDataSetHistorialEnControles()

            'Configuramos el Listview
            ConfiguracionListView()

        Catch exLog As Generic.Log.LogSavedException
            'El error ya fue logado,lo lanzamos para los niveles superiores
            Throw exLog
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    Private Sub CargarDataSetHistorial()
        Dim oExpediente As ComponentesDeServidor.RegistroDocumental.Expediente
        Try
            oExpediente = New ComponentesDeServidor.RegistroDocumental.Expediente
            m_dSetHistorial = New System.Data.DataSet(TABLA_ENCARGANTES)
            m_dSetHistorial = oExpediente.DameHistorialDeEncargantes(m_frmHistorial.Id_Expediente)
        Catch exLog As Generic.Log.LogSavedException
            'El error ya fue logado,lo lanzamos para los niveles superiores
            Throw exLog
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If Not oExpediente Is Nothing Then
                oExpediente = Nothing
            End If
        End Try

    End Sub

    'Dataset en controles
    Private Sub CargarDataSetHistorialEnControles()
        Try
            'Mapeamos el historial expediente con los controles
            m_frmHistorial.listViewEncargantes.Bind(m_dSetHistorial, TABLA_ENCARGANTES)
            m_frmHistorial.listViewEncargantes.Refresh()
        Catch exLog As Generic.Log.LogSavedException
            'El error ya fue logado,lo lanzamos para los niveles superiores
            Throw exLog
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    Private Sub ConfiguracionListView()
        Try
            'Obtenemos el 'Id_Entidad' ->Mantenerlo pero lo ocultamos
            m_frmHistorial.listViewEncargantes.Columns(ColumnasListView.Id_Entidad).Width = 0
            m_frmHistorial.listViewEncargantes.Columns(ColumnasListView.fecha_inicial).Width = 75
            m_frmHistorial.listViewEncargantes.Columns(ColumnasListView.fecha_final).Width = 75
            m_frmHistorial.listViewEncargantes.Columns(ColumnasListView.fecha_cambio).Width = 75
            m_frmHistorial.listViewEncargantes.Columns(ColumnasListView.titulo).Width = 160
            m_frmHistorial.listViewEncargantes.Columns(ColumnasListView.nif).Width = 100
            m_frmHistorial.listViewEncargantes.Columns(ColumnasListView.nombre).Width = 200
            m_frmHistorial.listViewEncargantes.Columns(ColumnasListView.tipo_entidad).Width = 0
        Catch exLog As Generic.Log.LogSavedException
            'El error ya fue logado,lo lanzamos para los niveles superiores
            Throw exLog
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    'Creamos esta enumeracion para identificar las columnas de los datagrid
    'y no cometer errores al cambiar el orden de las columnas
    Private Enum ColumnasListView
        ''' <summary>
        ''' Values are column positions in the returned table, not display order: nombre is 1
        ''' and the three dates are 4 to 6. Id_Entidad must stay 0, since the click reads column
        ''' 0 directly.
        ''' </summary>
        Id_Entidad = 0
        fecha_inicial = 4
        fecha_final = 5
        fecha_cambio = 6
        titulo = 2
        nif = 3
        nombre = 1
        tipo_entidad = 7
    End Enum

    'Manejadores de eventos personalizados
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

End Class
