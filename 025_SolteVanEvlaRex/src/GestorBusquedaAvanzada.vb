' Runs an advanced search over one searchable entity by linking a predefined-filters dialog, a
' paginated results form and a FiltrosPredefinidosServidor that runs the queries. The filter form
' raises Busqueda with the real query text, which is stored in m_sConsultaReal and used to count
' matches. With one match, that row is selected directly. With more, a results form opens, and its
' paging, ordering and printing events call back to the server with that same stored query, the
' entity and the current language. Selections and print requests are passed outward through this
' class's own events. Each member logs unexpected exceptions remotely and throws a new
' LogSavedException, but rethrows an existing LogSavedException unchanged, so each error is logged
' once.
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.UtilityForms
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Gui.Forms
Imports System.Configuration

Public Class GestorBusquedaAvanzada
    Implements IDisposable

    ''' <summary>
    ''' Nothing until the first search with more than one match, and replaced by a new instance on
    ''' each such search; being WithEvents, the Handles clauses below move to the new instance when
    ''' the field is assigned.
    ''' </summary>
    Private WithEvents m_oFormularioResultados As FormResultados
    ''' <summary>
    ''' Created once in the constructor; its Busqueda and Cerrar events drive the search flow.
    ''' </summary>
    Private WithEvents m_oFormularioFiltros As FormFiltrosPredefinidos
    Private m_oFormularioPadre As Form
    ''' <summary>
    ''' One server object serves all queries: match counts, basic columns, paged pages and full
    ''' results for printing.
    ''' </summary>
    Private m_oFPS As SolteVan.ComponentesDeServidor.FiltrosPredefinidosServidor
    Private m_sUsuarioActual As String
    ''' <summary>
    ''' Held as Integer but compared against TiposEntidadesBuscables values when choosing titles.
    ''' </summary>
    Private m_iEntidad As Integer

    ''' <summary>Esto será el número de filas que se muestra por página</summary>
    Private m_iTamanioPagina As Integer

    Private m_sOrdenarPorColumna As String
    ''' <summary>
    ''' Query text from the last Busqueda event; paging, reordering and printing all resend it, so
    ''' it is Nothing until a search has run.
    ''' </summary>
    Private m_sConsultaReal As String

    Public Event ImprimirSobres(ByVal sConsulta As String)
    Public Event ImprimirEtiquetas(ByVal sConsulta As String)
    Public Event DataSelected(ByVal iEntidad As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList)
    Public Event FormShow(ByVal form As WinForm)

