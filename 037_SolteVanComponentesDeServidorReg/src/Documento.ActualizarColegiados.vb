' Synchronises the professionals and societies assigned to a document (percentage, firma flag and
' function list) in the DBCentral database. Rows of a client table flow from
' ActualizarColegiadosDeDocumento to the per-professional or per-society update, which writes the
' row and then reconciles the stored functions with a comma-separated id string.
' ExcluyeParticipacionEconomicaYFirmaDeColegiadosEnTrabajoConFuncionesNoRequeridas zeroes and
' drops economic participants none of whose functions match the signatures required for the
' document's folder, then rebalances percentages if the check on them fails. All work runs inside
' one caller-supplied transaction, except for the DataSet entry point, which opens and commits or
' rolls back its own. Each method lets LogSavedException pass untouched and logs any other
' exception once before wrapping it, so an error is written to the log file a single time however
' deep it arises.
Imports Generic
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.WorkFlow
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Comun


Partial Public Class Documento
	Inherits MarshalByRefObject
	Implements IAvisable

#Region "Funciones nuevas"

	''' <summary>
	''' Entry point that owns its transaction. Only when the DataSet has at least one table does it
	''' open a DBCentral transaction, apply the table named "Colegiados" and commit. With a null or
	''' table-less DataSet nothing is written and False is returned. Any failure rolls the
	''' transaction back before the exception leaves.
	''' </summary>
	Public Function ActualizarColegiadosDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
																	ByVal dSetColegiados As DataSet, ByVal sUsuario As String) As Boolean

		Dim dbtrans As IDbTransaction = Nothing
		Dim dbcon As IDbConnection
		Dim bResult As Boolean
		Dim iIdColegiadoActual As Integer
		Dim dTableInfo As DataTable

		Try
			If Not (dSetColegiados Is Nothing) AndAlso Not (dSetColegiados.Tables Is Nothing) AndAlso (dSetColegiados.Tables.Count > 0) Then
				dbtrans = Database.Item("DBCentral").OpenTransaction
				dbcon = dbtrans.Connection

				' The DataSet must contain a table named "Colegiados". The result is True when the
				' table overload detects any change.
				bResult = ActualizarColegiadosDeDocumento(dbtrans, iIdExpediente, iIdDocumento, dSetColegiados.Tables("Colegiados"), sUsuario)

				dbtrans.Commit()
			End If

			Return bResult
		Catch ex As LogSavedException
			' A LogSavedException has already been logged further down, so here it is only rolled
			' back and rethrown.
			If Not dbtrans Is Nothing Then dbtrans.Rollback()
			Throw ex
		Catch ex As Exception
			If Not dbtrans Is Nothing Then dbtrans.Rollback()

			Server.LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			' Runs after Commit or Rollback alike, releasing the transaction and its connection.
			Database.Item("DBCentral").CloseTransaction(dbtrans)
			Database.Item("DBCentral").CloseConnection(dbcon)
		End Try
	End Function

	''' <summary>
	''' Applies every non-deleted row inside the given transaction without committing. Column
	''' layouts differ between callers, so each value is read from whichever column the table has.
	''' Returns True if any individual or society update reported a function change, or if any row
	''' is in the Modified state. For example, a row whose only edit was its percentage yields True
	''' through RowState even though its update call returned False.
	''' </summary>
	Public Function ActualizarColegiadosDeDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
		 																				ByVal dTableColegiados As DataTable, ByVal sUsuario As String) As Boolean

		Dim iCont As Integer
		Dim fPorcentaje As Single
		Dim sFunciones As String
		Dim bResult As Boolean
		Dim iIdColegiadoActual As Integer

		Try
			For iCont = 0 To dTableColegiados.Rows.Count - 1
				' Deleted rows are skipped because their current values can no longer be read.
				If dTableColegiados.Rows(iCont).RowState <> DataRowState.Deleted Then
					' A null percentage is written as 0.
					If TypeOf dTableColegiados.Rows(iCont)("porcentaje") Is DBNull Then
						fPorcentaje = 0
					Else
						fPorcentaje = dTableColegiados.Rows(iCont)("porcentaje")
					End If

					'ahora los ids de las funciones van variando en la tabla de donde se sacan según lo que estemos actualizando
					'(tabla de colegiados en Documento, tabla de colegiados de documentos en Encomienda o tabla en WorkFlow)
					'se pusieron expresiones de COMPATIBILIDAD que habría que optimizar
					If dTableColegiados.Columns.Contains("ids_funciones") Then
						' Priority is ids_funciones, then funciones, then id_funcion. A null
						' ids_funciones or id_funcion becomes "", which leaves the stored
						' functions untouched downstream. funciones goes through CStr and so must
						' not be null.
						sFunciones = IIf(dTableColegiados.Rows(iCont)("ids_funciones") IsNot System.DBNull.Value, dTableColegiados.Rows(iCont)("ids_funciones"), "")
					ElseIf dTableColegiados.Columns.Contains("funciones") Then
						sFunciones = CStr(dTableColegiados.Rows(iCont)("funciones"))
					Else
						sFunciones = IIf(dTableColegiados.Rows(iCont)("id_funcion") IsNot System.DBNull.Value, dTableColegiados.Rows(iCont)("id_funcion"), "")
					End If

					'El ID_COLEGIADO_ACTUAL es necesario para buscar los colegiados en Workflow (asociados)
					If dTableColegiados.Columns.Contains("id_colegiado_actual") Then
						iIdColegiadoActual = CInt(dTableColegiados.Rows(iCont)("id_colegiado_actual"))
					Else
						iIdColegiadoActual = CInt(dTableColegiados.Rows(iCont)("id_colegiado"))
					End If

					' An id_sociedad of 0 routes the row to the individual update; any other value
					' routes it to the member-of-society update under that society. id_sociedad
					' and Firma must be present and non-null.
					If dTableColegiados.Rows(iCont)("id_sociedad") = 0 Then
						If ActualizarColegiadoDeDocumento(dbtrans, iIdExpediente, iIdDocumento, iIdColegiadoActual,
																											sFunciones, fPorcentaje, CInt(dTableColegiados.Rows(iCont)("Firma")), sUsuario) Then
							bResult = True
						End If
					Else
						If ActualizarColegiadoSociedadDeDocumento(dbtrans, iIdExpediente, iIdDocumento, CInt(dTableColegiados.Rows(iCont)("id_sociedad")), iIdColegiadoActual,
						 																					sFunciones, fPorcentaje, CInt(dTableColegiados.Rows(iCont)("Firma")), sUsuario) Then
							bResult = True
						End If
					End If
					If dTableColegiados.Rows(iCont).RowState = DataRowState.Modified Then
						bResult = True
					End If
				End If
			Next
			Return bResult
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		End Try
	End Function

	''' <summary>
	''' Forwards to the public overload with -1 for iIdGestionCobro.
	''' </summary>
	Private Function ActualizarColegiadoDeDocumento(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
																									ByVal iIdColegiado As Integer, ByVal sidsFunciones As String, ByVal fPorcentaje As Single, _
																									ByVal iFirma As Integer, ByVal sUsuario As String) As Boolean
		Try
			Return ActualizarColegiadoDeDocumento(dbTrans, iIdExpediente, iIdDocumento, iIdColegiado, sidsFunciones, fPorcentaje, -1, iFirma, sUsuario)

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		End Try
	End Function
	'Este procedimiento excluye de la participación económica y de la firma, a todos los profesionales de un trabajo que sólo estén actuando
	'con funciones no requeridas para el Tipo-Trabajo y/o Estados-Actuales en los que se encuentre el documento.
	Public Sub ExcluyeParticipacionEconomicaYFirmaDeColegiadosEnTrabajoConFuncionesNoRequeridas(ByVal dbtrans As IDbTransaction, _
																							ByVal iIdObjetoUnicoWorkflow As Integer)
		' Resolves the expediente and document of a workflow object, then runs the exclusion on
		' them. Passing Nothing makes the overload load the economic table itself. The lookup must
		' return at least one row; otherwise Rows(0) throws and the caller receives
		' LogSavedException.
		Dim dbCmd As IDbCommand
		Dim dsInfoFromWorkflow As New DataSet
		Dim iIdExpediente As Integer
		Dim iIdDocumento As Integer
		Try
			dbCmd = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoUnicoWorkflow)
			dbCmd.Transaction = dbtrans
			Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsInfoFromWorkflow, "InfoFromWorkflow")
			iIdExpediente = dsInfoFromWorkflow.Tables("InfoFromWorkflow").Rows(0).Item("id_expediente")
			iIdDocumento = dsInfoFromWorkflow.Tables("InfoFromWorkflow").Rows(0).Item("id_documento")
			ExcluyeParticipacionEconomicaYFirmaDeColegiadosEnTrabajoConFuncionesNoRequeridas(dbtrans, iIdExpediente, iIdDocumento, Nothing)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub
	'Salvo que el parámetro opcional: dTableColegiadosInfoEconomica valga NOTHING, devuelve una tabla ya actualizada en la que se eliminaron TODAS las Filas
	'de colegiados-prestación de conceptos económicos y todos los que quedaron asignados al documento como FIRMANTES y, que cumplen:
	'Solo deben estar actuando con funciones no requeridas para el Tipo-Trabajo en el Estado-Actual especificado en la Carpeta o en basura.
	Public Sub ExcluyeParticipacionEconomicaYFirmaDeColegiadosEnTrabajoConFuncionesNoRequeridas(ByVal dbtrans As IDbTransaction, _
																						ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef dTableColegiadosInfoEconomica As DataTable)

		' Only documents whose documentary group id is greater than 0 are examined. Otherwise
		' nothing is pruned, and only the final percentage check runs, and only if the caller
		' supplied a table.
		Dim dbCmd As IDbCommand
		Dim iIdGrupoDocumental As Integer
		Dim sFirmasRequeridas As String
		Dim TablasTipos As New TablasTipos
		Dim iIdFuncionRequerida As Integer
		Dim iIdGrupoTipoDocumento As Integer
		Try
			dbCmd = ConsultasEstructuras.dbCmdSelectIdGrupoDocumentalDeDocumento(iIdExpediente, iIdDocumento)
			dbCmd.Transaction = dbtrans
			iIdGrupoDocumental = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
			If iIdGrupoDocumental > 0 Then
				' With no table from the caller, the document's economic participants are loaded
				' and a copy is assigned to the ByRef parameter, so the caller gets the pruned
				' table back.
				If dTableColegiadosInfoEconomica Is Nothing Then
					Dim dsInfoEconomica As New DataSet
					dbCmd = Consultas.dbCmdSelectConceptosEconomicosInfoColegiadosNombre(iIdExpediente, iIdDocumento)
					dbCmd.Transaction = dbtrans
					Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsInfoEconomica, "CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS")
					dTableColegiadosInfoEconomica = dsInfoEconomica.Tables("CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS").Copy
				End If
				' Required signatures come back as one string. Functions are matched against it by
				' case-insensitive substring search on the function name, not by id. For example,
				' with a required string containing "director de obra", a function named
				' "Director" counts as required because IndexOf finds it.
				sFirmasRequeridas = TablasTipos.GetFirmasRequeridasCarpeta(iIdGrupoDocumental, -1, CByte(bEsDocumentoModificado(dbtrans, iIdExpediente, iIdDocumento)), _
																																																						Constantes.ClasesDeNodos.TipoDocumento, Nothing)

				' The document's current assignments, read outside dbtrans, are used to find each
				' society's members through id_sociedad.
				Dim dTableColegiados As DataTable = DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumento, True).Tables(0)
				Dim rowBuscado As DataRow
				Dim dSetFuncionesColegiado As DataSet
				Dim bTengoQueCambiarDatos As Boolean
				For Each row As DataRow In dTableColegiadosInfoEconomica.Rows
					' Reset for each participant; it ends True when a required function is found.
					bTengoQueCambiarDatos = False
					If row.RowState <> DataRowState.Deleted Then
						' A professional is kept if any of their functions in this document is
						' required; otherwise the participant is zeroed.
						If row("id_tipo_colegiado") = ComponentesDeServidor.Constantes.TiposColegiados.Profesional Then
							dSetFuncionesColegiado = New DataSet
							dbCmd = Consultas.dbCmdSelectFuncionesColegiadoEnDocumento(CInt(row("id_expediente")), iIdDocumento, CInt(row("id_colegiado")))
							dbCmd.Transaction = dbtrans
							Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetFuncionesColegiado, "Funciones")

							Dim DtFunciones As DataTable = dSetFuncionesColegiado.Tables("Funciones")
							For Each rowSociedadBuscado As DataRow In DtFunciones.Rows
								If sFirmasRequeridas.ToLower.IndexOf(rowSociedadBuscado.Item("funcion").ToString.ToLower) >= 0 Then
									bTengoQueCambiarDatos = True
								End If
							Next

							If Not bTengoQueCambiarDatos Then
								' eliminamos el colegiado profesional
								dbCmd = Consultas.dbCmdUpdateColegiadosDeDocumento(iIdExpediente, iIdDocumento, CInt(row("id_colegiado")), 0, -1, 0, "sa")
								dbCmd.Transaction = dbtrans
								Database.Item("DBCentral").ExecuteQuery(dbCmd)
								row.Delete()
							End If


						Else
							' recuperamos el/los colegiados de la sociedad en el documento
							Dim afilas() As DataRow = dTableColegiados.Select("id_sociedad=" & row("id_colegiado"))
							' A society is kept when at least one of its members in the document
							' holds a required function within the society. A society with no
							' matching members in dTableColegiados is therefore removed.
							For Each rowSociedadBuscado As DataRow In afilas
								dSetFuncionesColegiado = New DataSet
								dbCmd = Consultas.dbCmdSelectFuncionesColegiadoSociedadesEnDocumento(CInt(row("id_expediente")), iIdDocumento, CInt(row("id_colegiado")), CInt(rowSociedadBuscado("id_colegiado_actual")))
								dbCmd.Transaction = dbtrans
								Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetFuncionesColegiado, "Funciones")

								Dim DtFunciones As DataTable = dSetFuncionesColegiado.Tables("Funciones")
								For Each rowFuncionesColegiadoSociedad As DataRow In DtFunciones.Rows
									If sFirmasRequeridas.ToLower.IndexOf(rowFuncionesColegiadoSociedad.Item("funcion").ToString.ToLower) >= 0 Then
										bTengoQueCambiarDatos = True
									End If
								Next

							Next

							If Not bTengoQueCambiarDatos Then
								' eliminamos la sociedad ya que no ha firmado ningún profesional
								dbCmd = Consultas.dbCmdUpdateColegiadosDeDocumento(iIdExpediente, iIdDocumento, CInt(row("id_colegiado")), 0, -1, 0, "sa")
								dbCmd.Transaction = dbtrans
								Database.Item("DBCentral").ExecuteQuery(dbCmd)
								row.Delete()
							Else
								bTengoQueCambiarDatos = True
							End If

						End If

					End If
				Next
			End If
			' This also runs when the group id is 0 but the caller supplied a table. AcceptChanges
			' drops the rows marked deleted, so ComprobarPorcentajesAgentes sees only the
			' remaining participants. If that check fails, percentages are spread equitably among
			' them.
			If dTableColegiadosInfoEconomica IsNot Nothing Then
				dTableColegiadosInfoEconomica.AcceptChanges()
				If Not ComprobarPorcentajesAgentes(dTableColegiadosInfoEconomica) Then
					ActualizaPorcentajeEquitativoColegiados(dbtrans, iIdExpediente, iIdDocumento, "sa", dTableColegiadosInfoEconomica)
				End If
			End If
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

