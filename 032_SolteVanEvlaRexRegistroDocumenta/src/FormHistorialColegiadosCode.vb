' Fetches an expediente's colegiado history from a server component into a DataSet, binds it to
' the form's list view and fixes the column widths. On a double-click it builds an architect form
' for the selected row and raises FormShow, so the owning form decides how to show it.
' m_dSetHistorial is filled during Load and read by the double-click handler, so a double-click
' depends on a successful load. Each method logs unexpected exceptions remotely and rethrows a new
' LogSavedException, and passes an existing LogSavedException through unchanged, so the form never
' logs the same error twice.
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.Log
Imports SolteVan.EvlaRex.Arquitectos
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor
Imports Generic.DataManager
Imports SolteVan.EvlaRex.Entidades.Proxy


Public Class FormHistorialColegiadosCode

    ''' <summary>
    ''' Used as column indexes into the bound list view: Id_Colegiado is 0, nombre 1, titulo 2, nif
    ''' 3, fecha_inicial 4, fecha_final 5 and Motivo 6.
    ''' </summary>
    Private Enum ColumnasListView
        Id_Colegiado
        nombre
        titulo
        nif
        fecha_inicial
        fecha_final
        Motivo
    End Enum

#Region "EVENTO FORMSHOW"

    ''' <summary>
    ''' Handled by FormHistorialColegiados, which passes the form and flag on to OnFormShow.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

#End Region

#Region "VARIABLES"
    Dim m_frmHistorial As FormHistorialColegiados
    Dim m_dSetHistorial As DataSet
    ''' <summary>
    ''' The binding and the double-click lookup both find the history table in the DataSet by this
    ''' name.
    ''' </summary>
    Const TABLA_COLEGIADOS As String = "HISTO_Colegiados_Expediente"

#End Region

    Sub New(ByVal frmHisto As FormHistorialColegiados)
        m_frmHistorial = frmHisto
        m_frmHistorial.Text = ResourcesPool.GetString("textHistorialColegiados") & " " & m_frmHistorial.CodigoExpediente
    End Sub

#Region "EVENTOS"

    Friend Sub listViewHistorial_ItemDblClick()
        Try
            ' The selected item's list index is used directly as the row index in the table, so
            ' list order must match table order, and column 0 must hold the colegiado id.
            ' Selecting the third item (Index 2) reads Rows(2)(0). With no item selected,
            ' SelectedItems(0) throws, and the error is logged and rethrown as LogSavedException.
            Dim iIdColegiado As Integer = CType(m_dSetHistorial.Tables(TABLA_COLEGIADOS).Rows(m_frmHistorial.listViewColegiados().SelectedItems(0).Index)(0), Integer)
            Dim frmFichaArquitecto As New FormFichaArquitecto(iIdColegiado)
            ' The new architect form is passed with bTieneHijos set to True.
            RaiseEvent FormShow(frmFichaArquitecto, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#Region "LOAD"
    Friend Sub FormHistorialColegiados_Load()
        Try

            ' The order matters: the DataSet must exist before it is bound, and the widths can
            ' only be set once binding has created the columns they index.
            Call CargarDataSetHistorial()
            Call CargarDataSetHistorialEnControles()
            Call ConfiguracionListView()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub CargarDataSetHistorial()
        Dim proxy As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Try
            proxy = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente()
            m_dSetHistorial = New DataSet(TABLA_COLEGIADOS)
            ' The server's DataSet replaces m_dSetHistorial. The request carries the expediente id
            ' and the current interface language.
            m_dSetHistorial = proxy.DameHistorialDeColegiados(m_frmHistorial.Id_Expediente(), ResourcesPool.ActualLanguage)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not proxy Is Nothing Then
                proxy = Nothing
            End If
        End Try
    End Sub

    Private Sub PrepararCampoFuncionesColegiado()
        Dim Funcion() As String, dRow As DataRow, i As Integer, sCodigoFuncion As String
        Try
            For Each dRow In m_dSetHistorial.Tables(TABLA_COLEGIADOS).Rows
                Funcion = dRow("ids_funciones").ToString().Split(","c)
                sCodigoFuncion = ""
                For i = 0 To Funcion.Length - 1
                    If i = Funcion.Length - 1 Then
                        If Funcion(i) <> "" Then
                            sCodigoFuncion += DameCodigoFuncionDeColegiado(CInt(Funcion(i)))
                        End If
                    Else
                        If Funcion(i) <> "" Then
                            sCodigoFuncion += DameCodigoFuncionDeColegiado(CInt(Funcion(i))) & ", "
                        End If
                    End If
                Next
                dRow("funcion") = sCodigoFuncion
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

    Private Function DameCodigoFuncionDeColegiado(ByVal iIdFuncion As Integer) As String
        Dim oMd As CacheBDCliente = New CacheBDCliente(), dSet As DataSet = New DataSet()
        Dim sCodigo As String
        Try
            oMd.DameTablaEnIdioma(dSet, "Tipos_documentos_Funciones_colegiados", "id_Funcion", ResourcesPool.ActualLanguage, "Tipos_documentos_Funciones_colegiados.id_funcion=" & iIdFuncion & "")
            If dSet.Tables(0).Rows.Count > 0 Then
                sCodigo = CStr(dSet.Tables(0).Rows(0)("Codigo"))
            End If

            Return sCodigo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Private Sub CargarDataSetHistorialEnControles()
        Try
            ' Binds by table name, so the table must be present in the returned DataSet.
            Call m_frmHistorial.listViewColegiados.Bind(m_dSetHistorial, TABLA_COLEGIADOS)
            Call m_frmHistorial.listViewColegiados.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub ConfiguracionListView()
        Try
            ' Widths are fixed per column through the enum indexes. nif gets width 0, which hides
            ' it on screen while its data stays in the bound table.
            m_frmHistorial.listViewColegiados.Columns(ColumnasListView.Id_Colegiado).Width = 45
            m_frmHistorial.listViewColegiados.Columns(ColumnasListView.fecha_inicial).Width = 75
            m_frmHistorial.listViewColegiados.Columns(ColumnasListView.fecha_final).Width = 75
            m_frmHistorial.listViewColegiados.Columns(ColumnasListView.titulo).Width = 160
            m_frmHistorial.listViewColegiados.Columns(ColumnasListView.nif).Width = 0
            m_frmHistorial.listViewColegiados.Columns(ColumnasListView.nombre).Width = 170

            ' When TORNERA is set, the reason column keeps the width it got from
            ' binding.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                m_frmHistorial.listViewColegiados.Columns(ColumnasListView.Motivo).Width = 100
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#End Region


End Class
