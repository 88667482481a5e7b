' Builds SQL text for lookup queries and fills or refreshes the form's checked lists from two data
' sets: m_dSetTipos holds the catalogs and m_dSetDatosTecnicos holds the document's saved values.
' An item is ticked when its saved row, matched by id, has Valor = 1. The Cargar methods bind a
' catalog table, tick items and, for three lists, rebuild the text box that shows the ticked
' names. The Actualizar methods only repaint ticks on items already bound, so they need a Cargar
' call first. Two more methods fill the active-use list from the surfaces table and the
' housing-use list from application settings.
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex.Arquitectos
Imports Generic
Imports Generic.Resources
Imports Generic.Log.Client
Imports System.Text
Imports Gui.FormsC


Partial Public Class FormDatosTecnicosNuevoCalculoCode

#Region " Constantes, propiedades privadas "

#End Region
#Region "Funciones Privadas"

    ''' <summary>
    ''' Returns SQL text only. Rows are filtered to the current language and, unless it is -1, to
    ''' iIdVersion, and ordered by Orden.
    ''' </summary>
    Private Function sQueryTiposUsos(ByVal iIdVersion As Integer) As String
        Try
            Dim sSQL As New System.Text.StringBuilder
            sSQL.Append("SELECT Tipos_Usos_Supervision_Tecnica.Id_Uso, Tipos_Usos_Supervision_Tecnica_Idiomas.Nombre, ")
            sSQL.Append("Tipos_Usos_Supervision_Tecnica_Idiomas.Nombre_Corto, Tipos_Usos_Supervision_Tecnica.Esfuerzo_Minimo, Tipos_Usos_Supervision_Tecnica.MsMinimo, ")
            sSQL.Append("Tipos_Usos_Supervision_Tecnica.MsMaximo, Tipos_Usos_Supervision_Tecnica.Factor_Escala, Uso_Edificacion, Seguridad, ")
            sSQL.Append("Tipos_Usos_Supervision_Tecnica.orden, Visible, Tipos_Usos_Supervision_Tecnica.Fecha_Inicial, Tipos_Usos_Supervision_Tecnica.Fecha_Final ")
            sSQL.Append("FROM Tipos_Usos_Supervision_Tecnica ")
            sSQL.Append("INNER JOIN Tipos_Usos_Supervision_Tecnica_Idiomas ON Tipos_Usos_Supervision_Tecnica.Id_Uso = Tipos_Usos_Supervision_Tecnica_Idiomas.Id_Uso ")
            ' The language id and, below, iIdVersion are concatenated straight into the SQL text,
            ' so the result is a finished statement with no parameters.
            sSQL.Append("WHERE Tipos_Usos_Supervision_Tecnica_Idiomas.Id_Idioma = " & ResourcesPool.ActualLanguage)

            ' Passing -1 adds no version condition.
            If (iIdVersion <> -1) Then
                sSQL.Append(" AND Tipos_Usos_Supervision_Tecnica.id_version =  " & iIdVersion)
            Else
            End If
            sSQL.Append(" ORDER BY Orden ")

            ' Every method in this file handles errors the same way: a LogSavedException passes
            ' through unchanged, and any other exception is logged remotely and replaced, so
            ' callers only get LogSavedException.
            Return sSQL.ToString
        Catch ex As Log.LogSavedException

            ' This exception has already been logged, so it is rethrown without logging it a
            ' second time.
            Throw ex
        Catch ex As Exception

            ' The original exception is logged here, and only a bare LogSavedException goes up to
            ' the caller.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns SQL that selects the TIPOS_documentos_titulos row with this id only if the id is
    ''' also in the comma-separated list sIdTipos. An empty result therefore means "not in the
    ''' list". For example, sIdTipos " 3,5 " with id "5" gives one row, and id "4" gives none.
    ''' Despite its i prefix, the id parameter is a String and is inserted as it is.
    ''' </summary>
    Private Function sQueryEstaIdTipoDocumentoTituloEnTipos(ByVal iIdTipoDocumentoTitulo As String, ByVal sIdTipos As String) As String
        Try
            ' 168 is only the starting capacity, and the builder grows if the text is longer.
            Dim sSQL As New System.Text.StringBuilder(168)

            sSQL.Append("SELECT *  ")
            sSQL.Append(" FROM  TIPOS_documentos_titulos ")
            sSQL.Append(" WHERE ")
            ' Trim only removes spaces around the whole list, and the list is inserted into IN
            ' (...) exactly as given.
            sSQL.Append(" TIPOS_Documentos_Titulos.id_tipo_documento_titulo  in (" & sIdTipos.Trim & ")")
            sSQL.Append(" AND TIPOS_Documentos_Titulos.id_tipo_documento_titulo= " & iIdTipoDocumentoTitulo.ToString)


            Return sSQL.ToString
        Catch ex As Log.LogSavedException
            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Returns SQL for the three level columns of the given typology.
    ''' </summary>
    Private Function sQueryTiposDeTipologia(ByVal id_tipologia_expediente As Integer) As String
        Try
            Dim sSQL As New System.Text.StringBuilder(168)

            sSQL.Append("SELECT T.Nivel1, T.Nivel2, T.Nivel3   ")
            sSQL.Append(" FROM Tipos_Expedientes_Tipologias T")
            sSQL.Append(" WHERE ")
            sSQL.Append(" T.Id_Tipologia = " & id_tipologia_expediente.ToString)
            ' Only rows with no end date are returned, so closed rows of the same typology are
            ' skipped.
            sSQL.Append(" AND T.Fecha_Final Is Null ")


            Return sSQL.ToString
        Catch ex As Log.LogSavedException
            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Produces exactly the same SQL text as sQueryEstaIdTipoDocumentoTituloEnTipos for the same
    ''' arguments.
    ''' </summary>
    Private Function sQueryEstaIdTipoDocumentoTituloEnIdTipos(ByVal iIdTipoDocumentoTitulo As String, ByVal sIdTipos As String) As String
        Try
            Dim sSQL As New System.Text.StringBuilder(168)

            sSQL.Append("SELECT *  ")
            sSQL.Append(" FROM  TIPOS_documentos_titulos ")
            sSQL.Append(" WHERE ")
            sSQL.Append(" TIPOS_Documentos_Titulos.id_tipo_documento_titulo  in (" & sIdTipos.Trim & ")")
            sSQL.Append(" AND TIPOS_Documentos_Titulos.id_tipo_documento_titulo= " & iIdTipoDocumentoTitulo.ToString)


            Return sSQL.ToString
        Catch ex As Log.LogSavedException
            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Carga los items en el checkList de Documentación parcial visada
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CargarCheckListDocumentacionVisada()
        Try
            ' Layout is suspended while the list is unbound and bound again, and it resumes before
            ' the tick loop.
            Me.m_oFrm.checkedListDocumentacionVisada.SuspendLayout()

            ' DataSource is cleared before Items.Clear because WinForms rejects changes to Items
            ' while a data source is set.
            Me.m_oFrm.checkedListDocumentacionVisada.DataSource = Nothing
            Me.m_oFrm.checkedListDocumentacionVisada.Items.Clear()

            ' Unlike the other load methods, this binds the catalog table itself, not a copy, so
            ' the list reads the shared table in m_dSetTipos.
            Me.m_oFrm.checkedListDocumentacionVisada.DataSource = Me.m_dSetTipos.Tables(TABLA_TIPOS_DOCUMENTACION_PARCIAL)

            Me.m_oFrm.checkedListDocumentacionVisada.DisplayMember = "Nombre"
            ' This column name must match the filter column used below, because the bound value is
            ' the key looked up in the saved table.
            Me.m_oFrm.checkedListDocumentacionVisada.ValueMember = "Id_Documentacion_Parcial"

            Me.m_oFrm.checkedListDocumentacionVisada.ResumeLayout()

            Dim dataRowChecks() As DataRow

            Dim i, codigo As Integer
            For i = 0 To Me.m_oFrm.checkedListDocumentacionVisada.Items.Count - 1

                ' Each item is a DataRowView of the bound table, so indexing it by column name
                ' reads that row's id.
                codigo = Me.m_oFrm.checkedListDocumentacionVisada.Items(i)("Id_Documentacion_Parcial")
                'Pintar los checkboxes que han sido guardados previamente
                dataRowChecks = Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_DOC_PARCIAL_VISADA).Select("Id_Documentacion_Parcial = " & codigo)

                ' Items with no saved row are left alone, which after a fresh bind means they stay
                ' unchecked.
                If dataRowChecks.Length > 0 Then
                    ' An item is checked only when the first matching saved row has Valor 1, and
                    ' any other value clears it.
                    If dataRowChecks.GetLength(0) > 0 AndAlso CInt(dataRowChecks(0)("Valor")) = 1 Then
                        Me.m_oFrm.checkedListDocumentacionVisada.SetItemCheckState(i, System.Windows.Forms.CheckState.Checked)
                    Else
                        Me.m_oFrm.checkedListDocumentacionVisada.SetItemCheckState(i, System.Windows.Forms.CheckState.Unchecked)
                    End If
                End If
            Next

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Marcar las Documentacion parcial Visada
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ActualizarCheckedListDocumentacionVisada()
        ' Repaints the ticks on the list already bound by CargarCheckListDocumentacionVisada,
        ' using the current saved table. It does nothing when the data set or the table is
        ' missing.
        Try

            ' Tables(name) returns Nothing for an unknown name, so this guard skips the repaint
            ' instead of failing on Select.
            If (Not Me.m_dSetDatosTecnicos Is Nothing) AndAlso (Not Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_DOC_PARCIAL_VISADA) Is Nothing) Then

                Dim dataRowChecks() As DataRow
                Dim i, codigo As Integer
                For i = 0 To Me.m_oFrm.checkedListDocumentacionVisada.Items.Count - 1

                    codigo = Me.m_oFrm.checkedListDocumentacionVisada.Items(i)("Id_Documentacion_Parcial")
                    'Pintar los checkboxes que han sido guardados previamente
                    dataRowChecks = Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_DOC_PARCIAL_VISADA).Select("Id_Documentacion_Parcial = " & codigo)
                    ' Unlike the load method, an item without a saved row is explicitly unchecked
                    ' here, so this method overwrites any tick the user made.
                    If dataRowChecks.Length > 0 AndAlso CInt(dataRowChecks(0)("Valor")) = 1 Then
                        Me.m_oFrm.checkedListDocumentacionVisada.SetItemCheckState(i, System.Windows.Forms.CheckState.Checked)
                    Else
                        Me.m_oFrm.checkedListDocumentacionVisada.SetItemCheckState(i, System.Windows.Forms.CheckState.Unchecked)
                    End If
                Next
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Marcar las Reformas Parciales
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ActualizarCheckedListReformasParciales()
        ' Repaints the partial-reform ticks on the bound list, using the same rules as the visa
        ' repaint.
        Try

            If (Not Me.m_dSetDatosTecnicos Is Nothing) AndAlso (Not Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES) Is Nothing) Then

                Dim dataRowChecks() As DataRow
                Dim i, codigo As Integer
                For i = 0 To Me.m_oFrm.checkedListReformasParciales.Items.Count - 1

                    codigo = Me.m_oFrm.checkedListReformasParciales.Items(i)("Id_Reforma_Parcial")
                    'Pintar los checkboxes que han sido guardados previamente
                    dataRowChecks = Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES).Select("Id_Reforma_Parcial = " & codigo)
                    If dataRowChecks.Length > 0 AndAlso CInt(dataRowChecks(0)("Valor")) = 1 Then
                        ' SelectedValue moves along with each ticked item, so after the loop the
                        ' selection rests on the last ticked item in list order.
                        Me.m_oFrm.checkedListReformasParciales.SelectedValue = codigo
                        Me.m_oFrm.checkedListReformasParciales.SetItemCheckState(i, System.Windows.Forms.CheckState.Checked)
                    Else
                        Me.m_oFrm.checkedListReformasParciales.SetItemCheckState(i, System.Windows.Forms.CheckState.Unchecked)
                    End If
                Next
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Marcar las Reformas Parciales Instalaciones 
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ActualizarCheckedListReformasParcialesinstalaciones()
        ' Repaints the installation ticks. The list is keyed by Id_Reforma_Parcial_Instalacion,
        ' the column name set by CargarCheckListReformasParcialesInstalaciones.
        Try

            If (Not Me.m_dSetDatosTecnicos Is Nothing) AndAlso (Not Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES) Is Nothing) Then

                Dim dataRowChecks() As DataRow
                Dim i, codigo As Integer
                For i = 0 To Me.m_oFrm.CheckedListTiposInstalaciones.Items.Count - 1

                    ' This column exists only because the load method renamed the first column of
                    ' its copy, so this must run after that load.
                    codigo = Me.m_oFrm.CheckedListTiposInstalaciones.Items(i)("Id_Reforma_Parcial_Instalacion")
                    'Pintar los checkboxes que han sido guardados previamente
                    dataRowChecks = Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES).Select("Id_Reforma_Parcial_Instalacion = " & codigo)
                    If dataRowChecks.Length > 0 AndAlso CInt(dataRowChecks(0)("Valor")) = 1 Then
                        Me.m_oFrm.CheckedListTiposInstalaciones.SetItemCheckState(i, System.Windows.Forms.CheckState.Checked)
                    Else
                        Me.m_oFrm.CheckedListTiposInstalaciones.SetItemCheckState(i, System.Windows.Forms.CheckState.Unchecked)
                    End If
                Next
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Repaints the singular-element ticks, and it relies on the Id_elemento_singular column name
    ''' given by CargarCheckListElementosSingulares.
    ''' </summary>
    Friend Sub ActualizarCheckedListElementosSingulares()
        Try

            If (Not Me.m_dSetDatosTecnicos Is Nothing) AndAlso (Not Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES) Is Nothing) Then

                Dim dataRowChecks() As DataRow
                Dim i, codigo As Integer
                For i = 0 To Me.m_oFrm.CheckedListElementosSingulares.Items.Count - 1

                    ' Reads the id of each bound item, and an item with no saved row or a Valor
                    ' other than 1 ends up unchecked.
                    codigo = Me.m_oFrm.CheckedListElementosSingulares.Items(i)("Id_elemento_singular")
                    'Pintar los checkboxes que han sido guardados previamente
                    dataRowChecks = Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Select("Id_elemento_singular = " & codigo)
                    If dataRowChecks.Length > 0 AndAlso CInt(dataRowChecks(0)("Valor")) = 1 Then
                        Me.m_oFrm.CheckedListElementosSingulares.SetItemCheckState(i, System.Windows.Forms.CheckState.Checked)
                    Else
                        Me.m_oFrm.CheckedListElementosSingulares.SetItemCheckState(i, System.Windows.Forms.CheckState.Unchecked)
                    End If
                Next
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Binds a copy of the singular-element catalog, ticks the saved items, and lists the ticked
    ''' names in TxtElementosSingulares. Unlike the Actualizar methods, it does not check that the
    ''' saved table exists, so a missing table raises an error that ends up as LogSavedException.
    ''' </summary>
    Private Sub CargarCheckListElementosSingulares()
        Try
            Me.m_oFrm.CheckedListElementosSingulares.DataSource = Nothing
            Me.m_oFrm.CheckedListElementosSingulares.Items.Clear()
            Dim dataRowChecks() As DataRow
            Dim estadoCheck As Boolean
            Dim i, codigo As Integer

            Dim datatableElementosSingulares As DataTable
            ' A copy is taken so that renaming its first column does not change the shared catalog
            ' table in m_dSetTipos.
            datatableElementosSingulares = Me.m_dSetTipos.Tables(TABLA_TIPOS_ELEMENTOS_SINGULARES).Copy
            ' The first column is renamed so that ValueMember, the item lookup and the saved-table
            ' filter all use the same name.
            datatableElementosSingulares.Columns(0).ColumnName = "Id_elemento_singular"

            Me.m_oFrm.CheckedListElementosSingulares.DataSource = datatableElementosSingulares

            Me.m_oFrm.CheckedListElementosSingulares.DisplayMember = "Nombre"
            Me.m_oFrm.CheckedListElementosSingulares.ValueMember = "Id_elemento_singular"

            ' The summary text is cleared here and rebuilt only from the items found ticked in the
            ' loop.
            Me.m_oFrm.TxtElementosSingulares.Text = ""

            For i = 0 To Me.m_oFrm.CheckedListElementosSingulares.Items.Count - 1

                codigo = Me.m_oFrm.CheckedListElementosSingulares.Items(i)("Id_elemento_singular")
                'Pintar los checkboxes que han sido guardados previamente
                dataRowChecks = Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Select("Id_elemento_singular = " & codigo)
                ' Example: with items A (Valor 1), B (no saved row) and C (Valor 1), the ticks
                ' become true, false, true and the text becomes "A" CR LF "C" CR LF.
                If dataRowChecks.Length > 0 Then
                    If CInt(dataRowChecks(0)("Valor")) = 1 Then
                        ' Each ticked name is followed by CR LF, so the text keeps a trailing line
                        ' break.
                        Me.m_oFrm.TxtElementosSingulares.Text = Me.m_oFrm.TxtElementosSingulares.Text & Me.m_oFrm.CheckedListElementosSingulares.Items(i)("Nombre") & Chr(13) & Chr(10)
                        estadoCheck = True
                    Else
                        estadoCheck = False
                    End If
                Else
                    estadoCheck = False
                End If
                Me.m_oFrm.CheckedListElementosSingulares.SetItemChecked(i, estadoCheck)    'Le Paso el estado para pintar el valor del Checks modificado anteriormente
            Next
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Does the same as the singular-element load, but for partial reforms, with
    ''' txtReformasParciales as the summary and the selection moved to each ticked item.
    ''' </summary>
    Private Sub CargarCheckListReformasParciales()
        Try
            Me.m_oFrm.checkedListReformasParciales.DataSource = Nothing
            Me.m_oFrm.checkedListReformasParciales.Items.Clear()
            Dim dataRowChecks() As DataRow
            Dim estadoCheck As Boolean
            Dim i, codigo As Integer

            Dim datatableReformas As DataTable
            ' A copy is renamed for the same reason as in the singular-element load, so the
            ' catalog table keeps its own column name.
            datatableReformas = Me.m_dSetTipos.Tables(TABLA_TIPOS_REFORMAS_PARCIALES).Copy
            datatableReformas.Columns(0).ColumnName = "Id_Reforma_Parcial"

            Me.m_oFrm.checkedListReformasParciales.DataSource = datatableReformas

            Me.m_oFrm.checkedListReformasParciales.DisplayMember = "Nombre"
            Me.m_oFrm.checkedListReformasParciales.ValueMember = "Id_Reforma_Parcial"

            Me.m_oFrm.txtReformasParciales.Text = "" 'Inicializo el texto del tipo de reforma parcial 

            For i = 0 To Me.m_oFrm.checkedListReformasParciales.Items.Count - 1

                codigo = Me.m_oFrm.checkedListReformasParciales.Items(i)("Id_Reforma_Parcial")
                'Pintar los checkboxes que han sido guardados previamente
                dataRowChecks = Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES).Select("Id_Reforma_Parcial = " & codigo)
                If dataRowChecks.Length > 0 Then
                    If CInt(dataRowChecks(0)("Valor")) = 1 Then
                        ' After the loop, the selection is left on the last ticked reform.
                        Me.m_oFrm.checkedListReformasParciales.SelectedValue = codigo
                        ' Each ticked reform name is followed by CR LF, so the text ends with a
                        ' line break when anything was ticked.
                        Me.m_oFrm.txtReformasParciales.Text = Me.m_oFrm.txtReformasParciales.Text & Me.m_oFrm.checkedListReformasParciales.Items(i)("Nombre") & Chr(13) & Chr(10)
                        estadoCheck = True
                    Else
                        estadoCheck = False
                    End If
                Else
                    estadoCheck = False
                End If
                Me.m_oFrm.checkedListReformasParciales.SetItemChecked(i, estadoCheck)    'Le Paso el estado para pintar el valor del Checks modificado anteriormente
            Next
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Binds the installation catalog copy, ticks the saved items, and writes the ticked names into
    ''' txtTiposInstalaciones separated by ", ". A line break follows names at odd list positions.
    ''' </summary>
    Private Sub CargarCheckListReformasParcialesInstalaciones()
        Try
            Me.m_oFrm.CheckedListTiposInstalaciones.DataSource = Nothing
            Me.m_oFrm.CheckedListTiposInstalaciones.Items.Clear()
            Dim dataRowChecks() As DataRow
            Dim estadoCheck As Boolean
            Dim i, codigo As Integer

            Dim datatableInstalaciones As DataTable
            ' The renamed copy gives the Id_Reforma_Parcial_Instalacion column that the refresh
            ' method also uses.
            datatableInstalaciones = Me.m_dSetTipos.Tables(TABLA_TIPOS_REFORMAS_PARCIALES_INSTALACIONES).Copy
            datatableInstalaciones.Columns(0).ColumnName = "Id_Reforma_Parcial_Instalacion"

            Me.m_oFrm.CheckedListTiposInstalaciones.DataSource = datatableInstalaciones
            Me.m_oFrm.CheckedListTiposInstalaciones.DisplayMember = "Nombre"
            Me.m_oFrm.CheckedListTiposInstalaciones.ValueMember = "Id_Reforma_Parcial_Instalacion"

            Me.m_oFrm.txtTiposInstalaciones.Text = ""

            For i = 0 To Me.m_oFrm.CheckedListTiposInstalaciones.Items.Count - 1

                codigo = Me.m_oFrm.CheckedListTiposInstalaciones.Items(i)("Id_Reforma_Parcial_Instalacion")
                'Pintar los checkboxes que han sido guardados previamente
                dataRowChecks = Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES).Select("Id_Reforma_Parcial_Instalacion = " & codigo)
                If dataRowChecks.Length > 0 Then

                    If CInt(dataRowChecks(0)("Valor")) = 1 Then
                        ' Every ticked name gets ", " here, and the last one is removed after the
                        ' loop.
                        Me.m_oFrm.txtTiposInstalaciones.Text = Me.m_oFrm.txtTiposInstalaciones.Text & Me.m_oFrm.CheckedListTiposInstalaciones.Items(i)("Nombre") & ", "

                        ' The break depends on the item's list position, not on how many items are
                        ' ticked. For example, with A, B and C ticked at positions 0, 1 and 2, the
                        ' loop builds "A, B, " CR LF "C, ", and the trim gives "A, B, " CR LF "C".
                        If Not i Mod 2 = 0 Then
                            Me.m_oFrm.txtTiposInstalaciones.Text &= vbCrLf
                        End If

                        estadoCheck = True
                    Else
                        estadoCheck = False
                    End If
                Else
                    estadoCheck = False
                End If

                Me.m_oFrm.CheckedListTiposInstalaciones.SetItemChecked(i, estadoCheck)    'Le Paso el estado para pintar el valor del Checks modificado anteriormente
            Next

            If Me.m_oFrm.txtTiposInstalaciones.Text <> "" Then
                ' Drops any trailing line break and then the last ", " the loop appended. It runs only
                ' when something was appended, so Substring never gets a negative length.
                Me.m_oFrm.txtTiposInstalaciones.Text = Me.m_oFrm.txtTiposInstalaciones.Text.TrimEnd(ControlChars.Cr, ControlChars.Lf)
                Me.m_oFrm.txtTiposInstalaciones.Text = Me.m_oFrm.txtTiposInstalaciones.Text.Substring(0, Me.m_oFrm.txtTiposInstalaciones.Text.Length - 2)
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Fills m_UsosActivos with each distinct short use name from the surface rows that have no
    ''' deletion date. It falls back to the catalog's visible uses only when the surfaces table has
    ''' no rows at all.
    ''' </summary>
    Private Sub CargaUsosDocumento()
        Try
            Dim drUso As DataRow
            ' The list is rebuilt on each call, so earlier contents are discarded.
            m_UsosActivos = New ArrayList()
            For Each drUso In m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows
                If drUso("Fecha_Eliminacion") Is DBNull.Value Then
                    ' Contains compares the boxed values with Equals, so the same short name is
                    ' added only once.
                    If Not m_UsosActivos.Contains(drUso("Uso_Corto")) Then
                        m_UsosActivos.Add(drUso("Uso_Corto"))
                    End If
                End If
            Next
            ' Si no hay usos previos pondremos la relación que aparece por defecto en la tabla de tipos
            If m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows.Count = 0 Then
                Dim drUsosTipo() As DataRow
                ' This fallback is skipped when the table has rows but all of them are deleted,
                ' and in that case the list stays empty.
                drUsosTipo = m_dSetTipos.Tables(TABLA_TIPOS_USO).Select("Orden>0 AND Visible=1")
                If drUsosTipo.GetLength(0) > 0 Then
                    Dim i As Integer
                    For i = 0 To drUsosTipo.GetLength(0) - 1
                        ' Catalog names are added without the duplicate check used for surface
                        ' rows.
                        m_UsosActivos.Add(drUsosTipo(i)("Nombre_corto"))
                    Next i
                End If
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Fills m_UsosVivienda from a semicolon-separated application setting, replacing any earlier
    ''' list.
    ''' </summary>
    Private Sub CargaUsosVivienda()
        Try
            ' If the setting is missing, sUsos is Nothing and Split throws, and that error is
            ' logged and rethrown as LogSavedException.
            Dim sUsos As String = System.Configuration.ConfigurationSettings.AppSettings(KEY_USO_VIVIENDA)
            ' Pieces are kept as they are, with no trimming, so "A; B;" gives "A", " B" and an
            ' empty string.
            Dim aNomUsos As String() = sUsos.Split(";"c)

            m_UsosVivienda = New ArrayList()
            For Each NomUso As String In aNomUsos
                m_UsosVivienda.Add(NomUso)
            Next
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

End Class
