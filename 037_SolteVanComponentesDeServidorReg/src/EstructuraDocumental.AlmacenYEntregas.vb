' Gives remote callers access to the document structure's stores (almacenes), deliveries
' (entregas), file states, file moves and signatures, and configured working folders. Almost every
' method hands its work to m_oEstructuraDocBBDD for database work or m_oEstructuraDocFich for disk
' work, and wraps it the same way: a LogSavedException passes up untouched, and any other
' exception is written to the server log and replaced by a new LogSavedException. Methods that
' take an IDbTransaction pass it to the data layer so the work joins the caller's transaction.
' Constantes.TORNERA switches how store paths are found and how the remote root is read from
' configuration. Workflow-based delivery creation first reads the expediente, moves it to the
' current store, then creates the delivery.
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports System.Data.SqlClient
Imports System.Data
Imports System.Text
Imports Generic.ServiceComponents.IOUtils
Imports System.Xml
Imports System.Configuration
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports ZipForge

Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject

#Region "Variables de clase"

    'Claves de acceso a ficheros de configuración
    Private Const KEY_DIRECTORIO_REMOTO As String = "RemoteDocStructPath"

#End Region

#Region "Propiedades instanciadas de las clases que las utilizan"

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Returns the stored path of a file's store, always as a String: the data layer is asked only
    ''' when Constantes.TORNERA is False, and a Nothing result becomes "" so callers can concatenate
    ''' without a null check.
    ''' </summary>
    Public Function DamerutaAlmacenArchivo(ByVal iIdArchivo As Integer) As String

        Try

            Dim sResult As String = Nothing

            ' With TORNERA set, sResult stays Nothing from its declaration, so the method returns
            ' "" without touching the database.
            If Not Constantes.TORNERA Then
                sResult = m_oEstructuraDocBBDD.DameRutaAlmacenArchivo(iIdArchivo)
            End If
            If sResult Is Nothing Then
                sResult = ""
            End If

            Return sResult

        Catch eLogSaved As LogSavedException
            ' An exception that is already logged is passed on as is, so each error is written to
            ' the log file only once.
            Throw eLogSaved
        Catch ex As Exception
            ' Any other error is logged here with its details, and callers get only a new
            ' LogSavedException, so the original message must be read from the log file.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Absolute form of the file store path; unlike the relative form it always asks the data
    ''' layer, whatever TORNERA holds, and maps Nothing to "".
    ''' </summary>
    Public Function DamerutaAbsolutaAlmacenArchivo(ByVal iIdArchivo As Integer) As String
        Dim sResult As String

        Try
            sResult = m_oEstructuraDocBBDD.DameRutaAbsolutaAlmacenArchivo(iIdArchivo)
            If sResult Is Nothing Then
                sResult = ""
            End If

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

        Return sResult
    End Function

    ''' <summary>
    ''' Path of the store that is current now, as returned by the data layer, with Nothing mapped to
    ''' "".
    ''' </summary>
    Private Function DameRutaAlmacenActual() As String
        Dim sResult As String

        Try
            sResult = m_oEstructuraDocBBDD.DameRutaAlmacenActual()
            If sResult Is Nothing Then
                sResult = ""
            End If

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

        Return sResult
    End Function

    ''' <summary>
    ''' Absolute path of the current store, with the same Nothing-to-"" mapping as the relative
    ''' form.
    ''' </summary>
    Private Function DameRutaAbsolutaAlmacenActual() As String
        Dim sResult As String
        Try
            sResult = m_oEstructuraDocBBDD.DameRutaAbsolutaAlmacenActual()
            If sResult Is Nothing Then
                sResult = ""
            End If

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return sResult
    End Function

    ''' <summary>
    ''' Unlike the path getters, this passes the data layer's value through unchanged, so a Nothing
    ''' from it reaches the caller as Nothing.
    ''' </summary>
    Private Function DameIdAlmacenActual() As String
        Dim sResult As String
        Try
            sResult = m_oEstructuraDocBBDD.DameIdAlmacenActual()
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return sResult
    End Function

    ''' <summary>
    ''' Sets the store id on the expediente's files inside the caller's transaction and returns the
    ''' data layer's integer result unchanged.
    ''' </summary>
    Private Function ActualizaIdAlmacenEnArchivosDeExpediente(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdAlmacen As Integer) As Integer
        Try
            Return m_oEstructuraDocBBDD.ActualizaIdAlmacenActualDeArchivosdeExpediente(dbtrans, iIdExpediente, iIdAlmacen)
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Same store update as the expediente form, but the data layer also gets iIdDocumento to limit
    ''' it to that document's files.
    ''' </summary>
    Private Function ActualizaIdAlmacenEnArchivosDeDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdAlmacen As Integer) As Integer
        Try
            Return m_oEstructuraDocBBDD.ActualizaIdAlmacenActualDeArchivosdeDocumento(dbtrans, iIdExpediente, iIdDocumento, iIdAlmacen)
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region

#Region "Metodos públicos"

#Region "Expedientes"

#Region "Actualizar datos"


#End Region

#End Region

#Region "Documentos"


#End Region

#Region "Entregas de archivo"

    ''' <summary>
    ''' Declared with no As clause, so the return type is Object and whatever the data layer gives
    ''' back reaches the caller without conversion.
    ''' </summary>
    Public Function BuscarEntregaAbierta(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)

        Try
            Return m_oEstructuraDocBBDD.BuscarEntregaAbierta(dbTrans, iIdExpediente, iIdDocumento)
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Transactional lookup whose result is typed Number; the overload without a transaction
    ''' returns a String instead.
    ''' </summary>
    Public Function BuscarUltimaEntrega(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Number

        Try
            Return m_oEstructuraDocBBDD.BuscarUltimaEntrega(dbTrans, iIdExpediente, iIdDocumento)
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Returns the id of the last delivery, read inside the caller's transaction so rows that
    ''' transaction has not yet committed are visible to the query.
    ''' </summary>
    Public Function BuscarIdUltimaEntrega(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer

        Try
            Return m_oEstructuraDocBBDD.BuscarIdUltimaEntrega(dbTrans, iIdExpediente, iIdDocumento)
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Overload without a transaction; the data layer's result is returned as a String.
    ''' </summary>
    Public Function BuscarUltimaEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As String

        Dim sResult As String
        Try
            sResult = m_oEstructuraDocBBDD.BuscarUltimaEntrega(iIdExpediente, iIdDocumento)
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return sResult

    End Function


    ''' <summary>
    ''' Gives no return value: the data layer gets the caller's array by reference and writes the
    ''' delivery's identifier and name into it.
    ''' </summary>
    Public Sub BuscarUltimaEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef sIdentificadorNombreUltimaEntrega() As Object)
        Try
            m_oEstructuraDocBBDD.BuscarUltimaEntrega(iIdExpediente, iIdDocumento, sIdentificadorNombreUltimaEntrega)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' The result arrives only through the ByRef array; sRutaUltimaEntrega is set to Nothing and
    ''' never changed, so callers read the array and not the return value.
    ''' </summary>
    Public Function BuscarUltimaEntregaCerrada(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef sIdentificadorNombreUltimaEntrega() As Object)

        Dim sRutaUltimaEntrega As Object = Nothing
        Try

            m_oEstructuraDocBBDD.BuscarUltimaEntregaCerrada(iIdExpediente, iIdDocumento, sIdentificadorNombreUltimaEntrega)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

        Return sRutaUltimaEntrega

    End Function

    ''' <summary>
    ''' Creates a delivery for a workflow object: the workflow id is first resolved to its
    ''' expediente, which is then moved to the current store before the delivery row is written.
    ''' </summary>
    Public Sub CrearEntrega(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer)
        Dim dsDatos As New DataSet()
        Dim cmdBuscarDocumento As IDbCommand
        Dim iExpediente As Integer

        Try
            dsDatos = New DataSet()
            'obtenemos el expediente al que pertence
            cmdBuscarDocumento = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            ' The lookup is bound to dbTrans so it runs in the same transaction as the
            ' CrearEntrega insert below.
            cmdBuscarDocumento.Transaction = dbTrans

            ' Runs on the connection registered as "DBCentral" and fills the table
            ' "InfoFromWorkflow" in the new DataSet.
            Generic.Databases.Database.item("DBCentral").GetDataSetFromQuery(cmdBuscarDocumento, dsDatos, "InfoFromWorkflow")

            ' When the workflow object has no row, iExpediente keeps its Integer default 0, and
            ' that 0 is what the move below receives.
            If dsDatos.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                ' Tables(0) is the "InfoFromWorkflow" table just filled, because the DataSet was
                ' created empty a few lines above.
                iExpediente = CInt(dsDatos.Tables(0).Rows(0).Item("id_expediente"))
            End If

            'Comprobamos si el expediente está en el almacen actual, en el caso que no lo esté, lo llevamos a almacen actual
            'Y prodecemos con la creación de la entrega
            MoverExpedienteaAlmacenActual(Nothing, iExpediente)
            ' Runs after the move, so the delivery is created once the expediente has been brought
            ' to the current store.
            m_oEstructuraDocBBDD.CrearEntrega(dbTrans, iIdObjetoWorkflow)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Creates a delivery for an expediente and document inside the caller's transaction and
    ''' returns the new delivery id that the data layer gives.
    ''' </summary>
    Public Function CrearEntrega(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal oAuditValues As Object()) As Integer

        Dim sIdentificadorNuevaEntrega As Number
        Try


            Dim iIdEntrega As Integer

            iIdEntrega = m_oEstructuraDocBBDD.CrearEntrega(dbTrans, iIdExpediente, iIdDocumento, oAuditValues)

            Return iIdEntrega
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Creates a delivery outside any transaction and records the given user name as its audit
    ''' value.
    ''' </summary>
    Public Function CrearEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String) As Integer

        Try

            ' The user name is the single element of the audit array; for user "ana" the data
            ' layer receives {"ana"}.
            Dim oAuditValues() As Object = New Object() {sUsuario}
            Dim sFieldAudit As String
            Dim sValuesAudit As String
            sFieldAudit = ""
            sValuesAudit = ""
            If Audit.IsAuditColumnsPresent Then
                sFieldAudit = Audit.GetSqlInsertIntoStringForAuditColumns
                sValuesAudit = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            ' Only oAuditValues is handed on; the audit SQL fragments built above do not go to the
            ' data layer.
            Return m_oEstructuraDocBBDD.CrearEntrega(iIdExpediente, iIdDocumento, oAuditValues)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Marks the file at the given path in the structure as Disponible and returns the data layer's
    ''' integer result.
    ''' </summary>
    Public Function ArchivoValido(ByVal sRutaCompletaArchivo As String, ByVal iIdEstructura As Integer, ByVal iIdTipoArchivo As Integer) As Integer

        Try
            Return EstadoInformaticoDeArchivo(sRutaCompletaArchivo, iIdEstructura, TiposEstadosInformaticos.Disponible, iIdTipoArchivo)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Marks the file at the given path as NoSubido; the integer result of the state update is
    ''' dropped.
    ''' </summary>
    Public Sub ArchivoInvalido(ByVal sRutaCompletaArchivo As String, ByVal iIdEstructura As Integer, ByVal iIdTipoArchivo As Integer)

        Try

            EstadoInformaticoDeArchivo(sRutaCompletaArchivo, iIdEstructura, TiposEstadosInformaticos.NoSubido, iIdTipoArchivo)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Shared by ArchivoValido and ArchivoInvalido; it passes the state through to
    ''' ActualizarEstadoArchivo with the structure id first and the path second.
    ''' </summary>
    Private Function EstadoInformaticoDeArchivo(ByVal sRutaCompletaArchivo As String, ByVal iIdEstructura As Integer, ByVal iEstadoInformatico As TiposEstadosInformaticos, ByVal iIdTipoArchivo As Integer) As Integer

        Try
            Return m_oEstructuraDocBBDD.ActualizarEstadoArchivo(iIdEstructura, sRutaCompletaArchivo, iEstadoInformatico, iIdTipoArchivo)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Transactional overload of the state update; dbtrans goes to the data layer first, ahead of
    ''' the other arguments.
    ''' </summary>
    Private Function EstadoInformaticoDeArchivo(ByVal dbtrans As IDbTransaction, ByVal sRutaCompletaArchivo As String, ByVal iIdEstructura As Integer, ByVal iEstadoInformatico As TiposEstadosInformaticos, ByVal iIdTipoArchivo As Integer) As Integer

        Try
            Return m_oEstructuraDocBBDD.ActualizarEstadoArchivo(dbtrans, iIdEstructura, sRutaCompletaArchivo, iEstadoInformatico, iIdTipoArchivo)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Copies the file on disk first, then saves its new location in the database as a path
    ''' relative to the remote document root.
    ''' </summary>
    Public Sub MoverArchivo(ByVal iIdArchivo As Integer, ByVal sRutaAntigua As String, ByVal sRutaNueva As String)

        Dim sValor As String

        Try

            ' If the copy throws, the database update below never runs, so the stored path keeps
            ' pointing at the old location.
            m_oEstructuraDocFich.CopiarArchivo(sRutaAntigua, sRutaNueva)


            ' With TORNERA set, the remote root is the raw "RemoteDocStructPath" setting;
            ' otherwise IOUtils resolves that setting to an absolute directory first.
            If Constantes.TORNERA Then
                ' Removes root plus "\": for a root of D:\Docs, the path D:\Docs\Exp1\a.pdf is
                ' stored as Exp1\a.pdf; a path outside the root is stored unchanged.
                sRutaNueva = sRutaNueva.Replace(ConfigurationSettings.AppSettings(EstructuraDocumental.KEY_DIRECTORIO_REMOTO) + "\", "")
            Else
                sRutaNueva = sRutaNueva.Replace(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(EstructuraDocumental.KEY_DIRECTORIO_REMOTO) + "\", "")
            End If

            ' The data layer receives the relative path, so what is stored does not depend on
            ' where the root is mounted.
            m_oEstructuraDocBBDD.MoverArchivo(iIdArchivo, sRutaNueva)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    ''' <summary>
    ''' Records, inside the caller's transaction, that the file is signed by the given signed
    ''' element, together with the audit values supplied.
    ''' </summary>
    Public Sub FirmarArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdArchivo As Integer, ByVal iIdElementoFirmado As Integer, ByVal oAuditValues As Object())

        Try

            m_oEstructuraDocBBDD.FirmarArchivo(dbTrans, iIdArchivo, iIdElementoFirmado, oAuditValues)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

#End Region

#End Region

#Region "Metodos privados"

    ''' <summary>
    ''' Looks up an id by documentation type under a parent structure; the data layer method it
    ''' calls is named for documentation type, not folder.
    ''' </summary>
    Public Function BuscarIdDeTipoCarpetaEnEstructuraPadre(ByVal dbtrans As IDbTransaction, ByVal iIdEstructuraPadre As Integer, ByVal iIdDocumentacion As Integer) As Integer

        Try
            Return m_oEstructuraDocBBDD.BuscarIdDeTipoDocumentacionEnEstructuraPadre(dbtrans, iIdEstructuraPadre, iIdDocumentacion)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Same documentation-type lookup, scoped to the working structure of an expediente and
    ''' document.
    ''' </summary>
    Public Function BuscarIdDeTipoCarpetaEnEstructuraDeTrabajo(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdDocumentacion As Integer) As Integer

        Try
            Return m_oEstructuraDocBBDD.BuscarIdDeTipoDocumentacionEnEstructuraDeTrabajo(dbtrans, iIdExpediente, iIdDocumento, iIdDocumentacion)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Builds a ShowText element whose seven attributes take the given strings as they are, with no
    ''' parsing or checks; the element is created by xmlDocPadre but not inserted, so the caller
    ''' must append it where it belongs.
    ''' </summary>
    Private Function CrearNodoDeTexto(ByVal xmlDocPadre As XmlDocument, ByVal sTexto As String, ByVal sTipoLetra As String, ByVal sTamanioLetra As String, ByVal sColor As String, ByVal sPosX As String, ByVal sPosY As String, ByVal sRotacion As String) As XmlElement
        Dim xmlElementoPrincipal As XmlElement

        Try

            'Creamos un elemento principal llamado <ShowText>
            xmlElementoPrincipal = xmlDocPadre.CreateElement("ShowText")

            'Le creamos sus atributos:
            'Creamos el atributo 'Text', que indica el texto que mostrará.
            Dim xmlAtributoTexto As XmlAttribute = xmlDocPadre.CreateAttribute("Text")
            xmlAtributoTexto.Value = sTexto
            'Creamos el atributo 'FontFace', que indica el tipo de letra que mostrará.
            xmlElementoPrincipal.Attributes.Append(xmlAtributoTexto)

            Dim xmlAtributoTipoLetra As XmlAttribute = xmlDocPadre.CreateAttribute("FontFace")
            xmlAtributoTipoLetra.Value = sTipoLetra
            xmlElementoPrincipal.Attributes.Append(xmlAtributoTipoLetra)
            'Creamos el atributo 'FontSize', que indica el tamaño en puntos de la letra.
            Dim xmlAtributoTamanioLetra As XmlAttribute = xmlDocPadre.CreateAttribute("FontSize")
            xmlAtributoTamanioLetra.Value = sTamanioLetra
            xmlElementoPrincipal.Attributes.Append(xmlAtributoTamanioLetra)

            'Creamos el atributo 'Color' que indica el color en hexadecimal del texto
            Dim xmlAtributoColor As XmlAttribute = xmlDocPadre.CreateAttribute("Color")
            xmlAtributoColor.Value = sColor
            xmlElementoPrincipal.Attributes.Append(xmlAtributoColor)

            'Creamos el atributo 'X' que identifica la posición horizontal del texto
            Dim xmlAtributoPosX As XmlAttribute = xmlDocPadre.CreateAttribute("X")
            xmlAtributoPosX.Value = sPosX
            xmlElementoPrincipal.Attributes.Append(xmlAtributoPosX)

            'Creamos el atributo 'Y' que identifica la posición vertical del texto
            Dim xmlAtributoPosY As XmlAttribute = xmlDocPadre.CreateAttribute("Y")
            xmlAtributoPosY.Value = sPosY
            xmlElementoPrincipal.Attributes.Append(xmlAtributoPosY)

            'Creamos el atributo 'Rotation' que indica la rotación del texto.
            Dim xmlAtributoRotacion As XmlAttribute = xmlDocPadre.CreateAttribute("Rotation")
            xmlAtributoRotacion.Value = sRotacion
            xmlElementoPrincipal.Attributes.Append(xmlAtributoRotacion)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

        ' Reached only when no exception was raised, so callers never get an element with some
        ' attributes missing.
        Return xmlElementoPrincipal
    End Function

    ''' <summary>
    ''' Builds a repeated label text for cross-label marking; the loop runs ten times (0 To 9).
    ''' </summary>
    Private Function CrearTextoEtiquetasCruzadas(ByVal sTextoEtiqueta As String) As String
        Dim oSB As StringBuilder

        Try

            oSB = New StringBuilder()

            For i = 0 To 9
                ' For a label "X", each pass adds "ENTIDAD EJEMPLO - X - %DATE% ### ", so the
                ' result is that string ten times over; %DATE% is written literally and is not
                ' replaced here.
                oSB.Append("ENTIDAD EJEMPLO - ")
                oSB.Append(sTextoEtiqueta)
                oSB.Append(" - %DATE% ### ")
            Next

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

        Return oSB.ToString()
    End Function

#End Region

#Region "Métodos 'dataset'"

#Region "Archivo"

    ''' <summary>
    ''' Returns the files of an expediente as a DataSet, read inside the caller's transaction.
    ''' </summary>
    Public Function DameArchivosExpediente(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer) As DataSet

        Try
            Return m_oEstructuraDocBBDD.DameArchivosExpediente(dbtrans, iIdExpediente)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Returns the files of one document of an expediente, read inside the caller's transaction.
    ''' </summary>
    Public Function DameArchivosDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet

        Try
            Return m_oEstructuraDocBBDD.DameArchivosDocumento(dbtrans, iIdExpediente, iIdDocumento)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Overload that calls the data layer with Nothing as the transaction, so the read stands on
    ''' its own.
    ''' </summary>
    Public Function DameArchivosExpediente(ByVal iIdExpediente As Integer) As DataSet

        Try

            Return m_oEstructuraDocBBDD.DameArchivosExpediente(Nothing, iIdExpediente)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Esta función devuelve la última fecha de modificación de un fichero.
    ''' </summary>
    ''' <param name="sRutaFichero">Ruta al fichero cuya fecha queremos obtener.</param>
    ''' <returns>Última fecha de modificación del fichero que le hemos pasado por parámetro.</returns>
    ''' <remarks>Hemos puesto la fecha de modificación del fichero porque en el ejemplo en el que la fecha de creación
    ''' es anterior a la de modificación, la fecha de creación no corresponde a la fecha real de creación del fichero, si no
    ''' a la del ordenador desde el que se creó; en cambio, la fecha de modificación, siempre señala la fecha en la que se crea
    ''' al ser en nuestro caso, una carpeta de almacenamiento de files, LO ÚNICO que trabaja con estos es WorkFlow y el sistema
    ''' de carga de files, en el que se usan CREATE.</remarks>
    Public Function DameFechaUltimaModificacionFichero(ByVal sRutaFichero As String) As Object
        ' Delegates to the file layer; the date comes back typed as Object, not Date.
        Try

            Return m_oEstructuraDocFich.DameFechaUltimaModificacionFichero(sRutaFichero)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Devuelve el tamaño en bytes de un fichero. Esta permitido pasandole rutas remotas.
    ''' </summary>
    ''' <param name="sPathFile">Ruta al fichero del que queremos obtener su tamaño. NotNull.</param>
    ''' <returns>Tamaño en bytes del fichero.</returns>
    Public Function GetSizeFile(ByVal sPathFile As String) As Long
        Dim sResult As String
        Try
            ' The size in bytes is read through IOUtils.GetSize, not through the file layer used
            ' by the other file methods.
            Return Generic.ServiceComponents.IOUtils.GetSize(sPathFile)
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
#End Region

#Region "estructuras"
    ''' <summary>
    ''' Dame la tabla de estructuras de archivo de una entrega
    ''' </summary>
    ''' <param name="iIdExpediente">ID del expediente</param>
    ''' <param name="iIdTrabajo">ID del trabajo</param>
    ''' <param name="iIdEstructura">Id de la entrega</param>
    ''' <returns>Dataset con la información requerida</returns>
    ''' <remarks>Devuelve tiene que estar abierto o cerrado y no puede estar borrado</remarks>
    Public Function DameInfoEstructuraArchivo(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructura As Integer) As DataSet

        ' Hands the expediente, work and structure ids to the data layer, which returns the
        ' matching structure rows as a DataSet.
        Try
            Return m_oEstructuraDocBBDD.DameInfoEstructuraArchivo(iIdExpediente, iIdTrabajo, iIdEstructura)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Returns, for one delivery's structure id, the DataSet of files removed in that delivery.
    ''' </summary>
    Public Function DameEstructuraDocumentalArchivosEliminadosEnEntrega(ByVal iIdEstructura As Integer) As DataSet

        Try
            Return m_oEstructuraDocBBDD.DameEstructuraDocumentalArchivosEliminadosEnEntrega(iIdEstructura)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function
#End Region

#End Region

#Region "Config"

    ''' <summary>
    ''' Temporary working folder, read from the "DirectorySincTemp" setting and resolved to an
    ''' absolute directory by IOUtils.
    ''' </summary>
    Public Function DameRutaBaseEstructuraDocumentalDirectorioTemporal() As String
        Try

            Return IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DirectorySincTemp")

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Cache folder for structures, read from the "DirectoryCache" setting and resolved to an
    ''' absolute directory in the same way.
    ''' </summary>
    Public Function DameRutaBaseCacheadoEstructuras() As String
        Try

            Return IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DirectoryCache")

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region

End Class