#Region "Inicialización y Cierre"
    ''' <summary>
    ''' Order matters: the filter form is built from the entity and user already stored, and
    ''' ActualizarTextoFormularios must come after it because it reads the filter form's entity and
    ''' sets its title.
    ''' </summary>
    Public Sub New(ByVal FormPadre As Form, ByVal iEntidad As Integer, ByVal sUsuarioActual As String)
        Try
            m_iEntidad = iEntidad
            m_oFormularioPadre = FormPadre
            m_sUsuarioActual = sUsuarioActual
            m_oFPS = New FiltrosPredefinidosServidor()
            m_oFormularioFiltros = New FormFiltrosPredefinidos(m_iEntidad, m_sUsuarioActual)
            m_oFormularioFiltros.ApplyStyle(oEstilo)
            ActualizarTextoFormularios()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Interface"

    ''' <summary>
    ''' Setting this changes only the field; the filter form keeps the user it received in the
    ''' constructor.
    ''' </summary>
    Public Property UsuarioActual() As String
        Get
            Try
                Return Me.m_sUsuarioActual
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                Me.m_sUsuarioActual = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public Property EntidadDelFiltro() As Integer
        Get
            Try
                Return Me.m_iEntidad
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' The filter form always receives the new entity. The titles are
            ' then recomputed from the filter form's own entity, not from m_iEntidad.
            Try
                Me.m_iEntidad = Value
                Me.m_oFormularioFiltros.EntidadDelFiltro = m_iEntidad
                ActualizarTextoFormularios()
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Language and style are reapplied on each call, so changes made since construction show, and
    ''' the dialog is modal.
    ''' </summary>
    Public Sub MostrarFiltros()
        Try
            Me.m_oFormularioFiltros.ChangeLanguage(ResourcesPool.Manager)
            Me.m_oFormularioFiltros.ApplyStyle(oEstilo)
            Me.m_oFormularioFiltros.ShowDialog()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Formulario Resultados"

    ''' <summary>
    ''' Before printing, fetches the results through ObtenerResultados, which takes no page number
    ''' or page size, ordered by the grid's current column and direction, and binds that table to
    ''' the results form.
    ''' </summary>
    Private Sub m_oFormularioResultados_BeforePrint( _
                ByVal sender As Object) _
                Handles m_oFormularioResultados.BeforePrint
        Try
            Dim dt As DataTable
            Dim iOrdenacionColumna As Integer
            Dim iOrdenacionTipo As Generic.ServiceComponents.Utilities.DataOrdering

            iOrdenacionColumna = -1

            If Not m_oFormularioResultados Is Nothing Then
                iOrdenacionColumna = Me.m_oFormularioResultados.oWinPaginationDataGrid.OrderingColumn
                iOrdenacionTipo = Me.m_oFormularioResultados.oWinPaginationDataGrid.OrderingDirection
            End If

            dt = m_oFPS.ObtenerResultados( _
                            Me.m_iEntidad, _
                            Me.m_sConsultaReal, _
                            CInt(Generic.Resources.ResourcesPool.ActualLanguage), _
                            iOrdenacionColumna, _
                            iOrdenacionTipo _
                            )

            m_oFormularioResultados.Bind(dt)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the print handler but for print preview; a change to one should be mirrored in
    ''' the other.
    ''' </summary>
    Private Sub m_oFormularioResultados_BeforePrintPreview( _
                ByVal sender As Object) _
                Handles m_oFormularioResultados.BeforePrintPreview
        Try
            Dim dt As DataTable
            Dim iOrdenacionColumna As Integer
            Dim iOrdenacionTipo As Generic.ServiceComponents.Utilities.DataOrdering

            iOrdenacionColumna = -1

            If Not m_oFormularioResultados Is Nothing Then
                iOrdenacionColumna = Me.m_oFormularioResultados.oWinPaginationDataGrid.OrderingColumn
                iOrdenacionTipo = Me.m_oFormularioResultados.oWinPaginationDataGrid.OrderingDirection
            End If

            dt = m_oFPS.ObtenerResultados( _
                            Me.m_iEntidad, _
                            Me.m_sConsultaReal, _
                            CInt(Generic.Resources.ResourcesPool.ActualLanguage), _
                            iOrdenacionColumna, _
                            iOrdenacionTipo _
                            )

            m_oFormularioResultados.Bind(dt)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The filter dialog is closed and disposed before the selection is passed on, with the entity
    ''' and rows exactly as the results form sent them.
    ''' </summary>
    Private Sub m_oFormularioResultados_DataSelected(ByVal iEntidad As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList) Handles m_oFormularioResultados.DataSelected
        Try
            If Not Me.m_oFormularioFiltros Is Nothing Then
                Me.m_oFormularioFiltros.Close()
                Me.m_oFormularioFiltros.Dispose()
            End If
            RaiseEvent DataSelected(iEntidad, DataRowsCollection)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reordering always restarts at page 1, using the column index and direction from the grid and
    ''' the stored page size.
    ''' </summary>
    Private Sub m_oFormularioResultados_OrderByColumn(ByVal sender As Object, ByVal colName As String, ByVal colIndex As Integer, ByVal iOrderingType As Utilities.DataOrdering) Handles m_oFormularioResultados.OrderByColumn
        Try
            m_sOrdenarPorColumna = colName
            Paginar(1, m_iTamanioPagina, colIndex, iOrderingType)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Previous and next page both hand Paginar the page number the form asks for; the page size is
    ''' always the stored one, not one from the form.
    ''' </summary>
    Private Sub m_oFormularioResultados_PreviousPage(ByVal sender As Object, ByVal iPageNum As Integer, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Utilities.DataOrdering) Handles m_oFormularioResultados.PreviousPage
        Try
            Paginar(iPageNum, m_iTamanioPagina, iOrderingColumn, iOrderingDirection)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub m_oFormularioResultados_NextPage(ByVal sender As Object, ByVal iPageNum As Integer, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Utilities.DataOrdering) Handles m_oFormularioResultados.NextPage
        Try
            Paginar(iPageNum, m_iTamanioPagina, iOrderingColumn, iOrderingDirection)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Unlike MostrarFiltros, the dialog is shown non-modally here, so the results form stays
    ''' usable while a new search is prepared.
    ''' </summary>
    Private Sub m_oFormularioResultados_SearchAgain() Handles m_oFormularioResultados.SearchAgain
        Try
            Me.m_oFormularioFiltros.ChangeLanguage(ResourcesPool.Manager)
            Me.m_oFormularioFiltros.ApplyStyle(oEstilo)
            Me.m_oFormularioFiltros.Show()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Closing the results form also disposes the filter dialog.
    ''' </summary>
    Private Sub m_oFormularioResultados_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oFormularioResultados.Closed
        Try
            If Not Me.m_oFormularioFiltros Is Nothing Then Me.m_oFormularioFiltros.Dispose()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when the page size is 0 or negative. Otherwise it fetches one page with the
    ''' results form's RegisterCount as the count argument, binds it, and only then sets
    ''' RowsPerPage.
    ''' </summary>
    Private Sub Paginar(ByVal iNumPagina As Integer, _
                        ByVal iFilasPorPagina As Integer, _
                        ByVal iColumnaOrdenacion As Integer, _
                        ByVal iTipoOrdenacion As Utilities.DataOrdering)
        Try
            Dim dt As DataTable

            If iFilasPorPagina > 0 Then
                'Navegar por páginas
                dt = Me.m_oFPS.ObtenerCuentaYResultadosPaginadosYParametrosOrdenacion(Me.m_oFormularioResultados.RegisterCount, _
                  Me.m_iEntidad, _
                  Me.m_sConsultaReal, _
                  iFilasPorPagina, _
                  iNumPagina, _
                  Generic.Resources.ResourcesPool.ActualLanguage, _
                  iColumnaOrdenacion, _
                  iTipoOrdenacion, _
                  -1, _
                  True, _
                  True)

                m_oFormularioResultados.Bind(dt)
                'Decir al formulario que filas por página hay 
                m_oFormularioResultados.RowsPerPage = iFilasPorPagina
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Formulario Filtros Predefinidos"

    ''' <summary>
    ''' Handles a search from the filter dialog; sConsultaReal is what the server runs, and
    ''' sConsultaMostradaAlUsuario is only displayed.
    ''' </summary>
    Private Sub m_oFormularioFiltros_Busqueda(ByVal sConsultaReal As String, ByVal sConsultaMostradaAlUsuario As String) Handles m_oFormularioFiltros.Busqueda
        Try
            Dim a_sColumnasBasicas As ArrayList
            Dim a_oColumnasBasicas As ArrayList
            Dim sColumnaBasica As String
            Dim i, iIndice As Integer
            Dim iNumAciertos As Integer
            Dim sNombreColumna As String
            Dim dtResultados As DataTable
            Dim oFilasSeleccionadas As ArrayList
            Dim iColumnaOrdenacion As Integer = -1
            Dim iTipoOrdenacion As Utilities.DataOrdering

            ' Stored first so that every later page, order and print request uses this query.
            Me.m_sConsultaReal = sConsultaReal

            a_sColumnasBasicas = m_oFPS.ObtenerColumnasBasicas(Me.m_iEntidad)

            ' Asks for page 1 with a page size of 1, so at most the first row comes back. The
            ' number of matches is read back from iNumAciertos, and whatever ordering values the
            ' call leaves in iColumnaOrdenacion and iTipoOrdenacion are later given to the grid.
            dtResultados = m_oFPS.ObtenerCuentaYResultadosPaginadosYParametrosOrdenacion(iNumAciertos, _
                                                                                        Me.m_iEntidad, _
                                                                                        Me.m_sConsultaReal, _
                                                                                        1, _
                                                                                        1, _
                                                                                        ResourcesPool.ActualLanguage, _
                                                                                        iColumnaOrdenacion, _
                                                                                        iTipoOrdenacion, _
                                                                                        -1, _
                                                                                        True, _
                                                                                        True _
                                                                                        )

            ' No matches: a message is shown and the method returns with the filter dialog still
            ' open and no results form created.
            If iNumAciertos = 0 Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextBusquedaSinResultados"))
                Exit Sub
            ElseIf iNumAciertos = 1 Then
                oFilasSeleccionadas = New ArrayList(1)
                oFilasSeleccionadas.Add(dtResultados.Rows(0))
                RaiseEvent DataSelected(EntidadDelFiltro, oFilasSeleccionadas)
            Else

                ' Basic column names may be qualified; only the text after the last dot is used,
                ' so "Tabla.Nombre" gives index 5 and "Nombre". A name with no dot gives -1 and
                ' the whole string.
                If Not a_sColumnasBasicas Is Nothing Then
                    'CompararlasColumnassBasicas:
                    a_oColumnasBasicas = New ArrayList
                    For i = 0 To a_sColumnasBasicas.Count - 1
                        sColumnaBasica = a_sColumnasBasicas(i).ToString

                        '-------------------------------------------------------------------------->Añadir la columna dt.Columns.....

                        iIndice = sColumnaBasica.LastIndexOf(".")
                        sNombreColumna = sColumnaBasica.Substring(iIndice + 1)

                        ' The DataColumnCollection indexer returns Nothing for a name the table
                        ' lacks, and that Nothing is still added to the list.
                        a_oColumnasBasicas.Add(dtResultados.Columns(sNombreColumna))

                    Next

                End If

                ' The filter dialog and any earlier results form are closed before the field is
                ' replaced, so only one results form stays open.
                Me.m_oFormularioFiltros.Close()
                If Not Me.m_oFormularioResultados Is Nothing Then Me.m_oFormularioResultados.Close()
                'Abrir formulario de resultados.
                Me.m_oFormularioResultados = New FormResultados

                ' The ordering is put on the grid before Paginar so the first page and the grid
                ' agree on column and direction.
                Me.m_oFormularioResultados.oWinPaginationDataGrid.OrderingColumn = iColumnaOrdenacion
                Me.m_oFormularioResultados.oWinPaginationDataGrid.OrderingDirection = iTipoOrdenacion

                CType(Me.m_oFormularioResultados, WinForm).ResourceKeyForText = "TextResultadosBusqueda"
                m_oFormularioResultados.EntidadABuscar = Me.m_iEntidad

                'Establecer tamaño de página
                m_iTamanioPagina = CInt(ConfigurationSettings.AppSettings.Get("TamañoPaginaBusqueda"))
                Paginar(1, m_iTamanioPagina, iColumnaOrdenacion, iTipoOrdenacion)

                'Añadir las columnas básicas 
                m_oFormularioResultados.BasicColumns = a_oColumnasBasicas

                'Mostrar solamente columnas básicas
                m_oFormularioResultados.ShowBasicColumnsOnly()
                ' Runs after the new results form exists so it gets the same title key as the
                ' filter dialog.
                ActualizarTextoFormularios()

                'Decir al formulario que filas por página hay 
                m_oFormularioResultados.RowsPerPage = m_iTamanioPagina
                'Para que pueda hacer búsquedas otra vez
                m_oFormularioResultados.Consulta = sConsultaReal
                'Ponerle la cadena de búsqueda 
                CType(m_oFormularioResultados.labelFilter, TextBox).Text = sConsultaMostradaAlUsuario

                ' The host displays the form through FormShow; the filter text is written both
                ' before and after, so the box shows the user's query whatever the handlers did to
                ' it.
                RaiseEvent FormShow(m_oFormularioResultados)

                ' Written again after FormShow so the user's query text is what the box holds once
                ' the host has shown the form.
                CType(m_oFormularioResultados.labelFilter, TextBox).Text = sConsultaMostradaAlUsuario

                'Actualizar menúes contextuales
                m_oFormularioResultados.ActualizarMenuContextualParaEntidad(Me.m_iEntidad)

                ' Each new results form gets its own subscriptions, which forward its print
                ' requests through this class's events.
                AddHandler m_oFormularioResultados.ImprimirSobres, AddressOf Me.Imprimir_Sobres
                AddHandler m_oFormularioResultados.ImprimirEtiquetas, AddressOf Me.Imprimir_Etiquetas
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The dialog is hidden before it is disposed when it asks to close.
    ''' </summary>
    Private Sub m_oFormularioFiltros_Cerrar() Handles m_oFormularioFiltros.Cerrar
        Try
            If Not Me.m_oFormularioFiltros Is Nothing Then
                Me.m_oFormularioFiltros.Hide()
                Me.m_oFormularioFiltros.Dispose()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Otros"

    ''' <summary>
    ''' Picks the title resource key from the filter dialog's entity. With no Case Else, an entity
    ''' not listed keeps the previous key. The results form, if any, copies the dialog's key, so
    ''' both windows always show the same title.
    ''' </summary>
    Private Sub ActualizarTextoFormularios()
        Try
            Select Case Me.m_oFormularioFiltros.EntidadDelFiltro
                Case TiposEntidadesBuscables.ARQUITECTOS
                    Me.m_oFormularioFiltros.ResourceKeyForText = "TextBusquedaArq"
                Case TiposEntidadesBuscables.EXPEDIENTES
                    Me.m_oFormularioFiltros.ResourceKeyForText = "TextBusquedaExp"
                Case TiposEntidadesBuscables.DOCUMENTOS
                    Me.m_oFormularioFiltros.ResourceKeyForText = "TextBusquedaDoc"
                Case TiposEntidadesBuscables.PERSONAS
                    Me.m_oFormularioFiltros.ResourceKeyForText = "TextBusquedaPersonas"
                Case TiposEntidadesBuscables.ORGANISMOS
                    Me.m_oFormularioFiltros.ResourceKeyForText = "TextBusquedaOrgs"
                Case TiposEntidadesBuscables.COLEGIOS
                    Me.m_oFormularioFiltros.ResourceKeyForText = "TextBusquedaColegios"
                Case TiposEntidadesBuscables.ENCARGANTES
                    Me.m_oFormularioFiltros.ResourceKeyForText = "TextBusquedaEncargantes"
                Case TiposEntidadesBuscables.BANCOS
                    Me.m_oFormularioFiltros.ResourceKeyForText = "TextBusquedaBancos"
                Case TiposEntidadesBuscables.Oficinas
                    Me.m_oFormularioFiltros.ResourceKeyForText = "TextBusquedaOficinas"
                Case TiposEntidadesBuscables.REGISTROS
                    Me.m_oFormularioFiltros.ResourceKeyForText = "TextBusquedaRegistros"
                Case TiposEntidadesBuscables.USUARIOS
                    Me.m_oFormularioFiltros.ResourceKeyForText = "TextBusquedaEncargantes"
            End Select
            Me.m_oFormularioFiltros.ChangeLanguage(ResourcesPool.Manager)

            If Not m_oFormularioResultados Is Nothing Then
                CType(m_oFormularioResultados, WinForm).ResourceKeyForText = Me.m_oFormularioFiltros.ResourceKeyForText
                CType(m_oFormularioResultados, WinForm).ChangeLanguage(ResourcesPool.Manager)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Passes the query string from the results form on to this class's subscribers unchanged.
    ''' </summary>
    Private Sub Imprimir_Sobres(ByVal sConsulta As String)
        Try
            RaiseEvent ImprimirSobres(sConsulta)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same pass-through as Imprimir_Sobres, for labels.
    ''' </summary>
    Private Sub Imprimir_Etiquetas(ByVal sConsulta As String)
        Try
            RaiseEvent ImprimirEtiquetas(sConsulta)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Implementación de IDisposable"

    ''' <summary>
    ''' Disposes only the filter dialog, then calls GC.SuppressFinalize.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Try
            If Not Me.m_oFormularioFiltros Is Nothing Then Me.m_oFormularioFiltros.Dispose()
            GC.SuppressFinalize(Me)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

End Class
