' Chooses the icon for each node of the expediente explorer tree from its TipoNodo and the
' attribute values read through ObtenerValorAtributoEnNodo, and finds an expediente by code, then
' loads it into the tree and focuses it. PonIconoSegunNodo writes an index into the form's icon
' image list. For Archivo nodes it asks bFicheroFirmadoPorTodos, which gets the Documento's full
' certificate list through sDameCertificadosDeFirmaDeNodo and checks each entry with
' bFicheroYaFirmadoPorCertificado. BuscarExpediente takes one of two paths depending on the
' TORNERA flag: a lookup of the expediente and its related expediente by id, or a DataSet query
' built from a where clause. Each method logs unexpected exceptions remotely and rethrows them as
' LogSavedException, and it passes already-logged ones straight through.
Imports System.Windows.Forms.TreeNode
Imports Generic.Resources.ResourcesPool
Imports Generic.Log.Client
Imports log = Generic.Log
Imports Gui.Forms
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex
Imports System.IO
Imports SolteVan.EvlaRex.Plugins
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.GestionEconomica

Partial Public Class UcExploradorExpedientesCode

#Region " Miembros "

	''' <summary>
	''' Fixed positions in the form's icon image list for a new expediente and for the
	''' EstructuraDocumental, ExpedienteUbicacion, ExpedienteEncargante and ExpedienteTitulo nodes.
	''' </summary>
	Const EXPEDIENTE_INDEX_NUEVO As Integer = 30
	Const EXPEDIENTE_ESTRUCTURA As Integer = 32
	Const EXPEDIENTE_UBICACION As Integer = 33
	Const EXPEDIENTE_ENCARGANTE As Integer = 34
	Const EXPEDIENTE_TITULO As Integer = 35

#End Region

