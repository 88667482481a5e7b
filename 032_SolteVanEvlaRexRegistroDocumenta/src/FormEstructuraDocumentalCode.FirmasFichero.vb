Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.Mensajes
Imports Syncfusion.Windows.Forms.Tools
Imports System.Configuration
Imports System.IO
Imports System.Runtime.InteropServices
Imports SolteVan.EvlaRex.Seguridad
Imports Generic
Imports Generic.Resources
Imports Gui.Forms

Partial Public Class FormEstructuraDocumentalCode

	Private Function sDameRutaFichero(ByVal oNodoFichero As TreeNode)
		Dim sRuta As String
        Dim iIdArchivo As Integer

		Try

            Dim oObjIdArchivo As Object
            oObjIdArchivo = m_frm.ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.ArchivoIdArchivo)
            If oObjIdArchivo IsNot Nothing Then
                iIdArchivo = CInt(oObjIdArchivo)
            Else
                iIdArchivo = 0
            End If
            ' Si el fichero proviene de una captura de pantalla, la ruta local la toma del path ordinario
            If iIdArchivo = 0 Then
                sRuta = CStr(ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.ArchivoRutaCliente))
            Else
                sRuta = CStr(ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.ArchivoRutaServidor))
                ' Outside TORNERA the access path replaces the server path. Either path
                ' is then made relative to the RemoteDocStructPath folder in app settings.
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    sRuta = CStr(ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.ArchivoRutaServidorAcceso))
                End If
                sRuta = ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_BASE_REMOTO) & "\" & sRuta
            End If

			Return sRuta

		Catch ex As Log.LogSavedException

			Throw ex

		Catch ex As Exception

			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

			Throw New Log.LogSavedException

		End Try
	End Function

	Private Function bFicheroYaFirmadoPorCertificado(ByVal sIdCertificadosDeFirma As Object, ByVal iIdCertificado As Object) As Boolean
		Dim bFicheroFirmadoPor As Boolean
		Dim aArray() As String
		Try

			bFicheroFirmadoPor = False
            Dim i As Integer = 0


            ' Comienza la búsqueda de fichero firmado por cada RIC dentro de la lista de certificados que lo han 
			' firmado en cualquiera de sus versiones
			If sIdCertificadosDeFirma IsNot Nothing Then
                ' Whole comma-separated entries are compared, so "3" does not match an entry "34".
                ' Example: "12,34,56" against "34" matches at the second entry and stops there. A
                ' list of Nothing gives False.
                aArray = sIdCertificadosDeFirma.Split(",")
                While (Not bFicheroFirmadoPor) AndAlso (i < aArray.Length)
                    If iIdCertificado = aArray(i) Then
						bFicheroFirmadoPor = True
					End If
                    i += 1
                End While
			End If

			' Devuelve resultado de la búsqueda
			Return bFicheroFirmadoPor

		Catch ex As Log.LogSavedException

			Throw ex

		Catch ex As Exception

			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

			Throw New Log.LogSavedException

		End Try
	End Function

	Private Function bFicheroFirmadoPorTodos(ByVal oNodoFichero As TreeNode, Optional ByVal bComprobarFirmasInternas As Boolean = False) As Boolean

		Try

			Dim sCertificadosDeFirmaArchivo As String
			Dim sResultados As String
			Dim aArray() As String
			Dim i As Integer
			Dim bTodosLoEstan As Boolean
			Dim sNumerodeCertificados As String
			Dim sNumeroCertificadosEnDocumento As String
            Dim oNodoDirectorio As TreeNode
			Dim iNiveles As Integer
            Dim iTipoFirma As ComponentesDeServidor.Constantes.TiposFirma

            ' Final-work signatures and final-work certificate document types are judged per
            ' signature inside the file, not by certificate lists, so they branch off before any
            ' list is read.
            iTipoFirma = CType(ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.TipoFirma), ComponentesDeServidor.Constantes.TiposFirma)
            ' Ahora comprobamos si el certificado es de final de obra.
            If iTipoFirma = ComponentesDeServidor.Constantes.TiposFirma.PorDentro Or
                        (SolteVan.ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(CInt(ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.IdTipoTituloDocumento)))) Then
                Return bFicheroFirmadoPorTodosPorDentro(oNodoFichero, bComprobarFirmasInternas)
            End If

            sCertificadosDeFirmaArchivo = CStr(ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.IdCertificadosDeFirmaActuales))
			sResultados = sDameCertificadosDeFirmaDeNodo(oNodoFichero)

			oNodoDirectorio = oNodoFichero.Parent
			' Climbs to the nearest Documento ancestor, but stops after 4 steps. If no Documento
			' is reached, the counts below are read from the node where the climb stopped.
			While (oNodoDirectorio IsNot Nothing) AndAlso (Not (ObtenerValorAtributoEnNodo(oNodoDirectorio, TipoAtributos.TipoNodo) = TipoNodo.Documento))
				oNodoDirectorio = oNodoDirectorio.Parent
				iNiveles = iNiveles + 1
				If iNiveles = 4 Then
					Exit While
				End If
			End While

			sNumeroCertificadosEnDocumento = CStr(ObtenerValorAtributoEnNodo(oNodoDirectorio, TipoAtributos.NumerodeColegiadosConFirmaEnDocumento))
			sNumerodeCertificados = CStr(ObtenerValorAtributoEnNodo(oNodoDirectorio, TipoAtributos.NumerodeCertificadosdeFirmaTotales))

			bTodosLoEstan = True

			' With no certificate list on the document, the loop is skipped and only the count
			' comparison below can make the result False.
			If sResultados IsNot Nothing Then
				aArray = sResultados.Split(",")

				' Every certificate that signed the document must also appear among the file's
				' current certificates. The loop stops at the first one that is missing.
				While (bTodosLoEstan) AndAlso (i < aArray.Length)
					bTodosLoEstan = bFicheroYaFirmadoPorCertificado(sCertificadosDeFirmaArchivo, aArray(i))
					i = i + 1
				End While
			End If
			' La firma completa se determina por el número de firmas sobre cada
			' documento para agilizar el rendimiento
			If sNumerodeCertificados <> sNumeroCertificadosEnDocumento Then
				bTodosLoEstan = False
			End If

			Return bTodosLoEstan

		Catch ex As Log.LogSavedException

			Throw ex

		Catch ex As Exception

			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

			Throw New Log.LogSavedException

		End Try
	End Function


	' Dada una imagen, comprueba si esta firmada por todos los colegiados que tienen 
	' que firmarla, atendiendo a registros_documento.firma 
	'bComprobarFirmasInternas : Se creó para evitar dobles iteraciones para comprobar las firmas cuando se utiliza esta función
	'junto con la comprobación realizada en la función ComprobarFirmasArchivo 
	Private Function bFicheroFirmadoPorTodosPorDentro(ByVal oNodoFichero As TreeNode, ByVal bComprobarFirmasInternas As Boolean) As Boolean

		Try

			Dim bTodosLoEstan, bOkFirmaFinObra As Boolean
			Dim oFilas() As DataRow
			Dim oFila As DataRow
            Dim dtFechaAux As DateTime
            Dim oCertificadoColegiado As CertificadoTORTAFEN
            Dim NifNodo As String

			Dim dtFirmas As DataTable
            Dim oNodoDirectorio As TreeNode

            Dim oNodoDoc As TreeNode

			Dim i As Integer
            Dim iTipoDoc As Integer
            Dim iColegiado As Integer

			Dim alEntidadesCol As ArrayList
            Dim alEntidadesTec As ArrayList

            dtFirmas = CType(ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.DatosFirmasArchivo), DataTable)

			' Aqui se obtiene el documento de la imagen seleccionada.
			oNodoDoc = oNodoFichero.Parent
			While (oNodoDoc IsNot Nothing) AndAlso (Not (ObtenerValorAtributoEnNodo(oNodoDoc, TipoAtributos.TipoNodo) = TipoNodo.Documento))
				oNodoDoc = oNodoDoc.Parent
				If ObtenerValorAtributoEnNodo(oNodoDoc, TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
					oNodoDirectorio = oNodoDoc
				End If
				i = i + 1
				If i = 4 Then
					Exit While
				End If
			End While


            iTipoDoc = CInt(ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.IdTipoTituloDocumento))
            ' Añadimos la opción de los certificados de final de obra
            If (SolteVan.ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(iTipoDoc)) Then
                bOkFirmaFinObra = True
            End If

            bTodosLoEstan = True

			Dim bContinuar As Boolean = False

            ' Seleccionamos la lista de colegiados firmantes
            ' es otra tarea el automatizar la actualizacion de listas
            If (ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.IdObjetoUnicoWorkflow)) < 0 Then
                ' Es un fichero nuevo aun no guardado lo comprobamos con la fecha actual
                dtFechaAux = Now()
            Else
                dtFechaAux = ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.FechaEntrada)
            End If
            ' Si el documento no es certificado final de obra o el documento es de tipo certificado 
			' final de obra pero tienes de firmar un arquitecto
			If bOkFirmaFinObra = False OrElse ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.RequiereFirmaArquitecto) = 1 Then
                ' 0. Obtener las entidades que no tengan fecha fin de validez o sea posterior a la fecha de entrada del fichero
                ' en la firma 
                ' 1. Realizar la búsqueda de dichos NIF en la lista de NIFs que tienen firma por dentro
                ' cerficados_por_archivo
                ' 2. Si aparece en la lista... continuar.
                alEntidadesCol = CType(ObtenerValorAtributoEnNodo(oNodoDoc, TipoAtributos.EntidadesColegiadosFirmantes), ArrayList)

                ' A colegiado counts as signed if any of its rows has no expiry date or an expiry
                ' on or after the reference date. The first such row ends the search for that
                ' colegiado.
                For Each iColegiado In alEntidadesCol
                    If Not dtFirmas Is Nothing Then
                        oFilas = dtFirmas.Select("IdEntidad = " & iColegiado)
                        If oFilas.Length > 0 Then
                            For i = 0 To oFilas.Length - 1
                                'Buscar alguna entidad que tenga firmado el documento con un certificado no vencido.
                                If dtFirmas.Columns.Contains("FechaFinValidezCertificado") AndAlso Not oFilas(i).Item("FechaFinvalidezCertificado") Is DBNull.Value Then
                                    If oFilas(i).Item("FechaFinValidezCertificado") >= dtFechaAux Then
                                        bTodosLoEstan = True
                                        Exit For
                                    Else
                                        bTodosLoEstan = False
                                    End If
                                Else
                                    ' Si el certificado de firma está vigente entonces entrara por aquí  
                                    bTodosLoEstan = True
                                End If
                            Next i
                        Else
                            bTodosLoEstan = False
                        End If
                    End If
                    If Not bTodosLoEstan Then
                        Exit For
                    End If
                Next iColegiado

                'Comprobamos si queremos comprobar las firmas internas por NIF
                If bComprobarFirmasInternas Then
                    ' This check is done only when the caller asks for it. It takes the file path
                    ' from sDameRutaFichero and the same colegiado list used above.
                    oCertificadoColegiado = New CertificadoTORTAFEN()
                    Dim sNombreFichero As String
                    sNombreFichero = CStr(sDameRutaFichero(oNodoFichero))
                    If Not oCertificadoColegiado.ComprobarFirmasArchivo(sNombreFichero, alEntidadesCol) Then
                        bTodosLoEstan = False
                    End If
                End If

                ' A document that lists no signing architects is never treated as fully signed by
                ' them.
                If alEntidadesCol.Count = 0 Then
                    bTodosLoEstan = False
                End If

            End If
            ' Si el documento es certificado final de obra y requiere firma de arquitecto técnico
            If bOkFirmaFinObra = True AndAlso ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.RequiereFirmaArqTecnico) = 1 Then
                'Iteramos buscando las técnicas
                Dim bOkArquitectos As Boolean = bTodosLoEstan
                alEntidadesTec = CType(ObtenerValorAtributoEnNodo(oNodoDoc, TipoAtributos.NifsArqTecnicosFirmantes), ArrayList)
                For Each NifNodo In alEntidadesTec
                    If Not dtFirmas Is Nothing Then
                        ' Technicians are matched by the NIF found in the file. Single quotes are
                        ' doubled because that is how a quote is written inside a string literal
                        ' in a DataTable filter.
                        oFilas = dtFirmas.Select("nifenarchivo= '" & Replace(NifNodo, "'", "''") & "'")
                        If oFilas.Length > 0 Then
                            For i = 0 To oFilas.Length - 1
                                'Buscar alguna entidad que tenga firmado el documento con un certificado no vencido.
                                If dtFirmas.Columns.Contains("FechaFinValidezCertificado") AndAlso Not oFilas(i).Item("FechaFinvalidezCertificado") Is DBNull.Value Then
                                    If oFilas(i).Item("FechaFinValidezCertificado") >= dtFechaAux Then
                                        bTodosLoEstan = True
                                        Exit For
                                    Else
                                        bTodosLoEstan = False
                                    End If
                                Else
                                    ' Si el certificado de firma está vigente entonces entrara por aquí  
                                    bTodosLoEstan = True
                                End If
                            Next i

                        Else
                            bTodosLoEstan = False
                        End If
                    End If
                Next NifNodo
                'Comprobamos si queremos comprobar las firmas internas Técnicas
                If bComprobarFirmasInternas Then
                    oCertificadoColegiado = New CertificadoTORTAFEN()
                    Dim sNombreFichero As String
                    sNombreFichero = CStr(sDameRutaFichero(oNodoFichero))
                    If Not oCertificadoColegiado.ComprobarFirmasPorNif(sNombreFichero, alEntidadesTec) Then
                        bTodosLoEstan = False
                    End If
                End If


                ' As with architects, an empty technician list means the technician requirement is
                ' not met.
                If alEntidadesTec.Count = 0 Then
                    bTodosLoEstan = False
                End If

                ' A missing architect signature keeps the file from counting as fully signed.
                If Not bOkArquitectos Then
                    bTodosLoEstan = False
                End If

            End If

            ' ¿Qué pasa si NO se requiere firma de arquitecto? en este caso sería firmada la imagen si
            ' requirese y estuviese firmada por todos los arquitectos y si al menos un arquitecto técnico la hubiese firmado.

			If bOkFirmaFinObra = True And ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.RequiereFirmaArquitecto) = 0 And ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.RequiereFirmaArqTecnico) = 0 Then
                bTodosLoEstan = True
            End If

            Return bTodosLoEstan

        Catch ex As Log.LogSavedException

            Throw ex

        Catch ex As Exception

			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

			Throw New Log.LogSavedException

		End Try

	End Function

	Friend Sub m_MenuInformacionFirma_Click()
		Dim oNodoSeleccionado As TreeNode
		Dim sNombreArchivo As String
		Dim sCertificadosDeFirmaArchivo As String
		Dim sCertificadosDeFirmaDocumento As String
		Dim oFormFirmantes As FormFirmantesArchivo
		Dim iTipoFirma As ComponentesDeServidor.Constantes.TiposFirma
		Dim dtFirmas As DataTable
		Dim oNodoDocumento As TreeNode
		Dim alEntidadesCol As ArrayList
		Dim i As Integer

		Try
			' Signer information is shown only for a single selected node. A multiple selection
			' shows a message, and no selection does nothing.
			If m_frm.treeEstructura.SelectedNodes IsNot Nothing Then
				If m_frm.treeEstructura.SelectedNodes.Count = 1 Then
					oNodoSeleccionado = m_frm.treeEstructura.SelectedNode
					If oNodoSeleccionado IsNot Nothing Then
						sNombreArchivo = oNodoSeleccionado.Text
						' A node with no signature type is treated as a normal signature.
						If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TipoFirma) IsNot Nothing Then
							iTipoFirma = CType(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TipoFirma), ComponentesDeServidor.Constantes.TiposFirma)
						Else
							iTipoFirma = ComponentesDeServidor.Constantes.TiposFirma.PorDentro
						End If
						If iTipoFirma = ComponentesDeServidor.Constantes.TiposFirma.PorDentro Then
							dtFirmas = CType(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DatosFirmasArchivo), DataTable)
							If Not m_frm.bModoVistatematica Then
								' Se busca el documento del archivo seleccionado
								oNodoDocumento = oNodoSeleccionado.Parent
								While (oNodoDocumento IsNot Nothing) AndAlso (Not (ObtenerValorAtributoEnNodo(oNodoDocumento, TipoAtributos.TipoNodo) = TipoNodo.Documento))
									oNodoDocumento = oNodoDocumento.Parent
									i = i + 1
									If i = 4 Then
										Exit While
									End If
								End While
								alEntidadesCol = CType(ObtenerValorAtributoEnNodo(oNodoDocumento, TipoAtributos.EntidadesColegiadosFirmantes), ArrayList)
							Else
								alEntidadesCol = GetColegiadosFirmantes(m_frm.m_iIdExpediente, CInt(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdDocumento)), Nothing)
								AsignarAtributoANodo(oNodoSeleccionado, "EntidadesColegiadosFirmantes", TipoAtributos.EntidadesColegiadosFirmantes, True, GetType(ArrayList), alEntidadesCol)
							End If
							oFormFirmantes = New FormFirmantesArchivo(sNombreArchivo, alEntidadesCol, dtFirmas)
						Else
							' Normal signatures are shown as the file's current certificates
							' against those of its Documento ancestor.
							sCertificadosDeFirmaArchivo = CStr(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdCertificadosDeFirmaActuales))
							sCertificadosDeFirmaDocumento = sDameCertificadosDeFirmaDeNodo(oNodoSeleccionado)
							oFormFirmantes = New FormFirmantesArchivo(sNombreArchivo, sCertificadosDeFirmaArchivo, sCertificadosDeFirmaDocumento)
						End If
						oFormFirmantes.ApplyStyle(Constantes.oEstilo)
						oFormFirmantes.ChangeLanguage(ResourcesPool.Manager)
						oFormFirmantes.ShowDialog()
					End If
				Else
					WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageProhibidoMultiSeleccionEnOperacion"))
				End If
			End If

		Catch ex As Log.LogSavedException

			Throw ex

		Catch ex As Exception

			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

			Throw New Log.LogSavedException

		End Try
	End Sub

    Private Sub RefrescaFirmasAComprobar(ByVal tNodeActual As TreeNode)
		Dim iIdDocumento As Integer
		Dim i As Integer
		Try
			' Si se trata de un documento obtiene las firmas asignadas y las guarda en los atributos del nodo
			If ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.TipoNodo) = TipoNodo.Documento Then
				' Si está abierto...
				iIdDocumento = CInt(ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.IdDocumento))
				' Only documents that are neither visado nor fully sent get their signature data
				' reloaded.
				If Not ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.Visado) And Not ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.EnvioCompleto) Then
					' Se obtienen los certificados que han firmado el documento
					Dim asCertificadosDocumento() As String = sDameCertificadosDeFirmaParaDocumento(Me.m_frm.m_iIdExpediente, iIdDocumento, Nothing)
					' Index 0 holds the list and index 1 the count. An empty value is not stored,
					' so the attribute keeps its previous value.
					If asCertificadosDocumento(0) <> "" Then
						AsignarAtributoANodo(tNodeActual, "CertificadosDeFirmaTotales", TipoAtributos.IdCertificadosDeFirmaTotales, False, GetType(String), asCertificadosDocumento(0))
					End If
					If asCertificadosDocumento(1) <> "" Then
						AsignarAtributoANodo(tNodeActual, "CertificadosDeFirmaTotales", TipoAtributos.NumerodeCertificadosdeFirmaTotales, False, GetType(String), asCertificadosDocumento(1))
					End If
					' Se obtienen los colegiados que han de firmar el documento
					Dim asColegiadosInfoDocumento() As String = sDameColegiadosEnDocumentoQueFirman(Me.m_frm.m_iIdExpediente, iIdDocumento)
					If asColegiadosInfoDocumento(0) <> "" Then
						AsignarAtributoANodo(tNodeActual, "ColegiadosConFirmaEnDocumento", TipoAtributos.IdColegiadosConFirmaEnDocumento, False, GetType(String), asColegiadosInfoDocumento(0))
					End If
					' The count arrives as "0" rather than "" when no colegiado signs, so a zero
					' count is always stored.
					If asColegiadosInfoDocumento(1) <> "" Then
						AsignarAtributoANodo(tNodeActual, "NumeroColegiadosConFirmaEnDocumento", TipoAtributos.NumerodeColegiadosConFirmaEnDocumento, False, GetType(String), asColegiadosInfoDocumento(1))
					End If
				End If
			Else
				'Cuando el elemento tNodeActual selecconado esta fuera de la vista actual del usuario.
				'No dejamos continuar con la actualización.
				For i = 0 To tNodeActual.Nodes.Count - 1
					' A failure on one child is logged and skipped so that the remaining siblings
					' are still refreshed.
					Try
						RefrescaFirmasAComprobar(tNodeActual.Nodes(i))
					Catch ex As Exception
						Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, "El nodo ha sido eliminado")
					End Try

				Next i
			End If

		Catch ex As Log.LogSavedException

			Throw ex

		Catch ex As Exception

			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

			Throw New Log.LogSavedException

		End Try
	End Sub

	Private Function CompruebaArchivosElementosFirmadosDocumento(ByVal tNodeSeleccionado As TreeNode) As Boolean
		Dim oDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
		Dim i As Integer
		Dim oNodo As TreeNode
		Dim bDevolucion As Boolean
		Dim iIdDocumento As Integer
		Dim iIdExpediente As Integer

		Try
			bDevolucion = True

			oDocumento = New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
			Select Case CType(ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.TipoNodo), TipoNodo)
				' Folders and the expediente are checked by recursing into their children and stop
				' at the first child that fails. An empty folder passes.
				Case TipoNodo.Carpeta _
					, TipoNodo.Expediente
					bDevolucion = True
					For i = 0 To tNodeSeleccionado.Nodes.Count - 1
						oNodo = tNodeSeleccionado.Nodes(i)
						If Not CompruebaArchivosElementosFirmadosDocumento(oNodo) Then
							bDevolucion = False
							Exit For
						End If
					Next i
				' Any other node is checked on the server by its expediente and document ids.
				Case Else
					oNodo = tNodeSeleccionado
					iIdExpediente = CInt(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdExpediente))
					iIdDocumento = CInt(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdDocumento))
					If oDocumento.CompruebasiHayArchivosSinElementoFirmado(iIdExpediente, iIdDocumento) Then
						bDevolucion = False
					End If
			End Select

		Catch ex As Log.LogSavedException

			Throw ex

		Catch ex As Exception

			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

			Throw New Log.LogSavedException

		End Try

		Return bDevolucion
	End Function


	Private Function sDameColegiadosEnDocumentoQueFirman(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, Optional ByVal dSet As DataSet = Nothing) As String()
		Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
		Dim oFila As DataRow
		Dim oTabla As DataTable
		Dim asDevolucion(1) As String
		Dim i As Integer

		Try
			' A DataSet supplied by the caller is used as given and not fetched again.
			If dSet Is Nothing Then
				oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento
				oDocumento.DameDocumentoInfoColegiados(iIdExpediente, iIdDocumento, dSet)
			End If

			Dim sColegiados As String
			sColegiados = ""
			oTabla = dSet.Tables(0)

			For Each oFila In oTabla.Rows
				' Only rows with firma = 1 and a colegiado type of 1 or -1 are counted. Example:
				' ids 5 and 9 give "5,9" and "2". No matches give "" and "0".
				If oFila("firma") = 1 AndAlso (oFila("id_tipo_colegiado") = 1 OrElse oFila("id_tipo_colegiado") = -1) Then
					sColegiados = sColegiados & oFila("id_colegiado_actual") & ","
					i = i + 1
				End If
			Next

			If sColegiados <> "" Then
				sColegiados = sColegiados.Substring(0, sColegiados.Length - 1)
			End If

			asDevolucion(0) = sColegiados
			asDevolucion(1) = i

		Catch ex As Log.LogSavedException

			Throw ex

		Catch ex As Exception

			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

			Throw New Log.LogSavedException

		Finally
			oTabla = Nothing
			oDocumento = Nothing
			dSet = Nothing
		End Try

		Return asDevolucion
	End Function

	Private Function sDameCertificadosDeFirmaDeNodo(ByVal oNodo As TreeNode) As String
		Dim sDevolucion As String
		Try
			' Recorre el arbol de padre a hijo para obtener, con el estado actual del arbol, 
			' los certificados que han firmado el archivo
            Select Case CType(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo), TipoNodo)
                Case TipoNodo.Documento
                    sDevolucion = CStr(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdCertificadosDeFirmaTotales))
                Case Else
					If oNodo.Parent IsNot Nothing Then
						sDevolucion = sDameCertificadosDeFirmaDeNodo(oNodo.Parent)
					End If
			End Select

		Catch ex As Log.LogSavedException

			Throw ex

		Catch ex As Exception

			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

			Throw New Log.LogSavedException

		End Try
		Return sDevolucion
	End Function


	Friend Sub m_MenuDocumentacionaFechaDe_Click()
		Dim dtFechaVigente As Date
		Dim objDialogoFechaVigente As FormComboSeleccion
		Try
			objDialogoFechaVigente = New FormComboSeleccion(Now)
			If objDialogoFechaVigente.ShowDialog() = DialogResult.OK Then
				'Actualizar Arbol para tener la informacion en la fecha
				m_frm.Refresh()
				m_frm.Cursor = Cursors.WaitCursor
				dtFechaVigente = objDialogoFechaVigente.dtValorSeleccionado
				' m_bIgnorarEvento is raised only while the historic checkbox is unchecked, and it
				' is cleared again before the tree is refreshed.
				m_frm.m_bIgnorarEvento = True
				m_frm.chkHistorico.Checked = False
				m_frm.m_bIgnorarEvento = False

				' Prestamos atención que el filtro por fecha en docs temáticos, es "menor o igual que", y la vista automática
				' pide "menor estricto" si se usa el siguiente día, entonces, para reutilizar el select, le cambiamos la fecha al filtro temático
				m_dtFechaFiltroDocTematica = CDate(dtFechaVigente.ToShortDateString).AddDays(1)
				Refrescar(False)
				m_frm.labelVista.Text = "Vista " & ResourcesPool.GetString("TextVistaTematicaafecha").TrimStart & " " & dtFechaVigente.ToShortDateString
			End If

		Catch ex As Log.LogSavedException

			Throw ex

		Catch ex As Exception

			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

			Throw New Log.LogSavedException

		Finally
			' The cursor is reset here even when the dialog is cancelled or the refresh fails.
			m_frm.Cursor = Cursors.Default
			objDialogoFechaVigente = Nothing
		End Try
	End Sub

    Private Sub RecargarVersionDeRamaEnArbol(ByVal iIdTipoRama As ComponentesDeServidor.Constantes.TiposRamas, ByVal iIdRama As Integer, ByVal iIdVersion As Integer)
		Try

			' Solo actuará sobre un expediente
            EliminarDirectoriosDeSeccionesConTipoDeRama(m_frm.treeEstructura.Nodes(0), iIdTipoRama, iIdRama)

            If iIdVersion > 0 Then
                AniadirRamasAgrupacionesSeccionesDeDocumentosEnExpediente(CInt(iIdTipoRama), iIdRama, iIdVersion)
            End If

        Catch ex As Log.LogSavedException

			Throw ex

		Catch ex As Exception

			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

			Throw New Log.LogSavedException

		End Try
	End Sub

End Class
