''' <summary>
''' Backs a results form: the constructor sets up the form's paginated grid and colors, and the
''' properties hold the searchable entity type, the query text and whether the form was opened from
''' advanced search. sIEntidades sends the stored entity type and query to
''' FiltrosPredefinidosServidor and turns the returned IDs into an SQL IN condition, so
''' EntidadABuscar and Consulta must be set before it is read. The DesdeBusquedaAvanzada setter and
''' ActualizaMenuContextual change the form's controls directly. Every member uses one error
''' pattern: a LogSavedException is rethrown as is, and any other exception is saved to the remote
''' log and replaced by a new LogSavedException, so an error is logged once before it reaches the
''' caller.
''' </summary>
Public Class FormResultadosCode

    ''' <summary>
    ''' The form whose controls this class reads and changes. It is set only in the constructor,
    ''' which every member that touches a control relies on.
    ''' </summary>
    Private m_frm As FormResultados
    Private m_iEntidad As ComponentesDeServidor.Constantes.TiposEntidadesBuscables
    Private m_bDesdeBusquedaAvanzada As Boolean
    Private m_sConsulta As String

    Public Sub New(ByVal form As FormResultados)

        Try

            ' Asignación del Formulario
            m_frm = form

            'AJUSTAMOS EL NÚMERO DE FILAS POR PÁGINA EN EL CONTENEDOR DE PAGINACIÓN DE RESULTADOS
            m_frm.oWinPaginationDataGrid.ShowHandCursor = True
            ' Results are paged 25 rows at a time, and the column widths are then fitted to the
            ' whole cell range of the grid model.
            m_frm.oWinPaginationDataGrid.RowsPerPage = 25
            m_frm.oWinPaginationDataGrid.Grid.AllowResizeToFit = True
            m_frm.oWinPaginationDataGrid.Grid.Model.ColWidths.ResizeToFit(m_frm.oWinPaginationDataGrid.Grid.Model.GridCellsRange)

            ' The form, its grid and its fill panel all get the same user-chosen form color,
            ' converted from its string form.
            m_frm.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)
            m_frm.oWinPaginationDataGrid.Grid.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)
            m_frm.panelFill.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)

        Catch ex As Generic.Log.LogSavedException
            ' This exception type means the error was already logged, so it is passed on rather
            ' than logged a second time.
            Throw ex
        Catch ex As Exception
            ' Log de errores
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Lanzamos excepción
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub


    Public Property EntidadABuscar() As ComponentesDeServidor.Constantes.TiposEntidadesBuscables
        Get
            Try

                Return m_iEntidad

            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                ' Log de errores
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                ' Lanzamos excepción
                Throw New Generic.Log.LogSavedException
            End Try
        End Get
        Set(ByVal Value As ComponentesDeServidor.Constantes.TiposEntidadesBuscables)
            Try

                m_iEntidad = Value

            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                ' Log de errores
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                ' Lanzamos excepción
                Throw New Generic.Log.LogSavedException
            End Try
        End Set
    End Property

    Public Property DesdeBusquedaAvanzada() As Boolean
        Get
            Try

                Return m_bDesdeBusquedaAvanzada

            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                ' Log de errores
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                ' Lanzamos excepción
                Throw New Generic.Log.LogSavedException
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try

                m_bDesdeBusquedaAvanzada = Value

                ' The search button is visible only when the form came from advanced search.
                ' Setting this property changes the control right away, because it uses m_frm.
                If m_bDesdeBusquedaAvanzada = True Then
                    m_frm.buttonSearch.Visible = True
                Else
                    m_frm.buttonSearch.Visible = False
                End If

            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                ' Log de errores
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                ' Lanzamos excepción
                Throw New Generic.Log.LogSavedException
            End Try
        End Set
    End Property


    Public Property Consulta() As String
        Get
            Try

                Return m_sConsulta

            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                ' Log de errores
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                ' Lanzamos excepción
                Throw New Generic.Log.LogSavedException
            End Try
        End Get
        Set(ByVal Value As String)
            Try

                m_sConsulta = Value

            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                ' Log de errores
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                ' Lanzamos excepción
                Throw New Generic.Log.LogSavedException
            End Try
        End Set
    End Property


    Public ReadOnly Property sIEntidades() As String
        Get
            Try

                Dim tbResultados As New DataTable
                Dim filtrosPredefinidosServidor As New ComponentesDeServidor.FiltrosPredefinidosServidor

                Dim i As Integer
                Dim sbConsulta As System.Text.StringBuilder

                ' The stored entity type and query are sent with the current language, the user's
                ' delegation code and the arguments -1 and 1. Each row of the returned table
                ' supplies one ID for the IN list.
                tbResultados = filtrosPredefinidosServidor.ObtenerResultados( _
                    Me.EntidadABuscar, Me.Consulta, Generic.Resources.ResourcesPool.ActualLanguage, -1, 1, EstadoDeUsuario.CodigoDelegacion)

                'Creación de la consulta
                sbConsulta = New System.Text.StringBuilder(10000)
                ' The builder starts with capacity 10000 but grows if the ID list is longer.
                sbConsulta.Append(" Datos_Entidades_Entidades.Id_Entidad IN ( ")

                ' Each row adds one ID. With IDs 4, 7 and 9 the result is "
                ' Datos_Entidades_Entidades.Id_Entidad IN ( 4, 7, 9  )". With no rows NULL
                ' is appended, giving " Datos_Entidades_Entidades.Id_Entidad IN ( NULL )".
                For i = 0 To tbResultados.Rows.Count - 1
                    ' The ID column is chosen from the form's EntidadABuscar. Encargantes reads
                    ' Id_Encargante, and every other type reads Id_Entidad.
                    If m_frm.EntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Encargantes Then
                        sbConsulta.Append(tbResultados.Rows(i).Item("Id_Encargante"))
                    Else
                        sbConsulta.Append(tbResultados.Rows(i).Item("Id_Entidad"))
                    End If

                    ' Only the last ID is followed by a space instead of a comma, so the list
                    ' never ends with a comma before the closing parenthesis.
                    If i <> tbResultados.Rows.Count - 1 Then
                        sbConsulta.Append(", ")
                    Else
                        sbConsulta.Append(" ")
                    End If
                Next

                ' An empty result would give "IN ( )", which is not valid SQL. NULL keeps the list
                ' non-empty, and "IN ( NULL )" matches no rows.
                If tbResultados.Rows.Count = 0 Then sbConsulta.Append("NULL")
                sbConsulta.Append(" )")
                Return sbConsulta.ToString

            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                ' Log de errores
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                ' Lanzamos excepción
                Throw New Generic.Log.LogSavedException
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The third context-menu item is shown for PersonasYOrganismos and Encargantes and hidden for
    ''' any other type. A menu with two or fewer items is left unchanged, so index 2 is read only
    ''' when it exists.
    ''' </summary>
    Friend Sub ActualizaMenuContextual(ByVal EntidadBuscable As ComponentesDeServidor.Constantes.TiposEntidadesBuscables)
        Try

            If m_frm.m_WXPcontextMenu.ItemCount > 2 Then

                Select Case EntidadBuscable
                    Case ComponentesDeServidor.Constantes.TiposEntidadesBuscables.PersonasYOrganismos
                        m_frm.m_WXPcontextMenu.Item(2).Visible = True
                    Case ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Encargantes
                        m_frm.m_WXPcontextMenu.Item(2).Visible = True
                    Case Else
                        m_frm.m_WXPcontextMenu.Item(2).Visible = False
                End Select
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            ' Log de errores
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Lanzamos excepción
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

End Class
