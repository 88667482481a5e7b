' Drives the FormSociedades window, which lists in one Syncfusion grid the links between a society
' and its member architects, or between an architect and their societies, and lets them be edited,
' soft-deleted, restored and saved. FormSociedades_Load builds a read description, CargarTablas
' fetches the link table into m_dSetDatos and a name lookup into m_dSetTipos, configuraGrid binds
' and styles the grid for the form's Id_Tipo_Colegiado, and CheckShowDeleted filters current or
' ended links. ComprobarPorcentajes sets m_bErrorEnPorcentajes, which gates saving and paints the
' grid red. Saving sends the whole bound table through a second description built at each save.
Imports Generic
Imports Generic.DataManager.Client
Imports Generic.DataManager.Server
Imports Generic.DataManager
Imports Generic.Resources
Imports Generic.Log

Imports Gui
Imports Gui.Forms
Imports Gui.WinListView
Imports Gui.WinDataGrid

Imports Syncfusion.Windows.Forms.Grid


Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Entidades

Public Class FormSociedadesCode

#Region "Declaraciones"

#Region "constantes"

    ''' <summary>
    ''' La tabla del dataset de la ventana de colegiados
    ''' </summary>
    Private Const TABLA_SOCIEDADES As String = "SociedadesColegiados"

    ''' <summary>
    ''' La clave del mensaje para las consultas
    ''' </summary>
    Private Const m_MESSAGE_SAVE_CHANGES_OK_KEY As String = "TextMessageSaveChangesOk"


#End Region

#Region "Declaraciones para el tratamiento de porcentajes"
    ''' <summary>
    ''' Written only by ComprobarPorcentajes. butonAgregar... no: butonAceptar_Click reads it to
    ''' choose between saving and pointing the user at the grid, and
    ''' gridSociedades_PrepareViewStyleInfo reads it on every repaint to paint grid column 3 red, so
    ''' a change here shows only after the grid is refreshed.
    ''' </summary>
    Dim m_bErrorEnPorcentajes As Boolean 'Indicara si hay algún error en los porcentajes


    ''' <summary>
    ''' The record id given to the constructor. It is the filter value in both column descriptions,
    ''' the argument to GetColegiadosDeSociedad or GetSociedadesDeColegiado, and the fixed half of
    ''' every key in rows added by AgregarColegiadoAlGrid. The window title uses the form's own
    ''' Id_Colegiado instead.
    ''' </summary>
    Dim m_iIColegiado As Integer
    Dim m_sDenominacion As String
    Dim m_sNIF As String

    Dim m_iTipoEntidadBuscable As Integer

    ''' <summary>
    ''' El formulario actual
    ''' </summary>
    Dim m_frmFormSociedades As FormSociedades
    ''' <summary>
    ''' Son las tablas en caché que vamos a traer para buscar
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_dSetTipos As DataSet
    ''' <summary>
    ''' Holds the single link table named TABLA_SOCIEDADES, which the rest of the class reaches as
    ''' Tables(0); a DataView over it is the grid's DataSource. It stays Nothing until CargarTablas
    ''' runs, which is why ComprobarPorcentajes checks it before summing.
    ''' </summary>
    Dim m_dSetDatos As DataSet

    Dim TablesTablaTipos As SortedList
    Dim TablesFilterTablaTipos As ArrayList
    Dim ColumnsTablaTipos As ArrayList
    Dim ColumnsFilterTablaTipos As ArrayList

    Dim TablesTablaFuenteColegiados As SortedList
    Dim TablesFilterTablaFuenteColegiados As ArrayList
    Dim ColumnsTablaFuenteColegiados As ArrayList
    Dim ColumnsFilterTablaFuenteColegiados As ArrayList

    ''' <summary>
    ''' Read description of the link table, built by GetSaveTablaColegiadosTraer. It must exist
    ''' before CargarTablas passes its Tables, Columns and filter lists to GetTable, so the load
    ''' order puts that call first.
    ''' </summary>
    Dim oTablesManagerDataCliente As TablesManagerData
    ''' <summary>
    ''' Write description, rebuilt from scratch by GetSaveTablaColegiadosLlevar on every save;
    ''' SalvarDatosSociedades then points its dTable at the grid's table and reuses the same dTable
    ''' for the audit update.
    ''' </summary>
    Dim oTablesManagerDataServidor As TablesManagerData

    ''' <summary>
    ''' Rows handed back by the search control. AgregarColegiadoAlGrid and AñadirElementoTablaTipos
    ''' read only Item(0), so with several rows selected only the first is added, and an empty list
    ''' fails on that index.
    ''' </summary>
    Dim SelectedRows As ArrayList

    ''' <summary>
    ''' Stays False until FormSociedades_Load has bound the grid; ChangeLanguage does nothing before
    ''' then, so a language change during construction does not touch an unbound grid.
    ''' </summary>
    Dim bCodeDefinido As Boolean 'Indicará si ha ejecutado ya el código del Load del formulario

    ''' <summary>
    ''' Set by CargarPermisos and False by default. ComprobarPorcentajes enables the save button
    ''' only when this is True and the percentages are valid, and Load switches the whole window to
    ''' read-only when it is False.
    ''' </summary>
    Dim bPermisoGestionArquitecto As Boolean

#End Region

#End Region

    ''' <summary>
    ''' Raised by the two MenuAbrirFicha methods with a newly built FormFichaArquitecto and True;
    ''' this class never shows that form itself, so it is only displayed if the subscriber does so.
    ''' </summary>
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

#Region "Constructores"

    ''' <summary>
    ''' Only stores the arguments and sets the title; no data is fetched and no grid is bound until
    ''' FormSociedades_Load runs.
    ''' </summary>
    Sub New(ByVal frmFormSociedades As FormSociedades, _
           ByVal iIColegiado As Integer, _
           ByVal Denominacion As String, _
           ByVal NIF As String)

        ' Every method here uses the same pattern: a LogSavedException is rethrown as is, any
        ' other exception is first written to the remote log and then replaced by a new
        ' LogSavedException, so each error is logged once however many callers it passes through.
        Try
            m_frmFormSociedades = frmFormSociedades
            m_iIColegiado = iIColegiado
            m_sDenominacion = Denominacion
            m_sNIF = NIF
            ' EstablecerPropiedadesFormulario reads m_frmFormSociedades.Id_Colegiado, so the form
            ' passed in must already carry its id when this constructor runs.
            Call EstablecerPropiedadesFormulario()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub


#End Region


    'Sociedades
#Region "Métodos para sociedades"



#Region "Carga los permisos"

    ''' <summary>
    ''' Carga los permisos del formulario
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CargarPermisos()
        ' With no permission set loaded the user gets no management rights. Errors here are shown
        ' in a message box instead of being rethrown, so Load carries on and, on a failure,
        ' bPermisoGestionArquitecto keeps its previous value, False on a fresh instance.
        Try
            If Seguridad.Permisos.PermisosUsuario IsNot Nothing Then
                'Comprobamos si tiene permisos de visualización libre en la aplicación
                bPermisoGestionArquitecto = Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.GestionDeArquitectos)
            Else
                bPermisoGestionArquitecto = False
            End If
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region


    'Métodos básicos y compartidos entre tabla y sociedades

