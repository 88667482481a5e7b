' Drives a form where the documents of one expediente are assigned a visador and a titular in an
' editable grid. On load the controller fetches a DataSet from the RegistroDocumental server
' component, binds its DocumentosTitulares table to the grid and turns three columns into
' drop-downs fed by the Documentos and UsuariosConFuncionalidad tables of the same DataSet. On
' save it checks the rows against that table, then sends the whole table back to the server.
' Refresh commits the current cell, reloads the DataSet and rebuilds the grid, so the DataSet
' field is replaced on each load and the grid binding must follow it.
Imports Generic
Imports Gui
Imports Gui.Forms
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports Syncfusion.Windows.Forms.Grid

Public Class FormDocumentosTitularesCode


   ''' <summary>
   ''' Form whose grid and buttons this class drives; every method reaches the UI through it.
   ''' </summary>
   Private m_oForm As FormDocumentosTitulares
   ''' <summary>
   ''' Holds the tables DocumentosTitulares, Documentos and UsuariosConFuncionalidad; it is null
   ''' until CargarDataSetDocumentosTitulares runs, and Configura_Columnas_Grid reads all three.
   ''' </summary>
   Private m_dSetDocumentosTitulares As DataSet

   Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

   ''' <summary>
   ''' Taken from the form once in the constructor, so the form's IdExpediente must be set before
   ''' this class is built.
   ''' </summary>
   Private m_iIdExpediente As Integer
   Private m_iIdDocumento As Integer
   Private Const Y_INICIAL_GRID As Integer = 40

   ''' <summary>
   ''' Zero-based positions of the bound data columns; grid Item calls add one to reach the matching
   ''' grid column, and Binder.InternalColumns indexes use the same numbers (1 = document, 2 =
   ''' visador, 3 = titular).
   ''' </summary>
   Private Enum Columnas
      Fecha_Visado
      id_objeto_Workflow
      id_entidad_visador
      id_Entidad_Titular
      Fecha_Inicial
      Fecha_Final
   End Enum

   ''' <summary>
   ''' Ties the controller to its form and gives the form an id built from the expediente, e.g.
   ''' expediente 45 gives "TextDocumentosTitulares 45".
   ''' </summary>
   Public Sub New(ByRef frmFormDocumentosTitulares As FormDocumentosTitulares)

      MyBase.New()

      Dim sTempFormId As String

      Try
         m_oForm = frmFormDocumentosTitulares
         m_iIdExpediente = m_oForm.IdExpediente

         sTempFormId = "TextDocumentosTitulares " + m_iIdExpediente.ToString
         m_oForm.FormId = sTempFormId

      Catch ex As Generic.Log.LogSavedException
         Throw ex
      Catch ex As System.Exception
         Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New Log.LogSavedException
      End Try

   End Sub

   ''' <summary>
   ''' Puts the form in edit mode, loads and binds the data, sets the caption to the resource text
   ''' plus the expediente code, and enables saving only for users with Visado or EdicionRegistro
   ''' permission.
   ''' </summary>
   Friend Sub FormDocumentosTitulares_Load()

      Try

      
         m_oForm.ChangeDisplayMode(DisplayModes.Edit)

         ' Must run before the grid setup, which binds and reads the tables of the DataSet this
         ' call fills.
         CargarDataSetDocumentosTitulares()

         Configura_Columnas_Grid()

         m_oForm.Text = Generic.Resources.ResourcesPool.GetString("TextDocumentosTitulares") + " " + m_oForm.ExpedienteCodigo

         ' Si tiene permiso de ver el visado permite acceder al documento.
         If PermisosUsuario.TienePermisosPara(SolteVan.EvlaRex.Seguridad.Permisos.Funcionalidades.Visado) _
             Or PermisosUsuario.TienePermisosPara(SolteVan.EvlaRex.Seguridad.Permisos.Funcionalidades.EdicionRegistro) Then
            m_oForm.buttonGuardar.Enabled = True
         Else
            m_oForm.buttonGuardar.Enabled = False
         End If

      Catch ex As Generic.Log.LogSavedException
         Throw ex
      Catch ex As System.Exception
         Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New Log.LogSavedException
      End Try

   End Sub

   ''' <summary>
   ''' Menu handler; any failure reaches the caller as LogSavedException.
   ''' </summary>
   Friend Sub MenuRefrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)

      Try

         Refrescar()

      Catch ex As Generic.Log.LogSavedException
         Throw ex
      Catch ex As System.Exception
         Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New Log.LogSavedException
      End Try

   End Sub

   ''' <summary>
   ''' Binds the DocumentosTitulares table and sets the cell type, choice list and width of each
   ''' column; it runs on load and again after each refresh, against whichever DataSet is current.
   ''' </summary>
   Private Sub Configura_Columnas_Grid()

      Try

         With m_oForm.GridDocumentosTitulares
            Dim sUsuarios As String = "UsuariosConFuncionalidad"
            ' Repainting is held off until EndUpdate(True) so the grid is drawn once after all
            ' settings change.
            .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
            .ChangeDisplayMode(DisplayModes.Edit)
            .EnableAddNew = True
            .EnableEdit = True
            .EnableRemove = True

            m_oForm.GridDocumentosTitulares.Bind(m_dSetDocumentosTitulares.Tables("DocumentosTitulares"))

            .SetColumnCellType(Columnas.Fecha_Visado, WinDataGrid.CellTypes.[Static])

            .SetColumnCellType(Columnas.id_objeto_Workflow, WinDataGrid.CellTypes.ComboBox)
            .SetColumnCellType(Columnas.id_entidad_visador, WinDataGrid.CellTypes.ComboBox)
            .SetColumnCellType(Columnas.id_Entidad_Titular, WinDataGrid.CellTypes.ComboBox)
            .SetColumnCellType(Columnas.Fecha_Inicial, WinDataGrid.CellTypes.MonthCalendar)
            .SetColumnCellType(Columnas.Fecha_Final, WinDataGrid.CellTypes.MonthCalendar)

            ' Document column: shows Titulo but stores the integer id_objeto_unico_Workflow;
            ' ExclusiveChoiceList rejects values not in the list.
            .Binder.InternalColumns(1).StyleInfo.DataSource = m_dSetDocumentosTitulares.Tables("Documentos")
            .Binder.InternalColumns(1).StyleInfo.DisplayMember = m_dSetDocumentosTitulares.Tables("Documentos").Columns("Titulo").ColumnName
            .Binder.InternalColumns(1).StyleInfo.ValueMember = m_dSetDocumentosTitulares.Tables("Documentos").Columns("id_objeto_unico_Workflow").ColumnName
            .Binder.InternalColumns(1).StyleInfo.CellValueType = Type.GetType("System.Int32")
            .Binder.InternalColumns(1).StyleInfo.ExclusiveChoiceList = True

            ' Visador and titular columns share the same user list, showing id_nombre_usuario and
            ' storing the integer id_entidad.
            .Binder.InternalColumns(2).StyleInfo.DataSource = m_dSetDocumentosTitulares.Tables(sUsuarios)
            .Binder.InternalColumns(2).StyleInfo.DisplayMember = m_dSetDocumentosTitulares.Tables(sUsuarios).Columns("id_nombre_usuario").ColumnName
            .Binder.InternalColumns(2).StyleInfo.ValueMember = m_dSetDocumentosTitulares.Tables(sUsuarios).Columns("id_entidad").ColumnName
            .Binder.InternalColumns(2).StyleInfo.CellValueType = Type.GetType("System.Int32")
            .Binder.InternalColumns(2).StyleInfo.ExclusiveChoiceList = True

            .Binder.InternalColumns(3).StyleInfo.DataSource = m_dSetDocumentosTitulares.Tables("UsuariosConFuncionalidad")
            .Binder.InternalColumns(3).StyleInfo.DisplayMember = m_dSetDocumentosTitulares.Tables(sUsuarios).Columns("id_nombre_usuario").ColumnName
            .Binder.InternalColumns(3).StyleInfo.ValueMember = m_dSetDocumentosTitulares.Tables(sUsuarios).Columns("id_entidad").ColumnName
            .Binder.InternalColumns(3).StyleInfo.CellValueType = Type.GetType("System.Int32")
            .Binder.InternalColumns(3).StyleInfo.ExclusiveChoiceList = True

            ' Widths are set per grid column, 1 to 6, matching data columns 0 to 5 under the
            ' one-column offset.
            .Model.ColWidths(1) = 85
            .Model.ColWidths(3) = 125
            .Model.ColWidths(2) = 250
            .Model.ColWidths(4) = 125
            .Model.ColWidths(5) = 85
            .Model.ColWidths(6) = 85
            ' Hides grid column 1, which under the offset is Fecha_Visado, so its width above does
            ' not show.
            .SetColHidden(1, 1, True)
            .ChangeLanguage(Generic.Resources.ResourcesPool.Manager)

            .BorderStyle = BorderStyle.FixedSingle

            .EndUpdate(True)
         End With

      Catch ex As Generic.Log.LogSavedException
         Throw ex
      Catch ex As System.Exception
         Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New Log.LogSavedException
      End Try

   End Sub

   ''' <summary>
   ''' Checks each row and stops at the first failure with a message; only if all rows pass is the
   ''' table sent to the server with the connected user.
   ''' </summary>
   Friend Sub buttonGuardar_Click()


      Dim Doc As ComponentesDeServidor.RegistroDocumental.Documento
      Try
         Doc = New ComponentesDeServidor.RegistroDocumental.Documento
         Dim x As Integer
         Dim bGrabar As Boolean
         bGrabar = True
         With m_oForm.GridDocumentosTitulares
            ' Comprueba que no hay visados repetidos
            For x = 0 To (.Binder.RecordCount - 1)
               ' Reads the row's visador and document texts from the grid and looks for a second
               ' table row with the same pair.
               If CompruebaDocumentoVisadorRepetido(.Item(x + 1, Columnas.id_entidad_visador + 1).Text, .Item(x + 1, Columnas.id_objeto_Workflow + 1).Text) Then
                  WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageDocumentoVisadorRepetido"))
                  bGrabar = False
                  Exit For
               End If
               ' A document may appear on several rows, but all of them must carry the same
               ' titular.
               If CompruebaDocumentoVariosTitulares(.Item(x + 1, Columnas.id_objeto_Workflow + 1).Text) Then
                  WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageDocumentoVariosTitulares"))
                  bGrabar = False
                  Exit For
               End If


            Next
         End With

         If bGrabar Then
            ' The wait cursor is reset here on success and in both Catch blocks, since an
            ' exception skips the line after the server call.
            m_oForm.Cursor = Cursors.WaitCursor
            Doc.ActualizaDocumentosDeExpedienteWorkflowTitularidadObjeto(m_dSetDocumentosTitulares.Tables("DocumentosTitulares"), _
                                                                         New Object() {EstadoDeUsuario.UsuarioConectado})
            ' Marks every row Unchanged after the server accepts the table, so the next save
            ' starts from the saved state.
            m_dSetDocumentosTitulares.Tables("DocumentosTitulares").AcceptChanges()
            m_oForm.Cursor = Cursors.Default
         End If

      Catch ex As Generic.Log.LogSavedException
         m_oForm.Cursor = Cursors.Default
         Throw ex
      Catch ex As System.Exception
         m_oForm.Cursor = Cursors.Default
         Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New Log.LogSavedException
      Finally
         Doc = Nothing
      End Try

   End Sub

   ''' <summary>
   ''' Closes the form without saving; unsaved grid edits are dropped.
   ''' </summary>
   Friend Sub buttoncancelar_Click()
      Try
         m_oForm.Close()
      Catch ex As Generic.Log.LogSavedException
         m_oForm.Cursor = Cursors.Default
         Throw ex
      Catch ex As System.Exception
         m_oForm.Cursor = Cursors.Default
         Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New Log.LogSavedException

      Finally

      End Try
   End Sub

   ''' <summary>
   ''' Replaces the whole DataSet with a fresh server copy for this expediente and the user's
   ''' delegation; anything bound to the old one must be rebound.
   ''' </summary>
   Private Sub CargarDataSetDocumentosTitulares()

      Dim Doc As ComponentesDeServidor.RegistroDocumental.Documento

      Try

         Doc = New ComponentesDeServidor.RegistroDocumental.Documento

         ' Carga el DataSet de Documentos Titulares
         m_dSetDocumentosTitulares = Doc.dSetGetDocumentosDeExpedienteTitulares(m_iIdExpediente, EstadoDeUsuario.CodigoDelegacion)

      Catch ex As Generic.Log.LogSavedException
         Throw ex
      Catch ex As System.Exception
         Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New Log.LogSavedException
      Finally
         Doc = Nothing
      End Try

   End Sub

   ''' <summary>
   ''' Sets ShowButtons to Show for every cell drawn, so combo and calendar buttons appear in all
   ''' cells, not only the current one.
   ''' </summary>
   Friend Sub GridDocumentosTitulares_PrepareViewStyleInfo(ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)

      Try


         e.Style.ShowButtons = GridShowButtons.Show

      Catch ex As Generic.Log.LogSavedException
         Throw ex
      Catch ex As System.Exception
         Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New Log.LogSavedException
      End Try

   End Sub

   ''' <summary>
   ''' The pending cell edit is committed first, then the data is reloaded and the grid rebuilt
   ''' against the new DataSet.
   ''' </summary>
   Private Sub Refrescar()

      Try

         m_oForm.GridDocumentosTitulares.CurrentCell.ConfirmChanges()

         CargarDataSetDocumentosTitulares()
         Configura_Columnas_Grid()

      Catch ex As Generic.Log.LogSavedException
         Throw ex
      Catch ex As System.Exception
         Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New Log.LogSavedException


      End Try

   End Sub

   ''' <summary>
   ''' A new row with no start date gets today's date in short date format. Item takes grid
   ''' columns, one past the data columns, so Columnas.Fecha_Final here is the Fecha_Inicial cell,
   ''' which the server needs on every row (Fecha_Final may stay empty).
   ''' </summary>
   Friend Sub Grid_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)

      Try

         With m_oForm.GridDocumentosTitulares
            If .Item(e.RowIndex, Columnas.Fecha_Final).Text = "" Then
               .Item(e.RowIndex, Columnas.Fecha_Final).Text = Now.ToShortDateString
            End If
         End With

      Catch ex As Generic.Log.LogSavedException
         Throw ex
      Catch ex As System.Exception
         Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New Log.LogSavedException
      End Try

   End Sub

   ''' <summary>
   ''' Filters the DocumentosTitulares table on visador and document id; the ids are put straight
   ''' into the filter text, so both must be numeric text.
   ''' </summary>
   Private Function CompruebaDocumentoVisadorRepetido(ByVal sIdEntidarVisador As String, ByVal sIdObjetoWorkflow As String) As Boolean

      Dim aRowsDatos() As DataRow

      Try
         CompruebaDocumentoVisadorRepetido = False
         aRowsDatos = m_dSetDocumentosTitulares.Tables("DocumentosTitulares").Select("id_entidad_Visador=" + sIdEntidarVisador + " And id_objeto_unico_workflow = " + sIdObjetoWorkflow + "")
         ' The row being checked matches itself, so only a count above one means a repeat; e.g.
         ' two rows with visador 7 and document 12 give 2 and return True.
         If aRowsDatos.GetLength(0) > 1 Then
            Return True
         End If

      Catch ex As Generic.Log.LogSavedException
         Throw ex
      Catch ex As System.Exception
         Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New Log.LogSavedException

      End Try

   End Function

   ''' <summary>
   ''' Returns True when rows of one document carry different id_titular values; with no matching
   ''' rows the loop does not run and the result stays False.
   ''' </summary>
   Private Function CompruebaDocumentoVariosTitulares(ByVal sIdObjetoWorkflow As String) As Boolean
      Dim aRowsDatos() As DataRow
      Dim i As Integer

      Try
         CompruebaDocumentoVariosTitulares = False
         'busca los documentos para asegurarte de que son iguales 
         'tendré que registrar el primero que me encuentre y comprobar los demás con el primero que me encuentre.
         aRowsDatos = m_dSetDocumentosTitulares.Tables("DocumentosTitulares").Select("id_objeto_unico_workflow = " + sIdObjetoWorkflow + "")
         Dim sid_Titular As String
         ' Each row is compared with the first match; e.g. titulars 3, 3, 5 give a mismatch on the
         ' third row, and the loop runs to the end either way.
         For i = 0 To aRowsDatos.GetLength(0) - 1
            sid_Titular = aRowsDatos(0)("id_titular")
            If aRowsDatos(i)("id_titular") <> sid_Titular Then
               CompruebaDocumentoVariosTitulares = True
            End If
         Next


      Catch ex As Generic.Log.LogSavedException
         Throw ex
      Catch ex As System.Exception
         Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New Log.LogSavedException

      End Try
   End Function

   ''' <summary>
   ''' Writes the given titular into the titular cell of every grid row whose document cell text
   ''' equals the given id, which keeps all rows of a document on one titular as the save check
   ''' requires.
   ''' </summary>
   Private Sub ActualizaTitularDocumento(ByVal sIdEntidadTitular As String, ByVal sIdObjetoWorkflow As String)

      Try
         Dim i As Integer
         With m_oForm.GridDocumentosTitulares

            For i = 0 To (.Binder.RecordCount - 1)
               If .Item(i + 1, Columnas.id_objeto_Workflow + 1).Text = sIdObjetoWorkflow Then
                  .Item(i + 1, Columnas.id_Entidad_Titular + 1).Text = sIdEntidadTitular
               End If
            Next

         End With

      Catch ex As Generic.Log.LogSavedException
         Throw ex
      Catch ex As System.Exception
         Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New Log.LogSavedException

      End Try
   End Sub

End Class