#Region " Funciones de Idexado "
	''' <summary>
	''' Any TipoNodo not matched below leaves IndexIcon at its default of 0. Both ImageIndex and
	''' SelectedImageIndex get the same value, so the icon does not change when the node is
	''' selected.
	''' </summary>
	Private Sub PonIconoSegunNodo(ByRef tNode As TreeNode)
		Dim IndexIcon As Integer

		Try
			Select Case ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.TipoNodo)
				Case UcExploradorExpedientes.TipoNodo.Expediente
					' An expediente whose code equals the localized "TextNuevoExpediente" text
					' gets its own icon instead of the normal expediente icon 0.
					If ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo) = Generic.Resources.ResourcesPool.GetString("TextNuevoExpediente") Then
						IndexIcon = EXPEDIENTE_INDEX_NUEVO
					Else
						IndexIcon = 0
					End If
				Case UcExploradorExpedientes.TipoNodo.ExpedienteUbicacion
					IndexIcon = EXPEDIENTE_UBICACION
				Case UcExploradorExpedientes.TipoNodo.ExpedienteEncargante
					IndexIcon = EXPEDIENTE_ENCARGANTE
				Case UcExploradorExpedientes.TipoNodo.ExpedienteTitulo
					IndexIcon = EXPEDIENTE_TITULO
				Case UcExploradorExpedientes.TipoNodo.DatosTecnicos
					' These flags are read from the parent expediente node. The DBNull test comes
					' first, and AndAlso short-circuits, so the value is used as a Boolean only
					' when the column actually holds one.
					If ObtenerValorAtributoEnNodo(tNode.Parent, UcExploradorExpedientes.TipoAtributos.Baremado) IsNot DBNull.Value AndAlso
						ObtenerValorAtributoEnNodo(tNode.Parent, UcExploradorExpedientes.TipoAtributos.Baremado) Then

						IndexIcon = DATOS_TECNICOS_INDEX_CONFIRMADOS
					Else
						IndexIcon = DATOS_TECNICOS_INDEX
					End If
				Case UcExploradorExpedientes.TipoNodo.DatosEconomicos
					If ObtenerValorAtributoEnNodo(tNode.Parent, UcExploradorExpedientes.TipoAtributos.DatosEconomicosIntroducidos) IsNot DBNull.Value AndAlso
						ObtenerValorAtributoEnNodo(tNode.Parent, UcExploradorExpedientes.TipoAtributos.DatosEconomicosIntroducidos) Then

						IndexIcon = DATOS_ECONOMICOS_INDEX_CONFIRMADOS
					Else
						IndexIcon = DATOS_ECONOMICOS_INDEX
					End If
				Case UcExploradorExpedientes.TipoNodo.Incidencias
					IndexIcon = INCIDENCIAS_INDEX
				Case UcExploradorExpedientes.TipoNodo.Avisos
					IndexIcon = DATOS_TECNICOS_INDEX
				Case UcExploradorExpedientes.TipoNodo.EstructuraDocumentalArchivos
					IndexIcon = ESTRUCTURA_INDEX
				Case UcExploradorExpedientes.TipoNodo.EstructuraDocumental
					IndexIcon = EXPEDIENTE_ESTRUCTURA
				Case UcExploradorExpedientes.TipoNodo.Documentacion
					IndexIcon = FICHERO_INDEX
				Case UcExploradorExpedientes.TipoNodo.ArchivoDocumentacion
					IndexIcon = FICHERO_INDEX
				Case UcExploradorExpedientes.TipoNodo.Documento
					' For a visado document the icon starts at 3. It becomes 9 when either
					' Retirado or PreparadoParaRetirar is true.
					If ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.Visado) IsNot Nothing AndAlso
						ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.Visado) Then

						IndexIcon = 3
						If ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.Retirado) IsNot DBNull.Value AndAlso
							 ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.Retirado) Then
							IndexIcon = 9
						ElseIf ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.PreparadoParaRetirar) IsNot DBNull.Value AndAlso
							 ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.PreparadoParaRetirar) Then
							IndexIcon = 9
						End If
					Else
						With tNode
							' EnvioCompleto is checked for both Nothing and DBNull before it is
							' treated as True, because the attribute may be absent or null.
							Dim vRes As Object = ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.EnvioCompleto)
							If vRes IsNot Nothing AndAlso vRes IsNot DBNull.Value AndAlso vRes Then
								' Precedence: a pending technical modification gives icon 6.
								' Otherwise, under TORNERA, a pending technical approval gives 7,
								' which is raised to DOCUMENTO_CORREGIDO_INDEX when FechaCorrecion
								' holds non-empty text.
								If ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.PendienteModificacionTecnica) IsNot DBNull.Value AndAlso
									ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.PendienteModificacionTecnica) Then

									IndexIcon = 6
								ElseIf _
									(SolteVan.ComponentesDeServidor.Constantes.TORNERA And
									 (ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.PendienteAprobadoTecnico) IsNot DBNull.Value AndAlso
									   ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.PendienteAprobadoTecnico))) _
										Then

									IndexIcon = 7
									If ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.FechaCorrecion) IsNot DBNull.Value AndAlso
										ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.FechaCorrecion) <> "" Then

										IndexIcon = DOCUMENTO_CORREGIDO_INDEX
									End If
								ElseIf ((SolteVan.ComponentesDeServidor.Constantes.TORNERA _
													And
													(ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.PendienteAprobadoTecnico) IsNot DBNull.Value _
														AndAlso
													Not ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.PendienteAprobadoTecnico))) _
									And
												(ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.PendienteModificacionTecnica) IsNot DBNull.Value _
													AndAlso
												Not ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.PendienteModificacionTecnica)) _
									And
											(ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdObjetoUnicoWorkflow) > 0)) Then
									'Este es el caso de la caja transparente porque permite editar las fichas y mandar ficheros aunque el avisador no haya validado anteriormente la caja
									IndexIcon = 7

								Else
									' Fallback for a complete send: a FechaCorrecion that is
									' present but empty gives 5, and a null or filled one gives 7.
									' Example: EnvioCompleto True, PendienteModificacionTecnica
									' False, TORNERA off and FechaCorrecion "" ends here with icon
									' 5.
									If ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.FechaCorrecion) IsNot DBNull.Value AndAlso
												ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.FechaCorrecion) = "" Then
										IndexIcon = 5
									Else
										IndexIcon = 7
									End If
								End If
							Else
								' An incomplete send shows 2 when a technical modification is
								' pending and 4 otherwise.
								If _
									ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.PendienteModificacionTecnica) IsNot DBNull.Value AndAlso
								 ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.PendienteModificacionTecnica) Then
									IndexIcon = 2
								Else
									IndexIcon = 4
								End If
							End If
							' An IdDocumento of -1 overrides whatever the non-visado branch picked
							' above and forces icon 1.
							If ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDocumento) = -1 Then IndexIcon = 1
						End With
					End If

				Case UcExploradorExpedientes.TipoNodo.Directorio
					' Folder icon by documentation id: 1, 2, 5 and -1 each have their own icon,
					' and any other id falls to OTRO_DOCUMENTO_INDEX.
					Select Case CType(ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.EstructuraIdDocumentacion), Integer)
						Case 1
							IndexIcon = MEMORIA_INDEX
						Case 2
							IndexIcon = PLANO_INDEX
						Case 5
							IndexIcon = PRESUPUESTO_INDEX
						Case -1
							IndexIcon = CARPETA_TORTAFEN
						Case Else
							IndexIcon = OTRO_DOCUMENTO_INDEX
					End Select

				Case UcExploradorExpedientes.TipoNodo.Archivo
					' The verification status decides first: Verificado gives the OK icon and
					' Revisado the KO icon. Only then are signatures considered, comparing full
					' against partial signing. A node without the status attribute gets the plain
					' file icon.
					If Not ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.ArchivoEstatusVerificado) Is Nothing Then
						If ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.ArchivoEstatusVerificado) = SolteVan.ComponentesDeServidor.RegistroDocumental.TiposEstadoVerificado.Verificado Then
							IndexIcon = FICHERO_VERIFICADO_OK_INDEX
						ElseIf ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.ArchivoEstatusVerificado) = SolteVan.ComponentesDeServidor.RegistroDocumental.TiposEstadoVerificado.Revisado Then
							IndexIcon = FICHERO_VERIFICADO_KO_INDEX
						ElseIf ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdCertificadosDeFirmaActuales) IsNot Nothing Then
							If bFicheroFirmadoPorTodos(tNode) Then
								IndexIcon = FICHERO_FIRMADO_POR_TODOS 'El fichero ha sido firmado por todos los jefes que han pasado por ahi
							Else
								IndexIcon = FICHERO_FIRMADO
							End If
						Else
							IndexIcon = FICHERO_INDEX
						End If
					Else
						IndexIcon = FICHERO_INDEX
					End If
				Case UcExploradorExpedientes.TipoNodo.Entrega
					' Outside TORNERA, an Entrega shows the cached folder when the compendium file
					' from DameRutaCompendio exists on disk. File.Exists returns False rather than
					' throwing for an empty or invalid path.
					If Not TORNERA Then
						If IO.File.Exists(DameRutaCompendio(tNode)) Then
							IndexIcon = CARPETA_CACHEADA_INDEX
						Else
							IndexIcon = CARPETA_INDEX
						End If
					Else
						IndexIcon = CARPETA_INDEX
					End If
				Case UcExploradorExpedientes.TipoNodo.Aviso
					' Only the CorreoElectronico channel gets the mail icon; every other channel
					' gets the letter icon.
					If ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.iCanal) = SolteVan.ComponentesDeServidor.Constantes.ETipoCanal.CorreoElectronico Then
						IndexIcon = MAIL_INDEX
					Else
						IndexIcon = CARTA_INDEX
					End If
			End Select

			' Everything from here on applies after the base icon is set, so the Entrega
			' adjustment below can overwrite it.
			tNode.ImageIndex = IndexIcon
			tNode.SelectedImageIndex = IndexIcon
			' For an Entrega that has a TipoDocumento, the node's Retirado and TipoDocumento
			' values are passed as the documentacion and grupo ids to look up an image key. Only
			' ImageIndex is replaced, and only when IndexOfKey finds the key. A missing key
			' returns -1 and keeps the base icon.
			If ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Entrega Then
				If Not ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.TipoDocumento) Is DBNull.Value Then
					Dim sClaveImagen As String
					sClaveImagen = DameRecursoImagenDeDocumentacionCarpeta(
						CType(ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.Retirado), Integer),
						CType(ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.TipoDocumento), Integer))
					If sClaveImagen <> "" Then
						IndexIcon = m_frm.ImageListIconos.Images.IndexOfKey(sClaveImagen)
						If IndexIcon <> -1 Then
							tNode.ImageIndex = IndexIcon
						End If
					End If
				End If
			End If
		Catch e As log.LogSavedException
			' An exception already logged is passed on untouched. Any other exception is logged
			' once and replaced by LogSavedException, so the handlers further up do not log it
			' again.
			Throw e
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New log.LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Returns "" without querying when the grupo is 0. Otherwise it filters the types table by
	''' both ids and returns the Recurso_Imagen of the first matching row, or "" if there is no row
	''' or the column is null. Example: (3, 7) selects "Id_Documentacion=3 And Id_grupo_documental=
	''' 7".
	''' </summary>
	Private Function DameRecursoImagenDeDocumentacionCarpeta(iIdDocumentacion As Integer, iIdGrupoDocumental As Integer) As String
		Dim arrTipos() As DataRow
		Dim sRecursoImagen As String = ""
		Try
			If iIdGrupoDocumental <> 0 Then
				arrTipos = m_dSetTipos.Tables("TIPOS_Grupos_documentales_Documentacion").Select("Id_Documentacion=" & iIdDocumentacion.ToString() & " And Id_grupo_documental= " & iIdGrupoDocumental.ToString())
				'Miramos a ver si se ha declarado que un negocio tiene alguna carpeta obligatoria
				If arrTipos.GetLength(0) > 0 AndAlso arrTipos(0)("Recurso_Imagen") IsNot DBNull.Value Then
					sRecursoImagen = arrTipos(0)("Recurso_Imagen")
				End If
			End If
			Return sRecursoImagen
		Catch e As log.LogSavedException
			Throw e
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New log.LogSavedException
		End Try
	End Function

	''' <summary>
	''' Works by setting tNode.ForeColor. A grupo of 0 or less leaves the colour unchanged, and a
	''' complete send turns the node light gray. Otherwise the node is black when the first matching
	''' row has archivo_requerido = 1, and teal when that value is null or different or no row
	''' matches.
	''' </summary>
	Private Function ColoreaCarpeta(tNode As TreeNode, bEnvioCompleto As Boolean, iIdDocumentacion As Integer, iIdGrupoDocumental As Integer) As System.Drawing.Color
		Dim arrTipos() As DataRow
		Dim sRecursoImagen As String = ""

		Try

			If iIdGrupoDocumental > 0 Then
				If bEnvioCompleto Then
					tNode.ForeColor = Color.LightGray
				Else
					' This uses the same filter expression as
					' DameRecursoImagenDeDocumentacionCarpeta, so both methods read the same row
					' for a given pair of ids.
					arrTipos = m_dSetTipos.Tables("TIPOS_Grupos_documentales_Documentacion").Select("Id_Documentacion=" & iIdDocumentacion.ToString() & " And Id_grupo_documental= " & iIdGrupoDocumental.ToString())
					'Miramos a ver si se ha declarado que un negocio tiene alguna carpeta No obligatoria
					If arrTipos.GetLength(0) > 0 AndAlso arrTipos(0)("archivo_requerido") IsNot DBNull.Value AndAlso arrTipos(0)("archivo_requerido") = 1 Then
						tNode.ForeColor = Color.Black
					Else
						tNode.ForeColor = Drawing.Color.Teal

					End If
				End If
			End If
		Catch e As log.LogSavedException
			Throw e
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New log.LogSavedException
		End Try
	End Function


	''' <summary>
	''' Recurses through Parent until it reaches the nearest node of type Documento, which may be
	''' oNodo itself, and returns that node's full list of signing certificates.
	''' </summary>
	Private Function sDameCertificadosDeFirmaDeNodo(oNodo As TreeNode) As String
		Try
			Dim iTipoNodo As UcExploradorExpedientes.TipoNodo
			iTipoNodo = ObtenerValorAtributoEnNodo(oNodo, UcExploradorExpedientes.TipoAtributos.TipoNodo)
			If iTipoNodo = UcExploradorExpedientes.TipoNodo.Documento Then
				Return ObtenerValorAtributoEnNodo(oNodo, UcExploradorExpedientes.TipoAtributos.IdCertificadosDeFirmaTotales)
			Else
				Return sDameCertificadosDeFirmaDeNodo(oNodo.Parent)
			End If
		Catch e As log.LogSavedException
			Throw e
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New log.LogSavedException
		End Try
	End Function

	''' <summary>
	''' Scans the comma-separated list and stops at the first element equal to iIdCertificado. A
	''' Nothing list returns False. Elements are compared exactly as split, with no trimming.
	''' Example: "12,15" with "15" matches on the second element and returns True.
	''' </summary>
	Private Function bFicheroYaFirmadoPorCertificado(sIdCertificadosDeFirma As Object, iIdCertificado As Object) As Boolean
		Try
			Dim bFirmado As Boolean = False
			Dim vArIdCerDeFirmas() As String
			Dim iIndIdCert As Integer = 0
			If sIdCertificadosDeFirma IsNot Nothing Then
				vArIdCerDeFirmas = sIdCertificadosDeFirma.Split(",")
				While Not bFirmado AndAlso iIndIdCert < vArIdCerDeFirmas.Length
					bFirmado = iIdCertificado = vArIdCerDeFirmas(iIndIdCert)
					iIndIdCert = iIndIdCert + 1
				End While
			End If
			Return bFirmado
		Catch e As log.LogSavedException
			Throw e
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New log.LogSavedException
		End Try

	End Function

	''' <summary>
	''' Starts at True, so a Documento with no certificate list counts as signed by all. The loop
	''' then stops at the first certificate of the Documento that is missing from the file's current
	''' list. Example: Documento "4,9" and file "9" gives False, because 4 is not found.
	''' </summary>
	Private Function bFicheroFirmadoPorTodos(oNodoFichero As TreeNode) As Boolean
		Try

			Dim sIdCertificadosDeFirmaDelFichero As String
			Dim sIdCertificadosDeFirmaDelDocumento As String
			Dim sId() As String
			Dim i As Integer

			sIdCertificadosDeFirmaDelFichero = ObtenerValorAtributoEnNodo(oNodoFichero, UcExploradorExpedientes.TipoAtributos.IdCertificadosDeFirmaActuales)
			sIdCertificadosDeFirmaDelDocumento = sDameCertificadosDeFirmaDeNodo(oNodoFichero)

			bFicheroFirmadoPorTodos = True
			If sIdCertificadosDeFirmaDelDocumento IsNot Nothing Then
				sId = sIdCertificadosDeFirmaDelDocumento.Split(",")
				While bFicheroFirmadoPorTodos AndAlso i < sId.Length
					bFicheroFirmadoPorTodos = bFicheroYaFirmadoPorCertificado(sIdCertificadosDeFirmaDelFichero, sId(i))
					i = i + 1
				End While
			End If
		Catch e As log.LogSavedException
			Throw e
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New log.LogSavedException
		End Try

	End Function

	''' <summary>
	''' The code is uppercased before any lookup. When bRecargar is set, existing nodes are removed
	''' and rebuilt from the server. Otherwise, a node found by BuscarYBorrarNodoDeExpediente(…,
	''' False) is reused and focused instead of being inserted again.
	''' </summary>
	Private Sub BuscarExpediente(sCodExp As String, bDescargaDoc As Boolean, bRecargar As Boolean)

		Dim oNodo As TreeNode
		Dim objExpediente As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
		Dim arrIds() As Integer
		Dim iIndexExp As Integer
		Dim sCodigoAntecedenteOPosterior As String
		Dim sCodigoArchivo As String
		Dim oNodoExp As TreeNode
		Dim dtFechaEntradaI As DateTime
		Dim ds As DataSet
		Dim bAdena As Boolean
		Dim cache As CacheBDCliente

		Try
			sCodExp = sCodExp.ToUpper

			Dim sWhere As String = ConstruyeWhereCodigoExpediente(sCodExp)
			objExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
			If Not TORNERA Then
				If bRecargar Then
					BuscarYBorrarNodoDeExpediente(sCodExp)
				Else
					oNodoExp = BuscarYBorrarNodoDeExpediente(sCodExp, False)
				End If

				' arrIds(0) holds the searched expediente and arrIds(1) its related expediente.
				' The related one is inserted and focused first, so focus ends on the searched
				' expediente.
				arrIds = objExpediente.GetIdsExpedienteCodigoYAntecedente(sCodExp)
				If arrIds(0) > 0 Then
					If Not TORNERA Then
						If arrIds(1) > 0 Then
							sCodigoAntecedenteOPosterior = objExpediente.DameExpedienteCodigo(arrIds(1))
							sCodigoArchivo = objExpediente.DameExpedienteCodigoArchivo(arrIds(1))
							If bRecargar Then
								BuscarYBorrarNodoDeExpediente(sCodigoAntecedenteOPosterior)

								FocoEnExpediente(
									InsertaExpedienteEnTreeView(arrIds(1), sCodigoAntecedenteOPosterior, sCodigoArchivo), bDescargaDoc)
							Else
								oNodo = BuscarYBorrarNodoDeExpediente(sCodigoAntecedenteOPosterior, False)
								If oNodo IsNot Nothing Then
									FocoEnExpediente(oNodo, bDescargaDoc)
								Else
									FocoEnExpediente(InsertaExpedienteEnTreeView(arrIds(1), sCodigoAntecedenteOPosterior, sCodigoArchivo), bDescargaDoc)
								End If
							End If
						End If
					End If

					sCodigoArchivo = objExpediente.DameExpedienteCodigoArchivo(arrIds(0))
					If bRecargar Then
						FocoEnExpediente(
							InsertaExpedienteEnTreeView(arrIds(0), sCodExp, sCodigoArchivo), bDescargaDoc)
					Else
						If oNodoExp IsNot Nothing Then
							'Lo hemos encontrado por lo que lo mandamos a f... nos mostramos en el árbol
							FocoEnExpediente(oNodoExp, bDescargaDoc)
						Else
							FocoEnExpediente(
								InsertaExpedienteEnTreeView(arrIds(0), sCodExp, sCodigoArchivo), bDescargaDoc)
						End If
					End If
				Else
					' The code returned no expediente, so any stale node for it is removed from
					' the tree before the no-results message is shown.
					If oNodoExp IsNot Nothing Then
						m_frm.TreeView.BeginUpdate()
						oNodoExp.Remove()
						m_frm.TreeView.EndUpdate()
					End If
					WinMsgForm.ShowMsg(GetString("TextBusquedaSinResultados"))
				End If
			Else 'Estamos en tornera

				' On the TORNERA path, if no node matches the code, a second search by the where
				' text is tried, and that text is copied into the code textbox.
				m_frm.TreeView.BeginUpdate()
				If bRecargar Then
					BuscarYBorrarNodoDeExpediente(sCodExp)
				Else
					oNodoExp = BuscarYBorrarNodoDeExpediente(sCodExp, False)
					If oNodoExp Is Nothing Then
						oNodoExp = BuscarYBorrarNodoDeExpediente(sWhere, False)
						m_frm.WinTextBoxCodExp.Text = sWhere
					End If
				End If
				' The entry-date filter comes from the picker only when it is checked; otherwise a
				' fixed early start date is used.
				If m_frm.WinDateTimePickerFechaEntradaI.Checked Then
					dtFechaEntradaI = m_frm.WinDateTimePickerFechaEntradaI.Value
				Else
					dtFechaEntradaI = CDate("01/01/2004")
				End If
				ds = New DataSet
				' DameConfiguracionTextoAcompañaCodigoExpediente runs after the query and before
				' any DameTextoAcompañaCodigoExpediente call on its rows. Only the first returned
				' row is used.
				ds = objExpediente.DameExpedientesParaExplorador(dtFechaEntradaI, sWhere, sCodExp, True)
				DameConfiguracionTextoAcompañaCodigoExpediente()
				If ds.Tables(0).Rows.Count > 0 Then
					' A null archive code becomes "" before the node is built.
					sCodigoArchivo = IIf(ds.Tables(0).Rows(0)("expediente_codigo_archivo") Is DBNull.Value, "", ds.Tables(0).Rows(0)("expediente_codigo_archivo"))
					If bRecargar Then
						FocoEnExpediente(
									InsertaExpedienteEnTreeView(ds.Tables(0).Rows(0)("id_expediente"), ds.Tables(0).Rows(0)("expediente_codigo"), sCodigoArchivo, DameTextoAcompañaCodigoExpediente(ds.Tables(0).Rows(0))),
									bDescargaDoc)
					Else
						If oNodoExp IsNot Nothing Then
							'Lo hemos encontrado por lo que lo mandamos a f... nos mostramos en el árbol
							FocoEnExpediente(oNodoExp, bDescargaDoc)
						Else
							FocoEnExpediente(
									InsertaExpedienteEnTreeView(ds.Tables(0).Rows(0)("id_expediente"), ds.Tables(0).Rows(0)("expediente_codigo"), sCodigoArchivo, DameTextoAcompañaCodigoExpediente(ds.Tables(0).Rows(0))),
									bDescargaDoc)
						End If
					End If
				Else
					If oNodoExp IsNot Nothing Then
						' A node whose IdExpediente is -1 is kept even when the search finds
						' nothing. The message is skipped for a blank code.
						If Not ObtenerValorAtributoEnNodo(oNodoExp, UcExploradorExpedientes.TipoAtributos.IdExpediente) = -1 Then
							oNodoExp.Remove()
						End If
					End If
					If sCodExp.Trim() <> "" Then WinMsgForm.ShowMsg(GetString("TextBusquedaSinResultados"))
				End If
				m_frm.TreeView.EndUpdate()
			End If
		Catch e As log.LogSavedException
			Throw e
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New log.LogSavedException
		Finally
			' EndUpdate in Finally resumes tree drawing even when an exception leaves the method.
			m_frm.TreeView.EndUpdate()

			objExpediente = Nothing
		End Try
	End Sub

#End Region


End Class