#Region "Eventos "

    'En función de si queremos borrar o restaurar llamará la función que corresponda
    Public Delegate Sub DelegadoDeBorradoRestauradoDeFilas(ByVal dRow As System.Data.DataRow)

    ''' <summary>
    ''' Shared driver for deleting and restoring: the caller passes BorrarFila or RestaurarFila, and
    ''' this method turns the grid selection into DataRows of the bound table before applying the
    ''' delegate to each one.
    ''' </summary>
    Friend Function DeleteRestoreRow(ByVal BorraRestauraFila As DelegadoDeBorradoRestauradoDeFilas)

        Try
            Dim sPk As Object() 'Los datos para buscar una fila de la tabla
            Dim dRowsABorrar As New ArrayList
            Dim iPk As Integer
            Dim iRow As Integer
            Dim srRowsSelected As GridRangeInfoList

            ' One slot per primary key column; CargarTablas sets four (ordinals 0, 1, 3 and 5), so
            ' the array has four entries. It is refilled for each grid row and passed to
            ' Rows.Find.
            ReDim sPk(DirectCast(m_frmFormSociedades.GridSociedades.DataSource, System.Data.DataView).Table.PrimaryKey().Length() - 1)
            'Obtenemos las filas seleccionadas
            srRowsSelected = m_frmFormSociedades.GridSociedades.Selections.GetSelectedRows(True, False)
            'Eliminamos la selección
            Me.m_frmFormSociedades.GridSociedades.Selections.Clear()
            'Debemos obtener los datos para la búsqueda
            For iRow = 0 To srRowsSelected.Count() - 1
                ' Grid row 0 is the header, so record rows run from 1 to RecordCount; rows past
                ' that, such as an add-new row, are skipped. Example: a selection spanning rows 2
                ' to 4 with 3 records processes rows 2 and 3 only.
                For iAux = srRowsSelected.Item(iRow).Top To srRowsSelected.Item(iRow).Bottom
                    If iAux <= Me.m_frmFormSociedades.GridSociedades.Binder.RecordCount Then
                        'Localizamos la fila o filas a borrar o restaurar
                        For iPk = 0 To DirectCast(Me.m_frmFormSociedades.GridSociedades.DataSource, System.Data.DataView).Table.PrimaryKey().Length() - 1
                            ' Grid columns sit one to the right of data ordinals because grid
                            ' column 0 is the row header. Example: the key column at ordinal 5
                            ' (Fecha_Inicial) is read from grid column 6.
                            sPk(iPk) = CType((m_frmFormSociedades.GridSociedades.Item(iAux, DirectCast(Me.m_frmFormSociedades.GridSociedades.DataSource, System.Data.DataView).Table.PrimaryKey(iPk).Ordinal() + 1).CellValue()), Object)
                        Next
                        ' Find searches the underlying table, not the filtered view, so the match
                        ' does not depend on the current RowFilter.
                        dRowsABorrar.Add(DirectCast(Me.m_frmFormSociedades.GridSociedades.DataSource, System.Data.DataView).Table.Rows.Find(sPk))
                    End If
                Next
            Next
            ' The delegate runs only after every row has been located. Changing Fecha_Final moves
            ' a row out of the current RowFilter, which would shift the grid row numbers still to
            ' be read if rows were changed inside the loop above.
            For iRow = 0 To dRowsABorrar.Count - 1
                BorraRestauraFila(CType(dRowsABorrar.Item(iRow), System.Data.DataRow))
            Next
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    Friend Sub BorrarFila(ByVal dRow As System.Data.DataRow)
        Try
            ' Soft delete: the row stays in the table with its end date set to now, so it is saved
            ' as an update, drops out of the normal view in CheckShowDeleted and no longer counts
            ' in ComprobarPorcentajes.
            dRow.Item("Fecha_Final") = Now
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub RestaurarFila(ByVal dRow As System.Data.DataRow)
        Try
            ' Clearing the end date puts the row back in the normal view and back into the
            ' percentage total.
            dRow.Item("Fecha_Final") = DBNull.Value
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    'Elimina los cambios en las filas y actualiza el grid
    Friend Sub WBDeshacerCambios_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dsRowsReject As New DataTable
        Try
            ' RejectChanges works on the whole table, not just the visible view: added rows are
            ' removed, edits and soft deletes reverted, including rows hidden by the current
            ' filter.
            DirectCast(Me.m_frmFormSociedades.GridSociedades.DataSource, System.Data.DataView).Table.RejectChanges()
            Me.m_frmFormSociedades.GridSociedades.Refresh()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    'Eventos

    Friend Sub CheckShowDeleted()

        Try
            Dim RowFilterDeleted As String
            ' IsNull turns a null Fecha_Final into '' before the string test, so a row counts as
            ' deleted exactly when it has an end date. Example: Fecha_Final null gives '' and the
            ' row appears only under the NOT filter; any set date gives a non-empty string and the
            ' row appears only when radioShowDeleted is checked.
            RowFilterDeleted = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            If m_frmFormSociedades.radioShowDeleted.Checked Then
                ' DataSource is Nothing until configuraGrid binds the grid, so only the button
                ' visibility is applied in that case.
                If Not (Me.m_frmFormSociedades.GridSociedades.DataSource() Is Nothing) Then
                    DirectCast(Me.m_frmFormSociedades.GridSociedades.DataSource, System.Data.DataView).RowFilter = RowFilterDeleted
                End If
                ' In TORNERA the visibility of the delete and restore buttons is left
                ' unchanged.
                If Not (ComponentesDeServidor.Constantes.TORNERA) Then
                    ' In the deleted view only restore is offered, and in the normal view only
                    ' delete, so the two actions never apply to the wrong set of rows through
                    ' these buttons.
                    Me.m_frmFormSociedades.btRestore.Visible = True
                    Me.m_frmFormSociedades.btDelete.Visible = False
                End If
            Else 'Mostramos todos
                If Not (Me.m_frmFormSociedades.GridSociedades.DataSource() Is Nothing) Then
                    DirectCast(Me.m_frmFormSociedades.GridSociedades.DataSource, System.Data.DataView).RowFilter = " NOT ( " + RowFilterDeleted + " ) "
                End If
                If Not (ComponentesDeServidor.Constantes.TORNERA) Then
                    Me.m_frmFormSociedades.btRestore.Visible = False
                    Me.m_frmFormSociedades.btDelete.Visible = True
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Validates that the current participation percentages of a society add up to at most 100. It
    ''' runs only for the three society types; for any other Id_Tipo_Colegiado, or before data is
    ''' loaded, the flag is cleared.
    ''' </summary>
    Friend Sub ComprobarPorcentajes()

        Try
            Dim i As Integer, iTotal As Integer

            iTotal = 0

            If (m_dSetDatos IsNot Nothing) And (m_frmFormSociedades.Id_Tipo_Colegiado = ComponentesDeServidor.Constantes.TiposColegiados.Sociedades Or _
                m_frmFormSociedades.Id_Tipo_Colegiado = ComponentesDeServidor.Constantes.TiposColegiados.SociedadProfesional Or _
                m_frmFormSociedades.Id_Tipo_Colegiado = ComponentesDeServidor.Constantes.TiposColegiados.SociedadMultidisciplinar) Then
                'Comprobamos para las tablas Aparejadores, Técnici Competent y Apareja como Tècnic Competent que el tanto por ciento no supere 100% de participación
                For i = 0 To m_dSetDatos.Tables(0).Rows.Count - 1

                    ' Rows in Deleted state are skipped. Soft-deleted links, which only have
                    ' Fecha_Final set, are skipped too, so only current links count toward
                    ' the total.
                    If m_dSetDatos.Tables(0).Rows(i).RowState <> DataRowState.Deleted AndAlso m_dSetDatos.Tables(0).Rows(i).Item("Fecha_Final") Is DBNull.Value Then
                        ' A negative value adds 200 and a missing value sets the total to 200,
                        ' both pushing the total over the limit. Examples: 60 and 40 give 100, no
                        ' error; 60 and 50 give 110, error; 40, null, 30 give 40, then 200, then
                        ' 230, error; 10 and -5 give 210, error. CInt rounds any value with
                        ' decimals before it is added.
                        If m_dSetDatos.Tables(0).Rows(i).Item("porcentaje") IsNot DBNull.Value Then
                            If CInt(m_dSetDatos.Tables(0).Rows(i).Item("porcentaje")) < 0 Then
                                iTotal += 200
                            Else
                                iTotal += CInt(m_dSetDatos.Tables(0).Rows(i).Item("porcentaje"))
                            End If
                        Else
                            iTotal = 200
                        End If
                    End If
                Next

                If iTotal > 100 Then
                    m_bErrorEnPorcentajes = True
                Else
                    m_bErrorEnPorcentajes = False
                End If
            Else
                m_bErrorEnPorcentajes = False
            End If

            ' The save button follows two conditions: valid percentages and management permission;
            ' either failing leaves it disabled.
            If Not (m_bErrorEnPorcentajes) Then
                If bPermisoGestionArquitecto Then
                    m_frmFormSociedades.btSave.Enabled = True
                Else
                    m_frmFormSociedades.btSave.Enabled = False
                End If
            Else
                m_frmFormSociedades.btSave.Enabled = False
            End If


            'Modificación de todo el Grid según si hay error o no.
            Me.m_frmFormSociedades.GridSociedades.Refresh()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    'Click sobre el botón Guardar sociedades
    Friend Sub butonAceptar_Click()
        Try
            ' Percentages are rechecked here so an edit made since the last check still blocks the
            ' save. On error nothing is saved; the grid is repainted with the red column and the
            ' current cell moves to row 0 of column 3, the painted column.
            Call ComprobarPorcentajes()

            'Si no hay errores guardamos, sino mostramos mensaje de error
            If Not m_bErrorEnPorcentajes Then
                Call SalvarDatosSociedades()
            Else
                Me.m_frmFormSociedades.GridSociedades.Refresh()
                Me.m_frmFormSociedades.GridSociedades.Focus()
                Me.m_frmFormSociedades.GridSociedades.CurrentCell.MoveTo( _
                     0, _
                     3)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    'Click sobre el botón salir con o sin cambios
    Friend Sub butonSalir_Click()
        Try
            ' Close comes before Dispose; after this call the form and its grid can no longer be
            ' used by this instance.
            m_frmFormSociedades.Close()
            m_frmFormSociedades.Dispose()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The order of steps matters: the read description must exist before CargarTablas, the data
    ''' and lookup tables before configuraGrid binds, and the binding before CheckShowDeleted can
    ''' set a RowFilter. Permissions are loaded after the grid is configured so
    ''' EstablecerModoConsulta can override its edit settings.
    ''' </summary>
    Friend Sub FormSociedades_Load()

        Try

            m_frmFormSociedades.Size = New Size(872, 350)

            'Debemos preparar los distintos modos de presentación del grid
            m_frmFormSociedades.GridSociedades.ChangeDisplayMode(Gui.DisplayModes.Edit)

            'Traemos las tablas que vamos a utilizar
            Call GetSaveTablaColegiadosTraer()

            'Cargamos las tablas de tipos
            Call CargarTablas()
            Call configuraGrid()

            Me.m_frmFormSociedades.GridSociedades.Refresh()

            Me.m_frmFormSociedades.UcBusquedayResultados.Visible = False

            ' Starts in the normal view, with rows that have an end date hidden, as long as
            ' radioShowDeleted is unchecked at this point.
            Call CheckShowDeleted()

            'Tras haber ejecutado el load desactivamos la opción de guardar abandonar y nuevo
            bCodeDefinido = True

            'Obtenemos los permisos
            Call CargarPermisos()

            If Not bPermisoGestionArquitecto Then
                ' Overrides the edit settings that configuraGrid has just applied, turning the
                ' window into a read-only list whose rows open cards on click.
                EstablecerModoConsulta()
            End If

            'Inicializamos la tabla para que cargue cualquier tipo de dato:
            ChangeLanguage(Resources.ResourcesPool.Manager)
            ' Hidden here even though CargarTablas makes it visible for the architect type, so
            ' this line decides its final state.
            Me.m_frmFormSociedades.butonAgragarSociedad.Visible = False ' Esta funcionalidad no está operativa aún
            ' Under TORNERA CheckShowDeleted leaves the buttons alone, so they are hidden here
            ' once instead; adding members is not offered at all.
            If ComponentesDeServidor.Constantes.TORNERA Then
                Me.m_frmFormSociedades.butonAgregarColegiado.Visible = False
                Me.m_frmFormSociedades.btDelete.Visible = False
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub


    'Secuencia de insertar
    Friend Sub gridSociedades_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)
        Try
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    'Abre el formulario de colegiado

    Friend Sub gridSociedades_Rowcellclick(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Try
            ' Cards open only when the grid is not editable, and in the shown code EnableEdit is
            ' cleared only by EstablecerModoConsulta, so this happens in the read-only mode.
            ' Clicks on the row header column (0) are ignored.
            If (e.ColIndex > 0) And Not (Me.m_frmFormSociedades.GridSociedades.EnableEdit) Then
                'Dependiendo del tipo de colegiado abriremos la ficha de arquitectura o de sociedad
                Select Case m_frmFormSociedades.Id_Tipo_Colegiado
                    ' The three society types list member architects, so the architect's card
                    ' opens; the Arquitectos type lists societies, so the society's card opens.
                    Case ComponentesDeServidor.Constantes.TiposColegiados.Sociedades 'Me muestra sólo las sociedades en que está participada por me usuario
                        MenuAbrirFichaArquitecto()
                    Case ComponentesDeServidor.Constantes.TiposColegiados.SociedadProfesional 'Sociedades en que está participado por el arquitecto
                        MenuAbrirFichaArquitecto()
                    Case ComponentesDeServidor.Constantes.TiposColegiados.SociedadMultidisciplinar 'Sociedades de las que el arquitecto depende del propio arquitecto
                        MenuAbrirFichaArquitecto()
                    Case ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos 'Arquitectos de una sociedad
                        'Sólo abriremos las fichas en el caso de que clickemos sobre alguna fila 
                        MenuAbrirFichaSociedad()
                End Select
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    'Click para agregar colegiados o sociedades a la tabla
    Friend Sub butonAgregarColegiado_Click()
        Try
            'Hacemos visible la rejilla de búsqueda
            Me.m_frmFormSociedades.UcBusquedayResultados.Visible = True

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' Before Load has finished the grid is not bound yet, so the call is ignored.
            If bCodeDefinido Then
                EstablecerPropiedadesFormulario()
                m_frmFormSociedades.GridSociedades.ChangeLanguage(oMultiLanguage)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub SalvarDatosSociedades()


        Dim objColegiados As ComponentesDeServidor.Arquitectos.Arquitecto

        Try
            Dim iTest As ArrayList

            ' A new write description is built for every save, using the same per-type filter as
            ' the read one. Unlike the read description, each database column appears once here,
            ' under the aliases sociedad and Arquitecto.
            Call GetSaveTablaColegiadosLlevar()

            oTablesManagerDataServidor.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}
            ' The whole underlying table is sent, not just the filtered view, so soft-deleted and
            ' restored rows hidden by the current filter are saved too.
            oTablesManagerDataServidor.dTable = DirectCast(Me.m_frmFormSociedades.GridSociedades.Binder.DataSource(), System.Data.DataView).Table()

            iTest = oTablesManagerDataServidor.SaveTable("DBCentral")

            ' The grid is only refreshed when SaveTable returns an empty list; a Nothing or
            ' non-empty result leaves the grid as it was.
            If (iTest IsNot Nothing) AndAlso (iTest.Count = 0) Then
                Me.m_frmFormSociedades.GridSociedades.Refresh()
            End If

            'Actualitzem les auditories del 3r nivell de colegiats
            objColegiados = New ComponentesDeServidor.Arquitectos.Arquitecto
            ' The audit update runs with the same table whatever SaveTable returned.
            objColegiados.ActualizaAuditoriaColegiadosEnSociedad(oTablesManagerDataServidor.dTable, EstadoDeUsuario.UsuarioConectado)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            objColegiados = Nothing
        End Try
    End Sub

    Private Sub AgregarColegiadoAlGrid()
        Dim oColeccionFilasSeleccionadas As ArrayList
        Dim sFiltroSeleccion As String

        Try
            oColeccionFilasSeleccionadas = New ArrayList
            ' Works on the rows last stored by UcBusquedayResultados_SelectedRow; only Item(0) and
            ' its Id_Colegiado_Actual are used below.
            oColeccionFilasSeleccionadas = Me.SelectedRows
            ' The lookup table must hold the new id before the row is added, otherwise the combo
            ' column would have no display text for it.
            Call AñadirElementoTablaTipos(oColeccionFilasSeleccionadas)
            Select Case m_frmFormSociedades.Id_Tipo_Colegiado
                Case ComponentesDeServidor.Constantes.TiposColegiados.Sociedades 'Me muestra sólo las sociedades en que está participada por me usuario
                    ' Duplicate guard: Select runs on the whole table, so an architect already
                    ' linked, even with an end date, is not added again. Without it a second row
                    ' with the same start date would also clash with the primary key and raise a
                    ' constraint error.
                    If DirectCast(Me.m_frmFormSociedades.GridSociedades.DataSource, DataView).Table.Select("arquitecto=" + CType(CType(oColeccionFilasSeleccionadas.Item(0).Item("Id_Colegiado_Actual"), Integer), String)).Length = 0 Then
                        Me.m_frmFormSociedades.GridSociedades.EnableAddNew = True
                        ' Values are positional: Num_soc and Sociedad get this society's id,
                        ' Arquitecto and Num_col the chosen id, Porcentaje starts at 0,
                        ' Fecha_Inicial is the working date, and later columns keep their
                        ' defaults. Example: society 120 and architect 45 give (120, 120, 45, 45,
                        ' 0, date). The 0 leaves the percentage total unchanged until edited.
                        DirectCast(Me.m_frmFormSociedades.GridSociedades.DataSource, DataView).Table.Rows.Add(m_iIColegiado, m_iIColegiado, CType(oColeccionFilasSeleccionadas.Item(0).Item("Id_Colegiado_Actual"), Integer), CType(oColeccionFilasSeleccionadas.Item(0).Item("Id_Colegiado_Actual"), Integer), 0, ValoresTrabajoUsuario.FechaTrabajoAltas)
                        Me.m_frmFormSociedades.GridSociedades.EnableAddNew = False
                    End If
                    ' Reapplies the current filter and button state after the table has grown.
                    Call CheckShowDeleted()

                Case ComponentesDeServidor.Constantes.TiposColegiados.SociedadProfesional 'Sociedades en que está participado por el arquitecto
                    If DirectCast(Me.m_frmFormSociedades.GridSociedades.DataSource, DataView).Table.Select("arquitecto=" + CType(CType(oColeccionFilasSeleccionadas.Item(0).Item("Id_Colegiado_Actual"), Integer), String)).Length = 0 Then
                        Me.m_frmFormSociedades.GridSociedades.EnableAddNew = True
                        DirectCast(Me.m_frmFormSociedades.GridSociedades.DataSource, DataView).Table.Rows.Add(m_iIColegiado, m_iIColegiado, CType(oColeccionFilasSeleccionadas.Item(0).Item("Id_Colegiado_Actual"), Integer), CType(oColeccionFilasSeleccionadas.Item(0).Item("Id_Colegiado_Actual"), Integer), 0, ValoresTrabajoUsuario.FechaTrabajoAltas)
                        Me.m_frmFormSociedades.GridSociedades.EnableAddNew = False
                    End If
                    Call CheckShowDeleted()

                Case ComponentesDeServidor.Constantes.TiposColegiados.SociedadMultidisciplinar 'Sociedades de las que el arquitecto depende del propio arquitecto
                    If DirectCast(Me.m_frmFormSociedades.GridSociedades.DataSource, DataView).Table.Select("arquitecto=" + CType(CType(oColeccionFilasSeleccionadas.Item(0).Item("Id_Colegiado_Actual"), Integer), String)).Length = 0 Then
                        Me.m_frmFormSociedades.GridSociedades.EnableAddNew = True
                        DirectCast(Me.m_frmFormSociedades.GridSociedades.DataSource, DataView).Table.Rows.Add(m_iIColegiado, m_iIColegiado, CType(oColeccionFilasSeleccionadas.Item(0).Item("Id_Colegiado_Actual"), Integer), CType(oColeccionFilasSeleccionadas.Item(0).Item("Id_Colegiado_Actual"), Integer), 0, ValoresTrabajoUsuario.FechaTrabajoAltas)
                        Me.m_frmFormSociedades.GridSociedades.EnableAddNew = False
                    End If
                    Call CheckShowDeleted()

                Case ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos 'Arquitectos de una sociedad
                    'Sólo abriremos las fichas en el caso de que clickemos sobre alguna fila 
                    If DirectCast(Me.m_frmFormSociedades.GridSociedades.DataSource, DataView).Table.Select("sociedad=" + CType(CType(oColeccionFilasSeleccionadas.Item(0).Item("Id_Colegiado_Actual"), Integer), String)).Length = 0 Then
                        Me.m_frmFormSociedades.GridSociedades.EnableAddNew = True
                        DirectCast(Me.m_frmFormSociedades.GridSociedades.DataSource, DataView).Table.Rows.Add(CType(oColeccionFilasSeleccionadas.Item(0).Item("Id_Colegiado_Actual"), Integer), CType(oColeccionFilasSeleccionadas.Item(0).Item("Id_Colegiado_Actual"), Integer), m_iIColegiado, m_iIColegiado, 0, ValoresTrabajoUsuario.FechaTrabajoAltas)
                        Me.m_frmFormSociedades.GridSociedades.EnableAddNew = False
                    End If
                    Call CheckShowDeleted()

            End Select

            'Ocultamos la ventana de búsqueda
            Me.m_frmFormSociedades.UcBusquedayResultados.Visible = False
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    'Control del color de fondo en tabla de Grupos Profesionales
    Friend Sub gridSociedades_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Dim Cellobjet As System.Drawing.Color

        Try
            ' Paints every data cell of grid column 3, not only the offending rows, and skips
            ' header row 0. Column 3 is data ordinal 2 plus the header column, which is the
            ' Arquitecto name combo in the society modes.
            If m_bErrorEnPorcentajes AndAlso _
              (e.ColIndex = 3 AndAlso e.RowIndex <> 0) Then
                'Si no hay error no deberia entrar aqui
                'Coloreamos la celda de color rojo.
                e.Style.BackColor = Color.Red
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Read-only mode: adding, editing and removing are off and save, delete and restore are
    ''' disabled, but the grid stays Enabled so clicks still reach gridSociedades_Rowcellclick,
    ''' which opens cards only when EnableEdit is False.
    ''' </summary>
    Private Sub EstablecerModoConsulta()
        Try

            'Desactivamos la posibilidad de añadir arquitectos o sociedades
            Me.m_frmFormSociedades.butonAgragarSociedad.Enabled = False
            Me.m_frmFormSociedades.butonAgregarColegiado.Enabled = False

            Me.m_frmFormSociedades.GridSociedades.EnableEdit = False
            Me.m_frmFormSociedades.GridSociedades.EnableAddNew = False
            Me.m_frmFormSociedades.GridSociedades.Enabled = True
            Me.m_frmFormSociedades.GridSociedades.EnableRemove = False

            Me.m_frmFormSociedades.GridSociedades.ChangeDisplayMode(Gui.DisplayModes.View)
            ' Makes the row header column 0 visible in this mode.
            Me.m_frmFormSociedades.GridSociedades.SetColHidden(0, 0, False)
            Me.m_frmFormSociedades.GridSociedades.ShowHandCursor = False
            Me.m_frmFormSociedades.GridSociedades.BorderStyle = BorderStyle.FixedSingle
            Me.m_frmFormSociedades.GridSociedades.BackColor = Color.White
            Me.m_frmFormSociedades.btRestore.Enabled = False
            Me.m_frmFormSociedades.btDelete.Enabled = False
            Me.m_frmFormSociedades.btSave.Enabled = False
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    'Selección del SelectedRow del Grid
    Friend Sub UcBusquedayResultados_SelectedRow_VisibleChanged()
        Try
            ' Matches the entity set in configuraGrid: an architect's window searches societies,
            ' every society type searches architects.
            If m_frmFormSociedades.Id_Tipo_Colegiado = ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos Then
                Me.m_frmFormSociedades.UcBusquedayResultados.EntidadABuscar = SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Sociedades
            Else
                Me.m_frmFormSociedades.UcBusquedayResultados.EntidadABuscar = SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Arquitectos
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    Friend Sub UcBusquedayResultados_SelectedRow(ByVal dRows As ArrayList)
        Try
            Me.SelectedRows = New ArrayList
            ' The list is stored before AgregarColegiadoAlGrid runs because that method reads it
            ' from the field, not from a parameter.
            Me.SelectedRows = dRows

            Me.AgregarColegiadoAlGrid()

            'Ocultamos la ventana de búsqueda
            Me.m_frmFormSociedades.UcBusquedayResultados.Visible = False
            ' Restores the same size that Load sets.
            m_frmFormSociedades.Size = New Size(872, 350)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    'Menú para abrir la ficha 
    Friend Sub MenuAbrirFichaArquitecto()
        Dim frm As FormFichaArquitecto
        'Abrimos una nueva ficha

        Try
            ' Row 0 is the header, so nothing opens for it. The DataView index is the grid row
            ' minus one, so it follows the current filter and sort. Item(2) is the Arquitecto
            ' column.
            If CType(m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex, Integer) > 0 Then
                frm = New FormFichaArquitecto(CType(CType(m_frmFormSociedades.GridSociedades.DataSource, System.Data.DataView).Item(m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex - 1).Item(2), Integer))

                RaiseEvent FormShow(frm, True)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub MenuAbrirFichaSociedad()
        Dim frm As FormFichaArquitecto
        'Abrimos una nueva ficha

        Try
            If CType(m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex, Integer) > 0 Then
                ' Same mapping, but Item(0) is Num_soc, the society id; the society's card is also
                ' a FormFichaArquitecto.
                frm = New FormFichaArquitecto(CType(CType(m_frmFormSociedades.GridSociedades.DataSource, System.Data.DataView).Item(m_frmFormSociedades.GridSociedades.CurrentCell.RowIndex - 1).Item(0), Integer))

                RaiseEvent FormShow(frm, True)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


#End Region

#Region "Métodos de carga de tablas y configuración de los grid "

    ''' <summary>
    ''' Configura el grid
    ''' </summary>
    Private Sub configuraGrid()

        Dim grilla As Gui.Forms.WinDataGrid

        Try

            grilla = Me.m_frmFormSociedades.GridSociedades


            With grilla
                ' BeginUpdate here and EndUpdate at the end hold back repainting while all column
                ' styles are applied.
                .CurrentCell.Activate(1, 1)
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
                ' The grid is bound to a new DataView over the link table; CheckShowDeleted later
                ' sets the RowFilter on this same view.
                .Bind(New System.Data.DataView(Me.m_dSetDatos.Tables(TABLA_SOCIEDADES)))
                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False
                .AllowResizeToFit = False

                'Configuramos cada grid según el tipo de colegiado
                Select Case Me.m_frmFormSociedades.Id_Tipo_Colegiado
                    ' The three society cases apply the same layout. The indices given to
                    ' SetColumnCellType line up with data ordinals (2 Arquitecto combo), while
                    ' Model.ColStyles and ColWidths line up with grid columns, one higher: grid 1
                    ' and 2 hold Num_soc and Sociedad and are hidden, grid 3 is the name combo,
                    ' grid 4 Num_col, grid 5 Porcentaje.
                    Case ComponentesDeServidor.Constantes.TiposColegiados.Sociedades 'Me muestra sólo las sociedades en que está participada por me usuario
                        Me.m_frmFormSociedades.UcBusquedayResultados.EntidadABuscar = SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Arquitectos

                        .SetColumnCellType(0, WinDataGrid.CellTypes.TextBox)
                        .SetColumnCellType(1, WinDataGrid.CellTypes.TextBox)
                        .SetColumnCellType(2, WinDataGrid.CellTypes.ComboBox)
                        .SetColumnCellType(3, WinDataGrid.CellTypes.TextBox)

                        .Model.ColStyles(2).AllowEnter = False
                        .Model.ColStyles(1).AllowEnter = False
                        .Model.ColStyles(2).Clickable = False
                        .Model.ColStyles(1).Clickable = False
                        ' Grid columns 1 to 4 cannot be entered, clicked or edited, so in these
                        ' modes only the percentage, dates and Administrador can change; links are
                        ' added through the search control.
                        .Model.ColStyles(2).Enabled = False
                        .Model.ColStyles(1).Enabled = False

                        .Model.ColStyles(3).AllowEnter = False
                        .Model.ColStyles(4).AllowEnter = False
                        .Model.ColStyles(3).Clickable = False
                        .Model.ColStyles(4).Clickable = False
                        .Model.ColStyles(3).Enabled = False
                        .Model.ColStyles(4).Enabled = False

                        .Model.ColWidths(4) = 50
                        .Model.ColWidths(3) = 305
                        .Model.ColWidths(5) = 45

                        .SetColHidden(1, 2, True)
                        .SetColWidth(6, 8, 95)
                        .Model.ColStyles(3).ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Show

                        'Columnas
                        .Binder.InternalColumns(2).StyleInfo.DataSource = m_dSetTipos.Tables("DatosPersonalesColegiados")
                        ' The combo keeps the stored id (column 0, Id_Colegiado) and shows the
                        ' composed text (column 1, DatosColegiado) built by
                        ' ConvierteDatosPersonalesTiposArquitecto.
                        .Binder.InternalColumns(2).StyleInfo.DisplayMember = m_dSetTipos.Tables("DatosPersonalesColegiados").Columns(1).ColumnName
                        .Binder.InternalColumns(2).StyleInfo.ValueMember = m_dSetTipos.Tables("DatosPersonalesColegiados").Columns(0).ColumnName

                    Case ComponentesDeServidor.Constantes.TiposColegiados.SociedadProfesional 'Sociedades en que está participado por el arquitecto
                        Me.m_frmFormSociedades.UcBusquedayResultados.EntidadABuscar = SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Arquitectos

                        .SetColumnCellType(0, WinDataGrid.CellTypes.TextBox)
                        .SetColumnCellType(1, WinDataGrid.CellTypes.TextBox)
                        .SetColumnCellType(2, WinDataGrid.CellTypes.ComboBox)
                        .SetColumnCellType(3, WinDataGrid.CellTypes.TextBox)

                        .Model.ColStyles(2).AllowEnter = False
                        .Model.ColStyles(1).AllowEnter = False
                        .Model.ColStyles(2).Clickable = False
                        .Model.ColStyles(1).Clickable = False
                        .Model.ColStyles(2).Enabled = False
                        .Model.ColStyles(1).Enabled = False

                        .Model.ColStyles(3).AllowEnter = False
                        .Model.ColStyles(4).AllowEnter = False
                        .Model.ColStyles(3).Clickable = False
                        .Model.ColStyles(4).Clickable = False
                        .Model.ColStyles(3).Enabled = False
                        .Model.ColStyles(4).Enabled = False

                        .Model.ColWidths(4) = 50
                        .Model.ColWidths(3) = 305
                        .Model.ColWidths(5) = 45

                        .SetColHidden(1, 2, True)
                        .SetColWidth(6, 8, 95)
                        .Model.ColStyles(3).ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Show

                        'Columnas
                        .Binder.InternalColumns(2).StyleInfo.DataSource = m_dSetTipos.Tables("DatosPersonalesColegiados")
                        .Binder.InternalColumns(2).StyleInfo.DisplayMember = m_dSetTipos.Tables("DatosPersonalesColegiados").Columns(1).ColumnName
                        .Binder.InternalColumns(2).StyleInfo.ValueMember = m_dSetTipos.Tables("DatosPersonalesColegiados").Columns(0).ColumnName
                    Case ComponentesDeServidor.Constantes.TiposColegiados.SociedadMultidisciplinar 'Sociedades de las que el arquitecto depende del propio arquitecto
                        Me.m_frmFormSociedades.UcBusquedayResultados.EntidadABuscar = SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Arquitectos

                        .SetColumnCellType(0, WinDataGrid.CellTypes.TextBox)
                        .SetColumnCellType(1, WinDataGrid.CellTypes.TextBox)
                        .SetColumnCellType(2, WinDataGrid.CellTypes.ComboBox)
                        .SetColumnCellType(3, WinDataGrid.CellTypes.TextBox)

                        .Model.ColStyles(2).AllowEnter = False
                        .Model.ColStyles(1).AllowEnter = False
                        .Model.ColStyles(2).Clickable = False
                        .Model.ColStyles(1).Clickable = False
                        .Model.ColStyles(2).Enabled = False
                        .Model.ColStyles(1).Enabled = False

                        .Model.ColStyles(3).AllowEnter = False
                        .Model.ColStyles(4).AllowEnter = False
                        .Model.ColStyles(3).Clickable = False
                        .Model.ColStyles(4).Clickable = False
                        .Model.ColStyles(3).Enabled = False
                        .Model.ColStyles(4).Enabled = False

                        .Model.ColWidths(4) = 50
                        .Model.ColWidths(3) = 305
                        .Model.ColWidths(5) = 45

                        .SetColHidden(1, 2, True)
                        .SetColWidth(6, 8, 95)
                        .Model.ColStyles(3).ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Show

                        'Columnas
                        .Binder.InternalColumns(2).StyleInfo.DataSource = m_dSetTipos.Tables("DatosPersonalesColegiados")
                        .Binder.InternalColumns(2).StyleInfo.DisplayMember = m_dSetTipos.Tables("DatosPersonalesColegiados").Columns(1).ColumnName
                        .Binder.InternalColumns(2).StyleInfo.ValueMember = m_dSetTipos.Tables("DatosPersonalesColegiados").Columns(0).ColumnName

                    Case ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos 'Arquitectos de una sociedad
                        ' For an architect's window the roles swap: data ordinal 1 (Sociedad)
                        ' becomes the combo over DatosSociedades, grid columns 3 and 4
                        ' (Arquitecto, Num_col) are hidden, and grid 2 gets the wide 305 width.
                        Me.m_frmFormSociedades.UcBusquedayResultados.EntidadABuscar = SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Sociedades
                        .SetColumnCellType(0, WinDataGrid.CellTypes.TextBox)
                        .SetColumnCellType(1, WinDataGrid.CellTypes.ComboBox)
                        .SetColumnCellType(3, WinDataGrid.CellTypes.TextBox)
                        .SetColumnCellType(4, WinDataGrid.CellTypes.TextBox)

                        .Model.ColWidths(2) = 305
                        .Model.ColWidths(1) = 50
                        .Model.ColWidths(5) = 45

                        .SetColHidden(3, 4, True)
                        .SetColWidth(6, 8, 95)
                        .Model.ColStyles(2).AutoSize = False
                        .Model.ColStyles(1).AutoSize = False

                        .Model.ColStyles(2).Enabled = False
                        .Model.ColStyles(1).Enabled = False

                        .Model.ColStyles(2).AllowEnter = False
                        .Model.ColStyles(1).AllowEnter = False

                        .Model.ColStyles(2).Clickable = False
                        .Model.ColStyles(1).Clickable = False

                        .Model.ColStyles(3).AutoSize = False
                        .Model.ColStyles(4).AutoSize = False

                        .Model.ColStyles(3).Enabled = False
                        .Model.ColStyles(4).Enabled = False

                        .Model.ColStyles(3).AllowEnter = False
                        .Model.ColStyles(4).AllowEnter = False

                        .Model.ColStyles(3).Clickable = False
                        .Model.ColStyles(4).Clickable = False

                        'Columnas
                        .Model.ColStyles(2).ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Show

                        .Binder.InternalColumns(1).StyleInfo.DataSource = m_dSetTipos.Tables("DatosSociedades")
                        .Binder.InternalColumns(1).StyleInfo.DisplayMember = m_dSetTipos.Tables("DatosSociedades").Columns(1).ColumnName
                        .Binder.InternalColumns(1).StyleInfo.ValueMember = m_dSetTipos.Tables("DatosSociedades").Columns(0).ColumnName


                End Select


                ' Applied to every mode after the Select: ordinal 4 is Porcentaje and 5 to 7 are
                ' Fecha_Inicial, Fecha_Final and Fecha_Cambio.
                .SetColumnCellType(4, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(5, WinDataGrid.CellTypes.MonthCalendar)
                .SetColumnCellType(6, WinDataGrid.CellTypes.MonthCalendar)
                .SetColumnCellType(7, WinDataGrid.CellTypes.MonthCalendar)

                ' Column 8 exists only outside TORNERA, matching the Administrador
                ' column added last in GetSaveTablaColegiadosTraer.
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    .SetColumnCellType(8, WinDataGrid.CellTypes.CheckBox)
                    .Model.ColWidths(9) = 35
                End If
            End With


            grilla.EndUpdate(True)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try


    End Sub

    ''' <summary>
    ''' Carga las tablas en los dataset
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub CargarTablas()

        Dim oAuxiliar As Arquitecto
        Dim oTablesManagerServer As TablesManagerServer

        'Debemos definir la clave principal de la tabla de grupos profesionales
        m_dSetTipos = New DataSet
        m_dSetDatos = New DataSet

        Try
            'Traemos los datos en función del tipo de colegiado
            If m_frmFormSociedades.Id_Tipo_Colegiado = SolteVan.ComponentesDeServidor.Constantes.TiposColegiados.Sociedades Or _
                m_frmFormSociedades.Id_Tipo_Colegiado = SolteVan.ComponentesDeServidor.Constantes.TiposColegiados.SociedadMultidisciplinar Or _
                m_frmFormSociedades.Id_Tipo_Colegiado = SolteVan.ComponentesDeServidor.Constantes.TiposColegiados.SociedadProfesional Then

                oTablesManagerServer = New TablesManagerServer
                oAuxiliar = New Arquitecto

                ' Both lookup converters read a table named DatosPersonales from m_dSetTipos, so
                ' the table returned by this call, like the one from GetSociedadesDeColegiado, has
                ' to carry that name.
                m_dSetTipos.Tables.Add(oAuxiliar.GetColegiadosDeSociedad(m_iIColegiado))
                Call ConvierteDatosPersonalesTiposArquitecto()
                m_dSetDatos.Tables.Add(oTablesManagerServer.GetTable("DBCentral", TABLA_SOCIEDADES, oTablesManagerDataCliente.Tables, oTablesManagerDataCliente.TablesOnlyForFilter, _
                                                                     oTablesManagerDataCliente.Columns, oTablesManagerDataCliente.ColumnsOnlyForFilter, 0, 1))

                ' In the society modes members are added with butonAgregarColegiado;
                ' FormSociedades_Load later hides butonAgragarSociedad in every case.
                Me.m_frmFormSociedades.butonAgragarSociedad.Visible = False
                Me.m_frmFormSociedades.butonAgregarColegiado.Visible = True

            Else 'Traemos sólo las sociedades
                oTablesManagerServer = New TablesManagerServer
                oAuxiliar = New Arquitecto
                m_dSetTipos.Tables.Add(oAuxiliar.GetSociedadesDeColegiado(m_iIColegiado))
                Call ConvierteDatosPersonalesTiposSociedad()
                m_dSetDatos.Tables.Add(oTablesManagerServer.GetTable("DBCentral", TABLA_SOCIEDADES, oTablesManagerDataCliente.Tables, oTablesManagerDataCliente.TablesOnlyForFilter, _
                                      oTablesManagerDataCliente.Columns, oTablesManagerDataCliente.ColumnsOnlyForFilter, 0, 1))
                Me.m_frmFormSociedades.butonAgragarSociedad.Visible = True
                Me.m_frmFormSociedades.butonAgregarColegiado.Visible = False
            End If

            'definimos la clave primaria de las tablas
            m_dSetDatos.Tables(0).PrimaryKey = New DataColumn(3) {m_dSetDatos.Tables(0).Columns(0), m_dSetDatos.Tables(0).Columns(1), m_dSetDatos.Tables(0).Columns(3), m_dSetDatos.Tables(0).Columns(5)}
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    Private Sub ConvierteDatosPersonalesTiposArquitecto()
        Dim oDataColumn As DataColumn
        Dim oDataRow As DataRow
        Dim oDataTable As DataTable
        Dim j As Integer
        Dim oSB As System.Text.StringBuilder



        Try
            ' Builds the display lookup for the architect combo: an Int64 id and one text column.
            ' The table is added even when the source is empty, so configuraGrid can still read
            ' its Columns(0) and Columns(1).
            oDataTable = New DataTable("DatosPersonalesColegiados")
            oDataColumn = New DataColumn
            oDataColumn.DataType = System.Type.GetType("System.Int64")
            oDataColumn.ColumnName = "Id_Colegiado"
            oDataColumn.ReadOnly = True
            oDataColumn.Unique = False

            ' Añadimos la columna al DataTable
            oDataTable.Columns.Add(oDataColumn)

            oDataColumn = New DataColumn
            oDataColumn.DataType = System.Type.GetType("System.String")
            oDataColumn.ColumnName = "DatosColegiado"
            oDataColumn.ReadOnly = True
            oDataColumn.Unique = False
            ' Añadimos la columna al DataTable
            oDataTable.Columns.Add(oDataColumn)

            If m_dSetTipos.Tables("DatosPersonales").Rows.Count > 0 Then
                For j = 0 To m_dSetTipos.Tables("DatosPersonales").Rows.Count - 1
                    oDataRow = oDataTable.NewRow()
                    oDataRow.Item("Id_Colegiado") = CType(m_dSetTipos.Tables("DatosPersonales").Rows(j)(0), Integer)

                    oSB = New System.Text.StringBuilder(40)
                    ' The text is source columns 2, 3 and 4 separated by spaces, then column 6 in
                    ' parentheses. Example: values A, B, C in columns 2 to 4 and X in column 6
                    ' give "A B C (X)".
                    oSB.Append(m_dSetTipos.Tables("DatosPersonales").Rows(j)(2))
                    oSB.Append(" " & m_dSetTipos.Tables("DatosPersonales").Rows(j)(3))
                    oSB.Append(" " & m_dSetTipos.Tables("DatosPersonales").Rows(j)(4))
                    oSB.Append(" (" & m_dSetTipos.Tables("DatosPersonales").Rows(j)(6) & ")")
                    oDataRow.Item("DatosColegiado") = oSB.ToString()

                    oDataTable.Rows.Add(oDataRow)
                Next
            End If
            m_dSetTipos.Tables.Add(oDataTable)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub ConvierteDatosPersonalesTiposSociedad()
        Dim oDataColumn As DataColumn
        Dim oDataRow As DataRow
        Dim oDataTable As DataTable
        Dim j As Integer
        Dim oSB As System.Text.StringBuilder

        Try
            ' Same structure as the architect lookup but under the name DatosSociedades, which
            ' configuraGrid binds in the Arquitectos mode.
            oDataTable = New DataTable("DatosSociedades")
            oDataColumn = New DataColumn
            oDataColumn.DataType = System.Type.GetType("System.Int64")
            oDataColumn.ColumnName = "Id_Colegiado"
            oDataColumn.ReadOnly = True
            oDataColumn.Unique = False

            ' Añadimos la columna al DataTable
            oDataTable.Columns.Add(oDataColumn)

            oDataColumn = New DataColumn
            oDataColumn.DataType = System.Type.GetType("System.String")
            oDataColumn.ColumnName = "DatosColegiado"
            oDataColumn.ReadOnly = True
            oDataColumn.Unique = False
            ' Añadimos la columna al DataTable
            oDataTable.Columns.Add(oDataColumn)

            If m_dSetTipos.Tables("DatosPersonales").Rows.Count > 0 Then
                For j = 0 To m_dSetTipos.Tables("DatosPersonales").Rows.Count - 1
                    oDataRow = oDataTable.NewRow()
                    oDataRow.Item("Id_Colegiado") = CType(m_dSetTipos.Tables("DatosPersonales").Rows(j)(0), Integer)

                    oSB = New System.Text.StringBuilder(40)
                    ' Shorter text: source column 2, then column 4 in parentheses. Example: A and
                    ' X give "A (X)".
                    oSB.Append(m_dSetTipos.Tables("DatosPersonales").Rows(j)(2))
                    oSB.Append(" (" & m_dSetTipos.Tables("DatosPersonales").Rows(j)(4) & ")")
                    oDataRow.Item("DatosColegiado") = oSB.ToString()

                    oDataTable.Rows.Add(oDataRow)
                Next
            End If
            m_dSetTipos.Tables.Add(oDataTable)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Adds the first search result to the right lookup table only when its id is not there yet, so
    ''' the combo can show a name for a row just added to the grid.
    ''' </summary>
    Private Sub AñadirElementoTablaTipos(ByVal oColeccionFilasSeleccionadas As ArrayList)
        Dim oDataColumn As DataColumn
        Dim oDataRow As DataRow
        Dim oDataRows() As DataRow
        Dim j As Integer
        Dim oSB As System.Text.StringBuilder

        Try

            If m_frmFormSociedades.Id_Tipo_Colegiado = SolteVan.ComponentesDeServidor.Constantes.TiposColegiados.Sociedades Or _
                m_frmFormSociedades.Id_Tipo_Colegiado = SolteVan.ComponentesDeServidor.Constantes.TiposColegiados.SociedadMultidisciplinar Or _
                m_frmFormSociedades.Id_Tipo_Colegiado = SolteVan.ComponentesDeServidor.Constantes.TiposColegiados.SociedadProfesional Then


                ' The id is converted to Integer and then String before building the Select
                ' filter, giving for example "Id_Colegiado=45".
                oDataRows = m_dSetTipos.Tables("DatosPersonalesColegiados").Select("Id_Colegiado=" + CType(CType(oColeccionFilasSeleccionadas.Item(0).Item("Id_Colegiado_Actual"), Integer), String))

                If oDataRows.Length = 0 Then
                    'No lo tenemos y lo añadimos
                    oDataRow = m_dSetTipos.Tables("DatosPersonalesColegiados").NewRow()

                    oDataRow.Item("Id_Colegiado") = oColeccionFilasSeleccionadas.Item(0).Item("Id_Colegiado_Actual")
                    oSB = New System.Text.StringBuilder(40)
                    ' Built from the search row's Nombre, Apellidos and NIF, so a new entry reads
                    ' "Nombre Apellidos (NIF)", while entries loaded at start use the five-part
                    ' layout of ConvierteDatosPersonalesTiposArquitecto.
                    oSB.Append(oColeccionFilasSeleccionadas.Item(0).Item("Nombre"))
                    oSB.Append(" " & oColeccionFilasSeleccionadas.Item(0).Item("Apellidos"))
                    oSB.Append(" (" & oColeccionFilasSeleccionadas.Item(0).Item("NIF") & ")")

                    oDataRow.Item("DatosColegiado") = oSB.ToString()
                    m_dSetTipos.Tables("DatosPersonalesColegiados").Rows.Add(oDataRow)
                End If
            Else
                oDataRows = m_dSetTipos.Tables("DatosSociedades").Select("Id_Colegiado=" + CType(CType(oColeccionFilasSeleccionadas.Item(0).Item("Id_Colegiado_Actual"), Integer), String))

                If oDataRows.Length = 0 Then
                    'No lo tenemos y lo añadimos
                    oDataRow = m_dSetTipos.Tables("DatosSociedades").NewRow()

                    oDataRow.Item("Id_Colegiado") = oColeccionFilasSeleccionadas.Item(0).Item("Id_Colegiado_Actual")
                    oSB = New System.Text.StringBuilder(40)
                    ' Society entries from the search read "Nombre_Sociedad (NIF)", the same shape
                    ' as the loaded society lookup.
                    oSB.Append(oColeccionFilasSeleccionadas.Item(0).Item("Nombre_Sociedad"))
                    oSB.Append(" (" & oColeccionFilasSeleccionadas.Item(0).Item("NIF") & ")")

                    oDataRow.Item("DatosColegiado") = oSB.ToString()
                    m_dSetTipos.Tables("DatosSociedades").Rows.Add(oDataRow)
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub


#End Region

#End Region

    'Rutina para incluir los nuevos datos
    Private Sub EstablecerPropiedadesFormulario()

        Try
            ' The title and Text use the form's Id_Colegiado, not m_iIColegiado. FormId "Socs"
            ' plus that id gives each record's window its own identifier, for example "Socs120".
            m_frmFormSociedades.EstablecerTitulo(Resources.ResourcesPool.GetString("TextSociedadesCol") + CType(m_frmFormSociedades.Id_Colegiado, String))

            m_frmFormSociedades.FormId = "Socs" + CType(m_frmFormSociedades.Id_Colegiado, String)
            m_frmFormSociedades.Text = Resources.ResourcesPool.GetString("TextSociedadesCol") + CType(m_frmFormSociedades.Id_Colegiado, String)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    Private Sub GetSaveTablaColegiadosTraer()
        Dim oColumn As TablesManagerColumn
        Try
            ' The rest of the class indexes the loaded table by position and assumes this
            ' order: 0 Num_soc, 1 Sociedad, 2 Arquitecto, 3 Num_col, 4 Porcentaje, 5
            ' Fecha_Inicial, 6 Fecha_Final, 7 Fecha_Cambio, and 8 Administrador outside
            ' TORNERA. The primary key, the Rows.Add calls, the MenuAbrirFicha reads
            ' and configuraGrid all depend on it, so reordering or inserting columns breaks
            ' them.
            oTablesManagerDataCliente = New TablesManagerData

            ' The link table is read with a join to ARQ_Sociedades, registered only for filtering.
            oTablesManagerDataCliente.AddTable("ARQ_SociedadesColegiados", "ARQ_SociedadesColegiados", 1)
            oTablesManagerDataCliente.AddTableOnlyForFilter("ARQ_Sociedades", "ARQ_Sociedades")

            'Definimos las columnas
            'clave principal
            oColumn = New TablesManagerColumn
            With oColumn
                ' Id_Colegiado_Sociedad is read twice, as Num_soc and Sociedad, and Id_Colegiado
                ' twice, as Arquitecto and Num_col; in each pair one copy becomes the lookup combo
                ' in configuraGrid and the other stays a plain value.
                .ColumnName = "Id_Colegiado_Sociedad"
                .ColumnAlias = "Num_soc"
                .IsPK = True
                .TableName = "ARQ_SociedadesColegiados"
                .IsIdentity = True
            End With
            oTablesManagerDataCliente.AddColumn(oColumn)


            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = "Id_Colegiado_Sociedad"
                .ColumnAlias = "Sociedad"
                .IsPK = True
                .TableName = "ARQ_SociedadesColegiados"
                .IsIdentity = True
            End With
            oTablesManagerDataCliente.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = "Id_Colegiado"
                .ColumnAlias = "Arquitecto"
                .IsPK = True
                .TableName = "ARQ_SociedadesColegiados"
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataCliente.AddColumn(oColumn)

            'columnas
            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = "Id_Colegiado"
                .ColumnAlias = "Num_col"
                .IsPK = True
                .TableName = "ARQ_SociedadesColegiados"
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataCliente.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = "Porcentaje_Participacion"
                .IsPK = False
                .ColumnAlias = "Porcentaje"
                .TableName = "ARQ_SociedadesColegiados"
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataCliente.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = "Fecha_Inicial"
                .IsPK = True
                .TableName = "ARQ_SociedadesColegiados"
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataCliente.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = "Fecha_Final"
                .IsPK = False
                .TableName = "ARQ_SociedadesColegiados"
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataCliente.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = "Fecha_Cambio"
                .IsPK = False
                .TableName = "ARQ_SociedadesColegiados"
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataCliente.AddColumn(oColumn)

            'Preparamos el filter only for
            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = "Id_Colegiado_Sociedad"
                .TableName = "ARQ_SociedadesColegiados"
                .AddJoinColumn("ARQ_Sociedades", "Id_Colegiado_Sociedad")
                .IsIdentity = True
            End With
            oTablesManagerDataCliente.AddColumnOnlyForFilter(oColumn)

            ' Limits the rows to this record: the society types filter on the society id, the
            ' Arquitectos type on the architect id. Example: m_iIColegiado 120 gives the filter
            ' "=120". If no Case matches, no per-record filter is added.
            Select Case m_frmFormSociedades.Id_Tipo_Colegiado
                Case ComponentesDeServidor.Constantes.TiposColegiados.Sociedades 'Me muestra sólo las sociedades en que está participada por me usuario
                    oColumn = New TablesManagerColumn
                    With oColumn
                        .ColumnName = "Id_Colegiado_Sociedad"
                        .TableName = "ARQ_SociedadesColegiados"
                        .IsIdentity = False
                        .Filter = "=" & m_iIColegiado
                    End With
                    Me.oTablesManagerDataCliente.AddColumnOnlyForFilter(oColumn)

                Case ComponentesDeServidor.Constantes.TiposColegiados.SociedadProfesional 'Sociedades en que está participado por el arquitecto
                    oColumn = New TablesManagerColumn
                    With oColumn
                        .ColumnName = "Id_Colegiado_Sociedad"
                        .TableName = "ARQ_SociedadesColegiados"
                        .IsIdentity = False
                        .Filter = "=" & m_iIColegiado
                    End With
                    Me.oTablesManagerDataCliente.AddColumnOnlyForFilter(oColumn)

                Case ComponentesDeServidor.Constantes.TiposColegiados.SociedadMultidisciplinar 'Sociedades de las que el arquitecto depende del propio arquitecto
                    oColumn = New TablesManagerColumn
                    With oColumn
                        .ColumnName = "Id_Colegiado_Sociedad"
                        .TableName = "ARQ_SociedadesColegiados"
                        .IsIdentity = False
                        .Filter = "=" & m_iIColegiado
                    End With
                    Me.oTablesManagerDataCliente.AddColumnOnlyForFilter(oColumn)

                Case ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos 'Arquitectos de una sociedad
                    oColumn = New TablesManagerColumn
                    With oColumn
                        .ColumnName = "Id_Colegiado"
                        .TableName = "ARQ_SociedadesColegiados"
                        .IsIdentity = False
                        .Filter = "=" & m_iIColegiado
                    End With
                    Me.oTablesManagerDataCliente.AddColumnOnlyForFilter(oColumn)
            End Select

            If Not ComponentesDeServidor.Constantes.TORNERA Then
                oColumn = New TablesManagerColumn
                With oColumn
                    .ColumnName = "Administrador"
                    .IsPK = False
                    .TableName = "ARQ_SociedadesColegiados"
                    .Filter = ""
                    .IsIdentity = False
                End With
                oTablesManagerDataCliente.AddColumn(oColumn)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try


    End Sub
    Private Sub GetSaveTablaColegiadosLlevar()
        Dim oColumn As TablesManagerColumn
        Try
            ' Write description used only by SalvarDatosSociedades; it keeps the same join and
            ' per-type filter as the read description, so the save covers the same rows that were
            ' loaded.
            oTablesManagerDataServidor = New TablesManagerData

            oTablesManagerDataServidor.AddTable("ARQ_SociedadesColegiados", "ARQ_SociedadesColegiados", 1)
            oTablesManagerDataServidor.AddTableOnlyForFilter("ARQ_Sociedades", "ARQ_Sociedades")

            'Definimos las columnas
            'clave principal
            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = "Id_Colegiado_Sociedad"
                .ColumnAlias = "sociedad"
                .IsPK = True
                .TableName = "ARQ_SociedadesColegiados"
                .IsIdentity = True
            End With
            oTablesManagerDataServidor.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = "Id_Colegiado"
                .ColumnAlias = "Arquitecto"
                .IsPK = True
                .TableName = "ARQ_SociedadesColegiados"
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataServidor.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = "Porcentaje_Participacion"
                .IsPK = False
                .ColumnAlias = "Porcentaje"
                .TableName = "ARQ_SociedadesColegiados"
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataServidor.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = "Fecha_Inicial"
                .IsPK = True
                .TableName = "ARQ_SociedadesColegiados"
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataServidor.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = "Fecha_Final"
                .IsPK = False
                .TableName = "ARQ_SociedadesColegiados"
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataServidor.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = "Fecha_Cambio"
                .IsPK = False
                .TableName = "ARQ_SociedadesColegiados"
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataServidor.AddColumn(oColumn)

            'Preparamos el filterOnlyFor
            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = "Id_Colegiado_Sociedad"
                .TableName = "ARQ_SociedadesColegiados"
                .AddJoinColumn("ARQ_Sociedades", "Id_Colegiado_Sociedad")
                .IsIdentity = True
            End With
            oTablesManagerDataServidor.AddColumnOnlyForFilter(oColumn)

            ' Same filters as GetSaveTablaColegiadosTraer; keep both Select blocks in step, or the
            ' save would be scoped differently from the load.
            Select Case m_frmFormSociedades.Id_Tipo_Colegiado
                Case ComponentesDeServidor.Constantes.TiposColegiados.Sociedades 'Me muestra sólo las sociedades en que está participada por me usuario
                    oColumn = New TablesManagerColumn
                    With oColumn
                        .ColumnName = "Id_Colegiado_Sociedad"
                        .TableName = "ARQ_SociedadesColegiados"
                        .IsIdentity = False
                        .Filter = "=" & m_iIColegiado
                    End With
                    Me.oTablesManagerDataServidor.AddColumnOnlyForFilter(oColumn)

                Case ComponentesDeServidor.Constantes.TiposColegiados.SociedadProfesional 'Sociedades en que está participado por el arquitecto
                    oColumn = New TablesManagerColumn
                    With oColumn
                        .ColumnName = "Id_Colegiado_Sociedad"
                        .TableName = "ARQ_SociedadesColegiados"
                        .IsIdentity = False
                        .Filter = "=" & m_iIColegiado
                    End With
                    Me.oTablesManagerDataServidor.AddColumnOnlyForFilter(oColumn)

                Case ComponentesDeServidor.Constantes.TiposColegiados.SociedadMultidisciplinar 'Sociedades de las que el arquitecto depende del propio arquitecto
                    oColumn = New TablesManagerColumn
                    With oColumn
                        .ColumnName = "Id_Colegiado_Sociedad"
                        .TableName = "ARQ_SociedadesColegiados"
                        .IsIdentity = False
                        .Filter = "=" & m_iIColegiado
                    End With
                    Me.oTablesManagerDataServidor.AddColumnOnlyForFilter(oColumn)

                Case ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos 'Arquitectos de una sociedad
                    oColumn = New TablesManagerColumn
                    With oColumn
                        .ColumnName = "Id_Colegiado"
                        .TableName = "ARQ_SociedadesColegiados"
                        .IsIdentity = False
                        .Filter = "=" & m_iIColegiado
                    End With
                    Me.oTablesManagerDataServidor.AddColumnOnlyForFilter(oColumn)
            End Select

            ' Administrador is written only outside TORNERA, just as it is read only outside
            ' TORNERA.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                oColumn = New TablesManagerColumn
                With oColumn
                    .ColumnName = "Administrador"
                    .IsPK = False
                    .TableName = "ARQ_SociedadesColegiados"
                    .Filter = ""
                    .IsIdentity = False
                End With
                oTablesManagerDataServidor.AddColumn(oColumn)
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try


    End Sub

End Class
