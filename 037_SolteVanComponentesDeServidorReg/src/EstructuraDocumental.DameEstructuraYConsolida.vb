' Serves document structures, templates, signature certificates and sign-off communications,
' mostly by forwarding to m_oEstructuraDocBBDD, and applies an XML change set to those structures.
' DameEstructuraConcellos is the only read that reshapes rows after loading them: it labels each
' row as file or folder, numbers files inside each folder by title and lowercases column names.
' The public ConsolidaEstructuraDocumental opens a transaction, runs the private overload,
' commits, rolls back on error and closes everything in Finally. The private overload walks the
' Documento and Borrado nodes, which insert structure levels, close deliveries and delete
' structures, and it returns the XML with delivery names added. Every method keeps one error
' contract: a LogSavedException passes through untouched, and any other exception is logged and
' replaced by a new LogSavedException.
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Resources.LanguagesClass
Imports Generic.Databases
Imports Generic.Databases.Audit
Imports Generic.ServiceComponents
Imports Generic.Reports
Imports Generic.WorkFlow
Imports Generic.Resources
Imports System.Xml

Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject

    ''' <summary>
    ''' These are the element names the consolidation XML may use under its root: Documento nodes
    ''' insert structure and close deliveries, Borrado nodes delete structures, and nodes with any
    ''' other name are skipped. Archivo is also reused as the type label that
    ''' DameEstructuraConcellos writes on file rows.
    ''' </summary>
    Private Const NOMBRE_NODO_DOCUMENTO As String = "Documento"
    Private Const NOMBRE_NODO_BORRADO As String = "Borrado"
    Private Const NOMBRE_NODO_ARCHIVO As String = "Archivo"

    ''' <summary>
    ''' ID is read in three places with different meanings: on the root it gives the expediente, on
    ''' a Documento node the document, and on a Borrado node the structure.
    ''' </summary>
    Private Const NOMBRE_ATRIBUTO_ID As String = "ID"
    Private Const NOMBRE_ATRIBUTO_ENVIO_COMPLETO As String = "ENVIOCOMPLETO"
    Private Const NOMBRE_ATRIBUTO_ID_TIPO_ACCION As String = "IDTIPOACCION"
    ''' <summary>
    ''' This is used as a prefix: the XML numbers these attributes IDESTRUCTURAANTERIOR0,
    ''' IDESTRUCTURAANTERIOR1 and so on, and reading stops at the first missing index.
    ''' </summary>
    Private Const NOMBRE_ATRIBUTO_ID_ESTRUCTURA_ANTERIOR As String = "IDESTRUCTURAANTERIOR"
    Private Const NOMBRE_ATRIBUTO_IMPORTADA_VERSION_PROCEDENCIA As String = "IMPORTADAVERSIONPROCEDENCIA"
    ''' <summary>
    ''' This attribute is written, not read: the private ConsolidaEstructuraDocumental adds it to
    ''' each Documento node whose delivery it closes, holding the value that CerrarEntrega returned.
    ''' </summary>
    Private Const NOMBRE_ATRIBUTO_NOMBRE_ENTREGA As String = "NOMBREENTREGA"
    '----------------------------------------------------------
    '	Nombre: DameEstructuraConcellos
    '----------------------------------------------------------
    Public Function DameEstructuraConcellos(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        ' The two tables from WebCeGetEstructurasDocumentales are reshaped in place: rows are
        ' labelled and renumbered first, and column names are lowercased only after all row edits.
        Try
            Dim ds As DataSet = m_oEstructuraDocBBDD.WebCeGetEstructurasDocumentales(iIdExpediente, iIdDocumento)
            Dim dt As DataTable = ds.Tables("EstructurasDocumentales")
            ' Most names in this list (Id_Estructura, Id_Tipo_Estructura, Nivel_Documentacion,
            ' Titulo, Orden and others) are read or written further down, so a change to it has to
            ' keep them available.
            Call Utilities.DeleteColumnsFromTable(dt, New String() {"Id_Estructura", "Id_Tipo_Estructura", "Id_Estructura_Padre", "Titulo", "Titulo_Padre", "Orden_Documentacion", "Nivel_Documentacion", "Id_Documentacion", "Orden"})
            dt = ds.Tables("Archivos")
            Call Utilities.DeleteColumnsFromTable(dt, New String() {"Id_Archivo", "Id_Estructura", "Ruta", "cve"})
            ' The new column sits at ordinal 3 and is filled in the loop below. Rows address it as
            ' Tipo_Estructura, which resolves because DataTable column lookups ignore case when
            ' the name is unique.
            ds.Tables("EstructurasDocumentales").Columns.Add("tipo_estructura")
            ds.Tables("EstructurasDocumentales").Columns("tipo_estructura").SetOrdinal(3)
            ' Renaming keeps the stored Orden values. Folder rows are reset to 0 below, and file
            ' rows keep their value unless the numbering loop overwrites it.
            ds.Tables("EstructurasDocumentales").Columns("Orden").ColumnName = "orden_archivo"

            For Each drEstructuras As DataRow In ds.Tables("EstructurasDocumentales").Rows
                ' Type 4 marks a file row; every other type is labelled as a documentation folder
                ' and gets orden_archivo 0.
                If drEstructuras("id_tipo_estructura") = 4 Then
                    drEstructuras("Tipo_Estructura") = NOMBRE_NODO_ARCHIVO
                Else
                    drEstructuras("Tipo_Estructura") = "Carpeta de documentación"
                    drEstructuras("orden_archivo") = 0
                End If
                ' Folders at documentation level 1 are top level, so their parent title is blanked
                ' and their parent id set to 0; file rows keep their parent even at level 1.
                If drEstructuras("id_tipo_estructura") <> 4 AndAlso drEstructuras("nivel_documentacion") = 1 Then
                    drEstructuras("Titulo_Padre") = ""
                    drEstructuras("Id_Estructura_Padre") = 0
                End If
            Next

            ' For each folder, its file children are sorted by titulo and numbered from 1.
            ' Example: folder 10 with files titled B and A gives A orden_archivo 1 and B 2, and
            ' the next folder restarts at 1. ToTable returns copies, so each write goes back to
            ' the original row found by id_estructura. Files whose parent is not a folder row keep
            ' their original Orden.
            For Each drEstructuras As DataRow In New DataView(ds.Tables("EstructurasDocumentales"), "id_tipo_estructura<>4", "orden_documentacion", DataViewRowState.CurrentRows).ToTable.Rows
                Dim intContador As Integer = 0
                For Each drArchivos As DataRow In New DataView(ds.Tables("EstructurasDocumentales"), "id_tipo_estructura=4 and id_estructura_padre=" & drEstructuras("id_estructura").ToString, "titulo", DataViewRowState.CurrentRows).ToTable.Rows
                    intContador = intContador + 1
                    ds.Tables("EstructurasDocumentales").Select("id_estructura=" & drArchivos("id_estructura"))(0).Item("orden_archivo") = intContador
                Next
            Next
            ' AcceptChanges marks every edit as unchanged, so the returned DataSet carries no
            ' pending row modifications from this reshaping.
            ds.AcceptChanges()

            ' Both tables come back with lowercase column names, for example tipo_estructura and
            ' orden_archivo.
            For Each cColumns As DataColumn In ds.Tables("EstructurasDocumentales").Columns
                cColumns.ColumnName = cColumns.ColumnName.ToLower
            Next
            For Each cColumns As DataColumn In ds.Tables("Archivos").Columns
                cColumns.ColumnName = cColumns.ColumnName.ToLower
            Next
            ds.AcceptChanges()

            Return ds

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    '----------------------------------------------------------
    '	Nombre: DameEstructura
    '----------------------------------------------------------
    Public Function DameEstructura(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdioma As Integer) As DataSet
        ' This passes True as the last argument to DameEstructuraDocumental, whereas
        ' DameEstructuraParaIncorporacionDeArchivos passes False and no transaction.
        Try
            Return m_oEstructuraDocBBDD.DameEstructuraDocumental(dbTrans, iIdExpediente, iIdDocumento, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    '----------------------------------------------------------
    '	Nombre: DameEstructuraTematica
    '----------------------------------------------------------
    Public Function DameEstructuraTematica(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdRama As Integer) As DataSet
        ' Unlike the overload below, this one runs inside the caller's transaction and calls
        ' DameEstructuraDocumentalTematicaDeRama rather than DameEstructuraDocumentalTematica.
        Try
            Return m_oEstructuraDocBBDD.DameEstructuraDocumentalTematicaDeRama(dbTrans, iIdRama, -1, -1)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    Public Function DameEstructuraTematica(ByVal iIdRama As Integer, ByVal iIdSeccion As Integer, ByVal iIdTipoAgrupacion As Integer, Optional ByVal iIdVersion As Integer = 0) As DataSet
        ' This runs with Nothing as the transaction; when callers omit iIdVersion it is 0, and
        ' that 0 is passed through.
        Try
            Return m_oEstructuraDocBBDD.DameEstructuraDocumentalTematica(Nothing, iIdRama, iIdSeccion, iIdTipoAgrupacion, iIdVersion)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    '----------------------------------------------------------
    '	Nombre: DameEstructuraTematicaDeDocumento
    '----------------------------------------------------------
    Public Function DameEstructuraTematicaDeDocumento(iIdexpediente As Integer, iIdDocumento As Integer) As DataSet
        Try
            Return m_oEstructuraDocBBDD.DameEstructuraDocumentalTematicaDeDocumento(Nothing, iIdexpediente, iIdDocumento)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    '----------------------------------------------------------
    '	Nombre: DameEstructuraTematicaDeVersion
    '----------------------------------------------------------
    Public Function DameEstructuraTematicaDeVersion(ByVal iIdversion As Integer) As DataSet
        Try
            Return m_oEstructuraDocBBDD.DameEstructuraDocumentalTematicaDeVersion(Nothing, iIdversion, "")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    '----------------------------------------------------------
    '	Nombre: DameEstructuraParaIncorporacionDeArchivos
    '----------------------------------------------------------
    Public Function DameEstructuraParaIncorporacionDeArchivos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Try
            Return m_oEstructuraDocBBDD.DameEstructuraDocumental(Nothing, iIdExpediente, iIdDocumento, False)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    '----------------------------------------------------------
    '	Nombre: DameEstructuraDocumentalAcciones
    '----------------------------------------------------------
    Public Function DameEstructuraDocumentalAcciones(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Try
            Return m_oEstructuraDocBBDD.DameEstructuraDocumentalAcciones(dbTrans, iIdExpediente, iIdDocumento)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    Public Function DameComunicacionesVisado(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Try
            Return m_oEstructuraDocBBDD.DameComunicacionesVisado(dbTrans, iIdExpediente, iIdDocumento, 0)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' The certificate ids arrive as one string and are passed on unchanged, with no parsing here.
    ''' </summary>
    Public Function DameDatosFirmantesArchivo(sIdCertificadosDeFirmaTotales As String) As DataSet
        Try
            Return m_oEstructuraDocBBDD.DameDatosFirmantesArchivo(sIdCertificadosDeFirmaTotales)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    '----------------------------------------------------------
    '	Nombre: DameCertificadosDeFirmaParaDocumento
    '----------------------------------------------------------
    Public Function DameCertificadosDeFirmaParaDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Try
            Return m_oEstructuraDocBBDD.DameCertificadosDeFirmaParaDocumento(iIdExpediente, iIdDocumento, Nothing)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    '----------------------------------------------------------
    '	Nombre: DamePlantillas
    '	Objetivo: Devuelve las plantillas (códigos seguros de verificación) asociados al último envío completo de un documento concreto o plantilla estándar en un idioma determinado 
    '	Parámetros de entrada: Identificador del expediente, identificador del documento e identificador del idioma.
    '	Resultado: DataSet con las plantillas
    '----------------------------------------------------------
    Public Function DamePlantillas(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdioma As Integer) As DataSet
        Try
            Return m_oEstructuraDocBBDD.DamePlantillas(iIdExpediente, iIdDocumento, iIdioma)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    '----------------------------------------------------------
    '	Nombre: ConsolidaEstructuraDocumental
    '----------------------------------------------------------
    Public Function ConsolidaEstructuraDocumental(ByVal sXmlText As String, ByVal oAuditValues() As Object) As String
        Dim dbTrans As System.Data.IDbTransaction = Nothing
        Dim dbConn As System.Data.IDbConnection = Nothing
        Try
            ' If opening the transaction fails, dbTrans stays Nothing, so nothing is rolled back
            ' or closed and only the log-and-wrap path runs.
            dbTrans = m_oEstructuraDocBBDD.AbreTransaccion()
            ' The connection is kept separately because CerrarTransaccion in Finally needs it
            ' after commit or rollback, when a provider's transaction may no longer report its
            ' connection.
            dbConn = dbTrans.Connection

            ' Assigning to the function name sets the return value. The commit runs only if the
            ' private overload returns without throwing, so a failure in any Documento or Borrado
            ' node undoes all work of the call.
            ConsolidaEstructuraDocumental = ConsolidaEstructuraDocumental(dbTrans, sXmlText, oAuditValues)
            m_oEstructuraDocBBDD.CommitTransaccion(dbTrans)
        Catch ex As LogSavedException
            If dbTrans IsNot Nothing Then m_oEstructuraDocBBDD.RollbackTransaccion(dbTrans)
            Throw ex
        Catch ex As Exception
            If dbTrans IsNot Nothing Then m_oEstructuraDocBBDD.RollbackTransaccion(dbTrans)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' This runs after the commit and after either rollback, and closes the transaction and
            ' connection once both were obtained.
            If dbTrans IsNot Nothing AndAlso dbConn IsNot Nothing Then m_oEstructuraDocBBDD.CerrarTransaccion(dbTrans, dbConn)
        End Try
    End Function

    '----------------------------------------------------------
    '	Nombre: ConsolidaEstructuraDocumental
    '----------------------------------------------------------
    Private Function ConsolidaEstructuraDocumental(ByVal dbTrans As System.Data.IDbTransaction, ByVal sXmlText As String, ByVal oAuditValues() As Object) As String

        ' The change set is parsed and applied node by node on the caller's transaction, which
        ' this overload neither commits nor rolls back. The returned string is the same document
        ' serialized again.
        Try
            Dim xmlStructure As XmlDocument
            Dim xmlDocumentos As XmlNode
            Dim iIdExpediente As Integer
            Dim iIdDocumento As Integer
            Dim iIdEstructura As Integer
            Dim oValorNulo As Number
            Dim iEnvioCompleto As Integer
            Dim sResultadoConsolidacion As String
            Dim oDocumento As Documento
            Dim dsEnviosCompletos As DataSet
            Dim asEstructurasAnterioresABorrar() As String
            Dim sStrUpdateAudit As String
            Dim iIdTipoAccion As Integer
            Dim iIdVersionProcedencia As Integer

            ' The audit fragment is built only when audit columns exist; otherwise sStrUpdateAudit
            ' stays Nothing, and Nothing is what DarDeBajaAccionesDeEstructura receives.
            If IsAuditColumnsPresent() Then sStrUpdateAudit = GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            xmlStructure = New XmlDocument
            ' Every ampersand is escaped before parsing, including one that already starts an
            ' entity, so senders must pass raw ampersands. For example, "&lt;" becomes
            ' "&amp;lt;" and loads as the literal text "&lt;".
            sXmlText = sXmlText.Replace("&", "&amp;")
            ' A malformed document makes LoadXml throw, and that error is logged, wrapped and
            ' makes the public overload roll back.
            xmlStructure.LoadXml(sXmlText)

            ' LastChild skips a leading XML declaration or comment, so the root element has to be
            ' the final node; its ID attribute gives the expediente.
            xmlDocumentos = xmlStructure.LastChild
            iIdExpediente = CType(xmlDocumentos.Attributes.ItemOf(NOMBRE_ATRIBUTO_ID).Value, Integer)
            oDocumento = New Documento
            ' The documents with a complete submission are fetched once, before the loop, through
            ' a new Documento object rather than dbTrans, and reused for every Documento node.
            dsEnviosCompletos = oDocumento.DameDocumentosConEnvioCompleto(iIdExpediente, 1)
            For Each documento As XmlNode In xmlDocumentos.ChildNodes
                If documento.Name = NOMBRE_NODO_DOCUMENTO Then
                    iIdDocumento = CType(documento.Attributes.ItemOf(NOMBRE_ATRIBUTO_ID).Value, Integer)
                    ' ENVIOCOMPLETO is read in both modes, so it must be present even where the
                    ' lookup below overrides it; a missing attribute makes .Value fail and the
                    ' whole call rolls back.
                    iEnvioCompleto = CType(documento.Attributes.ItemOf(NOMBRE_ATRIBUTO_ENVIO_COMPLETO).Value, Integer)
                    'Si no es el estudio del TORTAFEN se fuerza la grabación como si fuese envío completo
                    If Constantes.TORNERA = False Then
                        ' Outside TORNERA mode the attribute is ignored: a document listed in
                        ' dsEnviosCompletos gets 1 and any other gets 0. Example: if document 7 is
                        ' listed and document 8 is not, node 8 becomes 0 even when its attribute
                        ' says 1.
                        If dsEnviosCompletos.Tables(0).Select("id_Documento=" & iIdDocumento.ToString).GetLength(0) > 0 Then
                            iEnvioCompleto = 1
                        Else
                            iEnvioCompleto = 0
                        End If
                    End If
                    ' In that mode a 0 skips the node entirely, with no insertion and no closing,
                    ' so only TORNERA mode reaches the open-delivery branch with iEnvioCompleto 0.
                    If (Constantes.TORNERA = False And iEnvioCompleto = 0) Then
                        Continue For
                    End If
                    ' A Documento node without children inserts nothing, but it may still close
                    ' its open delivery below.
                    If documento.HasChildNodes Then
                        If iEnvioCompleto = 0 Then
                            ' An incomplete submission adds to the open delivery, and a complete
                            ' one adds to the delivery found by BuscarUltimaEntrega. When the
                            ' lookup finds none, the node's children are not inserted.
                            oValorNulo = BuscarEntregaAbierta(dbTrans, iIdExpediente, iIdDocumento)
                        Else
                            oValorNulo = BuscarUltimaEntrega(dbTrans, iIdExpediente, iIdDocumento)
                        End If
                        If Not oValorNulo.IsNothing Then
                            ' Only a setting that converts to 1, or TORNERA mode, selects
                            ' InsertarUnNivelNuevo. A value that does not convert to a number
                            ' makes the call throw and roll back.
                            If CType(System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza"), Double) = 1 Or Constantes.TORNERA Then
                                InsertarUnNivelNuevo(dbTrans, iIdExpediente, iIdDocumento, CType(oValorNulo.Value, Integer), documento, oAuditValues)
                            Else
                                InsertarUnNivel(dbTrans, iIdExpediente, iIdDocumento, CType(oValorNulo.Value, Integer), documento, oAuditValues)
                            End If
                        End If
                    End If
                    If iEnvioCompleto = 1 Then
                        ' The open delivery is looked up again after the insertion, so the
                        ' delivery open at this point is the one that gets closed; its name goes
                        ' back to the caller inside the node.
                        oValorNulo = BuscarEntregaAbierta(dbTrans, iIdExpediente, iIdDocumento)
                        If Not oValorNulo.IsNothing Then
                            sResultadoConsolidacion = m_oEstructuraDocBBDD.CerrarEntrega(dbTrans, iIdExpediente, iIdDocumento, CType(oValorNulo.Value, Integer), oAuditValues)
                            ' Appending an attribute whose name is already present replaces the
                            ' old one, so a NOMBREENTREGA sent in the input is overwritten rather
                            ' than duplicated.
                            documento.Attributes.Append(documento.OwnerDocument.CreateAttribute(NOMBRE_ATRIBUTO_NOMBRE_ENTREGA))
                            documento.Attributes(NOMBRE_ATRIBUTO_NOMBRE_ENTREGA).Value = sResultadoConsolidacion
                        End If
                    End If

                ElseIf documento.Name = NOMBRE_NODO_BORRADO Then
                    iIdEstructura = CType(documento.Attributes.ItemOf(NOMBRE_ATRIBUTO_ID).Value, Integer)
                    ' Each deletion node starts with no action type, origin or previous structures of
                    ' its own: what an earlier node set does not carry over.
                    iIdTipoAccion = 0
                    iIdVersionProcedencia = 0
                    asEstructurasAnterioresABorrar = Nothing
                    If documento.Attributes.ItemOf(NOMBRE_ATRIBUTO_ID_TIPO_ACCION) IsNot Nothing Then
                        iIdTipoAccion = CType(documento.Attributes.ItemOf(NOMBRE_ATRIBUTO_ID_TIPO_ACCION).Value, Integer)
                    End If
                    If documento.Attributes.ItemOf(NOMBRE_ATRIBUTO_IMPORTADA_VERSION_PROCEDENCIA) IsNot Nothing Then
                        iIdVersionProcedencia = CType(documento.Attributes.ItemOf(NOMBRE_ATRIBUTO_IMPORTADA_VERSION_PROCEDENCIA).Value, Integer)
                    End If
                    Dim iNumEstructurasAnteriores As Integer = 0
                    ' This counts consecutive IDESTRUCTURAANTERIORn attributes from n=0 and stops
                    ' at the first gap. Example: attributes 0, 1 and 3 give a count of 2, so the
                    ' array holds the values of 0 and 1 and attribute 3 is ignored.
                    While documento.Attributes.ItemOf(NOMBRE_ATRIBUTO_ID_ESTRUCTURA_ANTERIOR & iNumEstructurasAnteriores.ToString) IsNot Nothing
                        iNumEstructurasAnteriores += 1
                    End While
                    If iNumEstructurasAnteriores > 0 Then
                        ' ReDim Preserve on a Nothing array creates it at this size; with a count
                        ' of 0 the array stays Nothing.
                        ReDim Preserve asEstructurasAnterioresABorrar(iNumEstructurasAnteriores - 1)
                        iNumEstructurasAnteriores = 0
                        While documento.Attributes.ItemOf(NOMBRE_ATRIBUTO_ID_ESTRUCTURA_ANTERIOR & iNumEstructurasAnteriores.ToString) IsNot Nothing
                            asEstructurasAnterioresABorrar(iNumEstructurasAnteriores) = documento.Attributes.ItemOf(NOMBRE_ATRIBUTO_ID_ESTRUCTURA_ANTERIOR & CType(iNumEstructurasAnteriores, String)).Value
                            iNumEstructurasAnteriores += 1
                        End While
                    End If
                    ' Action type 2 records the previous structures as actions of this one. Type 1
                    ' withdraws the structure's actions only when it was not imported from another
                    ' version. Every type, including 0, still ends with the deletion below.
                    If iIdTipoAccion = 2 Then
                        InsertarAccionesDeEstructura(dbTrans, iIdTipoAccion, iIdEstructura, asEstructurasAnterioresABorrar, oAuditValues)
                    End If
                    If iIdTipoAccion = 1 Then
                        If iIdVersionProcedencia = 0 Then
                            DarDeBajaAccionesDeEstructura(dbTrans, iIdEstructura, sStrUpdateAudit)
                        End If
                    End If
                    ' Deletion runs for every Borrado node, after the action handling above.
                    BorrarEstructuraPorId(dbTrans, iIdEstructura, oAuditValues)
                End If
            Next

            ' OuterXml escapes ampersands again, so a value sent as & comes back as &amp; in the
            ' returned text.
            Return xmlStructure.OuterXml
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    '----------------------------------------------------------
    '	Nombre: CerrarEntrega
    '----------------------------------------------------------
    Public Function CerrarEntrega(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstructuraEntrega As Integer, ByVal oAuditValues() As Object) As String
        ' This runs on the caller's transaction and returns the delivery name, the same value that
        ' the consolidation stores in NOMBREENTREGA.
        Try
            Return m_oEstructuraDocBBDD.CerrarEntrega(dbTrans, iIdExpediente, iIdDocumento, iIdEstructuraEntrega, oAuditValues)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    '----------------------------------------------------------
    '	Nombre: DameEstructuraBasica
    '----------------------------------------------------------
    Public Function DameEstructuraBasica(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdioma As Integer) As DataSet
        Try
            Return m_oEstructuraDocBBDD.DameEstructuraBasica(Nothing, iIdExpediente, iIdDocumento, iIdioma)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    '----------------------------------------------------------
    '	Nombre: DameEstructuraBasica
    '----------------------------------------------------------
    Public Function DameEstructuraBasica(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdioma As Integer) As DataSet
        Try
            Return m_oEstructuraDocBBDD.DameEstructuraBasica(dbtrans, iIdExpediente, iIdDocumento, iIdioma)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    '----------------------------------------------------------
    '	Nombre: DameEstructuraOpcional
    '	Objetivo: Devuelve de BBDD el contenido de la estructura Carpetas Opcionales
    '	Parámetros de entrada: iIdioma - Identificador del idioma en el que probablemente vengan nuestras estructuras
    '	Resultado: Un DataSet con el contenido de la estructura
    '----------------------------------------------------------
    '-----------------------------------------------------------------------------------
    'Nombre      : DameEstructuraOpcional
    'Descripcion : Devuelve las carpetas opcionales para esta serie documental
    '-----------------------------------------------------------------------------------
    Public Function DameEstructuraOpcional(ByVal iIdTipoDocumento As Integer, ByVal iIdGrupoDocumental As Integer, ByVal iIdioma As Generic.Resources.LanguagesClass.Languages) As DataSet
        ' The language here is typed as Languages, not the Integer that the other reads take, and
        ' it is passed straight on together with the document type and group.
        Try
            Return m_oEstructuraDocBBDD.DameEstructuraOpcionalDeTipoDocumentoEnGrupoDocumental(iIdTipoDocumento, iIdGrupoDocumental, iIdioma)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    Public Function DameEstructuraCompleta(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdioma As Integer) As DataSet
        ' The document's title id is resolved first; its documentation groups are then selected
        ' with that id and loaded into table CarpetasBasicas, and both steps run on the caller's
        ' transaction.
        Try
            Dim doc As New Documento
            Dim iIdTituloDoc As Integer = doc.iDameIdTituloDocumento(dbtrans, iIdExpediente, iIdDocumento)
            Dim cmd As IDbCommand
            Dim dsEstruc As New DataSet
            cmd = dbCmdSelectGruposDocumentales(iIdTituloDoc, -1, iIdioma, False)
            ' The command is built without a transaction, so it is attached here before it runs;
            ' otherwise it would not take part in the caller's open transaction.
            cmd.Transaction = dbtrans
            Database.DBCentral.GetDataSetFromQuery(cmd, dsEstruc, "CarpetasBasicas")
            Return dsEstruc
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    '----------------------------------------------------------
    '	Nombre: BorrarEstructuraPorId
    '	Objetivo: Marca una estructura como eliminada y ejecuta el mismo procedimiento para todas sus hijas.
    '	Parámetros de entrada: Identificador de la estructura padre.
    '	Resultado: --
    '----------------------------------------------------------
    Private Sub BorrarEstructuraPorId(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdEstructura As Integer, ByVal oAuditValues() As Object)
        ' This overload passes no forcing flag, while the one below forwards bForzarEliminado to
        ' BorrarEstructura as given.
        Try
            m_oEstructuraDocBBDD.BorrarEstructura(dbTrans, iIdEstructura, oAuditValues)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Private Sub BorrarEstructuraPorId(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdEstructura As Integer, ByVal bForzarEliminado As Boolean, ByVal oAuditValues() As Object)
        Try
            m_oEstructuraDocBBDD.BorrarEstructura(dbTrans, iIdEstructura, bForzarEliminado, oAuditValues)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    '----------------------------------------------------------
    '	Nombre: BorrarEstructuraPorId
    '	Objetivo: Marca una estructura como eliminada y ejecuta el mismo procedimiento para todas sus hijas.
    '	Parámetros de entrada: Identificador de la estructura padre.
    '	Resultado: --
    '----------------------------------------------------------
    Public Sub BorrarEstructuraPorId(ByVal iIdEstructura As Integer, ByVal oAuditValues() As Object)
        ' This overload takes no transaction, so the deletion does not join a consolidation in
        ' progress.
        Try
            m_oEstructuraDocBBDD.BorrarEstructura(iIdEstructura, oAuditValues)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
