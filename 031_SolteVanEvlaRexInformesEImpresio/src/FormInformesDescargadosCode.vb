' Holds the logic behind FormInformesDescargados: it resolves the reports folder from the
' CarpetaInformes configuration entry, shows it on the form, loads the report list into the grid,
' and opens a chosen report or the folder with IOUtils.StartFile. FormInformesDescargados_Load has
' to run first, because the folder field it sets is read by opening, the folder action and the
' language change. Every method rethrows a LogSavedException unchanged and turns any other
' exception into a new LogSavedException after logging it remotely, so each failure is logged once
' before the form shows it.
Imports System.Data
Imports Generic.Log
Imports Gui.Forms
Imports Gui
Imports Generic.Resources
Imports Generic.ServiceComponents

Partial Public Class FormInformesDescargadosCode
    ''' <summary>
    ''' The owning form, used to reach its grid and its folder label.
    ''' </summary>
    Private m_frmMeFormInformesDescargados As FormInformesDescargados
    ''' <summary>
    ''' Absolute reports folder, set on load; AbrirInforme may add a trailing separator to it
    ''' permanently.
    ''' </summary>
    Private m_sCarpetaInformes As String
    ''' <summary>
    ''' Data set whose Informes table CargarInformes binds to the grid.
    ''' </summary>
    Private m_dSetInformes As DataSet

    'Parametros del menú contextual
    Private Const MENU_ABRIR_INFORME_INDEX As Integer = 0
    Private Const MENU_MI_CARPETA_INDEX As Integer = 1

    'Constantes
    Private Const INFORMES As String = "Informes"
    Private Const NOMBRE As String = "Nombre"
    Private Const FECHA As String = "Fecha"
    Private Const CARPETA_INFORMES As String = "CarpetaInformes"

#Region "Form management process"

    ''' <summary>
    ''' Only stores the form; ByRef has no effect because the parameter is never reassigned.
    ''' </summary>
    Public Sub New(ByRef frmFormInformesDescargados As FormInformesDescargados)
        Try
            m_frmMeFormInformesDescargados = frmFormInformesDescargados

        Catch oLogSavedException As LogSavedException
            Throw oLogSavedException
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The folder is resolved and verified before it is written to the label and before the list is
    ''' loaded, since both of those steps use it.
    ''' </summary>
    Friend Sub FormInformesDescargados_Load()
        Try
            'Se comprueba que exista el directorio de trabajo y se coge el directorio
            m_sCarpetaInformes = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(CARPETA_INFORMES)
            VerificarYOCrearCarpeta()
            m_frmMeFormInformesDescargados.WinLabelCarpetaInformes.Text = m_sCarpetaInformes
            CargarListaInformes()

        Catch oLogSavedException As LogSavedException
            Throw oLogSavedException
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Opens the report on the grid's current row, taking the file name from column 1; a current
    ''' row index of 0 or less opens nothing.
    ''' </summary>
    Friend Sub AbrirInformesSeleccionados()
        Dim iRowDataGrid As Integer
        Try
            'Lanzamos los informes que se hayan seleccionado
            iRowDataGrid = m_frmMeFormInformesDescargados.WinDataGridInformes.CurrentCell.RowIndex
            If iRowDataGrid > 0 Then
                AbrirInforme(m_frmMeFormInformesDescargados.WinDataGridInformes(iRowDataGrid, 1).CellValue.ToString)
            End If

        Catch oLogSavedException As LogSavedException
            Throw oLogSavedException
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Adds a separator when the folder lacks one: a forward slash if the folder already contains
    ''' one, otherwise a backslash. For example C:\Datos\Informes becomes C:\Datos\Informes\ and
    ''' /datos/informes becomes /datos/informes/. The field is updated in place, and it throws if
    ''' load has not set it.
    ''' </summary>
    Friend Sub AbrirInforme(ByVal sArchivo As String)
        Try
            'Tenemos que asegurarnos que la carpeta acaba con "\" o "/" ( unix/win )
            If Not (m_sCarpetaInformes.EndsWith("\") Or m_sCarpetaInformes.EndsWith("/")) Then
                If Not m_sCarpetaInformes.LastIndexOf("/") = -1 Then
                    m_sCarpetaInformes = m_sCarpetaInformes & "/"
                Else
                    m_sCarpetaInformes = m_sCarpetaInformes & "\"
                End If
            End If
            IOUtils.StartFile(m_sCarpetaInformes & sArchivo)

        Catch oLogSavedException As LogSavedException
            Throw oLogSavedException
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Passes the folder path to IOUtils.StartFile, including any trailing separator that
    ''' AbrirInforme has already added.
    ''' </summary>
    Friend Sub AbrirCarpeta()
        Try
            IOUtils.StartFile(m_sCarpetaInformes)

        Catch oLogSavedException As LogSavedException
            Throw oLogSavedException
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reloads only the list; the folder is not resolved again, so a changed configuration entry
    ''' takes effect only on the next load.
    ''' </summary>
    Friend Sub Refrescar()
        Try
            CargarListaInformes()
        Catch oLogSavedException As LogSavedException
            Throw oLogSavedException
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


#End Region

#Region "DataBind processes"

    ''' <summary>
    ''' Binds the Informes table to the grid and makes it read-only in practice: the grid is in Edit
    ''' display mode, but adding, editing and removing are disabled, columns 0 and 1 use static
    ''' cells, and a hand cursor hints that rows can be clicked.
    ''' </summary>
    Private Sub CargarInformes()
        Dim oColumnCol As Syncfusion.Windows.Forms.Grid.GridBoundColumn

        Try
            m_frmMeFormInformesDescargados.WinDataGridInformes.Bind(m_dSetInformes, INFORMES)
            m_frmMeFormInformesDescargados.WinDataGridInformes.ChangeDisplayMode(DisplayModes.Edit)
            m_frmMeFormInformesDescargados.WinDataGridInformes.EnableAddNew = False
            m_frmMeFormInformesDescargados.WinDataGridInformes.EnableEdit = False
            m_frmMeFormInformesDescargados.WinDataGridInformes.EnableRemove = False
            m_frmMeFormInformesDescargados.WinDataGridInformes.SetColumnCellType(0, Forms.WinDataGrid.CellTypes.Static)
            m_frmMeFormInformesDescargados.WinDataGridInformes.SetColumnCellType(1, Forms.WinDataGrid.CellTypes.Static)
            m_frmMeFormInformesDescargados.WinDataGridInformes.ShowHandCursor = True

            ' Grid columns 1 and 2 get widths of 300 and 200, and the bound column at index 1
            ' shows its values as day-month-year with 24-hour time.
            m_frmMeFormInformesDescargados.WinDataGridInformes.SetColWidth(1, 1, 300)
            m_frmMeFormInformesDescargados.WinDataGridInformes.SetColWidth(2, 2, 200)
            m_frmMeFormInformesDescargados.WinDataGridInformes.Binder.InternalColumns(1).StyleInfo.Format = "dd-MM-yyyy HH:mm:ss"

        Catch oLogSavedException As LogSavedException
            Throw oLogSavedException
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        
    End Sub


#End Region

#Region "Language"

    ''' <summary>
    ''' Only the folder path is rewritten; the language pool passed in is not used here.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            m_frmMeFormInformesDescargados.WinLabelCarpetaInformes.Text = m_sCarpetaInformes


        Catch oLogSavedException As LogSavedException
            Throw oLogSavedException
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region
End Class
