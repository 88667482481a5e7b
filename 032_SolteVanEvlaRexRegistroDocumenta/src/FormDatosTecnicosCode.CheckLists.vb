' Fills and refreshes the form's checked lists from a types dataset (m_dSetTipos) and a document
' dataset (m_dSetDatosTecnicos), and builds SQL text for several lookups. Each Cargar method
' unbinds its list, binds it to a type table, then checks an item when the document table holds a
' row for that item's id whose Valor is 1. The matching Actualizar methods rerun only that check
' pass on a list that is already bound. Some loaders also write the checked names into a companion
' text box, and the two Carga methods fill the m_UsosActivos and m_UsosVivienda lists. Every
' method logs unexpected errors remotely and rethrows them as LogSavedException.
#Region " Imports "

Imports System.Configuration
Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources

#End Region

Partial Public Class FormDatosTecnicosCode

#Region " Miembros "

#End Region

#Region " Query's "

	''' <summary>
	''' Builds the usage-type query, joining each type to its name row in the current resource
	''' language; passing -1 as iIdVersion returns types of every version.
	''' </summary>
	Private Function sQueryTiposUsos(ByVal iIdVersion As Integer) As String

		Try

			Dim sbSQL As New Text.StringBuilder

			sbSQL.Append("SELECT Tipos_Usos_Supervision_Tecnica.Id_Uso, Tipos_Usos_Supervision_Tecnica_Idiomas.Nombre, ")
			sbSQL.Append("Tipos_Usos_Supervision_Tecnica_Idiomas.Nombre_Corto, Tipos_Usos_Supervision_Tecnica.Esfuerzo_Minimo, Tipos_Usos_Supervision_Tecnica.MsMinimo, ")
               sbSQL.Append("Tipos_Usos_Supervision_Tecnica.MsMaximo, Tipos_Usos_Supervision_Tecnica.Factor_Escala, Uso_Edificacion, Seguridad, ")
               sbSQL.Append("Tipos_Usos_Supervision_Tecnica.orden, Visible, Tipos_Usos_Supervision_Tecnica.Fecha_Inicial, Tipos_Usos_Supervision_Tecnica.Fecha_Final ")
               sbSQL.Append("FROM Tipos_Usos_Supervision_Tecnica ")
			sbSQL.Append("INNER JOIN Tipos_Usos_Supervision_Tecnica_Idiomas ON Tipos_Usos_Supervision_Tecnica.Id_Uso = Tipos_Usos_Supervision_Tecnica_Idiomas.Id_Uso ")
               ' The language id comes from ResourcesPool.ActualLanguage, so the returned Nombre
               ' and Nombre_Corto follow whatever language is active when the text is built.
               sbSQL.Append("WHERE Tipos_Usos_Supervision_Tecnica_Idiomas.Id_Idioma = " & CStr(ResourcesPool.ActualLanguage))
               ' Any value other than -1 adds an equality filter on id_version; for example, 3
               ' appends " AND Tipos_Usos_Supervision_Tecnica.id_version =  3".
               If iIdVersion <> -1 Then
                   sbSQL.Append(" AND Tipos_Usos_Supervision_Tecnica.id_version =  " & iIdVersion)
               Else

               End If
               ' Rows come back in the Orden column's order, which later code uses through the
               ' Orden>0 filter in CargaUsosDocumento.
               sbSQL.Append(" ORDER BY Orden ")
			Return sbSQL.ToString

		Catch oEx As LogSavedException

			' An exception already logged is rethrown unchanged, so it is not written to the
			' remote log twice; any other exception is logged once below and replaced by
			' LogSavedException, so callers see only that type.
			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Function

	''' <summary>
	''' Returns a query that yields the title-type row only when iIdTipoDocumentoTitulo also appears
	''' in the comma-separated sIdTipos. If it is not in the list, the result set is empty. sIdTipos
	''' is inserted as text, so it must hold at least one id.
	''' </summary>
	Private Function sQueryEstaIdTipoDocumentoTituloEnTipos(ByVal iIdTipoDocumentoTitulo As String, ByVal sIdTipos As String) As String

		Try
			Dim sbSQL As New Text.StringBuilder(168)


			sbSQL.Append("SELECT *  ")

			sbSQL.Append(" FROM  TIPOS_documentos_titulos ")
			sbSQL.Append(" WHERE ")
			sbSQL.Append(" TIPOS_Documentos_Titulos.id_tipo_documento_titulo  in (" & sIdTipos.Trim & ")")
			sbSQL.Append(" AND TIPOS_Documentos_Titulos.id_tipo_documento_titulo= " & iIdTipoDocumentoTitulo.ToString)


			Return sbSQL.ToString

		Catch oEx As LogSavedException

			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Function

	''' <summary>
	''' Returns the Nivel1, Nivel2 and Nivel3 columns for one typology, keeping only rows whose
	''' Fecha_Final is null.
	''' </summary>
	Private Function sQueryTiposDeTipologia(ByVal id_tipologia_expediente As Integer) As String

		Try
			Dim sbSQL As New Text.StringBuilder(168)


			sbSQL.Append("SELECT T.Nivel1, T.Nivel2, T.Nivel3   ")
			sbSQL.Append(" FROM Tipos_Expedientes_Tipologias T")
               sbSQL.Append(" WHERE ")
               sbSQL.Append(" T.Id_Tipologia = " & id_tipologia_expediente.ToString)
               sbSQL.Append(" AND T.Fecha_Final Is Null ")

			Return sbSQL.ToString

		Catch oEx As LogSavedException

			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
       End Function

       ''' <summary>
       ''' Produces the same SQL text as sQueryEstaIdTipoDocumentoTituloEnTipos for the same
       ''' arguments.
       ''' </summary>
       Private Function sQueryEstaIdTipoDocumentoTituloEnIdTipos(ByVal iIdTipoDocumentoTitulo As String, ByVal sIdTipos As String) As String

		Try
			Dim sbSQL As New Text.StringBuilder(168)


			sbSQL.Append("SELECT *  ")

			sbSQL.Append(" FROM  TIPOS_documentos_titulos ")
			sbSQL.Append(" WHERE ")
			sbSQL.Append(" TIPOS_Documentos_Titulos.id_tipo_documento_titulo  in (" & sIdTipos.Trim & ")")
			sbSQL.Append(" AND TIPOS_Documentos_Titulos.id_tipo_documento_titulo= " & iIdTipoDocumentoTitulo.ToString)


			Return sbSQL.ToString

		Catch oEx As LogSavedException

			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Function

#End Region

#Region " Funciones "

	''' <summary>
	''' Binds the list directly to the shared partial-documentation type table, so its rows, not a
	''' copy, back the items; then checks each item whose id has a Valor of 1 in the document table.
	''' </summary>
	Public Sub CargarCheckListDocumentacionVisada()

           Dim iIdDocumentacionParcial As Integer
		Dim arDRows() As DataRow

		Try


			' DataSource is cleared before Items.Clear because WinForms does not allow clearing
			' the Items collection of a list that is still data-bound.
			m_oFrm.checkedListDocumentacionVisada.SuspendLayout()
               m_oFrm.checkedListDocumentacionVisada.DataSource = Nothing
               m_oFrm.checkedListDocumentacionVisada.Items.Clear()

               m_oFrm.checkedListDocumentacionVisada.DataSource = m_dSetTipos.Tables(TABLA_TIPOS_DOCUMENTACION_PARCIAL)
               m_oFrm.checkedListDocumentacionVisada.DisplayMember = "Nombre"
               m_oFrm.checkedListDocumentacionVisada.ValueMember = "Id_Documentacion_Parcial"

               m_oFrm.checkedListDocumentacionVisada.ResumeLayout()

               ' Each bound item is a row view, so the id is read from its
               ' Id_Documentacion_Parcial column and used in a DataTable.Select filter on the
               ' document table.
               For i As Integer = 0 To m_oFrm.checkedListDocumentacionVisada.Items.Count - 1

                   iIdDocumentacionParcial = CInt(m_oFrm.checkedListDocumentacionVisada.Items(i)("Id_Documentacion_Parcial"))
                   arDRows = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_DOC_PARCIAL_VISADA).Select("Id_Documentacion_Parcial = " & iIdDocumentacionParcial)

                   ' When the document has no row for an item, its check state is left as the
                   ' fresh binding set it. Only a first matching row with Valor 1 checks the item;
                   ' any other Valor unchecks it.
                   If arDRows.Length > 0 Then
                       If arDRows.GetLength(0) > 0 AndAlso CInt(arDRows(0).Item("Valor")) = 1 Then
                           m_oFrm.checkedListDocumentacionVisada.SetItemCheckState(i, CheckState.Checked)
                       Else
                           m_oFrm.checkedListDocumentacionVisada.SetItemCheckState(i, CheckState.Unchecked)
                       End If
                   End If

               Next


		Catch oEx As LogSavedException
			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub


	''' <summary>
	''' Rechecks the already bound list against the current document data without rebinding. The
	''' guard skips all work when the dataset or its visa table is Nothing.
	''' </summary>
	Friend Sub ActualizarCheckedListDocumentacionVisada()

		Dim iIdDocumentacionParcial As Integer
		Dim arDRows() As DataRow

           Try

               If Not m_dSetDatosTecnicos Is Nothing AndAlso Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_DOC_PARCIAL_VISADA) Is Nothing Then

                   For i As Integer = 0 To m_oFrm.checkedListDocumentacionVisada.Items.Count - 1

                       iIdDocumentacionParcial = CInt(m_oFrm.checkedListDocumentacionVisada.Items(i)("Id_Documentacion_Parcial"))
                       arDRows = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_DOC_PARCIAL_VISADA).Select("Id_Documentacion_Parcial = " & iIdDocumentacionParcial)

                       ' Unlike the loader, a missing row also unchecks the item, so stale checks
                       ' from an earlier document are cleared.
                       If arDRows.Length > 0 AndAlso CInt(arDRows(0).Item("Valor")) = 1 Then
                           m_oFrm.checkedListDocumentacionVisada.SetItemCheckState(i, CheckState.Checked)
                       Else
                           m_oFrm.checkedListDocumentacionVisada.SetItemCheckState(i, CheckState.Unchecked)
                       End If

                   Next

               End If

           Catch oEx As LogSavedException
               Throw oEx
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try

	End Sub


	''' <summary>
	''' Same recheck pass as for the visa list, keyed by Id_Reforma_Parcial.
	''' </summary>
	Friend Sub ActualizarCheckedListReformasParciales()

		Dim iIdDocumentacionParcial As Integer
		Dim arDRows() As DataRow

		Try

               If Not m_dSetDatosTecnicos Is Nothing AndAlso Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES) Is Nothing Then

				For i As Integer = 0 To m_oFrm.checkedListReformasParciales.Items.Count - 1

					iIdDocumentacionParcial = CInt(m_oFrm.checkedListReformasParciales.Items(i)("Id_Reforma_Parcial"))

                       arDRows = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES).Select("Id_Reforma_Parcial = " & iIdDocumentacionParcial)

					If arDRows.Length > 0 AndAlso CInt(arDRows(0)("Valor")) = 1 Then

                           ' Selecting each checked item in turn leaves the list's selection on
                           ' the last checked item; for example, with ids 2 and 5 both at Valor 1,
                           ' SelectedValue ends at 5.
                           m_oFrm.checkedListReformasParciales.SelectedValue = iIdDocumentacionParcial
						m_oFrm.checkedListReformasParciales.SetItemCheckState(i, CheckState.Checked)
					Else
						m_oFrm.checkedListReformasParciales.SetItemCheckState(i, CheckState.Unchecked)
					End If

				Next

			End If

		Catch oEx As LogSavedException
			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub


	''' <summary>
	''' Rechecks CheckedListTiposInstalaciones against the document's installation table, keyed by
	''' Id_Reforma_Parcial_Instalacion. Unlike the loader, it does not rebuild
	''' txtTiposInstalaciones.
	''' </summary>
	Friend Sub ActualizarCheckedListReformasParcialesinstalaciones()

		Dim iIdDocumentacionParcial As Integer
		Dim arDRows() As DataRow

		Try

               If Not m_dSetDatosTecnicos Is Nothing AndAlso Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES) Is Nothing Then

				For i As Integer = 0 To m_oFrm.CheckedListTiposInstalaciones.Items.Count - 1

					iIdDocumentacionParcial = CInt(m_oFrm.CheckedListTiposInstalaciones.Items(i)("Id_Reforma_Parcial_Instalacion"))

                       arDRows = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES).Select("Id_Reforma_Parcial_Instalacion = " & iIdDocumentacionParcial)

					If arDRows.Length > 0 AndAlso CInt(arDRows(0)("Valor")) = 1 Then
						m_oFrm.CheckedListTiposInstalaciones.SetItemCheckState(i, CheckState.Checked)
					Else
						m_oFrm.CheckedListTiposInstalaciones.SetItemCheckState(i, CheckState.Unchecked)
					End If

				Next

			End If

		Catch oEx As LogSavedException
			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

       End Sub

       ''' <summary>
       ''' Recheck pass for the singular-elements list. Items with no matching row or with a Valor
       ''' other than 1 are unchecked.
       ''' </summary>
       Friend Sub ActualizarCheckedListElementosSingulares()

           Dim iIdElementoSingular As Integer
           Dim arDRows() As DataRow

           Try

               If Not m_dSetDatosTecnicos Is Nothing AndAlso Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES) Is Nothing Then


                   For i As Integer = 0 To m_oFrm.CheckedListElementosSingulares.Items.Count - 1

                       iIdElementoSingular = CInt(m_oFrm.CheckedListElementosSingulares.Items(i)("Id_elemento_singular"))

                       arDRows = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Select("Id_elemento_singular = " & iIdElementoSingular)

                       If arDRows.Length > 0 AndAlso CInt(arDRows(0)("Valor")) = 1 Then
                           m_oFrm.CheckedListElementosSingulares.SetItemCheckState(i, CheckState.Checked)
                       Else
                           m_oFrm.CheckedListElementosSingulares.SetItemCheckState(i, CheckState.Unchecked)
                       End If
                   Next

               End If

           Catch oEx As LogSavedException
               Throw oEx
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try

	End Sub

	''' <summary>
	''' Rebinds the singular-elements list to a copy of its type table, then checks items from the
	''' document data and lists the checked names in TxtElementosSingulares.
	''' </summary>
	Private Sub CargarCheckListElementosSingulares()

		Dim iIdElementoSingular As Integer
		Dim bCheck As Boolean
		Dim arDRows() As DataRow

		Try

			' The list is unbound before its items are cleared, as in the other loaders.
			m_oFrm.CheckedListElementosSingulares.DataSource = Nothing
               m_oFrm.CheckedListElementosSingulares.Items.Clear()

               ' Working on a copy lets the first column be renamed to match the document table's
               ' key column without changing the shared table in m_dSetTipos.
               Dim dtTiposElemntosSingulares As DataTable = m_dSetTipos.Tables(TABLA_TIPOS_ELEMENTOS_SINGULARES).Copy
               dtTiposElemntosSingulares.Columns(0).ColumnName = "Id_elemento_singular"

			m_oFrm.CheckedListElementosSingulares.DataSource = dtTiposElemntosSingulares
               m_oFrm.CheckedListElementosSingulares.DisplayMember = "Nombre"
               m_oFrm.CheckedListElementosSingulares.ValueMember = "Id_elemento_singular"


               ' The text box is emptied first so that names from a previous load are not kept.
               m_oFrm.TxtElementosSingulares.Text = ""


               For i As Integer = 0 To m_oFrm.CheckedListElementosSingulares.Items.Count - 1

				iIdElementoSingular = CInt(m_oFrm.CheckedListElementosSingulares.Items(i)("Id_elemento_singular"))

                   arDRows = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Select("Id_elemento_singular = " & iIdElementoSingular)

                   If arDRows.Length > 0 AndAlso CInt(arDRows(0)("Valor")) = 1 Then
                       ' Each checked name is followed by a carriage return and line feed, so two
                       ' checked items give two lines, the last ending in a line break.
                       m_oFrm.TxtElementosSingulares.Text &= m_oFrm.CheckedListElementosSingulares.Items(i)("Nombre") & Chr(13) & Chr(10)
                       bCheck = True
                   Else
                       bCheck = False
                   End If

                   ' Unlike the Actualizar methods, this sets every item, so an item without a
                   ' matching row is explicitly unchecked.
                   m_oFrm.CheckedListElementosSingulares.SetItemChecked(i, bCheck)

			Next

		Catch oEx As LogSavedException
			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub

	''' <summary>
	''' Same load pattern as the singular elements, for partial reforms. It fills
	''' txtReformasParciales and selects each checked item as it goes.
	''' </summary>
	Private Sub CargarCheckListReformasParciales()

		Dim iIdReformaParcial As Integer
		Dim bCheck As Boolean
		Dim arDRows() As DataRow

		Try

			m_oFrm.checkedListReformasParciales.DataSource = Nothing
               m_oFrm.checkedListReformasParciales.Items.Clear()

               ' The type table's first column is renamed on the copy so that ValueMember and the
               ' Select filter both use Id_Reforma_Parcial.
               Dim dtTiposReformasParciales As DataTable = m_dSetTipos.Tables(TABLA_TIPOS_REFORMAS_PARCIALES).Copy
               dtTiposReformasParciales.Columns(0).ColumnName = "Id_Reforma_Parcial"

               m_oFrm.checkedListReformasParciales.DataSource = dtTiposReformasParciales
               m_oFrm.checkedListReformasParciales.DisplayMember = "Nombre"
               m_oFrm.checkedListReformasParciales.ValueMember = "Id_Reforma_Parcial"

               m_oFrm.txtReformasParciales.Text = ""

			For i As Integer = 0 To m_oFrm.checkedListReformasParciales.Items.Count - 1

				iIdReformaParcial = CInt(m_oFrm.checkedListReformasParciales.Items(i)("Id_Reforma_Parcial"))

                   arDRows = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES).Select("Id_Reforma_Parcial = " & iIdReformaParcial)

                   If arDRows.Length > 0 AndAlso CInt(arDRows(0)("Valor")) = 1 Then
                       ' As in ActualizarCheckedListReformasParciales, the selection ends on the
                       ' last checked item.
                       m_oFrm.checkedListReformasParciales.SelectedValue = iIdReformaParcial

                       m_oFrm.txtReformasParciales.Text &= m_oFrm.checkedListReformasParciales.Items(i)("Nombre") & Chr(13) & Chr(10)
                       bCheck = True

                   Else
                       bCheck = False
                   End If


                   m_oFrm.checkedListReformasParciales.SetItemChecked(i, bCheck)

			Next

		Catch oEx As LogSavedException
			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub

	''' <summary>
	''' Loads the installation list like the other loaders, but writes the checked names into
	''' txtTiposInstalaciones as one comma-separated run with line breaks. iMarcados counts checked
	''' names to place those breaks.
	''' </summary>
	Private Sub CargarCheckListReformasParcialesInstalaciones()

		Dim iIdReformaParcial As Integer
		Dim bCheck As Boolean
		Dim arDRows() As DataRow
		Dim iMarcados As Integer = 0

		Try

               m_oFrm.CheckedListTiposInstalaciones.DataSource = Nothing
               m_oFrm.CheckedListTiposInstalaciones.Items.Clear()

               Dim dtTiposReformasParcialesInstalaciones As DataTable = m_dSetTipos.Tables(TABLA_TIPOS_REFORMAS_PARCIALES_INSTALACIONES).Copy
               dtTiposReformasParcialesInstalaciones.Columns(0).ColumnName = "Id_Reforma_Parcial_Instalacion"

               m_oFrm.CheckedListTiposInstalaciones.DataSource = dtTiposReformasParcialesInstalaciones
               m_oFrm.CheckedListTiposInstalaciones.DisplayMember = "Nombre"
               m_oFrm.CheckedListTiposInstalaciones.ValueMember = "Id_Reforma_Parcial_Instalacion"

               m_oFrm.txtTiposInstalaciones.Text = ""

			For i As Integer = 0 To m_oFrm.CheckedListTiposInstalaciones.Items.Count - 1

				iIdReformaParcial = CInt(m_oFrm.CheckedListTiposInstalaciones.Items(i)("Id_Reforma_Parcial_Instalacion"))

                   arDRows = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES).Select("Id_Reforma_Parcial_Instalacion = " & iIdReformaParcial)

                   If arDRows.Length > 0 AndAlso CInt(arDRows(0)("Valor")) = 1 Then
                       ' Each checked name gets a trailing ", " so that names can follow one
                       ' another; the extra separator is removed after the loop.
                       m_oFrm.txtTiposInstalaciones.Text &= m_oFrm.CheckedListTiposInstalaciones.Items(i)("Nombre") & ", "
                       ' A line break follows every second checked name.
                       iMarcados += 1
                       If iMarcados Mod 2 = 0 Then
                           m_oFrm.txtTiposInstalaciones.Text &= Chr(13) & Chr(10)
                       End If
                       bCheck = True
                   Else
                       bCheck = False
                   End If
                   m_oFrm.CheckedListTiposInstalaciones.SetItemChecked(i, bCheck)

               Next
               ' Only reached after at least one checked name added text ending in ", " or in
               ' ", " plus a line break. That trailing separator is cut.
               If Not m_oFrm.txtTiposInstalaciones.Text = "" Then
                   ' With three checked names A, B and C, the text is "A, B, " plus a line break,
                   ' then "C, ". It ends in ", ", so two characters are cut. With only A and B, it
                   ' ends in a line break, so four characters, the ", " and the break, are cut,
                   ' leaving "A, B".
                   Dim iCorte As Integer = 2
                   If m_oFrm.txtTiposInstalaciones.Text.EndsWith(Chr(13) & Chr(10)) Then iCorte = 4
                   m_oFrm.txtTiposInstalaciones.Text = m_oFrm.txtTiposInstalaciones.Text.Substring(0, m_oFrm.txtTiposInstalaciones.Text.Length - iCorte)

               End If

           Catch oEx As LogSavedException
			Throw oEx
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub

	''' <summary>
	''' Rebuilds m_UsosActivos from the document's surface rows, or from the visible usage types
	''' when the document has no surfaces.
	''' </summary>
	Private Sub CargaUsosDocumento()

           Dim aUsos() As DataRow
           Dim i As Integer
		Dim DRow As DataRow

		Try

			' A new list is created on each call, so uses from an earlier document do not carry
			' over.
			m_UsosActivos = New ArrayList

               For Each DRow In m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows
                   ' Rows with a Fecha_Eliminacion value are skipped, and Contains keeps each
                   ' Uso_Corto only once; two live rows with the same use add it once.
                   If DRow("Fecha_Eliminacion") Is DBNull.Value Then
                       If m_UsosActivos.Contains(DRow.Item("Uso_Corto")) = False Then
                           m_UsosActivos.Add(DRow.Item("Uso_Corto"))
                       End If

                   End If

               Next

               ' The fallback depends on the total row count, deleted rows included. If every
               ' surface row is deleted, the list stays empty.
               If m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows.Count = 0 Then
                   ' The fallback takes every type with a positive Orden and Visible equal to 1,
                   ' adding Nombre_corto in the table's row order.
                   aUsos = m_dSetTipos.Tables(TABLA_TIPOS_USO).Select("Orden>0 AND Visible=1")

                   If aUsos.GetLength(0) > 0 Then
                       For i = 0 To aUsos.GetLength(0) - 1

                           m_UsosActivos.Add(aUsos(i)("Nombre_corto"))

                       Next
                   End If
               End If

           Catch oEx As LogSavedException
               Throw oEx
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
		End Try

	End Sub

       ''' <summary>
       ''' Fills m_UsosVivienda from the semicolon-separated application setting named by
       ''' KEY_USO_VIVIENDA.
       ''' </summary>
       Private Sub CargaUsosVivienda()

           Dim sUsoVivienda As String

           Dim arUsos() As String

           Try

               ' AppSettings returns Nothing for a missing key. The Split that follows then raises
               ' a NullReferenceException, which is logged and rethrown as LogSavedException.
               sUsoVivienda = ConfigurationSettings.AppSettings(KEY_USO_VIVIENDA)

               ' Split keeps empty pieces, so a value such as "A;B;" yields three entries, the
               ' last an empty string. No trimming is done.
               arUsos = sUsoVivienda.Split(";"c)

               m_UsosVivienda = New ArrayList()

               ' The loop reuses sUsoVivienda as its variable, so after the loop it holds the last
               ' piece, not the full setting.
               For Each sUsoVivienda In arUsos

                   m_UsosVivienda.Add(sUsoVivienda)

               Next


           Catch oEx As LogSavedException
               Throw oEx
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try


       End Sub

#End Region

End Class
