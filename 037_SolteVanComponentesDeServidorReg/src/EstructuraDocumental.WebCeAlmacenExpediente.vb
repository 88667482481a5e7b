Imports System.Data
Imports System.Linq
Imports Generic.Databases.Database
Imports Generic.Log
Imports Generic.Log.LogMode
Imports Generic.Log.Server
Imports Generic.Log.Server.LogServer
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Generic.Resources.ResourcesPool
Imports Generic.Resources.LanguagesClass
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.Databases
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports SolteVan.ComponentesDeServidor.Seguridad.CargaDatos
Partial Public Class EstructuraDocumental
   Inherits MarshalByRefObject

#Region " WebCentralExpediente "


#Region " WebCentralE especifico "

#Region " Reconocimiento archivos "
''' <summary>
'''   Función que implementa la funcionalidad del botón identificar que tenemos en Web Central Expediente
''' </summary>
Public Function WebCeReconocimientoArchivos(ByVal iIdExpediente As Integer, _
                                            ByVal iIdTrabajo As Integer, ByVal bInsertar As Boolean, _
                                            ByVal dtArchivos As DataTable, _
                                            ByVal iIdEntidadPropietario As Integer, _
                                            ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet

   Dim dTableArchController As DataTable
   Dim dTableMensajesProcesado As New DataTable
   Dim oRegDocumental As New Documento
   Dim bError As Boolean
   Dim dsRetorno As New DataSet

   ' Validation failures do not throw. They set bError and add a message row, and every later
   ' step is skipped. In that case the caller gets only the messages table.
   Try

      'Insertamos los recursos en el idioma de referencia
      CargarRecursosEnIdioma(iIdioma)

      'Generamos la tabla de registro de mensajes procesados

      dTableMensajesProcesado = WebCeMensajesProcesadoGenerarTabla()


      '
      'Comprobamos que existe el trabajo indicado por los parámetros
      '
      oRegDocumental.WebCeComprobacionesSelectTrabajo(dTableMensajesProcesado, bError, True, iIdioma, _
                                                      iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

      '
      'Comprobamos que el TRABAJO NO ESTÉ TRAMITADO (No hay acciones de Actualización en el trabajo indicado)
      'NECESITAREMOS LA ENT_PROPIEDAD PUES SI ESTÁ TRAMITADO PERO EN EL COLEGIADO ACTUAL (DIFERENTE AL ID_ENTIDAD_PROPIETARIO)
      'PODREMOS RECONOCER LOS ARCHIVOS. ESTO ES TEMA DE WEBCECOAG (WEBCE OFICIOS)
      '
      If Not bError Then _
         oRegDocumental.WebCeComprobacionesTrabajoTramitado(dTableMensajesProcesado, bError, True, iIdioma, _
                                                            iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

      'Comprobamos que el TRABAJO ESTÉ PRESENTADO.
      If Not bError Then _
         oRegDocumental.WebCeComprobacionesTrabajoPresentado(dTableMensajesProcesado, bError, True, _
                                                             iIdioma, iIdEntidadPropietario, iIdExpediente, _
                                                             iIdTrabajo)

      If Not bError Then
         ' A stored value of 0 for Id_tipo_grupo_obra stops the process with an information
         ' message, not an exception.
         If oRegDocumental.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "Id_tipo_grupo_obra") = 0 Then
            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Informacion, ResourcesPool.GetStringServidor("TextTrabajo", CType(iIdioma, Languages)) + " anterior entrada Gúia de Tramitación. " + ResourcesPool.GetStringServidor("TextNo", CType(iIdioma, Languages)) + "  permite asignación automática.")
            bError = True
         End If
      End If

      'Si el trabajo es un ENCARGO, no se permite la identificación
      If Not bError Then
         If oRegDocumental.iDameIdTituloDocumento(Nothing, iIdExpediente, iIdTrabajo) = 219 Then
            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Informacion, ResourcesPool.GetStringServidor("TextEncargo", CType(iIdioma, Languages)) + " " + ResourcesPool.GetStringServidor("TextNo", CType(iIdioma, Languages)) + "  permite asignación automática.")
            bError = True
         End If
      End If

      'Si todo es correcto procedemos a reconocer los archivos.

      If Not bError Then

         ' Recognition is keyed on the work's title document id. Its results are read back from
         ' the table named Archivos.
         Dim oReconocimientoEstruct As New Reconocimiento_Archivos_Estructura("DBCentral", _
                                                                               oRegDocumental.iDameIdTituloDocumento(Nothing, iIdExpediente, iIdTrabajo), dtArchivos)
         oReconocimientoEstruct.Identifica()

         dTableArchController = oReconocimientoEstruct.dSetArchivosReconocimiento.Tables("Archivos")

         'Con los Id_Tipo_Carpeta, buscamos los Id_Estructura. Además, si existen archivos que se van a insertar automáticamente, los insertamos
         BuscarIdCarpetasArchivosReconocidos(iIdExpediente, iIdTrabajo, dTableArchController, bInsertar, iIdEntidadPropietario, iIdioma, sUsuario)

         'voy a eliminar algunas columnas que no son necesarias en web , no en central ms

         dTableArchController.Columns.Remove("Id_Documentacion_Padre")
         ' These renames run only after BuscarIdCarpetasArchivosReconocidos. That method reads
         ' nombre_archivo and id_documentacion by name, so renaming earlier would break its
         ' lookups.
         dTableArchController.Columns("Carpeta_Padre").ColumnName = "Carpeta_Primer_Nivel"
         dTableArchController.Columns("Nombre_Archivo").ColumnName = "Nombre"


         'Agregamos la tabla de archivos al dataset de resultados
         dsRetorno.Tables.Add(dTableArchController.Copy)
      End If

   Catch exLog As LogSavedException
      ' The error is written into the messages table, but the exception is rethrown, so the
      ' caller never receives dsRetorno. LogSavedException marks an error that is already
      ' logged and passes through unchanged. Any other exception is logged here and replaced by
      ' a new LogSavedException.
      WebCeMensajesProcesadoError(dTableMensajesProcesado, exLog.Message)
      Throw exLog
   Catch ex As Exception
      WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
      LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
   Finally

      ' The messages table is always added last. On success the dataset holds Archivos followed
      ' by the messages.
      dsRetorno.Tables.Add(dTableMensajesProcesado.Copy)
      oRegDocumental = Nothing

   End Try

   Return dsRetorno

End Function
''' <summary>
''' Esta función busca los Id_Estructura de los archivos reconocidos (sólo existe Id_Tipo_Carpeta)
''' </summary>
Private Sub BuscarIdCarpetasArchivosReconocidos(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByRef dtArchivos As DataTable, ByVal bInsertar As Boolean, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String)
   Dim dsAuxiliar As New DataSet
   Dim dSetRespuesta As New DataSet
   Dim oRow As DataRow
   Dim iIdEstructura As Integer = 0
   Dim oRegDocumental1 As New EstructuraDocumental
   Dim sNombreArchivoCompleto As String
   Dim iArchivosIn As Integer

   Try

      'Obtenemos todas las carpetas hijas, a primer nivel de la documentación.

      dsAuxiliar = m_oEstructuraDocBBDD.WebCeGetArchivosDeEstructuras(iIdExpediente, iIdTrabajo, 0)

      ' Columns are added to the caller's table in place. Passing a table that already has
      ' these columns makes Add throw.
      dtArchivos.Columns.Add("Id_Estructura_Carpeta", Type.GetType("System.Int32"))

      'Si se van a insertar los archivos, creamos la columna donde se incluirá el resultado de la operación.

      If bInsertar Then
         ' Insertado, Mensaje and Id_Estructura_Archivo exist only when bInsertar is true.
         dtArchivos.Columns.Add("Insertado", Type.GetType("System.Byte"))
         dtArchivos.Columns.Add("Mensaje")
         dtArchivos.Columns.Add("Id_Estructura_Archivo", Type.GetType("System.Int32"))
      End If

      For Each oRow In dtArchivos.Rows

         ' Every row needs nombre_archivo. A null value makes CStr throw and aborts the whole
         ' call.
         sNombreArchivoCompleto = Path.Combine(Path.Combine(DameRutaBaseWebCeDirectorioArchivosTemporal(), iIdExpediente.ToString), CStr(oRow.Item("nombre_archivo")))

         'Solo actuamos cuando la carpeta de destino ha sido encontrada.
         If Not oRow.Item("id_documentacion") Is DBNull.Value AndAlso Not oRow.Item("id_documentacion") = "" AndAlso oRow.Item("id_documentacion") > 0 Then
            ' Only rows with a set, positive id_documentacion reach here. The others keep
            ' Id_Estructura_Carpeta null, and with bInsertar their insertado stays null.
            iIdEstructura = oRegDocumental1.BuscarIdDeTipoCarpetaEnEstructuraDeTrabajo(Nothing, iIdExpediente, iIdTrabajo, oRow.Item("id_documentacion"))
            oRow.Item("Id_Estructura_Carpeta") = iIdEstructura
            If bInsertar = True Then
               'Comprobamos que el archivo que se va a reconocer existe en la ruta indicada.

               If Not File.Exists(sNombreArchivoCompleto) Then

                  ' A missing file is reported on its own row, and the loop goes on with the
                  ' rest.
                  oRow.Item("insertado") = 0
                  oRow.Item("Mensaje") = oRow.Item("nombre_archivo") & " inexistente"
               Else

                  ' Each file is filed separately, so one failure does not stop the others.
                  dSetRespuesta = WebCeAsociarArchivoAlmacenTemporalACarpeta(iIdExpediente, iIdTrabajo, iIdEstructura, CStr(oRow.Item("nombre_archivo")), _
                                                                                                                           iIdEntidadPropietario, iIdioma, sUsuario)

                  ' A file counts as filed only when there are no messages and Archivos holds
                  ' at least one row. The first row's id_estructura is taken as the new archive
                  ' id.
                  If dSetRespuesta.Tables("MensajesProcesado").Rows.Count = 0 AndAlso Not dSetRespuesta.Tables("Archivos") Is Nothing AndAlso dSetRespuesta.Tables("Archivos").Rows.Count >= 1 Then

                     iArchivosIn += 1

                     oRow.Item("insertado") = 1

                     oRow.Item("Id_Estructura_Archivo") = dSetRespuesta.Tables("Archivos").Rows(0).Item("id_estructura")
                  Else
                     oRow.Item("insertado") = 0

                     ' Only the first message is copied. If there is none, Mensaje stays null
                     ' even though insertado is 0.
                     If dSetRespuesta.Tables("MensajesProcesado").Rows.Count > 0 Then

                        oRow.Item("Mensaje") = dSetRespuesta.Tables("MensajesProcesado").Rows(0).Item("mensaje")

                     End If

                  End If

               End If

            End If
         End If
      Next



   Catch exLog As LogSavedException

      Throw exLog

   Catch ex As Exception
      LogServer.SaveErrorInLogFile(ex)
      Throw New LogSavedException
   Finally

      oRegDocumental1 = Nothing

   End Try

   Return

