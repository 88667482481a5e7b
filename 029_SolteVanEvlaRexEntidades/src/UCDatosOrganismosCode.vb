' Keeps a reference to a UCDatosOrganismo control and fills its organism-type combo box from a
' language-specific table read through CacheBDCliente. Each method rethrows LogSavedException as
' is, and logs any other exception remotely before throwing a new LogSavedException, so each error
' is logged once.
Imports Generic.DataManager
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client

Public Class UCDatosOrganismosCode

#Region "ATRIBUTOS"

    Private m_MeUCDatosOrganismo As UCDatosOrganismo

    Private Const CAMPO_NOMBRE As String = "Nombre"
    Private Const CAMPO_TIPO_ORGANISMO As String = "Id_Tipo_Organismo"
    Private Const TABLA_TIPO_ORGANISMO As String = "Tipos_Organismos"

#End Region



#Region "CONSTRUCTORES"
    ''' <summary>
    ''' CargarComboDeTipos relies on the control stored here, so it must be set through this
    ''' constructor.
    ''' </summary>
    Public Sub New(ByRef oUCDatosOrganismo As UCDatosOrganismo)
        Try
            m_MeUCDatosOrganismo = oUCDatosOrganismo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "DE ACCESO A DATOS"
#End Region

#Region "DE VALIDACION"

#End Region

#Region "OPERACIONES"

    Public Sub UCDatosOrganismo_Load()
        Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub CargarComboDeTipos()
        Dim oCache As CacheBDCliente
        Dim oData As DataSet
        Try
            oCache = New CacheBDCliente
            oData = New DataSet
            ' Fills oData with the Tipos_Organismos table, keyed by Id_Tipo_Organismo, in the
            ' current ResourcesPool language; the combo box then binds to that table by name.
            oCache.DameTablaEnIdioma(oData, TABLA_TIPO_ORGANISMO, CAMPO_TIPO_ORGANISMO, ResourcesPool.ActualLanguage)
            With m_MeUCDatosOrganismo
                .WinComboBoxTipos.DataSource = oData.Tables(TABLA_TIPO_ORGANISMO)
                .WinComboBoxTipos.DisplayMember = CAMPO_NOMBRE
                ' The value member is qualified with the table name, while DisplayMember uses the
                ' bare Nombre column.
                .WinComboBoxTipos.ValueMember = "Tipos_Organismos.Id_Tipo_Organismo"
            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oCache = Nothing
        End Try
    End Sub

#End Region

End Class
