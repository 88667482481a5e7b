' Builds PDF compendia of a document's delivered folder structure in a cache directory and returns
' their size, and exposes read methods over the structure stored in the database.
' CreaEstructuraCacheada finds the last delivery, picks the source folder from the record's
' archive, and asks PdfManager for a review or an export compendium depending on whether a visado
' date exists; review copies are then stamped. The read methods delegate to the
' EstructuraDocumentalBBDD instance created in the constructor, some of them inside a caller's
' transaction. Public members share one error pattern: a LogSavedException passes through
' unchanged, and any other exception is logged once and replaced by a new LogSavedException. The
' class derives from MarshalByRefObject, so remoting clients use an instance by reference rather
' than by copy.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.Mail
Imports System.Configuration

Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
'En el espacio de nombres System.Drawing.Text están los puestos
'a disposición Objetos para el manejo de tipos de letra
Imports System.Drawing.Text
Imports System.Web

Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Net.Mail

Imports Generic.Databases
Imports Generic.Log
Imports Generic.ServiceComponents
Imports Generic.WorkFlow
Imports System.Runtime.Remoting.Lifetime

Imports Generic.Log.Server
Imports Generic.Databases.Database
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.Resources


Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject


    ' MIGRACIÓN ITEXTSHARP.
    Private Const KEY_ACTIVAR_LICENCIA_PDFMERGESTAMP As String = "ActivarLicenciaPdfMergeStamp"
    ''' <summary>
    ''' Configuration key names: each constant is the name looked up in the settings, not the
    ''' setting's value.
    ''' </summary>
    Private Const KEY_LICENCIA_PDFMERGESTAMP As String = "LicenciaPdfMergeStamp"

    ''' <summary>
    ''' Another settings key name; only the key is held here, and the prefix itself lives in
    ''' configuration.
    ''' </summary>
    Private Const KEY_PREFIJO_DECLARACION_COMPATIBILIDAD As String = "PrefijoDeclaracionCompatibilidad"

    'Nombre del Nodo de titulo del insertar Indice 
    Const NOMBRE_NODO_TITULO As String = "TITULO"
    ' Constante de Nombre del Nodo de carpeta
    Const NOMBRE_NODO_ESTRUCTURA As String = "ESTRUCTURA"
    '' Constante de Nombre del Nodo de documento
    ' Constante de Nombre del Nodo de Borrado

    '''''''''''''''''''''''''''''''''''''''
    ' ATRIBUTOS DE LAS CARPETAS
    '''''''''''''''''''''''''''''''''''''''
    ' Constante del atributo  Id //Sólo para los renombradores

    ' Constante del atributo IDDOCUMENTACION//Sólo para los renombradores
    Const NOMBRE_ATRIBUTO_ID_DOCUMENTACION As String = "IDDOCUMENTACION"

    ' Constante de atributo TIPO
    Const NOMBRE_ATRIBUTO_ID_TIPO_ESTRUCUTRA As String = "TIPO"

    ' Constante de atributo CrearID
    Const NOMBRE_ATRIBUTO_CREAR_ID_ARCHIVO As String = "CREARIDARCHIVO"

    ' Constante de atributo VERIFICADO
    Const NOMBRE_ATRIBUTO_ESTATUS_VERIFICADO As String = "VERIFICADO"

    'Constante de atributo Envio completo

    'Constante de atributo ORDEN
    Const NOMBRE_ATRIBUTO_ORDEN As String = "ORDEN"

    ' Constante de atributo FIRMA
    Const NOMBRE_ATRIBUTO_FIRMA As String = "FIRMAARCHIVO"

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' ATRIBUTOS DE ESTRUCTURAS IMPORTADAS DESDE VERSIONES ANTERIORES, ESTRUCTURAS REIMPORTADAS
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Constante de atributo IDESTRUCTURAORIGINAL
    Const NOMBRE_ATRIBUTO_ID_ESTRUCTURA_ORIGINAL As String = "IDESTRUCTURAORIGINAL"
    ' Constante de atributo IDESTRUCTURAORIGINALENENTREGAACTUAL
    Const NOMBRE_ATRIBUTO_ID_ESTRUCTURA_ORIGINAL_EN_ENTREGA_ACTUAL As String = "IDESTRUCTURAORIGINALENENTREGAACTUAL"

    ' Constante de atributo IDTIPOACCION

    ' Constante de atributo IDESTRUCTURAANTERIOR

    ' Constante de atributo IMPORTADAVERSIONPROCEDENCIA
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' ATRIBUTOS DE ESTRUCTURAS PARA EL CASO DE TREMITS 
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    'Constante de atributo IDFASE
    Const NOMBRE_ATRIBUTO_ID_FASE As String = "IDFASE"


    'Constante de atributo IDGRUPO DOCUMENTAL
    Const NOMBRE_ATRIBUTO_ID_GRUPO_DOCUMENTAL As String = "IDGRUPODOCUMENTAL"
    'Constante de atributo Id Elemento firmado
    Const NOMBRE_ATRIBUTO_ID_ELEMENTO_FIRMADO As String = "IDELEMENTOFIRMADO"

    ''''''
    'ATRIBUTOS IMPORTANES PARA EL MANEJO DEL BACKGROUND DEL PDF
    ' Constante de atributo SELLOBACKGROUND
    Const NOMBRE_ATRIBUTO_SELLO_BACKGROUND As String = "SELLOBACKGROUND"

    ' Constante de atributo NOMBREENTREGA

    ''''''''''
    ' OTRAS CONSTANTES

    Const EXTENSION_BACK_FILES As String = ".back"

    ''' <summary>
    ''' WithEvents lets methods of this partial class handle events raised by the database helper
    ''' through Handles clauses. The constructor assigns the field, so it is never Nothing on a
    ''' constructed instance.
    ''' </summary>
    Private WithEvents m_oEstructuraDocBBDD As EstructuraDocumentalBBDD

    ''' <summary>
    ''' File-side helper; SeparadorDirectorio reads from it, so that property depends on the
    ''' constructor having succeeded.
    ''' </summary>
    Private m_oEstructuraDocFich As EstructuraDocumentalFicheros

    ''' <summary>
    ''' User name recorded when the PDF index is created by the system rather than by a person.
    ''' </summary>
    Private Const USUARIO_CREA_INDICE_PDF As String = "Admin"

    ''' <summary>
    ''' Public, so other components can split or join stored signature lists with the same
    ''' character.
    ''' </summary>
    Public Const SEPARADOR_FIRMAS As String = "|"
    ''' <summary>
    ''' Public separator between a certificate and its signature inside one entry. It is distinct
    ''' from SEPARADOR_FIRMAS, so an entry splits cleanly once the list has been split on "|".
    ''' </summary>
    Public Const SEPARADOR_CERTIFICADO_Y_FIRMA As String = "$"
    ''' <summary>
    ''' Configuration key names, not paths; the actual directories are read from the settings.
    ''' </summary>
    Const KEY_RUTA_SELLOS As String = "RutaSellos"
    Const KEY_DIRECTORIO_CE_WEB_TEMP As String = "DirectoryCEWEBTemp"
    ''' <summary>
    ''' Layout values for drawing the PDF index. They are instance fields rather than constants, so
    ''' each instance keeps its own copy and its own current drawing position.
    ''' </summary>
    Private bodyTop As Single = 40



    Private Necesario As Integer = 80
    ''' <summary>
    ''' Drawing cursor; code that writes index entries advances it, so its value depends on what was
    ''' written before on the same instance.
    ''' </summary>
    Private currentY As Single = 0
    Private currentX As Integer = 0
    ''' <summary>
    ''' Indent per entry kind: folders at 25, files at 35, subfolders at 40 and files inside
    ''' subfolders at 50, so deeper entries start further right.
    ''' </summary>
    Private currentXFolder As Integer = 25
    Private currentXFile As Integer = 35
    Private currentXSubFolder As Integer = 40
    Private currentXFileFromSubFolder As Integer = 50
    Private TamPiePagina As Integer = 8
    Private TamLetraLink As Integer = 10
    Private TamLetraLabel As Integer = 11
    Private TamLetraLabelCarpeta As Integer = 12
    Private TamLetraTitulo As Integer = 12
    Private TamLetraTituloInicio As Integer = 15
    Private TamLetraElementoTitulo As Integer = 11
    Private TamLetraTextArea As Integer = 12
    Private TamLetraTextAreaDatosExp As Integer = 10
    Private WidthElemento As Integer = 504
    Private HeightElemento As Integer = 13
    Private HeightElementoFolder As Integer = 16
    Private HeightElementoImagen As Integer = 15
    Private WidthGeneral As Integer = 504
    Private RutaImagenTortafen As String
    ''' <summary>
    ''' Per-instance state holders. Because they live on the object, two calls that use them at the
    ''' same time on one remoting instance would share them.
    ''' </summary>
    Private m_dSetInfoDocumento As New DataSet
    Private m_iIdEstructuraEntrega As Integer
    Private m_sNombrePDF As String
    Private m_sNombreCarpetaIndice As String
    Private dSetConfigCert As New DataSet

    ' Constructor de la clase
    Public Sub New()

        ' The two helpers are created before anything else; every other member relies on them
        ' being present.
        Try

            ' If either constructor throws, no instance is produced, so a half-built object is
            ' never returned.
            Me.m_oEstructuraDocBBDD = New EstructuraDocumentalBBDD
            Me.m_oEstructuraDocFich = New EstructuraDocumentalFicheros


        Catch ex As LogSavedException

            ' Already logged further down, so it is rethrown as is to avoid a second log entry.
            Throw ex

        Catch ex As Exception

            ' Unexpected errors are written to the log once and replaced by LogSavedException,
            ' which tells callers that logging has already happened.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Read-only pass-through to the file helper, wrapped in the class's usual log-once error
    ''' handling.
    ''' </summary>
    Public ReadOnly Property SeparadorDirectorio() As String
        Get
            Try
                Return Me.m_oEstructuraDocFich.SeparadorDirectorio
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex)

                Throw New LogSavedException
            End Try
        End Get
    End Property


    ' 13/04/2018 INCIDENCIA 3192. Devuelve el tamaño de una carpeta para actualizar la capacidad compartida.
    Public Function CreaEstructuraCacheada(ByVal sCodigoExpediente As String, ByVal iDocumento As Integer, ByVal sEntrega As String) As Long

        ' Shortest overload: it checks the revised state (True) and never overwrites an existing
        ' cached PDF (False).
        Try
            Return Me.CreaEstructuraCacheada(sCodigoExpediente, iDocumento, sEntrega, True, False)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Function

    Public Function CreaEstructuraCacheada(ByVal sCodigoExpediente As String, ByVal iDocumento As Integer, ByVal sEntrega As String, ByVal bComprobar As Boolean) As Long

        ' Same as above but lets the caller choose the revised check; overwriting stays off.
        Try
            Return Me.CreaEstructuraCacheada(sCodigoExpediente, iDocumento, sEntrega, bComprobar, False)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Function

    ' 03/01/2011. Devuelve el tamaño de una carpeta para actualizar la capacidad compartida.
    Public Function CreaEstructuraCacheada(ByVal sCodigoExpediente As String, ByVal iDocumento As Integer, ByVal sEntrega As String, _
                                           ByVal bComprobarRevisado As Boolean, ByVal bSobreEscribir As Boolean) As Long
        Dim iIdExpediente As Integer
        Dim sRutaCache As String
        Dim sRutaBackupUltimaEntrega As String
        Dim sRutaAlmacen As String                                    ' Ruta donde está el archivo
        Dim iNumEntrega As Integer
        Dim aParams() As Object = Nothing
        Dim oTituloDoc As Documento
        Dim sTituloDoc As String
        Dim flSize As Long = 0
        ' Local that is never assigned in this method, so it keeps its default value False.
        Dim MoverDeCarpetaStaging As Boolean
        Dim Pdf As PdfManager

        Try
            ' Base directories come from helpers and configuration; each must resolve before any
            ' path is built.
            sRutaAlmacen = DameRutaBaseEstructuraDocumental()
            sRutaCache = Me.DameRutaBaseCacheadoEstructuras()
            sRutaBackupUltimaEntrega = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocStructPathBackupUltimaEntrega")

            ' Both the document folder and the target PDF must resolve inside the cache root. This
            ' rejects codes or delivery names containing ".." or rooted segments before any file
            ' is touched.
            If Not EstaDentroDeCarpeta(sRutaCache, sRutaCache + "\" + sCodigoExpediente + "\" & iDocumento) OrElse _
               Not EstaDentroDeCarpeta(sRutaCache, sRutaCache + "\" + sCodigoExpediente + "\" & iDocumento & "\" + sEntrega + "\" + sEntrega + ".pdf") Then
                ' Rejected input becomes an ArgumentException, which the outer handler logs and
                ' turns into a LogSavedException.
                Throw New ArgumentException("La ruta del compendio no pertenece a la carpeta de cache.")
            End If

            ' Creando compendio en cache
            If System.IO.File.Exists(sRutaCache + "\" + sCodigoExpediente + "\" & iDocumento & "\" + sEntrega + "\" + sEntrega + ".pdf") = False Or bSobreEscribir = True Then
                ' The compendium is regenerated when it is missing or when the caller asked to
                ' overwrite. Otherwise the existing file is kept and only its size is read further
                ' down.
                Dim oExp As Expediente = New Expediente


                ' Borrando compendio anterior de cache
                If System.IO.File.Exists(sRutaCache + "\" + sCodigoExpediente + "\" & iDocumento & "\" + sEntrega + "\" + sEntrega + ".pdf") = True Then
                    ' The old PDF is removed first, so a generation that fails later leaves no
                    ' stale file behind.
                    System.IO.File.Delete(sRutaCache + "\" + sCodigoExpediente + "\" & iDocumento & "\" + sEntrega + "\" + sEntrega + ".pdf")
                End If


                ' Resolves the numeric id from the code; the steps below work with ids only.
                iIdExpediente = oExp.GetIdExpedienteCodigo(sCodigoExpediente)
                ' Traemos la última entrega realizada.
                BuscarUltimaEntrega(iIdExpediente, iDocumento, aParams)
                ' BuscarUltimaEntrega fills aParams. Element 0 carries the delivery number through
                ' .value, and element 1 the delivery name.
                iNumEntrega = aParams(0).value
                ' From here on sEntrega holds the stored last delivery rather than the argument,
                ' so every later path, including the size lookup, uses that name.
                sEntrega = aParams(1)


                ' The Documento object gives the title and is reused below for the approval and
                ' visado checks.
                oTituloDoc = New Documento
                sTituloDoc = oTituloDoc.DameTituloDeDocumento(iIdExpediente, iDocumento)
                ' Si es documentación aprobada ya no hay que comprobar el estado de revisada.
                If (oTituloDoc.ComprobarEstados(iIdExpediente, iDocumento, Constantes.EstadosDocumento.AprobadoTecnico)) Then
                    bComprobarRevisado = False
                End If
                ' Creamos compendio del documento.

                LogServer.SaveEventInLogFile("Creando  " + sRutaCache + "\" + sCodigoExpediente + "\" & iDocumento & _
                                             "\" + sEntrega)

                ' Ejemplo: 1/2 Nombre Documento
                Dim sRutaInclu As String
                ' sRuta is the folder the compendium is built from; rutaDestino is where
                ' PdfManager writes its output.
                Dim sRuta As String
                Dim rutaDestino As String
                Dim FechaFirma As DateTime
                Dim ServFirmadorSello As TortafenWSEstampadorSelloNuevo.Service
                Dim dTFirmasCertificados As DataTable

                Dim rutarelativa6 As String = ""
                Dim tituloDocumental As String
                ' Title shown in the compendium, for example "EXP1\3  Memoria" for code EXP1,
                ' document 3 and title Memoria.
                tituloDocumental = sCodigoExpediente & "\" & iDocumento.ToString & "  " & sTituloDoc


                ' Destination built from the DirectoryCache setting plus code, document and
                ' delivery.
                rutaDestino = ConfigurationSettings.AppSettings.Item(("DirectoryCache")) & "\" & sCodigoExpediente & "\" & iDocumento & "\" & sEntrega


                ' Since MoverDeCarpetaStaging stays False, this branch runs: the source folder is
                ' found through the document's archive record.
                If Not MoverDeCarpetaStaging Then

                    ' INCIDENCIA 2478. Las firmas se obtienen del último archivo al que pertenecen.
                    Dim dtUltimasEntregas As DataTable = DameArchivosExpediente(Nothing, iIdExpediente).Tables(0)

                    ' Only the first returned row is used. With no rows, the relative path stays
                    ' "" and Path.Combine returns the store root unchanged.
                    If dtUltimasEntregas.Rows.Count > 0 Then

                        rutarelativa6 = DamerutaAlmacenArchivo(dtUltimasEntregas.Rows(0)("id_archivo"))

                    End If

                    sRutaInclu = IO.Path.Combine(sRutaAlmacen, rutarelativa6)
                    ' The joined tail uses backslashes, so this path layout assumes Windows
                    ' separators.
                    sRuta = IO.Path.Combine(sRutaInclu, sCodigoExpediente & "\" & iDocumento & "\" & sEntrega)


                Else


                    sRuta = IO.Path.Combine(sRutaBackupUltimaEntrega, sCodigoExpediente & "\" & iDocumento & "\" & sEntrega)

                    bComprobarRevisado = False


                End If


                ' Reads the visado data for the document. Rows(0) requires at least one row; an
                ' empty table throws here and ends in the outer log-and-wrap handler.
                dTFirmasCertificados = oTituloDoc.ComprobarVisado(iIdExpediente, iDocumento)

                ' A null visado date means the document has not been visado yet.
                If Not dTFirmasCertificados.Rows(0)("fecha_visado") Is System.DBNull.Value Then

                    ' The stored date is used as a flag below, not written into the PDF.
                    FechaFirma = CType(dTFirmasCertificados.Rows(0)("fecha_visado"), DateTime)


                Else

                    ' Nothing for a DateTime is its default value, equal to New DateTime, which is
                    ' what the checks below compare against.
                    FechaFirma = Nothing

                End If
                ' Created per call and released in Finally, so no PDF state carries over between
                ' calls.
                Pdf = New PdfManager
                If ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                Else
                    ' MIGRACIÓN ITEXTSHARP.
                    If FechaFirma.Equals(New DateTime) Then
                        ' No visado date: builds a review compendium from the source folder, and
                        ' bComprobarRevisado is passed through after the overrides above.
                        Pdf.GenerarCompendioParaRevisar(iIdExpediente, _
                                                           iDocumento, _
                                                           iNumEntrega, _
                                                           tituloDocumental, _
                                                           sRuta, _
                                                           rutaDestino, bComprobarRevisado)
                    Else

                        ' Visado documents take the export path; the destination folder is created
                        ' first, presumably because the export generator writes straight into it.
                        If System.IO.Directory.Exists(rutaDestino) = False Then System.IO.Directory.CreateDirectory(rutaDestino)

                        ' The code and document are joined as "EXP1,3" and passed as a single
                        ' argument.
                        Pdf.GenerarCompendioParaExportar(iIdExpediente, _
                                                           iDocumento, _
                                                           iNumEntrega, _
                                                           rutaDestino, _
                                                           sTituloDoc, _
                                                           String.Concat(sCodigoExpediente, ",", iDocumento.ToString), _
                                                           sEntrega, False, "", True)
                    End If
                End If  'if de traza

                ' Any failure of the stamping call is logged here and ends as a
                ' LogSavedException, so no size is reported for an unstamped file.
                Try
                    ' The stamp is applied to the final cache file, not to rutaDestino as built
                    ' earlier.
                    rutaDestino = sRutaCache + "\" + sCodigoExpediente + "\" & iDocumento & "\" + sEntrega + "\" + sEntrega + ".pdf"

                    ' Only review compendia (no visado date) are stamped; visado documents keep
                    ' the PDF exactly as exported.
                    If FechaFirma.Equals(New DateTime) Then
                        ' A new web service proxy is created for each call, so no connection state
                        ' is kept on the instance.
                        ServFirmadorSello = New TortafenWSEstampadorSelloNuevo.Service()
                        ' Signs the file in place, with the current time as the stamp time; the
                        ' literal arguments are passed through unchanged.
                        ServFirmadorSello.FirmarArchivoNuevoSello(rutaDestino, "", "", "", True, False, True, False, False, 4, "ADxxxxxxxxxx", Now)

                    Else


                    End If
                Catch ex As Exception
                    ' A stamping failure is logged here and becomes a LogSavedException, so the
                    ' outer handler rethrows it without logging it again.
                    LogServer.SaveErrorInLogFile(ex)
                    Throw New LogSavedException
                End Try

            End If

            ' Also runs when no regeneration happened, so callers get the size of the existing
            ' cached file; when the file is absent the result stays 0.
            If System.IO.File.Exists(sRutaCache + "\" + sCodigoExpediente + "\" & iDocumento & "\" + sEntrega + "\" + sEntrega + ".pdf") Then
                ' The size is used to update the shared capacity, so it must match the file that
                ' is actually stored.
                flSize = IOUtils.GetSize(sRutaCache + "\" + sCodigoExpediente + "\" & iDocumento & "\" + sEntrega + "\" + sEntrega + ".pdf")
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Cleared in every outcome; the manager is not reused after the method returns.
            Pdf = Nothing
        End Try

        ' Reached only on success; every error path throws before this point.
        Return flSize

    End Function

    ''' <summary>
    ''' Containment test on normalized paths. For example, base C:\cache and path C:\cache\..\x
    ''' resolve to C:\cache\ and C:\x, so the result is False.
    ''' </summary>
    Private Shared Function EstaDentroDeCarpeta(ByVal sRutaBase As String, ByVal sRuta As String) As Boolean
        ' GetFullPath collapses "." and ".." segments, so the test compares real locations rather
        ' than raw text.
        Dim sBase As String = IO.Path.GetFullPath(sRutaBase + "\")
        ' The trailing separator keeps a sibling such as C:\cache2 from matching the prefix
        ' C:\cache.
        If Not sBase.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then
            sBase &= IO.Path.DirectorySeparatorChar
        End If
        ' The comparison ignores case, in line with Windows path rules.
        Return IO.Path.GetFullPath(sRuta).StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Returns a table named EstructurasACachear for a single entity. The age in days is turned
    ''' into a cutoff date before the query runs.
    ''' </summary>
    Public Function DameCarpetasACachear(ByVal iEntidadUsuario As Integer, ByVal iDiasAntiguedad As Integer) As DataSet
        Dim dCmd As IDbCommand
        Dim iDiasDiferencia As Integer
        Dim DSetEstructuras As DataSet

        Try
            DSetEstructuras = New DataSet
            ' An age of 30 gives -30, so the cutoff becomes Now minus 30 days.
            iDiasDiferencia = -1 * iDiasAntiguedad
            dCmd = Consultas.dbCmdSelectRutasCarpetasACachear(iEntidadUsuario, Now.AddDays(iDiasDiferencia))
            ' The query runs against the connection registered as DBCentral.
            Database.Item("DBCentral").GetDataSetFromQuery(dCmd, DSetEstructuras, "EstructurasACachear")
            Return DSetEstructuras

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The value to return was already taken when Return ran, so clearing the local here
            ' does not affect what the caller receives.
            DSetEstructuras = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same as the entity-id overload, but the query receives the entities as one string, so
    ''' several can be handled in one call.
    ''' </summary>
    Public Function DameCarpetasACachear(ByVal sEntidades As String, ByVal iDiasAntiguedad As Integer) As DataSet
        Dim dCmd As IDbCommand
        Dim iDiasDiferencia As Integer
        Dim DSetEstructuras As DataSet

        Try
            DSetEstructuras = New DataSet
            ' Same cutoff rule: 7 days gives Now.AddDays(-7).
            iDiasDiferencia = -1 * iDiasAntiguedad
            dCmd = Consultas.dbCmdSelectRutasCarpetasACachear(sEntidades, Now.AddDays(iDiasDiferencia))
            Database.Item("DBCentral").GetDataSetFromQuery(dCmd, DSetEstructuras, "EstructurasACachear")
            Return DSetEstructuras

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Only clears the local variable; the dataset has already been handed to the caller.
            DSetEstructuras = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Devuelve la entrega de la última carpeta realizada.
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DameUltimaEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As String
        ' Returns the stored last delivery name for an expediente and document.
        Dim sEntrega As String

        Try

            ' A separate database helper is created here instead of the shared field; it is used
            ' only for this single lookup.
            Dim oEstructDoc As New EstructuraDocumentalBBDD
            sEntrega = oEstructDoc.BuscarUltimaEntrega(iIdExpediente, iIdDocumento)
            Return sEntrega

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Builds the export compendium into sPath through PdfManager, optionally one compendium per
    ''' folder.
    ''' </summary>
    Public Function GetCompendioTorneRa(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstructuraCarpeta As Integer, ByVal sCarpeta As String, ByVal sCodigoDocumento As String, ByVal sDocTitulo As String, ByVal sPath As String, Optional ByVal bGenerarCompendioPorCarpeta As Boolean = False) As Byte()
        Dim bytefile() As Byte

        Try
            Dim pdf As PdfManager
            pdf = New PdfManager
            ' Same export call as in CreaEstructuraCacheada, but the folder id, the target path
            ' and the folder name all come from the caller.
            pdf.GenerarCompendioParaExportar(iIdExpediente, iIdDocumento, iIdEstructuraCarpeta, sPath, sDocTitulo, sCodigoDocumento, sCarpeta, bGenerarCompendioPorCarpeta, "", True)

        Catch PathTooLongException As PathTooLongException
            ' Path-length errors are rethrown without logging or wrapping, so callers can tell
            ' them apart from other failures.
            Throw PathTooLongException

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return bytefile

    End Function
    ''' <summary>
    ''' Devuelve todas las carpetas, subcarpetas y archivos de un documento que se deben visar
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente del documento</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <returns>Todos los datos de las carpetas, subcarpetas y archivos por visar  </returns>
    ''' <remarks></remarks>
    Public Function DameEstructuraAVisar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        ' Reads the documentation pending visado, with no caller transaction.
        Dim dsEstructDoc As DataSet

        Try
            dsEstructDoc = Me.m_oEstructuraDocBBDD.DameEstructuraDocumentalAVisar(iIdExpediente, iIdDocumento)
            Return dsEstructDoc

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Devuelve todas las carpetas, subcarpetas y archivos de un documento que se deben visar
    ''' </summary>
    ''' <param name="dbTrans">transaccion</param>
    ''' <param name="iIdExpediente">Identificador del expediente del documento</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <returns>Todos los datos de las carpetas, subcarpetas y archivos por visar  </returns>
    ''' <remarks></remarks>
    Public Function DameEstructuraAVisar(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, _
                                         ByVal iIdDocumento As Integer, ByVal iIdEstructuraCarpetaInicial As Integer) As DataSet
        Dim dsEstructDoc As DataSet

        Try
            ' Transactional variant limited to a starting folder id, so the read sees the caller's
            ' uncommitted changes.
            dsEstructDoc = Me.m_oEstructuraDocBBDD.DameEstructuraDocumentalAVisar(dbTrans, iIdExpediente, iIdDocumento, _
                                                                                  iIdEstructuraCarpetaInicial)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return dsEstructDoc
    End Function

    Public Function DameEstructuraAFirmar(ByVal iIdEstructuraCarpeta As Integer) As DataSet
        Dim dsEstructDoc As DataSet

        Try
            ' Passes Nothing as the transaction, so the read runs outside any caller transaction.
            dsEstructDoc = Me.m_oEstructuraDocBBDD.DameEstructuraDocumentalAFirmar(Nothing, iIdEstructuraCarpeta)
            Return dsEstructDoc

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    Public Function DameEstructuraAFirmar(ByVal dbtrans As IDbTransaction, ByVal iIdEstructuraCarpeta As Integer) As DataSet
        Dim dsEstructDoc As DataSet

        Try
            ' Same read, but inside the caller's transaction.
            dsEstructDoc = Me.m_oEstructuraDocBBDD.DameEstructuraDocumentalAFirmar(dbtrans, iIdEstructuraCarpeta)
            Return dsEstructDoc

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Function DameNumeroEntregas(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Dim dSetEntregas As DataSet

        Try
            ' Number of deliveries, counted inside the caller's transaction.
            Return Me.m_oEstructuraDocBBDD.DameNumeroEntregas(dbtrans, iIdExpediente, iIdDocumento)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Function bDimeSihayEstructuraDocumentalAVisar(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Dim bHay As Boolean

        Try
            ' Cheaper yes/no version of DameEstructuraAVisar for the same expediente and document.
            bHay = Me.m_oEstructuraDocBBDD.bDimeSiHayEstructuraDocumentalAVisar(dbtrans, iIdExpediente, iIdDocumento)
            Return bHay

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Function DameEstructuraAVisar(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dsEstructDoc As DataSet

        Try
            ' Three-argument transactional variant with no starting folder.
            dsEstructDoc = Me.m_oEstructuraDocBBDD.DameEstructuraDocumentalAVisar(dbTrans, iIdExpediente, iIdDocumento)
            Return dsEstructDoc

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ' El campo descripcion_es de la tabla servicio_carpetas_doc se hereda al campo descripcionfase de la tabla
    ' carpetasdedocumento en el momento de la creación del documento y se actualiza si se modifica en el trámite y no da
    ' error de entrada en estado al trámite.
    ''' <summary>
    ''' Devuelve la estructura de un documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente del documento</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <returns>Todos los datos de las carpetas, subcarpetas y archivos por visar  </returns>
    Public Function DameEstructura(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdioma As Integer) As DataSet

        Try
            Dim dsEstructDoc As DataSet
            ' Gets the full structure; the language argument is not forwarded to the database
            ' read.
            dsEstructDoc = Me.m_oEstructuraDocBBDD.DameEstructuraDocumental(iIdExpediente, iIdDocumento)
            ' The Archivos table is passed to ComponerRutadeFichero before returning, so callers
            ' receive it after that step has run.
            ComponerRutadeFichero(dsEstructDoc.Tables("Archivos"))
            Return dsEstructDoc

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Devuelve la estructura de un documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente del documento</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <returns>Todos los datos de las carpetas, subcarpetas y archivos por visar  </returns>
    Public Function DameEstructura( _
            ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer _
                ) As DataSet

        Try

            Dim dsEstructDoc As DataSet
            ' Same steps as the overload above: read the structure, run ComponerRutadeFichero on
            ' the Archivos table, then return it.
            dsEstructDoc = Me.m_oEstructuraDocBBDD.DameEstructuraDocumental(iIdExpediente, iIdDocumento)
            ComponerRutadeFichero(dsEstructDoc.Tables("Archivos"))
            Return dsEstructDoc

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

End Class