#End Region

#Region "Funciones privadas"

	''' <summary>
	''' For a professional, writes the functions with firma 1. For a society, writes the society
	''' itself with no functions and firma 0, then each member row of dTableColegiadosSociedad with
	''' its own functions, percentage and firma. With bPorcentajesEquitativos the document's
	''' percentages are then evened out. When the document's title is Diligencia, the same writes
	''' are repeated on each document returned by DameDocumentosCreadosAPartirEncomenda whose
	''' fecha_visado and Anulado are both null. The equitable step is not repeated on those
	''' documents.
	''' </summary>
	Private Function WebCeActualizarColegiadoDeDocumento(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, _
																																			ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal iIdTipoColegiado As TiposColegiados, _
																																			ByVal sidsFunciones As String, ByVal fPorcentaje As Single, ByVal iFirma As Integer, _
																																			ByVal bPorcentajesEquitativos As Boolean, ByVal dTableColegiadosSociedad As DataTable, _
																																			ByVal sUsuario As String) As Boolean

		Dim dSetDocumentoCreadoAPartirEncomendas As DataSet
		Dim iIdTitulo As Integer
		Try
			If iIdTipoColegiado = TiposColegiados.Profesional Then
				ActualizarColegiadoDeDocumento(dbTrans, iIdExpediente, iIdDocumento, iIdColegiado,
									 														sidsFunciones, fPorcentaje, 1, sUsuario)
			Else
				ActualizarColegiadoDeDocumento(dbTrans, iIdExpediente, iIdDocumento, iIdColegiado,
																				"", fPorcentaje, 0, sUsuario)
				For Each rowSociedad As DataRow In dTableColegiadosSociedad.Rows
					ActualizarColegiadoSociedadDeDocumento(dbTrans, iIdExpediente, iIdDocumento, CInt(rowSociedad("id_sociedad")), CInt(rowSociedad("id_colegiado_actual")),
									 														CStr(rowSociedad("ids_funciones")), CSng(rowSociedad("porcentaje")), CInt(rowSociedad("firma")), sUsuario)
				Next
			End If
			If bPorcentajesEquitativos Then
				ActualizaPorcentajeEquitativoColegiados(dbTrans, iIdExpediente, iIdDocumento, sUsuario)
			End If

			'Comprobamos si se tiene que hacer lo mismo con los documentos creados apartir de una encomienda
			iIdTitulo = iDameIdTituloDocumento(dbTrans, iIdExpediente, iIdDocumento)
			If iIdTitulo = Titulos.Diligencia Then
				dSetDocumentoCreadoAPartirEncomendas = DameDocumentosCreadosAPartirEncomenda(dbTrans, iIdExpediente, iIdDocumento)

				For Each rowDocumentos As DataRow In dSetDocumentoCreadoAPartirEncomendas.Tables(0).Rows
					' And evaluates both sides, so both columns must exist in the returned table.
					If rowDocumentos("fecha_visado") Is DBNull.Value And rowDocumentos("Anulado") Is DBNull.Value Then
						If iIdTipoColegiado = TiposColegiados.Profesional Then
							ActualizarColegiadoDeDocumento(dbTrans, iIdExpediente, CInt(rowDocumentos("id_documento")), iIdColegiado,
										 																							 sidsFunciones, fPorcentaje, 1, sUsuario)
						Else
							ActualizarColegiadoDeDocumento(dbTrans, iIdExpediente, CInt(rowDocumentos("id_documento")), iIdColegiado,
																								"", fPorcentaje, 0, sUsuario)
							For Each rowSociedad As DataRow In dTableColegiadosSociedad.Rows
								' Derived documents keep the same expediente id; only the document
								' id changes.
								ActualizarColegiadoSociedadDeDocumento(dbTrans, iIdExpediente, CInt(rowDocumentos("id_documento")), CInt(rowSociedad("id_sociedad")), CInt(rowSociedad("id_colegiado_Actual")),
																																 CStr(rowSociedad("ids_funciones")), CSng(rowSociedad("porcentaje")), CInt(rowSociedad("firma")), sUsuario)
							Next
						End If
					End If
				Next
			End If

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		End Try
	End Function

	''' <summary>
	''' Writes the participant's percentage, iIdGestionCobro and firma, then reconciles the stored
	''' functions with sIdsFunciones, a comma-separated id list. An empty list leaves the functions
	''' as they are. Returns True only when a function was inserted or deleted; the row update alone
	''' does not count.
	''' </summary>
	Public Function ActualizarColegiadoDeDocumento(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
												ByVal iIdColegiado As Integer, ByVal sIdsFunciones As String, ByVal fPorcentaje As Single, ByVal iIdGestionCobro As Integer, _
														ByVal iFirma As Integer, ByVal sUsuario As String) As Boolean
		Dim dbCmd As IDbCommand
		Dim dbCmdFunc As IDbCommand
		Dim iNuevoFirma As Integer
		Dim ArqCol As Arquitecto
		Dim ArqTipCol As Integer
		Dim sIdsFuncs() As String
		Dim ix As Integer
		Dim dsFuncion As New DataSet
		Dim sCamposAudit As String
		Dim sValuesAudit As String
		Dim bTraza As Boolean
		Dim bRespuesta As Boolean

		Try
			If Audit.IsAuditColumnsPresent Then
				sCamposAudit = Audit.GetSqlInsertIntoStringForAuditColumns
				sValuesAudit = Audit.GetSqlInsertValuesStringForAuditColumns(sUsuario)
			End If
			' ActivarTraza, together with TORNERA, selects between the incremental reconciliation
			' and the delete-and-reinsert one below.
			bTraza = CBool(ConfigurationSettings.AppSettings.Get("ActivarTraza"))
			iNuevoFirma = iFirma
			ArqCol = New Arquitecto
			ArqTipCol = ArqCol.DameTipoColegiado(iIdColegiado)
			' On this path colegiado types 2, 3 and 4 get firma 0 whatever the caller passed.
			If ArqTipCol = 2 Or ArqTipCol = 3 Or ArqTipCol = 4 Then
				iNuevoFirma = 0
			End If
			dbCmd = Consultas.dbCmdUpdateColegiadosDeDocumento(iIdExpediente, iIdDocumento, iIdColegiado, fPorcentaje, iIdGestionCobro, iNuevoFirma, sUsuario)
			dbCmd.Transaction = dbTrans
			Database.Item("DBCentral").ExecuteQuery(dbCmd)

			dbCmdFunc = Consultas.dbCmdSelectFuncionesColegiadoEnDocumento(iIdExpediente, iIdDocumento, iIdColegiado)
			dbCmdFunc.Transaction = dbTrans
			Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFunc, dsFuncion, "FuncionesColegiado")
			' Incremental path: insert ids missing from the stored functions, then delete stored
			' ids absent from the list, so unchanged functions keep their rows. Example: for the
			' list "3, 5" with 3 and 7 stored, 5 is inserted. The list is then normalised to
			' ",3,5,", and 7 is deleted because ",7," is not found in it. The surrounding commas
			' stop 3 from matching inside 13.
			If bTraza Or TORNERA Then
				If sIdsFunciones <> "" Then
					sIdsFuncs = sIdsFunciones.Split(CChar(","))

					'Hacemos primero las inserciones
					Dim i As Integer
					For i = 0 To sIdsFuncs.Length - 1
						' Blank entries, such as the one after a trailing comma, are skipped.
						If sIdsFuncs(i).Trim <> "" Then
							If dsFuncion.Tables("FuncionesColegiado").Select("id_funcion=" & sIdsFuncs(i)).GetLength(0) = 0 Then
								dbCmdFunc = Consultas.dbCmdInsertFuncionDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado,
																				CInt(sIdsFuncs(i)), sCamposAudit, sValuesAudit)
								dbCmdFunc.Transaction = dbTrans
								Database.Item("DBCentral").ExecuteQuery(dbCmdFunc)
								bRespuesta = True
							End If
						End If
					Next

					'Ahora hacemos si es necesario borrados
					sIdsFunciones = "," & sIdsFunciones.Replace(" ", "") & ","
					For i = 0 To dsFuncion.Tables("FuncionesColegiado").Rows.Count - 1
						If sIdsFunciones.IndexOf("," & dsFuncion.Tables("FuncionesColegiado").Rows(i).Item("id_funcion").ToString & ",") = -1 Then
							dbCmdFunc = Consultas.dbCmdDeleteFuncionesDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado,
																				CByte(dsFuncion.Tables("FuncionesColegiado").Rows(i).Item("id_funcion")), Now, sUsuario)
							dbCmdFunc.Transaction = dbTrans
							Database.Item("DBCentral").ExecuteQuery(dbCmdFunc)
							bRespuesta = True
						End If
					Next
				End If
			Else
				' Rewrite path: after PreparaTablaConFuncionesDeColegiado, row 0's ids_funciones
				' is compared with sIdsFunciones as text. When nothing is stored or the text
				' differs, every function is deleted and the list is reinserted. Because the
				' comparison is textual, "5,3" against a stored "3,5" triggers a rewrite that
				' produces the same set.
				PreparaTablaConFuncionesDeColegiado(dbTrans, dsFuncion.Tables("FuncionesColegiado"))
				If sIdsFunciones <> "" Then
					If dsFuncion.Tables("FuncionesColegiado").Rows.Count = 0 OrElse dsFuncion.Tables("FuncionesColegiado").Rows(0).Item("ids_funciones") <> sIdsFunciones Then
							sIdsFuncs = sIdsFunciones.Split(CChar(","))
							dbCmdFunc = Consultas.dbCmdDeleteFuncionesDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado)
							dbCmdFunc.Transaction = dbTrans
							Database.Item("DBCentral").ExecuteQuery(dbCmdFunc)
							For ix = 0 To sIdsFuncs.Length - 1
								If sIdsFuncs(ix).Trim <> "" Then
									dbCmdFunc = Consultas.dbCmdInsertFuncionDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado,
																					CInt(sIdsFuncs(ix)), sCamposAudit, sValuesAudit)
									dbCmdFunc.Transaction = dbTrans
									Database.Item("DBCentral").ExecuteQuery(dbCmdFunc)
									bRespuesta = True
								End If
							Next
					End If
				End If
			End If
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			ArqCol = Nothing
		End Try

		Return bRespuesta
	End Function

	''' <summary>
	''' Same incremental reconciliation as the professional path, but for a member acting within a
	''' society, keyed by society and colegiado, with no firma override and no flag check. Entries
	''' are not checked for blanks, so the list must not contain empty elements. An empty id makes
	''' the filter "id_funcion=" invalid, and the call fails with LogSavedException.
	''' </summary>
	Public Function ActualizarColegiadoSociedadDeDocumento(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, _
																									ByVal iIdDocumento As Integer, ByVal iIdSociedad As Integer, _
																									ByVal iIdColegiado As Integer, ByVal sidsFunciones As String, _
																									ByVal fPorcentaje As Single, ByVal iFirma As Integer, ByVal sUsuario As String) As Boolean

		Dim dbCmd As IDbCommand
		Dim dsFuncion As New DataSet
		Dim sIdsFuncs() As String
		Dim i As Integer
		Dim sCamposAudit As String
		Dim sValuesAudit As String
		Dim bRespuesta As Boolean

		Try
			If Audit.IsAuditColumnsPresent Then
				sCamposAudit = Audit.GetSqlInsertIntoStringForAuditColumns
				sValuesAudit = Audit.GetSqlInsertValuesStringForAuditColumns(sUsuario)
			End If

			' The member's percentage and firma are written exactly as given.
			dbCmd = Consultas.dbCmdUpdateColegiadosSociedadDeDocumento(iIdExpediente, iIdDocumento, iIdSociedad, iIdColegiado, fPorcentaje, iFirma, sUsuario)
			dbCmd.Transaction = dbTrans
			Database.Item("DBCentral").ExecuteQuery(dbCmd)

			dbCmd = Consultas.dbCmdSelectFuncionesColegiadoSociedadesEnDocumento(iIdExpediente, iIdDocumento, iIdSociedad, iIdColegiado)
			dbCmd.Transaction = dbTrans
			Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsFuncion, "FuncionesColegiadoSociedades")

			If sidsFunciones <> "" Then
				sIdsFuncs = sidsFunciones.Split(CChar(","))

				'Hacemos primero las inserciones
				For i = 0 To sIdsFuncs.Length - 1
					If dsFuncion.Tables("FuncionesColegiadoSociedades").Select("id_funcion=" & sIdsFuncs(i)).GetLength(0) = 0 Then
						dbCmd = Consultas.dbCmdInsertFuncionDeColegiadoEnSociedad(iIdExpediente, iIdDocumento, iIdSociedad, iIdColegiado,
																				CInt(sIdsFuncs(i)), sCamposAudit, sValuesAudit)
						dbCmd.Transaction = dbTrans
						Database.Item("DBCentral").ExecuteQuery(dbCmd)
						bRespuesta = True
					End If
				Next

				'Ahora hacemos si es necesario borrados
				sidsFunciones = "," & sidsFunciones.Replace(" ", "") & ","
				For i = 0 To dsFuncion.Tables("FuncionesColegiadoSociedades").Rows.Count - 1
					If sidsFunciones.IndexOf("," & dsFuncion.Tables("FuncionesColegiadoSociedades").Rows(i).Item("id_funcion").ToString() & ",") = -1 Then
						' As in the professional path, CByte limits deleted ids to 0–255.
						dbCmd = Consultas.dbCmdDeleteFuncionesDeColegiadoEnSociedad(iIdExpediente, iIdDocumento, iIdSociedad, iIdColegiado, _
																										CByte(dsFuncion.Tables("FuncionesColegiadoSociedades").Rows(i).Item("id_funcion")), Now, sUsuario)
						dbCmd.Transaction = dbTrans
						Database.Item("DBCentral").ExecuteQuery(dbCmd)
						bRespuesta = True
					End If
				Next
			End If
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		End Try

		Return bRespuesta
	End Function


#End Region

End Class