End Sub

''' <summary>
''' Esta función inserta un archivo (bytes) en la carpeta temporal de WebCe
''' </summary>
''' <param name="iIdExpediente">Id_Expediente</param>
''' <param name="sNombreArchivo">Nombre del archivo</param>
''' <param name="oBytesArchivo">Bytes del archivo</param>
''' <returns>DataSet con el resultado de la operación</returns>
''' <remarks>
'''         Creada                  08/05/2008
'''         WebCE OFICIOS           12/06/2008
''' </remarks>

Public Function WebCeInsertarArchivoAlmacenExpediente(ByVal iIdExpediente As Integer, ByVal sNombreArchivo As String, _
                                                              ByVal oBytesArchivo As Byte(), _
                                                              ByVal iIdEntidadPropietario As Integer, _
                                                              ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet


   Dim bError As Boolean
   Dim dataSet As New DataSet
   Dim dataTableMensajesProcesado As New DataTable
   Dim oRegDocumental As New Documento


   Try

      'Insertamos los recursos en el idioma de referencia

      CargarRecursosEnIdioma(iIdioma)

      'Generamos la tabla de registro de mensajes procesados

      dataTableMensajesProcesado = WebCeMensajesProcesadoGenerarTabla()

      '

      'Comprobamos que existe el trabajo indicado por los parámetros

      '

      oRegDocumental.WebCeComprobacionesSelectTrabajo(dataTableMensajesProcesado, bError, True, iIdioma, _
                                                           iIdEntidadPropietario, iIdExpediente, 0)

      'Comprobamos el archivo físico existe en el servidor

      WebCeComprobacionesPostArchivoDirectorioTemporal(dataTableMensajesProcesado, bError, True, iIdioma, sNombreArchivo, iIdExpediente)


      ' The file is written only if both the work check and the temporary folder check passed.
      If Not bError Then
         'Si ya existe, lo eliminamos, nos da iguan.


         EscribirArchivo(DameRutaArchivoAlmacenExpediente(iIdExpediente, sNombreArchivo), oBytesArchivo)

         ' Returns the folder data for the file just written.
         dataSet.Tables.Add(ObtieneDatosDirectorioArchivosTemporal(iIdExpediente, sNombreArchivo))
      End If


   Catch exLog As LogSavedException

      WebCeMensajesProcesadoError(dataTableMensajesProcesado, exLog.Message)

      Throw exLog

   Catch ex As Exception

      WebCeMensajesProcesadoError(dataTableMensajesProcesado, ex.Message)

      LogServer.SaveErrorInLogFile(ex)

      Throw New LogSavedException

   Finally

      dataSet.Tables.Add(dataTableMensajesProcesado.Copy)

   End Try


   Return dataSet


End Function

Public Function WebCeEliminarArchivoAlmacenExpediente(ByVal iIdExpediente As Integer, ByVal sNombreArchivo As String, _
                                                      ByVal iIdEntidadPropietario As Integer, _
                                                      ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet


   Dim bError As Boolean
   Dim dataSet As New DataSet
   Dim dataTableMensajesProcesado As New DataTable
   Dim oRegDocumental As New Documento


   Try

      'Insertamos los recursos en el idioma de referencia

      CargarRecursosEnIdioma(iIdioma)

      'Generamos la tabla de registro de mensajes procesados

      dataTableMensajesProcesado = WebCeMensajesProcesadoGenerarTabla()

      '

      'Comprobamos que existe el trabajo indicado por los parámetros

      '

      oRegDocumental.WebCeComprobacionesSelectTrabajo(dataTableMensajesProcesado, bError, True, iIdioma, _
                                                       iIdEntidadPropietario, iIdExpediente, 0)


      ' An invalid file name throws from DameRutaArchivoAlmacenExpediente and ends up as a
      ' logged LogSavedException.
      If Not bError Then
         'Si ya existe, lo eliminamos, nos da iguan.
         Dim sRutaArchivo As String = DameRutaArchivoAlmacenExpediente(iIdExpediente, sNombreArchivo)
         ' Deleting a file that is not there is silent: no message is added, and the result
         ' matches a real deletion.
         If File.Exists(sRutaArchivo) Then
            File.Delete(sRutaArchivo)
         End If
      End If

   Catch exLog As LogSavedException

      WebCeMensajesProcesadoError(dataTableMensajesProcesado, exLog.Message)

      Throw exLog

   Catch ex As Exception

      WebCeMensajesProcesadoError(dataTableMensajesProcesado, ex.Message)

      LogServer.SaveErrorInLogFile(ex)

      Throw New LogSavedException

   Finally

      dataSet.Tables.Add(dataTableMensajesProcesado.Copy)

   End Try


   Return dataSet


End Function


Public Function WebCeEliminarArchivosAlmacenExpediente(ByVal iIdExpediente As Integer, ByVal dTableNombreArchivos As DataTable, _
                                                      ByVal iIdEntidadPropietario As Integer, _
                                                      ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet


   Dim bError As Boolean
   Dim dataSet As New DataSet
   Dim dataTableMensajesProcesado As New DataTable
   Dim oRegDocumental As New Documento


   Try

      'Insertamos los recursos en el idioma de referencia

      CargarRecursosEnIdioma(iIdioma)

      'Generamos la tabla de registro de mensajes procesados

      dataTableMensajesProcesado = WebCeMensajesProcesadoGenerarTabla()

      '

      'Comprobamos que existe el trabajo indicado por los parámetros

      '

      oRegDocumental.WebCeComprobacionesSelectTrabajo(dataTableMensajesProcesado, bError, True, iIdioma, _
                                                       iIdEntidadPropietario, iIdExpediente, 0)

      Dim oRow As DataRow

      For Each oRow In dTableNombreArchivos.Rows

      Next


      ' Files are deleted in table order. If one name is rejected, the ArgumentException stops
      ' the loop, and the files before it are already gone.
      If Not bError Then
         'Si ya existe, lo eliminamos, nos da iguan.

         For Each oRow In dTableNombreArchivos.Rows
            ' A null Nombre_Archivo becomes "", which resolves to the folder itself.
            ' File.Exists is false for a directory, so nothing is deleted for that row.
            Dim sRutaArchivo As String = DameRutaArchivoAlmacenExpediente(iIdExpediente, Convert.ToString(oRow.Item("Nombre_Archivo")))
            If File.Exists(sRutaArchivo) Then
               File.Delete(sRutaArchivo)
            End If
         Next


      End If

   Catch exLog As LogSavedException

      WebCeMensajesProcesadoError(dataTableMensajesProcesado, exLog.Message)

      Throw exLog

   Catch ex As Exception

      WebCeMensajesProcesadoError(dataTableMensajesProcesado, ex.Message)

      LogServer.SaveErrorInLogFile(ex)

      Throw New LogSavedException

   Finally

      dataSet.Tables.Add(dataTableMensajesProcesado.Copy)

   End Try


   Return dataSet


End Function


Public Function WebCeGetArchivosAlmacenExpediente(ByVal iIdExpediente As Integer, ByVal sNombreArchivo As String, _
                                                  ByVal iIdEntidadPropietario As Integer, _
                                                  ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet

   Dim bError As Boolean

   Dim dataSet As New DataSet
   Dim dataTableMensajesProcesado As New DataTable
   Dim oRegDocumental As New Documento

   Try
      'Insertamos los recursos en el idioma de referencia
      CargarRecursosEnIdioma(iIdioma)
      'Generamos la tabla de registro de mensajes procesados
      dataTableMensajesProcesado = WebCeMensajesProcesadoGenerarTabla()
      '
      'Comprobamos que existe el trabajo indicado por los parámetros
      '


      oRegDocumental.WebCeComprobacionesSelectTrabajo(dataTableMensajesProcesado, bError, True, iIdioma, _
                                                           iIdEntidadPropietario, iIdExpediente, 0)

      'C1 10/01/2013. Rectificamos la comprobacion porque en el caso de descargar una 
      'plantilla pet,enc,lv no existiria el archivo en la carpeta.
      If sNombreArchivo <> "" Then

         'Comprobamos que existe el archivo físico solicitado
         WebCeComprobacionesDirectorioTemporalExisteArchivo(dataTableMensajesProcesado, bError, True, iIdioma, _
                                                sNombreArchivo, iIdExpediente, False)

         'C1 10/01/2012. El usuario cojera el primer fichero y la comprobacio no puede ajustarse 
         'a ese caso concreto. La comprobacion debe añadirse en el codigo envolvente, ej contenido LV
      End If

      ' With an empty name the existence check is skipped, and no signatures are looked up.
      If Not bError Then

         dataSet.Tables.Add(ObtieneDatosDirectorioArchivosTemporal(iIdExpediente, sNombreArchivo))

         'Obtenemos la FirmaDigital asociada con el archivo reconocido.
         If sNombreArchivo <> "" Then
            Dim oCertif As New CertificadoTORTAFENServidor
            ' The signature reader returns a table named Certificados. It and its columns are
            ' renamed to the names the web client reads.
            dataSet.Tables.Add(oCertif.GetCertificadosArchivoGenerico(DameRutaArchivoAlmacenExpediente(iIdExpediente, sNombreArchivo), False, False, True))
            dataSet.Tables("Certificados").TableName = "FirmasDigitales"

            'hagamosmos las transformaciones pertientes
            dataSet.Tables("FirmasDigitales").Columns("Nif").ColumnName = "Nif"
            dataSet.Tables("FirmasDigitales").Columns("NombreCA").ColumnName = "Autoridad_Certificadora"
            dataSet.Tables("FirmasDigitales").Columns("NumeroSerie").ColumnName = "Numero_Serie"
         End If

      End If

   Catch exLog As LogSavedException

      WebCeMensajesProcesadoError(dataTableMensajesProcesado, exLog.Message)

      Throw exLog

   Catch ex As Exception

      WebCeMensajesProcesadoError(dataTableMensajesProcesado, ex.Message)

      LogServer.SaveErrorInLogFile(ex)

      Throw New LogSavedException

   Finally

      dataSet.Tables.Add(dataTableMensajesProcesado.Copy)
   End Try

   Return dataSet

End Function

''' <summary>
''' Devuelve la ruta completa de un archivo dentro de la carpeta temporal del expediente.
''' </summary>
Private Function DameRutaArchivoAlmacenExpediente(ByVal iIdExpediente As Integer, ByVal sNombreArchivo As String) As String
   ' GetFullPath resolves ".." segments, so the prefix test compares real locations. For
   ' expediente 1234, "..\x.pdf" resolves outside base\1234 and is rejected, while "sub\a.pdf"
   ' is accepted. A rooted name replaces the whole path in Path.Combine, so it is rejected too.
   Dim sCarpeta As String = Path.GetFullPath(Path.Combine(DameRutaBaseWebCeDirectorioArchivosTemporal(), iIdExpediente.ToString))
   Dim sRuta As String = Path.GetFullPath(Path.Combine(sCarpeta, If(sNombreArchivo, "")))
   ' The separator is appended so that a sibling folder such as base\12345 does not pass as
   ' inside base\1234. A null or empty name resolves to the folder itself and is allowed.
   If Not String.Equals(sRuta, sCarpeta, StringComparison.OrdinalIgnoreCase) AndAlso _
      Not sRuta.StartsWith(sCarpeta & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
      Throw New ArgumentException("Nombre de archivo no válido: " & sNombreArchivo)
   End If
   Return sRuta
End Function

Public Function WebCeAsociarArchivoAlmacenTemporalACarpeta(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, _
                                                           ByVal iIdEstructuraPadre As Integer, ByVal sNombreArchivo As String, _
                                                           ByVal iIdEntidadPropietario As Integer, _
                                                           ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet

   Try

      Return WebCeAsociarArchivoAlmacenTemporalACarpeta(iIdExpediente, iIdTrabajo, iIdEstructuraPadre, sNombreArchivo, iIdEstructuraPadre, _
                                                        iIdEntidadPropietario, iIdioma, sUsuario)

   Catch exLog As LogSavedException

      Throw exLog

   Catch ex As Exception

      LogServer.SaveErrorInLogFile(ex)

      Throw New LogSavedException

   Finally

   End Try

End Function

#End Region

Friend Function DameDocumentosRecientesParaInicioWebCe(ByVal iNumExpedientesRecientes As Integer, ByVal iIdEntidadPropietario As Integer, ByVal iNumPag As Integer, ByVal iFilasPag As Integer) As DataSet

   Dim dsRespuesta As DataSet
   Dim comDocumentosRecientes As IDbCommand = Nothing
   Dim oArquitecto As New Arquitecto
   Dim iIdColegiado As Integer
   Dim iIdColegiadoActual As Integer
   Dim sIdObjetoWorkFlow As String
   Dim iNumTotalExpedientees As Integer
   Dim oConceptosEcono As New ConceptosEconomicos

   Try

      dsRespuesta = New DataSet()

      ' Constraints stay off because several queries append into the same tables.
      dsRespuesta.EnforceConstraints = False

      ' ss 22/07/2014 modifico para que siempre me salgan 6 documentos
      iNumExpedientesRecientes = 6

      'Si no se trata del propio Colegio, tenemos que mirar que el usuario en cuestión esté facultado para el Centro en cuestión.
      If oArquitecto.GetIdColegiadoFromIdEntidad(iIdEntidadPropietario) > 0 Then

         'Buscamos en el caso de centros, a los arquitecto que pueden actuar en el Centro.
         iIdColegiado = oArquitecto.GetIdColegiadoFromIdEntidad(iIdEntidadPropietario)

         iIdColegiadoActual = oArquitecto.GetIdColegiadoActualFromIdEntidad(iIdEntidadPropietario)

         'Ojo entra su propio idenitidad entidad por que otro colegiado podria tener su trabajo y no aparecerle
         Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectDocumentosRecientesWebCe(iIdColegiadoActual, iNumExpedientesRecientes), dsRespuesta, "TrabajosRecientes")

         'añadimos los trabajos en sociedad
         Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectDocumentosRecientesWebCeEnSociedad(iIdColegiadoActual, iNumExpedientesRecientes), dsRespuesta, "TrabajosRecientes")

         ' The previous registration is queried only when it differs from the current one, so
         ' the same works are not loaded twice.
         If iIdColegiado <> iIdColegiadoActual Then
            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectDocumentosRecientesWebCe(iIdColegiado, iNumExpedientesRecientes), dsRespuesta, "TrabajosRecientes")
         End If

      Else
         ''Miramos si existe el colegiado de Id_Entidad

      End If


      sIdObjetoWorkFlow = ""

      'Buscamos los últimos nTrabajos del colegiado.
      If Not dsRespuesta.Tables("TrabajosRecientes") Is Nothing AndAlso dsRespuesta.Tables("TrabajosRecientes").Rows.Count > 0 Then

         For Each oRowRecientes As DataRow In dsRespuesta.Tables("TrabajosRecientes").Rows

            sIdObjetoWorkFlow = oRowRecientes.Item("id_objeto_unico_workflow")

            ' One query runs per recent work, and all results are appended to Trabajos.
            comDocumentosRecientes = Consultas.dbCmdSelectDocumentosRecientesParaInicioTorneRaWebCe(#12:00:00 AM#, #12:00:00 AM#, iIdEntidadPropietario, sIdObjetoWorkFlow)

            'Llamamos a la consulta de documentos recientes.
            Database.Item("DBCentral").GetDataSetFromQuery(comDocumentosRecientes, dsRespuesta, "Trabajos")

         Next

      Else
         'Ponemos el Id_Objeto_Workflow a -1 para que la consulta de documentos recientes, no devuelva información.
         comDocumentosRecientes = Consultas.dbCmdSelectDocumentosRecientesParaInicioTorneRaWebCe(#12:00:00 AM#, #12:00:00 AM#, iIdEntidadPropietario, "-1")

         'Llamamos a la consulta de documentos recientes.
         Database.Item("DBCentral").GetDataSetFromQuery(comDocumentosRecientes, dsRespuesta, "Trabajos")
      End If

      ' Both branches above leave a Trabajos table in place. Every later step indexes it
      ' without a null check.
      If dsRespuesta.Tables.Contains("TrabajosRecientes") Then
         dsRespuesta.Tables.Remove("Trabajosrecientes")
      End If
      ' Accepting changes makes every row Unchanged. Delete in the loops below then only marks
      ' a row Deleted. Deleting an Added row would remove it from the collection and break the
      ' For Each.
      dsRespuesta.AcceptChanges()

      ' descartamos los trabajos retirados , tramitados y sin certif favorable en su momento hay que descartar para las facturas sin ceritifcado y no visados

      For Each oRow As DataRow In dsRespuesta.Tables("trabajos").Rows
         If oRow.RowState <> DataRowState.Deleted AndAlso Not oRow.Item("id_estado_interno") Is DBNull.Value Then
            If oRow.Item("id_estado_interno") = EstadosDocumento.Retirado Then
               oRow.Delete()
            End If

         End If

         ' RowState is tested again because the block above may have just deleted this row.
         ' Reading a field of a deleted row throws.
         If oRow.RowState <> DataRowState.Deleted AndAlso Not oRow.Item("id_estado_interno") Is DBNull.Value Then
            If oRow.Item("id_estado_interno") = EstadosDocumento.Tramitado Then
               oConceptosEcono.ComprobarEsPosiblePrepararParaRetirar(CInt(oRow.Item("id_expediente")), CInt(oRow.Item("id_trabajo")), "sa")

            End If
         End If
      Next

      ' Rows deleted above are removed for good before the next pass and its Select.
      dsRespuesta.Tables("trabajos").AcceptChanges()

      ''''' HAY QUITAR LOS ESTADOS DE PREPARADO se pasan 
      'para contemplar este tema hay que filtra por la misma tabla y troduce que no tengas tablas(trabajos) y en la select detectamos
      'contiene texto, si la longitud está a cero se anta el trabajo y en el otro caso no se toca

      For Each oRow As DataRow In dsRespuesta.Tables("trabajos").Rows
         If oRow.RowState <> DataRowState.Deleted AndAlso Not oRow.Item("id_tipo_documento_titulo") Is DBNull.Value Then
            ' A row with this title type is dropped when it is PreparadoParaRetirar, or when
            ' the same expediente also has a work with another title type.
            If oRow.Item("id_tipo_documento_titulo") = 219 Then
               If oRow.Item("id_estado_interno") = EstadosDocumento.PreparadoParaRetirar Or _
                  dsRespuesta.Tables.Item("trabajos").Select("id_tipo_documento_titulo<>219 And id_expediente=" & oRow.Item("id_expediente") & "").Length > 0 Then
                  oRow.Delete()
               End If
            End If
         End If
      Next

      dsRespuesta.Tables("trabajos").AcceptChanges()

      'Cogemos el npumero de trabajos que deseados.
      For Each oRow As DataRow In dsRespuesta.Tables("Trabajos").Rows

         ' Only the first iNumExpedientesRecientes rows are kept. The counter rises for every
         ' row, so with 9 rows and a limit of 6, rows 7 to 9 are deleted.
         If iNumTotalExpedientees >= iNumExpedientesRecientes Then

            oRow.Delete()

         End If

         iNumTotalExpedientees += 1

      Next

      dsRespuesta.Tables("trabajos").AcceptChanges()

      'Cortamos la tabla con los resultados para obtener los documentos en paginas.
      dsRespuesta.Tables.Add(Generic.ServiceComponents.Utilities.PaginaResultados(dsRespuesta.Tables("Trabajos"), iNumPag, iFilasPag).Copy)

      FormateaTituloDocumentoSegunTipoTramite(dsRespuesta.Tables("Trabajos"))

      ' These columns are removed only after FormateaTituloDocumentoSegunTipoTramite, so that
      ' call still sees them.
      dsRespuesta.Tables("Trabajos").Columns.Remove("id_visado_tramite")
      dsRespuesta.Tables("Trabajos").Columns.Remove("id_objeto_unico_workflow")
      dsRespuesta.Tables("Trabajos").Columns.Remove("id_tipo_documento_titulo")

   Catch exLog As LogSavedException

      Throw exLog

   Catch ex As Exception

      LogServer.SaveErrorInLogFile(ex)

      Throw New LogSavedException

   Finally

      oConceptosEcono = Nothing


   End Try

   Return dsRespuesta

End Function

#End Region


#End Region

End Class
