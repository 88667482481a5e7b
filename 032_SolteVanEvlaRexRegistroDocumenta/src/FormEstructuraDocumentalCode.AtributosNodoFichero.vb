Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Avisos
Imports System.IO

Imports Syncfusion.Windows.Forms.Grid
Imports Generic.Databases.DB
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Seguridad
Imports System.Windows.Forms
Imports SolteVan.ComponentesDeServidor.GestionEconomica.Constantes
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Avisos
Imports Generic.Log
Imports Generic.ServiceComponents


Partial Public Class FormEstructuraDocumentalCode

#Region " Variables privadas para formularios en lanzados concurrentemente "

#End Region

#Region "Constantes"

#End Region


#Region "Funciones compartidas auxiliares de los diferentes métodos de llenado desdes bases de datos o desde archivos"


    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Añade al nodo los atributos de archivo, firma, verificación y traza
    ''' </summary>
    ''' <param name="oNodotmp"></param>
    ''' <param name="dSetEstructura"></param>
    ''' <param name="drowActual"></param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Private Sub AnhadirAtributosNodoFichero(ByVal oNodotmp As TreeNode, ByVal dSetEstructura As DataSet, ByVal drowActual As DataRowView)

        'Declaro un objeto estructura documental para obtener la ruta de un archivo determinado en la estructura documental de trabajos,
        'dado que el manejador de archivos no nos proporciona ningún método para mostrar archivos relacionados a través de una ruta incompleta,
        'como esla ruta relativa almacenada en la base de datos
        Dim oEstructuraDocumental As New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        ' Fills a structure node from dSetEstructura. The tables Archivos,
        ' CertificadosDeFirmaActuales, CertificadosDeFirmaNuevos and
        ' AccionesEstructuraDocumental must exist. With tracing on, drowActual must also carry
        ' the trace columns read below, including Fecha_Final, and m_frm must be set.
        Try

            Dim dviewArchivos As DataView
            Dim dviewAcciones As DataView
            Dim sRutaDescargadaCliente As String
            Dim iFichero As Integer
            Dim tipo_estado_verificado_actual As SolteVan.ComponentesDeServidor.RegistroDocumental.TiposEstadoVerificado
            Dim drowArchivoActual As DataRowView

            'Se añaden una serie de atributos que deberán tener los nodos que representan archivos.
            'Recorrer los datos del dataset de archivos y para cada archivo comprobar si para el archivo
            'se ha informado como actual en la base de datos un estado informático.
            'Si visualizamos la última entrada de archivos, buscar la entra que esté relacionada con el id de estructura de la fila recibida por entrada
            'y recuperar el id del archivo y el estado actual
            'Si no estamos visualizando la última entrada, buscar entre todos los estados (ordenados descendentes por fecha inicial)
            'la entrada que esté relacionada con el id de estructura de la fila recibida como entrada y recuperar id de archivo y estado
            'En cualquier caso recuperar el directorio WORK_DIRECTORY del fichero de configuración y formar la ruta 
            'WORK_DIRECTORY+"\"+id_archivo.  Comprobar si existe la ruta y si existe, recuperar el primer archivo contenido.
            '03/09/2015: Se modifica para optimizar:
            dviewArchivos = New DataView(dSetEstructura.Tables("Archivos")) 'Archivos relacionados con la estructura activa en toda entrada en la que se haya solicitado modificar algún estado miemtras no se ha pasado a estado solicitada la entrega de esa estructura.

            ' Only rows with no fecha_final are current. id_estructura is concatenated without
            ' quotes, so it must be numeric.
            dviewArchivos.RowFilter = "id_estructura = " & drowActual("id_estructura") & " AND fecha_final IS NULL"
            ' With tracing off no sort is set, so the row taken below is the first match in
            ' table order.
            If m_bActivarTraza Then
                If m_frm.bModoHistorico Then
                    ' Sorts by ascending orden, then by the latest fecha_inicial within the
                    ' same orden. Row 0 is then the lowest order with its most recent start.
                    dviewArchivos.Sort = "orden,fecha_inicial desc"
                Else
                    dviewArchivos.Sort = "orden"
                End If
            End If


            ' When the structure has no current file, no file, signature, verification or path
            ' attribute is added. The node still gets SubirAServidor, IdFicheroCliente and,
            ' with tracing on, the trace attributes.
            If dviewArchivos.Count > 0 Then
                ' Only the first row is used; other current rows for the same structure are
                ' ignored.
                drowArchivoActual = dviewArchivos(0)

                'Se añade el atributo TipoArchivo que indica el tipo de archivo al que está asoaciado el nodo
                AsignarAtributoANodo(oNodotmp, "TipoArchivo", TipoAtributos.ArchivoTipo, _
                       False, GetType(Integer), drowArchivoActual("id_tipo_archivo"))
                'Añadir el id de archivo como atributo del objeto nodo
                AsignarAtributoANodo(oNodotmp, "IdArchivo", TipoAtributos.ArchivoIdArchivo, False, GetType(Integer), drowArchivoActual("id_archivo"))
                'Se añade el atributo EstadoInformatico al nodo Archivo
                AsignarAtributoANodo(oNodotmp, "ArchivoEstatusInformatico", TipoAtributos.ArchivoEstatusInformatico, False, GetType(SolteVan.ComponentesDeServidor.RegistroDocumental.TiposEstadosInformaticos), drowArchivoActual("id_estado_informatico"))
                'Se añade el id de documento del archivo como atributo.
                AsignarAtributoANodo(oNodotmp, "idDocumento", TipoAtributos.IdDocumento, False, GetType(Integer), drowArchivoActual("id_documento"))
                'Añadir información de firmas si existe a través del id_elemento_firmado.  No se añade el estado de certificados asociado a cada firma
                'y su fecha asociada porque no resulta de interés
                If Not IsDBNull(drowArchivoActual("id_elemento_firmado")) Then
                    ' The signature attributes must be on the node before the
                    ' required-signature check below, because that check receives only the
                    ' node. The callee repeats this null test.
                    AnadirInformacionDeFirmaANodoArchivoDesdeBd(oNodotmp, drowArchivoActual, dSetEstructura.Tables("CertificadosDeFirmaActuales"), dSetEstructura.Tables("CertificadosDeFirmaNuevos"))
                End If

                'Si cualquier requisito de tipo firma asociado al archivo no se ha cumplido, se añade el atributo FirmaRequeridaCompletada="0" y el componente visual mirará
                'si existe este atributo en el nodo para adema´s otras comprobaciones y pintar en color distinto el archivo.
                'Si el archivo ya cumple con todos los requisitos de firma el atributo se añade con el valor '1'
                AsignarAtributoANodo(oNodotmp, "FirmaRequeridaCompletada", TipoAtributos.FirmaRequeridaCompletada, False, GetType(Boolean), ComprobarFirmaRequeridaCompletaArchivo(oNodotmp))
                'Añadimos el atributo EstadoVerificado sólo para aquellos archivos que tengan estado verificado actual, es decir, aparezcan
                'en la tabla de estados verificados con fecha final null.
                If drowArchivoActual("id_estatus_verificado") Is DBNull.Value Then
                    ' A null verified state is stored as 0, so the attribute is always present
                    ' with the enumeration type.
                    tipo_estado_verificado_actual = 0
                Else
                    ' CType does not check that the stored id is a defined member of
                    ' TiposEstadoVerificado.
                    tipo_estado_verificado_actual = CType(drowArchivoActual("id_estatus_verificado"), SolteVan.ComponentesDeServidor.RegistroDocumental.TiposEstadoVerificado)
                End If

                AsignarAtributoANodo(oNodotmp, "ArchivoEstatusVerificado", TipoAtributos.ArchivoEstatusVerificado, False, GetType(SolteVan.ComponentesDeServidor.RegistroDocumental.TiposEstadoVerificado), tipo_estado_verificado_actual)
                'Almacenamos el id de entrada en nodo archivo
                AsignarAtributoANodo(oNodotmp, "ArchivoEntrada", TipoAtributos.ArchivoEntrada, False, GetType(Integer), drowArchivoActual("id_entrada_archivo"))
                'Añadimos la ruta en los servidores de trabajos y en la caja fuerte, porque nodos del tipo archivo son tratados para descarga y envió y si tienen una ruta en servidr. Si no tienen ninguna ruta\
                'es que no existen en servidor
                'Añadimos la ruta en los servidores de trabajos y en apoyo de descargas, porque los siguientes códigos llaman a un método que busca eliminar un archivo en servidor y los nodos sin ruta
                'representan archivos no existentes en servidor.
                If drowArchivoActual("ruta") Is DBNull.Value Then

                    ' An empty server path marks a file that does not exist on the server.
                    AsignarAtributoANodo(oNodotmp, "ArchivoRutaServidor", TipoAtributos.ArchivoRutaServidor, False, GetType(String), "")

                    ' The access path attribute is added only when TORNERA is False,
                    ' in both branches.
                    If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                        AsignarAtributoANodo(oNodotmp, "ArchivoRutaServidoracceso", TipoAtributos.ArchivoRutaServidorAcceso, False, GetType(String), "")

                    End If
                Else

                    ' The same relative ruta is stored as the server path and is also used
                    ' below to build the local downloaded path.
                    AsignarAtributoANodo(oNodotmp, "ArchivoRutaServidor", TipoAtributos.ArchivoRutaServidor, False, GetType(String), drowArchivoActual("ruta"))
                    If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                        AsignarAtributoANodo(oNodotmp, "ArchivoRutaServidorAcceso", TipoAtributos.ArchivoRutaServidorAcceso, False, GetType(String), drowArchivoActual("rutaacceso"))
                    End If


                    'Comprobar si para el archivo con la ruta anterior existe una ruta válida de ubicación en cliente.  Si es así lo incluye
                    'Para la nueva forma de comprobación de la existencia del fichero recuperado en apoyo de descargas cambiamos a:
                    sRutaDescargadaCliente = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_CARPETA_DESCARGADOS) & "\" & drowArchivoActual("ruta")
                    ' File.Exists returns False rather than throwing for a missing or
                    ' malformed path. ArchivoRutaCliente is added only when the downloaded
                    ' copy is present, so its absence means there is no local copy. A
                    ' downloads folder D:\Docs and ruta 12\a.pdf give D:\Docs\12\a.pdf.
                    If File.Exists(sRutaDescargadaCliente) Then
                        AsignarAtributoANodo(oNodotmp, "ArchivoRutaCliente", TipoAtributos.ArchivoRutaCliente, _
                               False, GetType(String), sRutaDescargadaCliente)
                    End If
                End If


            End If
            'Fin del uso temporal de información del primer archivo encontrado relacionado con cada estructura en pro de la incorporación de que cada estructura
            'en cada entrega almacena en el árbol de estructura solo el último archivo asociado relaciondo con él en la entrada actual

            'Se añade el atributo
            'SubirAServidor que se inicializa a False en la carga de ficheros de la estructura para indicar los ficheros que son candidatos
            'a ser enviados al servidor.  Se actualizará según se vayan marcando los archivos como verificados y se usará para controlar cuándo se cierra el
            'formulario de estructura documental, si no están marcados se eliminan de la carpeta de trabajos del servidor siempre y cuando hayan sido añadidos
            'después de crear el árbol de estructura documental
            AsignarAtributoANodo(oNodotmp, "SubirAServidor", TipoAtributos.ArchivoSubirAServidor, False, GetType(Boolean), False)

            ' This method reads m_iContadorNodos but never changes it. The caller has to
            ' advance it between nodes for each node to get its own IdFicheroCliente.
            AsignarAtributoANodo(oNodotmp, "IdFicheroCliente", TipoAtributos.ArchivoIdCliente, False, _
            GetType(Integer), m_iContadorNodos)


            If m_bActivarTraza Then
                ' Null values become 0 in these trace attributes, except Orden, which becomes
                ' -1 so a missing order can be told apart from order 0. IIf evaluates both
                ' branches, which is harmless here because reading a DBNull column does not
                ' throw.
                AsignarAtributoANodo(oNodotmp, "ImportadaVersionProcedencia", TipoAtributos.ImportadaVersionProcedencia, _
                        False, GetType(Byte), IIf(drowActual("Importada_Version_Procedencia") Is DBNull.Value, 0, drowActual("Importada_Version_Procedencia")))

                AsignarAtributoANodo(oNodotmp, "EstructuraIdEstructuraOriginal", TipoAtributos.EstructuraIdEstructuraOriginal, _
                       False, GetType(Integer), IIf(drowActual("Id_Estructura_Original") Is DBNull.Value, 0, drowActual("Id_Estructura_Original")))

                '18/11/2009 Asignación del Orden de acciones en BD 
                AsignarAtributoANodo(oNodotmp, "Orden", TipoAtributos.Orden, False, _
                      GetType(Integer), IIf(drowActual("Orden") Is DBNull.Value, -1, drowActual("Orden")))

                'Asignación del id_estructura_original_en_entrega_actual
                AsignarAtributoANodo(oNodotmp, "EstructuraIdEstructuraOriginalEnEntregaActual", TipoAtributos.EstructuraIdEstructuraOriginalEnEntregaActual, _
                      False, GetType(Integer), IIf(drowActual("Id_Estructura_Original_en_entrega_actual") Is DBNull.Value, 0, drowActual("id_estructura_original_en_entrega_actual")))


                'Se almacena fecha inicial correspondiente a estructura original para el caso de tener que actualizar esta fecha inicial del nodo
                'en vista temporas tras un recargar sin detener.  La fecha final se actualiza usando la de estado, que es la que aparece en el dataview
                'de archivos de la estructura activa (no aparece dentro de la estructura cada fila almacenada en el control AccionesEstructuraDocumental)
                If Not m_frm.bModoVistatematica AndAlso drowActual("Id_Estructura_Original") IsNot DBNull.Value AndAlso drowActual("Id_Estructura_Original") > 0 Then
                    'Se obtiene la fecha en la que se creó el objeto Estructura Documental original almacenado en el árbol, y se ubica en el nodo.  Este dato difiere
                    'de la fecha inicial del nodo cuando el objeto Estructura Documental visualizado va tomando datos de otro objeto Estructura Documental motivado por una
                    'acción de sustitución
                    AsignarAtributoANodo(oNodotmp, "FechaInicial", TipoAtributos.EstructuraFechaInicial, False, GetType(DateTime), drowActual("fecha_inicial_estructura_original"))
                End If
                'Determinar el color del nodo Archivo según la historia de rutas y tipos de acción con motivo de la traza.
                'Una ruta implica tres estados de color:
                '1- Importada y sin traza posterior al marcado inicial
                '2- Importada y sustituidoa, por tanto, traza, esto es, que quedó marcada sustituida posteriormente al marcado inicial
                '3- No importada, esto es, vigente desde su inriculación por el titular (si está visado, mirar cómo determinar el estado)
                '4- No importada y sustituida


                If Not ObtenerValorAtributoEnNodo(oNodotmp, TipoAtributos.Visado) Then
                    ' EstructuraIdEstructuraOriginal was stored above as 0 for null, so 0 here
                    ' means the structure has no original structure.
                    If (ObtenerValorAtributoEnNodo(oNodotmp, TipoAtributos.EstructuraIdEstructuraOriginal) <> 0) Then
                        'Archivo que había sido importado en su última versión de procedencia
                        '===========================================================================================================================
                        If ObtenerValorAtributoEnNodo(oNodotmp, TipoAtributos.ImportadaVersionProcedencia) = 1 Then


                            ' Taken only when ImportadaVersionProcedencia is exactly 1. Any
                            ' other value, including the 0 stored for null, takes the
                            ' replacing branch.
                            oNodotmp.ForeColor = m_colorNodoEstructuraImportada
                            AsignarAtributoANodo(oNodotmp, "EstatusTraza", TipoAtributos.EstatusTraza, _
                            False, GetType(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza), _
                            SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.Importada)

                        Else '=> Esta estructura con nodos ficheros no importados en su última versión y presencia en dataset de acciones sobre estructura activa como estructura original
                            '------------------------------------------------------------------------------------------------------------
                            oNodotmp.ForeColor = m_colorNodoEstructuraSustituyendoImportada
                            AsignarAtributoANodo(oNodotmp, "EstatusTraza", TipoAtributos.EstatusTraza, _
                            False, GetType(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza), _
                            SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.SustituyendoImportada)


                        End If
                    Else 'Estructura no importada cuyos nodos ficheros no han sido sustituidos tambien
                        ' Only the trace status changes here; the node keeps whatever
                        ' ForeColor it already had. The same holds for the visado branch
                        ' below.
                        AsignarAtributoANodo(oNodotmp, "EstatusTraza", TipoAtributos.EstatusTraza, _
                            False, GetType(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza), _
                            SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.Importada)

                    End If

                Else 'Estructura con estado Visado original
                    AsignarAtributoANodo(oNodotmp, "EstatusTraza", TipoAtributos.EstatusTraza, _
                        False, GetType(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza), _
                        SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.Tramitada)
                End If

                ' Later steps overwrite ForeColor in this order: the trace colour above, this
                ' colour for a fully sent structure, the current-action colours, the
                ' successor-action colours, then the final check. Only the last colour set is
                ' saved in the ForeColor attribute. The later checks run only while
                ' EnvioCompleto is 0, so a fully sent structure keeps this colour.
                ' EnvioCompleto and Visado are not set in this method; they are read from what
                ' the node already holds.
                If ObtenerValorAtributoEnNodo(oNodotmp, TipoAtributos.EnvioCompleto) = 1 Then
                    oNodotmp.ForeColor = m_colorNodoEnvioCompleto

                End If

                '======================================================================================
                dviewAcciones = New DataView(dSetEstructura.Tables("AccionesEstructuraDocumental"))
                ' Only this structure's own actions that are still open.
                dviewAcciones.RowFilter = "fecha_final is null and id_estructura = " & drowActual("id_estructura")
                'Se traen con cada estructura todos los archivos asociados que ha visto con posterioridad al momento de guardar la última entrega

                '(es el momento en el que se renuevan las fechas de entrega en cada archivo de la última entrega), pero a efectos de la traza de rutas
                'de los archivos, solo interesa el último relacionado con la estructura en su última entrega
                '============================================================================================
                Dim arrlstEstructurasAnterioresNodoEstructura(dviewAcciones.Count - 1) As String
                Dim dTableAcciones As DataTable
                dTableAcciones = CrearTablaDatosAccionesNodoFichero()

                For iFichero = 0 To dviewAcciones.Count - 1

                    ' The id of the structure this action replaced is kept as text, one entry
                    ' per current action in view order.
                    arrlstEstructurasAnterioresNodoEstructura(iFichero) = dviewAcciones(iFichero).Row("id_estructura_anterior")
                    ' The filter above keeps only rows whose fecha_final is null, so the
                    ' Fecha_Final argument passed here is always Nothing.
                    Me.AniadirFilaEnTablaDatosAccionesEstructura(dTableAcciones, CInt(dviewAcciones(iFichero).Row("id_estructura")), _
                    CStr(dviewAcciones(iFichero).Row("titulo")), _
                    dviewAcciones(iFichero).Row("titulo_anterior"), _
                    dviewAcciones(iFichero).Row("id_tipo_accion"), CStr(dviewAcciones(iFichero).Row("id_estructura_anterior")), _
                    dviewAcciones(iFichero).Row("id_estructura_original"),
                    IIf(dviewAcciones(iFichero).Row("Fecha_Final") Is DBNull.Value, Nothing, dviewAcciones(iFichero).Row("Fecha_Final")), dviewAcciones(iFichero).Row("Ruta_Anterior"))

                    If ObtenerValorAtributoEnNodo(oNodotmp, TipoAtributos.EnvioCompleto) = 0 Then

                        If Not drowActual("Fecha_Final") Is DBNull.Value Then
                            If dviewAcciones(iFichero).Row("id_tipo_accion") = SolteVan.ComponentesDeServidor.Constantes.TiposAcciones.Excluir Then
                                ' Exclusion and replacement only recolour a structure that has
                                ' a Fecha_Final; without one it keeps its earlier colour and
                                ' status. If several current actions match, the last one in
                                ' view order decides.
                                oNodotmp.ForeColor = m_colorNodoEstructuraExcluida

                                AsignarAtributoANodo(oNodotmp, "EstatusTraza", TipoAtributos.EstatusTraza, _
                                False, GetType(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza), _
                                SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.Excluida)

                            ElseIf dviewAcciones(iFichero).Row("id_tipo_accion") = SolteVan.ComponentesDeServidor.Constantes.TiposAcciones.Sustituir Then
                                oNodotmp.ForeColor = m_colorNodoEstructuraQueSustituyoImportadaEnAnteriorEntregaYEstaExcluidaTrasRestaurarImportadaEnActualEntrega

                                AsignarAtributoANodo(oNodotmp, "EstatusTraza", TipoAtributos.EstatusTraza, _
                                False, GetType(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza), _
                                SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.Sustituyo_Importada_En_Anterior_Entrega_Y_Ahora_Esta_Excluida_Tras_Restaurar_Importada_En_Actual_Entrega)

                            Else
                                '=====> 04/07/2007 Incorporado Restaurar_Estructura no implica marcar el nodo con un color
                            End If
                        End If
                    End If


                Next

                ' The actions table is stored only when there was at least one current action;
                ' otherwise the attribute holds Nothing rather than an empty table.
                If dviewAcciones IsNot Nothing AndAlso dviewAcciones.Count > 0 Then
                    AsignarAtributoANodo(oNodotmp, "DatosAccionesEstructura", TipoAtributos.DatosAccionesEstructura, _
                                                False, GetType(DataTable), dTableAcciones)
                Else
                    AsignarAtributoANodo(oNodotmp, "DatosAccionesEstructura", TipoAtributos.DatosAccionesEstructura, _
                                                False, GetType(DataTable), Nothing)
                End If

                ' The rows read under the previous filter are already in dTableAcciones and in
                ' the array, so refiltering the same view here leaves them as they are. This
                ' filter has no fecha_final condition, so closed actions are included too.
                dviewAcciones.RowFilter = "id_estructura_anterior = " & drowActual("id_estructura")
                'Comprobar si para cada estructura, seleccionada por conucir a la misma de la actual, hay actualmente algún archivo que se encuentre traido por la actual, en cuyo caso
                'la ruta quedará vigente porque ha sido importado en tiempo de ahora.
                For iFichero = 0 To dviewAcciones.Count - 1
                    If ObtenerValorAtributoEnNodo(oNodotmp, TipoAtributos.EnvioCompleto) = 0 Then
                        If Not drowActual("Fecha_Final") Is DBNull.Value Then
                            If dviewAcciones(iFichero).Row("id_tipo_accion") = SolteVan.ComponentesDeServidor.Constantes.TiposAcciones.Sustituir Then
                                ' Runs after the current-action loop, so a structure replaced
                                ' by another ends with this colour and status even if one of
                                ' its own actions had set a different one.
                                oNodotmp.ForeColor = m_colorNodoEstructuraSustituida

                                AsignarAtributoANodo(oNodotmp, "EstatusTraza", TipoAtributos.EstatusTraza, False, GetType(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza), SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.Sustituida)

                            End If
                        End If
                    End If
                Next

                If ObtenerValorAtributoEnNodo(oNodotmp, TipoAtributos.EnvioCompleto) = 0 Then
                    ' dviewAcciones still carries the filter set above on
                    ' id_estructura_anterior. This Count is therefore the number of actions
                    ' naming this structure as their predecessor, not the number of its own
                    ' current actions.
                    If dviewAcciones.Count = 0 AndAlso Not drowActual("Fecha_Final") Is DBNull.Value Then
                        ' Reached only when the structure is not fully sent, has a Fecha_Final
                        ' and no action names it as predecessor. It applies when
                        ' id_estructura_original is present but not greater than 0, and
                        ' importada_version_procedencia is null or 0.
                        If drowActual("id_estructura_original") IsNot DBNull.Value AndAlso Not drowActual("id_estructura_original") > 0 And (drowActual("importada_version_procedencia") Is DBNull.Value OrElse drowActual("importada_version_procedencia") = 0) Then
                            oNodotmp.ForeColor = m_colorNodoEstructuraQueSustituyoImportadaEnAnteriorEntregaYEstaExcluidaTrasRestaurarImportadaEnActualEntrega
                            AsignarAtributoANodo(oNodotmp, "EstatusTraza", TipoAtributos.EstatusTraza, _
                            False, GetType(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza), _
                            SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstatusTraza.Sustituyo_Importada_En_Anterior_Entrega_Y_Ahora_Esta_Excluida_Tras_Restaurar_Importada_En_Actual_Entrega)

                        End If
                    End If
                End If


                'Añadir al nodo las direcciones de sus estructuras anteriores
                AsignarAtributoANodo(oNodotmp, "EstructurasIdsEstructurasAnteriores", TipoAtributos.EstructurasIdsEstructurasAnteriores, _
                        False, GetType(String()), arrlstEstructurasAnterioresNodoEstructura)


            End If


            'Guardamos el color con el que está pintado el nodo Estructura Documental, que tiene en cuenta las acciones (no las rutas)
            AsignarAtributoANodo(oNodotmp, "ForeColor", TipoAtributos.ForeColor, _
                    False, GetType(System.Drawing.Color()), oNodotmp.ForeColor)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Any other error is logged remotely once and replaced by LogSavedException. The
            ' clause above passes LogSavedException on unchanged, so errors already logged in
            ' nested calls are not logged again.
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oEstructuraDocumental = Nothing

        End Try

    End Sub 'AnhadirAtributosNodoFichero


    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Método que a partir de un dataset de tipo CertificadoDeFirma, recuperado de b.d.
    ''' añade la información de cada uno de los certificados asociados a un nodo archivo
    ''' </summary>
    ''' <param name="oNodoTmp"></param>
    ''' <param name="drowArchivo"></param>
    ''' <param name="dTableCertificadosDeFirmaActuales"></param>
    ''' <param name="dTableCertificadosDeFirmaNuevos"></param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Private Sub AnadirInformacionDeFirmaANodoArchivoDesdeBd(ByVal oNodoTmp As TreeNode, ByVal drowArchivo As DataRowView, ByVal dTableCertificadosDeFirmaActuales As DataTable, ByVal dTableCertificadosDeFirmaNuevos As DataTable)
        ' Adds ArchivoIdElementoFirmado, the list of current certificate ids, the signature
        ' type and its data table. Nothing is added when id_elemento_firmado is null.
        Dim dviewCertificadosDeFirmaFiltrados As DataView
        Dim certificadosDeFirmaActuales As String
        Dim iFichero As Integer
        Dim dtDatosFirmasArchivo As DataTable
        Dim dviewCertFirmaNuevos As DataView

        Try
            'Cuando se llega aquí el archivo ya se sabe que tiene asociada al menos una firma.
            'Tenemos qu4e distinguir si es así porque tenía una firma asociada, en cuyo caso
            'hay que marcarlo ya con el '1' en el atributo, o porque aún no tenía nada y se acaban de obtener
            'los certificados de la firma recién realizada, pero la inserción del archivo en la b.d.
            'no ha aún tenido lugar, por tanto, en ese caso hay que seguir marcando el atributo con el '0'.
            If Not IsDBNull(drowArchivo("id_elemento_firmado")) Then


                'Se añade el id_elemento_firmado como atributo del nodo
                AsignarAtributoANodo(oNodoTmp, "ArchivoIdElementoFirmado", TipoAtributos.ArchivoIdElementoFirmado, False, GetType(Integer), drowArchivo("id_elemento_firmado"))

                'Obtener todos los certificados asociados a ese id_elemento_firmado
                dviewCertificadosDeFirmaFiltrados = New DataView(dTableCertificadosDeFirmaActuales)
                dviewCertificadosDeFirmaFiltrados.RowFilter = "idelementofirmado = " & drowArchivo("id_elemento_firmado")

                'Recorrer todos los certificados añadiéndolos como atributo del nodo.
                iFichero = 0
                certificadosDeFirmaActuales = ""
                ' Builds a comma-separated list with no trailing comma: ids 7 and 12 give
                ' "7,12". With no matching certificate the string stays empty and the
                ' attribute is not added.
                While iFichero < dviewCertificadosDeFirmaFiltrados.Count
                    If iFichero > 0 Then certificadosDeFirmaActuales = certificadosDeFirmaActuales & ","
                    certificadosDeFirmaActuales = certificadosDeFirmaActuales & dviewCertificadosDeFirmaFiltrados(iFichero)("id_Certificado")
                    iFichero += 1
                End While
                If certificadosDeFirmaActuales <> "" Then
                    AsignarAtributoANodo(oNodoTmp, "CertificadosDeFirmaActuales", TipoAtributos.IdCertificadosDeFirmaActuales, False, _
                           GetType(String), certificadosDeFirmaActuales)
                End If

                'Para actualizar los datos com la información de firmas mostrada en el nodo Archivo tras llenar la tabla que almacena los datos de
                'los certificados de firma asociados a cada archivo del nodo o bien aparecen firmas nuevas ligadas al archivo, caso de tener que actualizar
                'el método tras sustituir una entrada para ser modificados los estados o versiones de firma pertenecientes al anterior de cada estructura o archivos,
                'o no aprece nada resultante de la búsqueda de firmas nuevas asociadas al elemento firmado.
                If iFichero > 0 AndAlso dTableCertificadosDeFirmaNuevos.Select("idelementofirmado = " & drowArchivo("id_elemento_firmado")).Length = 0 Then
                    'Si se ha encontrado el elemento firmado definido por el parámetro de entrada drowArchivo("id_elemento_firmado") y tiene certificados asociados
                    'y no hay ninguna firma nueva acudimos al dviewCertificadosDeFirmaFiltrados que representa datos de firmas supervivientes ya almacenadas en una entrada anterior.
                    dtDatosFirmasArchivo = Me.CreaTablaFirmasDesdeBd(dviewCertificadosDeFirmaFiltrados)

                    ' Taken only when this element has current certificates (iFichero counts
                    ' them) and no new certificate of its own. If it has new ones, only those
                    ' decide the type. With neither, the type is Ninguno and DatosFirmasArchivo
                    ' is Nothing.
                    AsignarAtributoANodo(oNodoTmp, "TipoFirma", TipoAtributos.TipoFirma, False, _
                          GetType(Integer), SolteVan.ComponentesDeServidor.Constantes.TiposFirma.PorFuera)
                    AsignarAtributoANodo(oNodoTmp, "DatosFirmasArchivo", TipoAtributos.DatosFirmasArchivo, False, GetType(DataTable), dtDatosFirmasArchivo)

                Else
                    'Si se ha localizado alguna firma nueva presente en la aplicación cliente, almacenará datos en el dview de certificados de firma contemplados como nuevos
                    '(dTableCertificadosDeFirmaNuevos)
                    dviewCertFirmaNuevos = New DataView(dTableCertificadosDeFirmaNuevos)
                    ' Uses the same element filter as the current certificates.
                    dviewCertFirmaNuevos.RowFilter = "idelementofirmado = " & drowArchivo("id_elemento_firmado")

                    If Not dviewCertFirmaNuevos Is Nothing AndAlso dviewCertFirmaNuevos.Count > 0 Then
                        dtDatosFirmasArchivo = Me.CreaTablaFirmasDesdeBd(dviewCertFirmaNuevos)
                        AsignarAtributoANodo(oNodoTmp, "TipoFirma", TipoAtributos.TipoFirma, False, _
                               GetType(Integer), SolteVan.ComponentesDeServidor.Constantes.TiposFirma.PorDentro)
                        AsignarAtributoANodo(oNodoTmp, "DatosFirmasArchivo", TipoAtributos.DatosFirmasArchivo, False, GetType(DataTable), dtDatosFirmasArchivo)

                    Else
                        AsignarAtributoANodo(oNodoTmp, "TipoFirma", TipoAtributos.TipoFirma, False, _
                               GetType(Integer), SolteVan.ComponentesDeServidor.Constantes.TiposFirma.Ninguna)
                        AsignarAtributoANodo(oNodoTmp, "DatosFirmasArchivo", TipoAtributos.DatosFirmasArchivo, False, GetType(DataTable), Nothing)

                    End If


                End If


            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Same logging rule as above: only errors that are not LogSavedException are
            ' logged here.
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Añade al nodo archivo recibido como primer parámetro los datos sobre certificados de firma asociados recibidos los datos
    ''' a través de una datatable que reúne los certificados que se van incorporando ya que los nodos de firmas actúan como routers que asocian
    ''' certificados diversos, uno por fila en una misma datatable
    ''' </summary>
    ''' <param name="oNodoFichero">Nodo tipo Archivo de la estructura en la que se añade la firma.  La ausencia de información sobre certificados de firma asociados
    ''' al archivo determinará que el nodo almacene como atributo DatosFirmasArchivo un valor Nothing</param>
    ''' <param name="dtFirmas">Datatable que reúne la información sobre las firmas aportada por el objeto AtasoFirma del elemento de firma que en cada caso
    ''' se ha de llenar.</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Private Sub AnadirInformacionDeFirmaANodoArchivoDesdeFirma(ByVal oNodoFichero As TreeNode, ByVal dtFirmas As DataTable)
        ' dtFirmas is passed ByVal, so reassigning it below replaces only the local reference;
        ' the caller keeps the table it passed.
        Try

            dtFirmas = Me.CreaTablaFirmasDesdeArchivo(dtFirmas)

            ' DatosFirmasArchivo is set before the check, so it may hold Nothing or an empty
            ' table. TipoFirma is FirmaArchivo only when that table has rows.
            AsignarAtributoANodo(oNodoFichero, "DatosFirmasArchivo", TipoAtributos.DatosFirmasArchivo, False, GetType(DataTable), dtFirmas)

            If Not dtFirmas Is Nothing AndAlso dtFirmas.Rows.Count > 0 Then
                AsignarAtributoANodo(oNodoFichero, "TipoFirma", TipoAtributos.TipoFirma, False, _
                     GetType(Integer), SolteVan.ComponentesDeServidor.Constantes.TiposFirma.PorDentro)
            Else
                AsignarAtributoANodo(oNodoFichero, "TipoFirma", TipoAtributos.TipoFirma, False, _
                    GetType(Integer), SolteVan.ComponentesDeServidor.Constantes.TiposFirma.Ninguna)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Reads the certificates stored in the file at its server path and sets TipoFirma and
    ''' DatosFirmasArchivo. A file without certificates gets Ninguno and Nothing.
    ''' </summary>
    Private Sub AnadirInformacionDeFirmaANodoArchivoDesdeArchivo(ByVal oNodoNuevo As TreeNode, ByVal sRutaArchivo As String)
        Dim dtDatosCertificadosArchivo As DataTable
        Dim dtDatosFirmasArchivo As DataTable 'Un dataset resumen con los datos de las firmas recuperadas tras añadir esta a un archivo
        Dim certificadoTortafen As CertificadoTORTAFEN
        Try

            'Si el archivo no tiene firmas, comprobar si hay alguna firma en la base de datos.
            'Si no hay ninguna y se ha seleccionado acción de firmar, recuperar los datos de la firma asociada
            'Rellenar el objeto nodo de datos de tipo firma para indicar que el archivo tiene firma, esto pasará
            'a la grabación de datos de las firmas cuando se realice un guardado de la estructura.
            'Si se ha abierto con el formulario de estado de firma se modificará el estado del archivo
            'También se generará el dataset de firmas para mostrarlo en el árbol

            certificadoTortafen = New CertificadoTORTAFEN
            ' sRutaArchivo is relative to the RemoteDocStructPath setting. Path.Combine
            ' returns the second argument unchanged when it is rooted. It throws
            ' ArgumentNullException when the setting is missing, which the catch below logs
            ' and turns into LogSavedException.
            sRutaArchivo = IO.Path.Combine(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_BASE_REMOTO), sRutaArchivo)
            dtDatosCertificadosArchivo = certificadoTortafen.GetCertificadosArchivo(sRutaArchivo)

            If Not dtDatosCertificadosArchivo Is Nothing AndAlso dtDatosCertificadosArchivo.Rows.Count > 0 Then

                dtDatosFirmasArchivo = Me.CreaTablaFirmasDesdeArchivo(dtDatosCertificadosArchivo)
                AsignarAtributoANodo(oNodoNuevo, "TipoFirma", TipoAtributos.TipoFirma, False, _
                       GetType(Integer), SolteVan.ComponentesDeServidor.Constantes.TiposFirma.PorDentro)
                AsignarAtributoANodo(oNodoNuevo, "DatosFirmasArchivo", TipoAtributos.DatosFirmasArchivo, False, GetType(DataTable), dtDatosFirmasArchivo)
            Else
                AsignarAtributoANodo(oNodoNuevo, "TipoFirma", TipoAtributos.TipoFirma, False, _
                      GetType(Integer), SolteVan.ComponentesDeServidor.Constantes.TiposFirma.Ninguna)
                AsignarAtributoANodo(oNodoNuevo, "DatosFirmasArchivo", TipoAtributos.DatosFirmasArchivo, False, GetType(DataTable), Nothing)
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            dtDatosFirmasArchivo = Nothing
            dtDatosCertificadosArchivo = Nothing
            certificadoTortafen = Nothing
        End Try

    End Sub

#End Region

End Class
