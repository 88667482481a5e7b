' Walks a nested XML description of a document's structure, stores each node inside the caller's
' transaction, and then resolves and moves the folders that hold the structure's files.
' InsertarUnNivel and InsertarUnNivelNuevo both recurse over child nodes. In each node, the first
' child is read as the title and the second as the container of the next level, and every new
' database id is written back onto the node so the caller's XML ends up holding it.
' DameRutaDeFichero rebuilds a folder path by climbing parent rows. The two Mover methods relocate
' an expediente's or a document's folder and then update its stored store id. Errors other than
' LogSavedException are logged once and rethrown as LogSavedException.
Option Strict Off
Imports System.Drawing
Imports System.IO
Imports System.Xml


Imports Generic
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Generic.WorkFlow
Imports Generic.Databases
Imports Generic.Databases.SqlClient
Imports Generic.Reports
Imports Generic.MailManager.Client
Imports ZipForge

Imports Generic.Path
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.GestorRepositorios
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Text

Partial Public Class EstructuraDocumental
	Inherits MarshalByRefObject

#Region " Ensamblado "

	''' <summary>
	''' Handles each child of xmlPadre in document order. For each one it inserts or reuses a
	''' structure row under iIdPadre, refreshes its completion flag and title, recurses into its
	''' content node, and then records the archive and its signatures. The XML is modified in place.
	''' </summary>
	Private Sub InsertarUnNivel(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdPadre As Integer, ByVal xmlPadre As XmlNode, ByVal oAuditValues() As Object)
		Try

			Dim xNode As XmlNode

			Dim NodoTitulo As XmlNode
			Dim NodoContenico As XmlNode

			Dim sIdDocumentacion, sId, sIdDocumentacionGrupoDocumental As String
			Dim iIdTipoEstructura As TiposEstructuras
			Dim iEnvioCompleto As Integer
			Dim sTitulo, sContenido As String
			Dim iIdPadreSiguiente, iIdArchivo, iIdFirma, iIdTipoFirma As Integer
			Dim sIdFichero, iIdFicheroMigrado As String
			Dim iEstadoVerificado As TiposEstadoVerificado
			Dim iIdFichero As Integer
			Dim iIdElementoFirmado As Integer

			Dim sfirma As String
			Dim asFirmas() As String
			Dim i As Integer

			Dim sqlUpdateValues As String = ""

			' The audit SET fragment is built once per call and reused for every update in the
			' loop; it stays empty when the audit columns are absent.
			If Audit.IsAuditColumnsPresent() Then
				sqlUpdateValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
			End If

			' A Nothing level ends the recursion, which is what happens for nodes without a
			' content child.
			If Not xmlPadre Is Nothing Then
				For Each xNode In xmlPadre.ChildNodes

					'Recojo los nodos de título y contenido, si son nulos son los de Stream y adjunto
					If xNode.ChildNodes.Count > 0 Then
						' Children are matched by position, not by name: child 0 is the title and
						' child 1 is the nested level. A node with one child gets a title but no
						' sublevel, and a node with none gets neither.
						NodoTitulo = xNode.ChildNodes(0)
					Else
						NodoTitulo = Nothing
					End If
					If xNode.ChildNodes.Count > 1 Then
						NodoContenico = xNode.ChildNodes(1)
					Else
						NodoContenico = Nothing
					End If

					' These values are reset for each node so that a sibling's values do not carry
					' over into the insert.
					sIdDocumentacion = Nothing
					sId = Nothing
					sIdDocumentacionGrupoDocumental = Nothing

					'Traigo los datos del nodo
					sTitulo = Nothing
					If Not NodoTitulo Is Nothing Then
						' The title is the Value of the title node's first child, which is the
						' text when that child is a text node.
						sTitulo = NodoTitulo.ChildNodes(0).Value
					End If
					If Not xNode.Attributes(NOMBRE_ATRIBUTO_ID_DOCUMENTACION) Is Nothing Then
						sIdDocumentacion = xNode.Attributes(NOMBRE_ATRIBUTO_ID_DOCUMENTACION).Value
					End If
					If Not xNode.Attributes(NOMBRE_ATRIBUTO_ID_GRUPO_DOCUMENTAL) Is Nothing Then
						sIdDocumentacionGrupoDocumental = xNode.Attributes(NOMBRE_ATRIBUTO_ID_GRUPO_DOCUMENTAL).Value
					End If
					' The structure type attribute is required; CType converts its string to the
					' enum through its integer value.
					iIdTipoEstructura = CType(xNode.Attributes(NOMBRE_ATRIBUTO_ID_TIPO_ESTRUCUTRA).Value, TiposEstructuras)


					' A missing completion flag counts as 0.
					If Not xNode.Attributes(NOMBRE_ATRIBUTO_ENVIO_COMPLETO) Is Nothing Then
						iEnvioCompleto = CType(xNode.Attributes(NOMBRE_ATRIBUTO_ENVIO_COMPLETO).Value, Integer)
					Else
						iEnvioCompleto = 0
					End If

					' A missing or empty ID marks a node as new, so a row is inserted and its id
					' becomes the parent of the nested level. An existing ID is reused, so running
					' the same XML a second time inserts nothing new.
					If xNode.Attributes(NOMBRE_ATRIBUTO_ID) Is Nothing OrElse xNode.Attributes(NOMBRE_ATRIBUTO_ID).Value = "" Then
						iIdPadreSiguiente = m_oEstructuraDocBBDD.InsertarUnaEstructura(dbTrans, iIdExpediente, iIdDocumento, iIdPadre, sIdDocumentacion, sIdDocumentacionGrupoDocumental, iIdTipoEstructura, sTitulo, iEnvioCompleto, oAuditValues)

						If xNode.Attributes(NOMBRE_ATRIBUTO_ID) Is Nothing Then
							' The attributes indexer returns Nothing for an absent attribute, so
							' the attribute is created on the owning document before it is
							' written.
							xNode.Attributes.Append(xNode.OwnerDocument.CreateAttribute(NOMBRE_ATRIBUTO_ID))
						End If


						' Writing the id back lets the caller read the new ids and sends later
						' passes over this XML down the reuse branch. Option Strict Off lets the
						' Integer go in as a string.
						xNode.Attributes(NOMBRE_ATRIBUTO_ID).Value = iIdPadreSiguiente
					Else
						iIdPadreSiguiente = xNode.Attributes(NOMBRE_ATRIBUTO_ID).Value
					End If

					' This runs for both new and reused rows, so the flag and the title are
					' refreshed either way.
					m_oEstructuraDocBBDD.ActualizarEnvioCompletoEstructura(dbTrans, iIdPadreSiguiente, iEnvioCompleto, sTitulo, sqlUpdateValues)

					If Not NodoContenico Is Nothing Then
						' The recursion runs before this node's archive and signature steps, so
						' children are stored first and the call depth follows the XML nesting.
						InsertarUnNivel(dbTrans, iIdExpediente, iIdDocumento, iIdPadreSiguiente, NodoContenico, oAuditValues)
					End If

					'Actualizo los datos del archivo
					If Not xNode.Attributes(NOMBRE_ATRIBUTO_CREAR_ID_ARCHIVO) Is Nothing _
						AndAlso xNode.Attributes(NOMBRE_ATRIBUTO_CREAR_ID_ARCHIVO).Value = "True" Then
						' The create flag must be exactly the string "True"; the call returns the
						' archive id that the signature links use below.
						iIdArchivo = m_oEstructuraDocBBDD.ActualizarArchivo(dbTrans, iIdPadreSiguiente, oAuditValues)
					Else
						' Without the create flag, only archive-named nodes look up their archive
						' and store its verification status, and for those nodes that attribute is
						' required.
						If xNode.Name = NOMBRE_NODO_ARCHIVO Then
							iIdArchivo = m_oEstructuraDocBBDD.BuscarArchivoPorEstructura(dbTrans, iIdPadreSiguiente)

							iEstadoVerificado = CType(xNode.Attributes(NOMBRE_ATRIBUTO_ESTATUS_VERIFICADO).Value, TiposEstadoVerificado)
							m_oEstructuraDocBBDD.ActualizarEstadoVerificadoArchivo(dbTrans, iIdArchivo, iEstadoVerificado, oAuditValues)
						End If

					End If

					' The signature attribute holds entries separated by '|', each in the form
					' idFirma$idFichero. For "7$A1|9$B2" with no element id, the first
					' GuardarFirmaArchivo call returns a new signed-element id and the second call
					' reuses it, so both signatures share one element. Each entry is also linked
					' to the archive.
					If Not xNode.Attributes(NOMBRE_ATRIBUTO_FIRMA) Is Nothing Then
						If Not xNode.Attributes(NOMBRE_ATRIBUTO_ID_ELEMENTO_FIRMADO) Is Nothing Then
							iIdElementoFirmado = CType(xNode.Attributes(NOMBRE_ATRIBUTO_ID_ELEMENTO_FIRMADO).Value, Integer)
						Else
							iIdElementoFirmado = 0
						End If

						sfirma = xNode.Attributes(NOMBRE_ATRIBUTO_FIRMA).Value
						asFirmas = sfirma.Split(CChar("|"))
						For i = 0 To asFirmas.Length - 1
							' The field before '$' must convert to Integer, and an entry without
							' '$' raises an exception that ends up logged and wrapped.
							iIdFirma = CType(asFirmas(i).Split(CChar("$"))(0), Integer)
							sIdFichero = asFirmas(i).Split(CChar("$"))(1)
							If iIdElementoFirmado = 0 Then
								iIdElementoFirmado = m_oEstructuraDocBBDD.GuardarFirmaArchivo(dbTrans, sIdFichero, iIdFirma, oAuditValues)
							Else
								iIdElementoFirmado = m_oEstructuraDocBBDD.GuardarFirmaArchivo(dbTrans, iIdElementoFirmado, sIdFichero, iIdFirma, oAuditValues)
							End If
							m_oEstructuraDocBBDD.FirmarArchivo(dbTrans, iIdArchivo, iIdElementoFirmado, oAuditValues)
						Next
					End If

				Next
			End If

		Catch ex As LogSavedException
			' Exceptions that were already logged are passed on without being logged again.
			Throw ex
		Catch ex As Exception
			' Any other error is written to the log and replaced by LogSavedException, so callers
			' see only that type.
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException()
		End Try

	End Sub

#Region "Ensamblado.vb"


	''' <summary>
	''' Follows the same walk as InsertarUnNivel. It adds traceability data (order, original
	''' structures, phase), creates new file nodes only for certain actions, restores deleted files
	''' when tracing is enabled, and handles a richer signature format. The signed-element id is
	''' written back onto the node as well.
	''' </summary>
	Private Sub InsertarUnNivelNuevo(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdPadre As Integer, ByVal xmlPadre As System.Xml.XmlNode, ByVal oAuditValues() As Object)
		Try
			Dim xNode, NodoTitulo, NodoContenico As XmlNode
			Dim sIdDocumentacion, sId, sIdDocumentacionGrupoDocumental As String
			Dim iIdTipoEstructura As TiposEstructuras
			Dim sTitulo, sContenido As String
			Dim iIdPadreSiguiente, iIdArchivo, iIdFirma, iIdTipoFirma, iIdEstructuraAnterior, iOrden, iIdEstructuraAnteriorEnEntregaActual, iIdVersionProcedencia As Integer
			Dim iIdFase As Generic.ServiceComponents.Number
			Dim asidEstructuraAnterior() As String
			Dim iIdTipoAccion As SolteVan.ComponentesDeServidor.Constantes.TiposAcciones
			Dim sIdFichero, iIdFicheroMigrado As String
			Dim iEstadoVerificado As TiposEstadoVerificado
			Dim iIdFichero, iEnvioCompleto, estadoDisponibilidad As Integer
			Dim iStyle As Integer = -1
			Dim iIdElementoFirmado As Integer
			Dim iFrom, iLenght As Integer
			Dim sSqlUpdateValues As String
			Dim iIdEntrega As Integer
			Dim iIdActividad As Integer
			Dim sFirmaNueva As String
			Dim asFirmas() As String
			Dim i As Integer
			Dim tipoFirma As SolteVan.ComponentesDeServidor.Constantes.TiposFirma
			Dim iIdFirmante As Integer
			Dim sCertificado As String
			Dim sSignature As String
			Dim serverDateSign As String
			Dim userDateSign As String
			Dim tSAUser As String
			Dim tSAServer As String
			Dim sFechaDesde As String
			Dim sFechaHasta As String


			sSqlUpdateValues = ""

			If Audit.IsAuditColumnsPresent() Then
				sSqlUpdateValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
			End If

			If Not xmlPadre Is Nothing Then
				For Each xNode In xmlPadre.ChildNodes

					'Recojo los nodos de título y contenido, si son nulos son los de Stream y adjunto
					If xNode.ChildNodes.Count > 0 Then
						NodoTitulo = xNode.ChildNodes(0)
					Else
						NodoTitulo = Nothing
					End If
					If xNode.ChildNodes.Count > 1 Then
						NodoContenico = xNode.ChildNodes(1)
					Else
						NodoContenico = Nothing
					End If

					sIdDocumentacion = Nothing
					sId = Nothing
					sIdDocumentacionGrupoDocumental = Nothing

					'Traigo los datos del nodo
					sTitulo = Nothing
					If Not NodoTitulo Is Nothing Then
						sTitulo = NodoTitulo.ChildNodes(0).Value
					End If
					If Not xNode.Attributes(NOMBRE_ATRIBUTO_ID_DOCUMENTACION) Is Nothing Then
						sIdDocumentacion = xNode.Attributes(NOMBRE_ATRIBUTO_ID_DOCUMENTACION).Value
					End If
					If Not xNode.Attributes(NOMBRE_ATRIBUTO_ID_GRUPO_DOCUMENTAL) Is Nothing Then
						sIdDocumentacionGrupoDocumental = xNode.Attributes(NOMBRE_ATRIBUTO_ID_GRUPO_DOCUMENTAL).Value
					End If
					iIdTipoEstructura = CType(xNode.Attributes(NOMBRE_ATRIBUTO_ID_TIPO_ESTRUCUTRA).Value, TiposEstructuras)

					If Not xNode.Attributes(NOMBRE_ATRIBUTO_ENVIO_COMPLETO) Is Nothing Then
						iEnvioCompleto = CType(xNode.Attributes(NOMBRE_ATRIBUTO_ENVIO_COMPLETO).Value, Integer)
					Else
						iEnvioCompleto = 0
					End If

					If Not xNode.Attributes(NOMBRE_ATRIBUTO_SELLO_BACKGROUND) Is Nothing Then
						iStyle = CType(xNode.Attributes(NOMBRE_ATRIBUTO_SELLO_BACKGROUND).Value, Integer)
					End If

					' Unlike the version-source, action and phase values below, these three are
					' not reset for each node. When an attribute is missing, the value from the
					' previous node handled in this call is kept.
					If Not xNode.Attributes(NOMBRE_ATRIBUTO_ORDEN) Is Nothing Then
						iOrden = CType(xNode.Attributes(NOMBRE_ATRIBUTO_ORDEN).Value, Integer)
					End If

					If Not xNode.Attributes(NOMBRE_ATRIBUTO_ID_ESTRUCTURA_ORIGINAL) Is Nothing Then
						iIdEstructuraAnterior = CType(xNode.Attributes(NOMBRE_ATRIBUTO_ID_ESTRUCTURA_ORIGINAL).Value, Integer)
					End If

					If Not xNode.Attributes(NOMBRE_ATRIBUTO_ID_ESTRUCTURA_ORIGINAL_EN_ENTREGA_ACTUAL) Is Nothing Then
						iIdEstructuraAnteriorEnEntregaActual = CType(xNode.Attributes(NOMBRE_ATRIBUTO_ID_ESTRUCTURA_ORIGINAL_EN_ENTREGA_ACTUAL).Value, Integer)
					End If

					If Not xNode.Attributes(NOMBRE_ATRIBUTO_IMPORTADA_VERSION_PROCEDENCIA) Is Nothing Then
						' A version of origin of 0 means the node was not imported, and only such
						' nodes reach the signature storage below.
						iIdVersionProcedencia = CType(xNode.Attributes(NOMBRE_ATRIBUTO_IMPORTADA_VERSION_PROCEDENCIA).Value, Integer)
					Else
						iIdVersionProcedencia = 0
					End If

					If Not xNode.Attributes(NOMBRE_ATRIBUTO_ID_TIPO_ACCION) Is Nothing Then
						iIdTipoAccion = CType(xNode.Attributes(NOMBRE_ATRIBUTO_ID_TIPO_ACCION).Value, SolteVan.ComponentesDeServidor.Constantes.TiposAcciones)
					Else
						' Assigning Nothing gives the enum its zero value, which matches none of
						' the actions tested below.
						iIdTipoAccion = Nothing
					End If

					' Only a present phase that is nonzero as a Double becomes a Number; "0" and
					' "0.0" both give a DBNull Number, so the trace update can store null.
					If Not xNode.Attributes(NOMBRE_ATRIBUTO_ID_FASE) Is Nothing AndAlso CType(xNode.Attributes(NOMBRE_ATRIBUTO_ID_FASE).Value, Double) <> 0 Then
						iIdFase = New Generic.ServiceComponents.Number(xNode.Attributes(NOMBRE_ATRIBUTO_ID_FASE).Value)
					Else
						iIdFase = New Generic.ServiceComponents.Number(DBNull.Value)
					End If

					' Counts consecutive attributes named with the prefix plus 0, 1, 2 and so on,
					' stopping at the first gap. With suffixes 0, 1 and 3, the count is 2 and
					' suffix 3 is ignored.
					Dim indice As Integer = 0
					'Buscamos varios idestructuras anteriores
					While Not xNode.Attributes(NOMBRE_ATRIBUTO_ID_ESTRUCTURA_ANTERIOR & indice.ToString()) Is Nothing
						indice = indice + 1
					End While

					'Si es mayor que cero dimensionamos el array y lo recorremos
					If indice > 0 Then
						'Dimensionamos Array
						ReDim Preserve asidEstructuraAnterior(indice - 1)

						' A second pass over the same attribute names fills the array sized by the
						' count.
						indice = 0

						While Not xNode.Attributes(NOMBRE_ATRIBUTO_ID_ESTRUCTURA_ANTERIOR & indice.ToString()) Is Nothing
							asidEstructuraAnterior(indice) = xNode.Attributes(NOMBRE_ATRIBUTO_ID_ESTRUCTURA_ANTERIOR & indice).Value
							indice = indice + 1
						End While

					Else
						' Without previous-structure attributes, Nothing is what reaches
						' InsertarAccionesDeEstructura.
						asidEstructuraAnterior = Nothing
					End If

					If xNode.Attributes(NOMBRE_ATRIBUTO_ID) Is Nothing OrElse xNode.Attributes(NOMBRE_ATRIBUTO_ID).Value = "" Then
						' New non-file nodes are always inserted. New file nodes are inserted only
						' for the start-working-with-file and add-document actions. Any other new
						' file node is skipped by Continue For: it gets no ID, no update, no
						' recursion and no archive or signature work.
						If iIdTipoEstructura <> TiposEstructuras.Fichero OrElse (iIdTipoEstructura = TiposEstructuras.Fichero AndAlso ((iIdTipoAccion = ComponentesDeServidor.Constantes.TiposAcciones.Accion_IniciarTrabajoConFichero) Or (iIdTipoAccion = ComponentesDeServidor.Constantes.TiposAcciones.Annadir_Documento))) Then
							'Vemos si es un fichero y crea documento es true

							iIdPadreSiguiente = m_oEstructuraDocBBDD.InsertarUnaEstructura(dbTrans, iIdExpediente, iIdDocumento, iIdPadre, sIdDocumentacion, sIdDocumentacionGrupoDocumental, iIdTipoEstructura, sTitulo, iEnvioCompleto, oAuditValues)

							If xNode.Attributes(NOMBRE_ATRIBUTO_ID) Is Nothing Then
								xNode.Attributes.Append(xNode.OwnerDocument.CreateAttribute(NOMBRE_ATRIBUTO_ID))
							End If

							xNode.Attributes(NOMBRE_ATRIBUTO_ID).Value = iIdPadreSiguiente

							'ACTUALIZO  EL ORDEN , ESTRUCTURAORIGINAL , ESTRUCTURAORIGINALENTREGAACTUAL, IDFASE
							If iIdTipoEstructura = TiposEstructuras.Fichero Then

								' Traceability columns are written only for file structures.
								m_oEstructuraDocBBDD.ActualizarInformacionTrazaEstructura(dbTrans, iIdPadreSiguiente, iOrden, iIdEstructuraAnterior, iIdEstructuraAnteriorEnEntregaActual, iIdFase, sSqlUpdateValues)

								If iIdTipoAccion = ComponentesDeServidor.Constantes.TiposAcciones.Annadir_Documento Then
									' Only the add-document action records links to the previous
									' structures collected above.
									InsertarAccionesDeEstructura(dbTrans, iIdTipoAccion, iIdPadreSiguiente, asidEstructuraAnterior, oAuditValues)
								End If
							End If

						Else
							Continue For
						End If
					Else

						' The existing id is reused, with the string converted to Integer under
						' Option Strict Off.
						iIdPadreSiguiente = xNode.Attributes(NOMBRE_ATRIBUTO_ID).Value


						''12/2016 - Por Traza Funcional
						''Actualizamos el Orden , iIdEstructuraAnteior y Fase 
						''No se pueden actualizar el numregentrada , fecharegentrada y numLibroReg
						''Ya que no se guarda esta información.
						If System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
							' This block runs only when the ActivarTraza app setting compares
							' equal to 1. It refreshes traceability for existing files and
							' restores files flagged for deletion as added documents.
							If iIdTipoEstructura = TiposEstructuras.Fichero Then
								m_oEstructuraDocBBDD.ActualizarInformacionTrazaEstructura(dbTrans, iIdPadreSiguiente, iOrden, iIdEstructuraAnterior, iIdEstructuraAnteriorEnEntregaActual, iIdFase, sSqlUpdateValues)
							End If

							'Vemos si es un fichero y tiene eliminar true

							If iIdTipoEstructura = TiposEstructuras.Fichero AndAlso iIdTipoAccion = ComponentesDeServidor.Constantes.TiposAcciones.Eliminar Then
								RestaurarEstructura(dbTrans, iIdPadreSiguiente, SolteVan.ComponentesDeServidor.Constantes.TiposAcciones.Annadir_Documento, sSqlUpdateValues)
							End If
						End If
					End If

					' As in InsertarUnNivel, the flag and title are refreshed for both new and
					' reused rows.
					m_oEstructuraDocBBDD.ActualizarEnvioCompletoEstructura(dbTrans, iIdPadreSiguiente, iEnvioCompleto, sTitulo, sSqlUpdateValues)

					If Not NodoContenico Is Nothing Then
						' The recursion uses this method, so nested levels follow the same action
						' and trace rules.
						InsertarUnNivelNuevo(dbTrans, iIdExpediente, iIdDocumento, iIdPadreSiguiente, NodoContenico, oAuditValues)
					End If

					'Actualizo los datos del archivo
					If Not xNode.Attributes(NOMBRE_ATRIBUTO_CREAR_ID_ARCHIVO) Is Nothing AndAlso xNode.Attributes(NOMBRE_ATRIBUTO_CREAR_ID_ARCHIVO).Value = "True" Then

						' The create flag must be exactly "True"; the returned archive id is the
						' one the signatures below attach to.
						iIdArchivo = m_oEstructuraDocBBDD.ActualizarArchivo(dbTrans, iIdPadreSiguiente, oAuditValues)
					Else
						If xNode.Name = NOMBRE_NODO_ARCHIVO Then
							' Without the create flag, only archive-named nodes look up their
							' archive, and for those the verification status attribute is
							' required.
							iIdArchivo = m_oEstructuraDocBBDD.BuscarArchivoPorEstructura(dbTrans, iIdPadreSiguiente)
							iEstadoVerificado = CType(xNode.Attributes(NOMBRE_ATRIBUTO_ESTATUS_VERIFICADO).Value, TiposEstadoVerificado)


							' The verification status is not written while TORNERA is
							' set.
							If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
								m_oEstructuraDocBBDD.ActualizarEstadoVerificadoArchivo(dbTrans, iIdArchivo, iEstadoVerificado,
								oAuditValues)
							End If


						End If
					End If


					'Actualizo la  firma del archivo
					If Not xNode.Attributes.ItemOf("TIPOFIRMA") Is Nothing Then
						' The presence of TIPOFIRMA also chooses the signature format further
						' down; when it is absent the type is SinFirma.
						tipoFirma = CInt(xNode.Attributes.ItemOf("TIPOFIRMA").Value)
					Else
						tipoFirma = SolteVan.ComponentesDeServidor.Constantes.TiposFirma.SinFirma
					End If

					' The signature section runs when the legacy signature attribute exists or a
					' type other than SinFirma is given.
					If Not xNode.Attributes(NOMBRE_ATRIBUTO_FIRMA) Is Nothing OrElse tipoFirma <> SolteVan.ComponentesDeServidor.Constantes.TiposFirma.SinFirma Then
						If Not xNode.Attributes(NOMBRE_ATRIBUTO_ID_ELEMENTO_FIRMADO) Is Nothing Then
							iIdElementoFirmado = CType(xNode.Attributes(NOMBRE_ATRIBUTO_ID_ELEMENTO_FIRMADO).Value, Integer)
						Else
							iIdElementoFirmado = 0
						End If

						'' de 1 207 a 1 203 estructuras, por desapilar 
						''Comprobamos si es de 1 203 o menor antiguo por tenerse que guardar las firmas cuando se desapilan los documentos
						If iIdVersionProcedencia = 0 Then
							' Imported nodes (nonzero version of origin) skip signature storage
							' completely. Without TIPOFIRMA, the legacy idFirma$idFichero entries
							' are read exactly as in InsertarUnNivel.
							If xNode.Attributes.ItemOf("TIPOFIRMA") Is Nothing Then
								'Firma en base al modo antiguo
								sSignature = xNode.Attributes(NOMBRE_ATRIBUTO_FIRMA).Value
								asFirmas = sSignature.Split(CChar("|"))
								For i = 0 To asFirmas.Length - 1
									iIdFirma = CType(asFirmas(i).Split(CChar("$"))(0), Integer)
									sIdFichero = asFirmas(i).Split(CChar("$"))(1)
									If iIdElementoFirmado = 0 Then
										iIdElementoFirmado = m_oEstructuraDocBBDD.GuardarFirmaArchivo(dbTrans,
										sIdFichero, iIdFirma, oAuditValues)
									Else
										iIdElementoFirmado = m_oEstructuraDocBBDD.GuardarFirmaArchivo(dbTrans,
										iIdElementoFirmado, sIdFichero, iIdFirma, oAuditValues)
									End If
									m_oEstructuraDocBBDD.FirmarArchivo(dbTrans,
									iIdArchivo, iIdElementoFirmado, oAuditValues)
									' The signed-element id is written back after each entry, so
									' the XML carries the id that the entries share.
									If xNode.Attributes(NOMBRE_ATRIBUTO_ID_ELEMENTO_FIRMADO) Is Nothing Then
										xNode.Attributes.Append(xNode.OwnerDocument.CreateAttribute(NOMBRE_ATRIBUTO_ID_ELEMENTO_FIRMADO))

									End If
									xNode.Attributes(NOMBRE_ATRIBUTO_ID_ELEMENTO_FIRMADO).Value = iIdElementoFirmado
								Next
							ElseIf (Not xNode.Attributes.ItemOf("FIRMASNUEVAS") Is Nothing) Then
								'Existe firma nueva
								sFirmaNueva = xNode.Attributes("FIRMASNUEVAS").Value
								' Each '|' entry has nine '$' fields in order: signer id,
								' signature id, certificate, server date, signer date, signer TSA,
								' server TSA, valid-from and valid-to. Fewer fields raise an
								' exception that is logged and wrapped.
								asFirmas = sFirmaNueva.Split(CChar("|"))

								For i = 0 To asFirmas.Length - 1
									'Id Firmante - Identificaciacon - Certificado - FechaServidor -FechaFirmante - TSAFirmante - TSAServidor 
									iIdFirmante = CType(asFirmas(i).Split(CChar("$"))(0), Integer)
									iIdFirma = CType(asFirmas(i).Split(CChar("$"))(1), Integer)
									sCertificado = asFirmas(i).Split(CChar("$"))(2)
									serverDateSign = asFirmas(i).Split(CChar("$"))(3)
									' A server date of exactly "00:00:00" is replaced by the
									' current time. It is stored as a string and converted to
									' DateTime in the save call.
									If serverDateSign = "00:00:00" Then
										serverDateSign = Now
									End If
									userDateSign = asFirmas(i).Split(CChar("$"))(4)
									tSAUser = asFirmas(i).Split(CChar("$"))(5)
									tSAServer = asFirmas(i).Split(CChar("$"))(6)
									sFechaDesde = asFirmas(i).Split(CChar("$"))(7)
									sFechaHasta = asFirmas(i).Split(CChar("$"))(8)
									' The first entry creates the signed element with its from and
									' to dates converted directly. Later entries map an empty from
									' or to date to Nothing, which converts to Date's default
									' value.
									If iIdElementoFirmado = 0 Then
										iIdElementoFirmado = m_oEstructuraDocBBDD.GuardarFirmaNuevaArchivo(dbTrans,
										iIdFirmante, iIdFirma, sCertificado, CType(serverDateSign, DateTime), userDateSign, tSAUser, tSAServer, CType(sFechaDesde, Date), CType(sFechaHasta, Date), 0, oAuditValues)
									Else
										iIdElementoFirmado = m_oEstructuraDocBBDD.GuardarFirmaNuevaArchivo(dbTrans,
										iIdElementoFirmado, iIdFirmante, iIdFirma, sCertificado, CType(serverDateSign, DateTime), userDateSign, tSAUser, tSAServer, CType(IIf(sFechaDesde = "", Nothing, sFechaDesde), Date), CType(IIf(sFechaHasta = "", Nothing, sFechaHasta), Date), 0, oAuditValues)
									End If


									' Each new-format signature is linked to the archive id
									' obtained in the archive step above.
									m_oEstructuraDocBBDD.FirmarArchivo(dbTrans,
									iIdArchivo, iIdElementoFirmado, oAuditValues)


									If xNode.Attributes(NOMBRE_ATRIBUTO_ID_ELEMENTO_FIRMADO) Is Nothing Then
										xNode.Attributes.Append(xNode.OwnerDocument.CreateAttribute(NOMBRE_ATRIBUTO_ID_ELEMENTO_FIRMADO))

									End If
									' The element id is written back after each entry, just as in
									' the legacy branch.
									xNode.Attributes(NOMBRE_ATRIBUTO_ID_ELEMENTO_FIRMADO).Value = iIdElementoFirmado
								Next

							End If
						End If
					End If
				Next
			End If

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException()
		End Try

	End Sub
#End Region

#Region "Ensamblador de Documento"

	''' <summary>
	''' Builds a relative folder path of expediente code, document id, and the titles from the root
	''' down to iIdEstructura's parent. It creates that folder under the configured remote directory
	''' and returns the relative path. For structure 30 with parent 20 titled B and root 10 titled
	''' A, in document 5, the result is code, 5, A, B, each followed by the separator.
	''' </summary>
	Public Function DameRutaDeFichero(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstructura As Integer) As String
		Dim ds As DataSet
		Dim dv As DataView
		Dim iPadre As Integer
		Dim sb As New StringBuilder()
		Dim sDirectorioFicheros As String

		Try

			Dim sCodigoExpediente As String = m_oEstructuraDocBBDD.DameCodigoExpediente(iIdExpediente)
			ds = m_oEstructuraDocBBDD.DameTablaEstructuraDocumental(Nothing, iIdExpediente, iIdDocumento)
			dv = New DataView(ds.Tables("EstructuraDocumental"))
			dv.RowFilter = "id_estructura = " & iIdEstructura

			' The filter moves straight to the parent, so the structure's own title is never part
			' of the path and the structure must have a parent row.
			dv.RowFilter = "id_estructura = " & dv(0)("id_estructura_padre")

			' Climbs one parent per pass, prepending each title and a separator, until it reaches
			' the row whose parent is null.
			While dv(0)("id_estructura_padre") IsNot DBNull.Value
				iPadre = dv(0)("id_estructura_padre")

				sb.Insert(0, m_oEstructuraDocFich.SeparadorDirectorio)
				sb.Insert(0, dv(0)("titulo"))

				dv.RowFilter = "id_estructura = " & iPadre
			End While

			' After the loop the view holds the root row, whose title is prepended last among the
			' titles.
			sb.Insert(0, m_oEstructuraDocFich.SeparadorDirectorio)
			sb.Insert(0, dv(0)("titulo"))

			sb.Insert(0, m_oEstructuraDocFich.SeparadorDirectorio)
			sb.Insert(0, iIdDocumento)

			sb.Insert(0, m_oEstructuraDocFich.SeparadorDirectorio)
			sb.Insert(0, sCodigoExpediente)

			' Colons become underscores and slashes are removed across the whole path, titles
			' included.
			sDirectorioFicheros = sb.ToString().Replace(":", "_").Replace("/", "")
			' The directory is created under the absolute path resolved from the configured key,
			' but the value returned stays relative.
			m_oEstructuraDocFich.CrearDirectorio(ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_DIRECTORIO_REMOTO) & "\" & sDirectorioFicheros)

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException()
		End Try

		Return sDirectorioFicheros

	End Function




	Public Sub ComponerRutadeFichero(ByRef dTableFicheros As DataTable)
		Try
			' Delegates to the data layer with a fixed second argument of 1; the table is filled
			' in place.
			m_oEstructuraDocBBDD.ComponerRutadeFichero(dTableFicheros, 1)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub


	Public Sub MoverExpedienteaAlmacenActual(ByVal iIdExpediente As Integer)

		Try
			' This overload has no transaction, so Nothing is passed to the transactional
			' overload.
			MoverExpedienteaAlmacenActual(Nothing, iIdExpediente)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub


#End Region

#Region "Estructura Documental"

	''' <summary>
	''' The source is the base path, the expediente's store and its code. The destination is
	''' combined from the base path and a still-empty string, so it is the base path plus the code.
	''' When the two differ and the source exists, the folder is moved and the archives' store ids
	''' are updated within dbtrans.
	''' </summary>
	Public Sub MoverExpedienteaAlmacenActual(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer)
		Dim oExpediente As Expediente
		Dim sAlmacenOrigen As String = ""
		Dim sAlmacenActual As String = ""
		Dim sDirectorioOrigen As String = ""
		Dim sDirectorioDestino As String = ""
		oExpediente = New Expediente
		Dim ds As New DataSet
		Dim iIdAlmacenActual As Integer

		Try

			'''Recupero el Almacen de Expediente
			sAlmacenOrigen = oExpediente.DameExpedienteAlmacen(dbtrans, iIdExpediente)

			'''Recupero el Código de Expediente
			Dim sCodigoExpediente As String = oExpediente.DameExpedienteCodigo(iIdExpediente)

			'''Composición del directorio Origen
			sDirectorioOrigen = IO.Path.Combine(Me.DameRutaBaseEstructuraDocumental(), sAlmacenOrigen)
			sDirectorioOrigen = IO.Path.Combine(sDirectorioOrigen, sCodigoExpediente)

			'''Composición del directorio Destino
			sDirectorioDestino = IO.Path.Combine(Me.DameRutaBaseEstructuraDocumental(), sDirectorioDestino)
			sDirectorioDestino = IO.Path.Combine(sDirectorioDestino, sCodigoExpediente)

			'Movemos El directorio Origen al Destino
			If (sDirectorioDestino <> sDirectorioOrigen) Then
				' When the paths match or the source is missing, neither the file system nor the
				' database is touched.
				If (Directory.Exists(sDirectorioOrigen)) Then
					Try
						' A failed move falls back to copying the directories; if the copy also
						' fails, the error is logged and wrapped.
						Directory.Move(sDirectorioOrigen, sDirectorioDestino)
					Catch ex As Exception
						Try
							IOUtils.CopyDirectories(sDirectorioOrigen, sDirectorioDestino)
						Catch exp As Exception
							LogServer.SaveErrorInLogFile(exp)
							Throw New LogSavedException()
						End Try
					End Try
					'''Actualizo el Almacen de los Archivos
					Me.ActualizaIdAlmacenEnArchivosDeExpediente(dbtrans, iIdExpediente, iIdAlmacenActual)
				End If
			End If

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException()
		Finally
			oExpediente = Nothing
		End Try

	End Sub

	''' <summary>
	''' Does the same as MoverExpedienteaAlmacenActual for a single document: the store is read per
	''' document, and the relative folder is the expediente code plus the document id.
	''' </summary>
	Public Sub MoverDocumentoaAlmacenActual(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
		Dim oExpediente As Expediente
		Dim sAlmacenOrigen As String = ""
		Dim sAlmacenActual As String = ""
		Dim sDirectorioOrigen As String = ""
		Dim sDirectorioDestino As String = ""
		oExpediente = New Expediente
		Dim ds As New DataSet
		Dim iIdAlmacenActual As Integer

		Try

			'''Recupero el Almacen de Expediente
			sAlmacenOrigen = oExpediente.DameDocumentoAlmacen(dbtrans, iIdExpediente, iIdDocumento)

			'''Recupero el Código de Expediente
			Dim sCodigoExpediente As String = oExpediente.DameExpedienteCodigo(iIdExpediente) & "\" & iIdDocumento.ToString

			'''Composición del directorio Origen
			sDirectorioOrigen = IO.Path.Combine(Me.DameRutaBaseEstructuraDocumental(), sAlmacenOrigen)
			sDirectorioOrigen = IO.Path.Combine(sDirectorioOrigen, sCodigoExpediente)

			'''Composición del directorio Destino
			sDirectorioDestino = IO.Path.Combine(Me.DameRutaBaseEstructuraDocumental(), sDirectorioDestino)
			sDirectorioDestino = IO.Path.Combine(sDirectorioDestino, sCodigoExpediente)

			'Movemos El directorio Origen al Destino
			If (sDirectorioDestino <> sDirectorioOrigen) Then
				If (Directory.Exists(sDirectorioOrigen)) Then
					Try
						Directory.Move(sDirectorioOrigen, sDirectorioDestino)
					Catch ex As Exception
						Try
							IOUtils.CopyDirectories(sDirectorioOrigen, sDirectorioDestino)
						Catch exp As Exception
							LogServer.SaveErrorInLogFile(exp)
							Throw New LogSavedException()
						End Try
					End Try
					'''Actualizo el Almacen de los Archivos
					Me.ActualizaIdAlmacenEnArchivosDeDocumento(dbtrans, iIdExpediente, iIdDocumento, iIdAlmacenActual)
				End If
			End If

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException()
		Finally
			oExpediente = Nothing
		End Try

	End Sub

#End Region

#End Region

End Class
