' Adds server-side helpers to the partial EstructuraDocumental class for recent documents, index
' PDFs, audit dates, signing-folder housekeeping and professional certificates. Queries run
' against the "DBCentral" database through command builders on Consultas and ConsultasEstructuras,
' and their results come back as named DataTables inside a DataSet. Folder locations, index names
' and switches such as ActivarTraza come from application settings. The visado certificate is
' found by building a relative path, checking that the path is registered as an archive row, and
' only then reading the file from disk. Colegiación certificates pass an id range gate and then
' ComprobarCertificadoColegiacion, and a PDF is produced only when that check finds no reason to
' refuse. Each method logs an unexpected exception once and rethrows it as LogSavedException,
' while an already-logged LogSavedException passes through unchanged.
Imports System
Imports System.Data
Imports System.Math
Imports Generic.Databases
Imports Generic.WorkFlow
Imports Generic.Log.Server
Imports Generic.Resources.Idiomas

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Seguridad

Imports Generic.Types.NumerableType

Imports System.Configuration
Imports System.IO


Imports ZipForge

Imports Generic.Log
Imports Generic.Reports
Imports Generic.ServiceComponents

Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Web.UI.Page

Imports Microsoft.VisualBasic
Imports Generic.ServiceComponents.ServiceComponentsResources
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject

#Region "Documentos Recientes / inicio torneRa "
    'Devuelve los datos de todos los archivos y documentos recibidos por el servidor para un documento dado. Se realiza el Join para obtener los tipos 
    'de documentación tanto de los documentos como de los archivos (necesarios para identificar los distintos tipos de informes disponibles).
    Public Function DameDocumentosRecientesParaInicioTorneRa(ByVal iNumExpedientesRecientes As Integer, iIdDelegacionTramite As Integer) As DataSet
        Try
            Dim dbCmd As IDbCommand
            Dim oDataSet As New DataSet


            ' The first query fills "DocumentosRecientes" using the requested count. Its
            ' id_objeto_unico_workflow values become the filter for the second query, and both
            ' tables stay in the same DataSet that is returned.
            Database.GetDatabase("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectDocumentosRecientes(iNumExpedientesRecientes), oDataSet, "DocumentosRecientes")
            Dim sIdExpedientesRecientes As String = ""
            Dim drRow As DataRow
            ' Builds a comma-separated id list. For example, rows 12, 40 and 7 give "12,40,7,",
            ' and the trailing comma is removed below.
            For Each drRow In oDataSet.Tables("DocumentosRecientes").Rows
                sIdExpedientesRecientes &= drRow.Item("id_objeto_unico_workflow") & ","
            Next

            If sIdExpedientesRecientes <> "" Then
                sIdExpedientesRecientes = sIdExpedientesRecientes.Substring(0, sIdExpedientesRecientes.Length - 1)
            Else
                ' A placeholder id keeps the list from being empty, so the second command is still
                ' built with a valid list when there are no recent items.
                sIdExpedientesRecientes = "0" 'no mostrará ningún documento
            End If

            ' The second query is scoped by the delegación and the id list built above, with both
            ' date arguments set to Date.MinValue.
            dbCmd = Consultas.dbCmdSelectDocumentosRecientesParaInicioTorneRa(Date.MinValue, Date.MinValue, iIdDelegacionTramite, sIdExpedientesRecientes)
            Database.GetDatabase("DBCentral").GetDataSetFromQuery(dbCmd, oDataSet, "Documentos")
            ' Titles are reformatted in place on the "Documentos" table before the DataSet goes
            ' back to the caller.
            FormateaTituloDocumentoSegunTipoTramite(oDataSet.Tables("Documentos"))
            Return oDataSet

        Catch ex As Generic.Log.LogSavedException
            ' Already logged further down, so it is rethrown as is to avoid logging it twice.
            Throw ex
        Catch ex As Exception
            ' Any other error is written to the log and replaced by LogSavedException, so callers
            ' only ever see that type.
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
#End Region

    '<summary>
    'Cuando se firma un archivo (se carga en struc doc..) se debe actualizar 
    'desde que usuario y cuando
    'Tambien se actualiza la estructura documental y la tabla de 
    'archivos estructura, pues se le puede a˝adir 
    'mas archivos a la carpeta actual
    '</summary>
    '<param name="dbTrans">Transacci˘n que se va a efectuar</param>
    Private Sub ActualizaFechasAuditoriaArchivo(ByVal iIdEstructura As Integer, ByVal iIdArchivo As Integer, ByVal sDate As String, ByVal dbTrans As IDbTransaction)
        Try
            Dim dbCmd As IDbCommand

            ' The three updates stamp the same date on the archivo, the estructura and their link
            ' row, and each is enlisted in dbTrans so all three commit or roll back with the
            ' caller's work. sDate goes through CDate, so a string that cannot be parsed throws
            ' and ends up as LogSavedException before any update runs.
            dbCmd = ConsultasEstructuras.dbCmdUpdateUltimaModificacionFechaArchivo(" Where Id_Archivo= " & iIdArchivo.ToString, CDate(sDate))
            dbCmd.Transaction = dbTrans
            Database.GetDatabase("DBCentral").ExecuteQuery(dbCmd)

            dbCmd = ConsultasEstructuras.dbCmdUpdateUltimaModificacionFechaEstructuraDocumental(" Where Id_estructura= " & iIdEstructura.ToString, CDate(sDate))
            dbCmd.Transaction = dbTrans
            Database.GetDatabase("DBCentral").ExecuteQuery(dbCmd)

            ' This update filters on both ids, so it touches only the link row pairing this
            ' archivo with this estructura.
            dbCmd = ConsultasEstructuras.dbCmdUpdateUltimaModificacionFechaEstructurasArchivos(" Where Id_estructura= " & iIdEstructura.ToString & " And Id_Archivo= " & iIdArchivo.ToString, CDate(sDate))
            dbCmd.Transaction = dbTrans
            Database.GetDatabase("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '<summary>
    ' Devuelve las paginas de un documento pdf
    '</summary>
    '<param name="Ruta">Ruta absoluta del documento</param>
    Private Function DamePaginasDocPdf(ByVal Ruta As String, ByVal Id_Expediente As Integer, ByVal Id_Documento As Integer, ByVal iIdioma As Integer) As Integer
        'Definiciones
        Dim oPdfMan As PdfManager


        'Cuerpo de la funcion
        Try
            ' The page count comes entirely from PdfManager.DamePaginasDocPdf on the absolute
            ' path, and any exception it raises is logged and rethrown as LogSavedException.
            oPdfMan = New PdfManager

            'Paginación de pdf
            'Comentamos porque en visual baic 11, dio problemas con los caracteres en castellano
            'Como se ha cambiado a vb 2010, se ha vuelto a subsanar el error
            DamePaginasDocPdf = oPdfMan.DamePaginasDocPdf(Ruta)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            'liberar memoria
        End Try
    End Function

    '<summary>
    ' Devuelve la ruta donde debe escribirse el fichero PDF en función de la ruta del elemeno firmado
    '</summary>
    '<param name="Ruta">Path del documento</param>
    Private Function DameRutaAEscribirEnPDF(ByVal Ruta As String) As String
        Try

            ' Drops the first three backslash-separated segments. "D:\Base\Exp\123\doc.pdf"
            ' becomes "Base\Exp\123\doc.pdf", then "Exp\123\doc.pdf", then "123\doc.pdf". When no
            ' backslash is left, IndexOf gives -1, Substring(0) returns the string unchanged, and
            ' remaining passes do nothing.
            For i As Integer = 0 To 2
                Ruta = Ruta.Substring(Ruta.IndexOf("\") + 1)
            Next

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return Ruta
    End Function



    Public Function BuscarIdEstructuraDeNombreArchivoEnEstructuraPadre(ByVal dbtrans As IDbTransaction, ByVal IdEstructuraPadre As Integer, ByVal sNombreArchivo As String) As Integer
        Try
            ' Adds the standard logging around the lookup on m_oEstructuraDocBBDD, which runs
            ' inside the caller's transaction.
            Return m_oEstructuraDocBBDD.BuscarIdEstructuraDeNombreArchivoEnEstructuraPadre(dbtrans, IdEstructuraPadre, sNombreArchivo)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Sub BorrarIndicePdfUltimaEntrega(ByVal dbtrans As IDbTransaction, _
                                       ByVal iIdExpediente As Integer, _
                                       ByVal iIdDocumento As Integer, _
                                       ByVal iIdEntrega As Integer, _
                                       ByVal oAuditValues() As Object)
        Try
            ' Looks for the child of the entrega with documentation type -1. A result of zero or
            ' less means there is no such folder, and nothing is deleted.
            Dim IdDocumentacionPadre As Integer = m_oEstructuraDocBBDD.BuscarIdDeTipoDocumentacionEnEstructuraPadre(dbtrans, iIdEntrega, -1)

            'Borramos el pdf del indice, puesto que si se ha generado un documento con indice (de entrega) siempre estará en la ultima entrega
            If IdDocumentacionPadre > 0 Then
                ' Two index names are removed in turn: first the generic name from
                ' NombrePdfIndice, then the name DameNombreIndice computes. With tracing active
                ' and a professional work on the expediente, the second name is the per-expediente
                ' traza name. Otherwise it is the generic name again. Both deletions share the
                ' same transaction and audit values.
                Dim sNombreIndice As String = System.Configuration.ConfigurationSettings.AppSettings.Get("NombrePdfIndice")
                Dim IdIndice As Integer = m_oEstructuraDocBBDD.BuscarIdEstructuraDeNombreArchivoEnEstructuraPadre(dbtrans, IdDocumentacionPadre, sNombreIndice)
                BorrarEstructuraPorId(dbtrans, IdIndice, oAuditValues)

                Dim oEstructDoc As New EstructuraDocumental
                sNombreIndice = oEstructDoc.DameNombreIndice(iIdExpediente, iIdDocumento)
                IdIndice = m_oEstructuraDocBBDD.BuscarIdEstructuraDeNombreArchivoEnEstructuraPadre(dbtrans, IdDocumentacionPadre, sNombreIndice)
                BorrarEstructuraPorId(dbtrans, IdIndice, oAuditValues)

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ' Visado
    Public Function CompruebaStampFile(ByVal sfile As String) As Boolean
        Dim origen As iTextSharp.text.pdf.PdfReader
        Try
            Try
                ' A reader whose Permissions value is 0 gives True, and any other value gives
                ' False. The inner Catch turns any failure to open the file into False instead of
                ' a logged error, and the Finally closes the reader on every path, including the
                ' early Returns.
                origen = New iTextSharp.text.pdf.PdfReader(sfile)
                'darle la vuelta al boolean
                If origen.Permissions = 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not origen Is Nothing Then origen.Close()
            origen = Nothing
        End Try
    End Function

    Public Function DameTamanosExpedientesEnFirmador() As ArrayList
        Try



            Dim sFinalPath As String
            Dim sSubdir As String
            Dim sCodExp As String
            Dim ArrSubdirs As String()
            Dim ArrSubdirs2 As String()

            Dim FolderFirmTortafen As String
            ' The firmador folder is resolved from a relative path in configuration. If it does
            ' not exist, an empty list is returned rather than Nothing.
            FolderFirmTortafen = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaInFirmaTortafen")

            Dim ArrDirInfo As New ArrayList

            If Directory.Exists(FolderFirmTortafen) = True Then
                ArrSubdirs = Directory.GetDirectories(FolderFirmTortafen)


                Dim sDirInfo As String

                ' Walks exactly two levels below the root. Only the second-level folders are
                ' reported, each as "path, size", for example "C:\Firma\A\X, 20480". First-level
                ' folders and anything deeper are not listed on their own.
                For Each sSubdir In ArrSubdirs

                    ArrSubdirs2 = Directory.GetDirectories(sSubdir)
                    For Each sFinalPath In ArrSubdirs2
                        sDirInfo = sFinalPath & ", " & IOUtils.DirectorySize(sFinalPath).ToString
                        ArrDirInfo.Add(sDirInfo)
                    Next
                Next


            End If
            Return ArrDirInfo
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function
    Public Sub BorradoCacheadosAntiguos()

        Try


            ' Only the direct subfolders of DirectoryCache are examined, and each qualifying one
            ' is deleted recursively. Files sitting directly in DirectoryCache are left alone.
            Dim DirCache As New DirectoryInfo(System.Configuration.ConfigurationSettings.AppSettings.Get("DirectoryCache"))

            Dim FolderCache As DirectoryInfo
            For Each FolderCache In DirCache.GetDirectories
                Dim IndCompareBorra As Integer
                ' The setting string is converted implicitly to Integer, so a non-numeric value
                ' throws and surfaces as LogSavedException. It is read again for every folder.
                IndCompareBorra = System.Configuration.ConfigurationSettings.AppSettings.Get("IntervaloDiasBorradoServidor")
                ' A folder is deleted once its creation time plus the interval lies before now.
                ' With an interval of 7, a folder created at 10:00 one day becomes eligible after
                ' 10:00 seven days later.
                If DateTime.Compare(FolderCache.CreationTime.AddDays(IndCompareBorra), Now) < 0 Then
                    FolderCache.Delete(True)
                End If
            Next

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    Public Sub SaveLogControlVisado(ByVal sData As String)
        Dim oAssembly As CallingAssembly
        Dim sLocalPath As String
        Try
            Dim iLogDirectorio As String
            Try
                ' The log goes to a "log" folder beside the calling assembly, created on demand.
                ' If resolving or creating that folder fails, the assembly folder itself is used
                ' instead.
                oAssembly = New CallingAssembly
                sLocalPath = oAssembly.Directory

                iLogDirectorio = sLocalPath & "\log"
                If System.IO.Directory.Exists(iLogDirectorio) = False Then
                    System.IO.Directory.CreateDirectory(iLogDirectorio)
                End If
            Catch ex As Exception
                iLogDirectorio = sLocalPath
            End Try

            Dim oStreamWriter As StreamWriter
            Dim Filename As String = iLogDirectorio & "\ControlVisado.TSV"
            ' Existence is checked before the append-mode StreamWriter opens, because opening
            ' creates the file. A check made afterwards would never write the header row.
            Dim bExist As Boolean = File.Exists(Filename)
            oStreamWriter = New StreamWriter(Filename, True)
            If bExist = False Then
                Dim sprimerlinea As String = "CÓDIGO EXPEDIENTE" & vbTab & "ID_EXPEDIENTE" & vbTab & "ID_DOCUMENTO" & vbTab & "FECHA" & vbTab & "USUARIO"

                oStreamWriter.WriteLine(sprimerlinea)
                oStreamWriter.Flush()
            End If
            ' sData is appended as one line exactly as given, with no escaping or column check
            ' against the header.
            oStreamWriter.WriteLine(sData)
            oStreamWriter.Flush()
            oStreamWriter.Close()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ' Primera visita a decgeneral 29022016
    Public Function CompruebasiHayArchivosSinElementoFirmado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Dim oDataSet As New DataSet
        Dim dbCmd As IDbCommand

        Try

            Dim irowElementosSinPadrePdf As Integer
            Dim irowElementosSinPadreNoPdf As Integer

            ' Recuperar todos los archivos que hay que firmar
            dbCmd = ConsultasEstructuras.dbCmdSelectFicherosEnviar(iIdExpediente, iIdDocumento)
            ' Loads the files to send for this expediente and documento into "FicherosEnviar". The
            ' rules below count the rows that still lack an id_elemento_firmado.
            Database.GetDatabase("DBCentral").GetDataSetFromQuery(dbCmd, oDataSet, "FicherosEnviar")
            ' 8 es doc sin firmar,120 es carta de admision 
            If ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                irowElementosSinPadrePdf = oDataSet.Tables("FicherosEnviar").Select("id_elemento_firmado is null AND Titulo_Padre not like '%Anexos%'").GetLength(0)

                If irowElementosSinPadrePdf > 0 Then Return True
            Else
                irowElementosSinPadreNoPdf = oDataSet.Tables("FicherosEnviar").Select("id_elemento_firmado is null and id_documentacion_padre not in (" & -1 & "," & 8 & "," & 120 & ")").GetLength(0)
                ' Returns True on the first check that finds a row. When nothing counts, the
                ' function ends without a Return and yields False, the Boolean default.
                If irowElementosSinPadreNoPdf > 0 Then Return True
            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDataSet = Nothing
        End Try
    End Function
    Public Function GetBytesCertificadoVisado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Byte()

        Try

            Dim oExpediente As New Expediente

            ' Builds the path relative to the base folder as code\document\last delivery\index
            ' folder\index name. For example, code "E-12", document 3, delivery "2", folder
            ' "Indice" and name "Cert.pdf" give "E-12\3\2\Indice\Cert.pdf".
            Dim sNombreIndice As String = DameNombreIndice(iIdExpediente, iIdDocumento)

            Dim sNombreCarpetaInfTortafen As String = ConfigurationSettings.AppSettings.Get("NombreCarpetaDeIndice")

            Dim sUltEntrega As String = DameUltimaEntrega(iIdExpediente, iIdDocumento)
            Dim ind As String
            ind = System.IO.Path.Combine(oExpediente.DameExpedienteCodigo(iIdExpediente), iIdDocumento)
            ind = System.IO.Path.Combine(ind, sUltEntrega)

            ind = System.IO.Path.Combine(ind, sNombreCarpetaInfTortafen)


            ind = System.IO.Path.Combine(ind, sNombreIndice)


            ' The absolute path is this relative path under DameRutaBaseEstructuraDocumental,
            ' while the archive lookup uses the relative form stored in ind.
            Dim sFilepdf As String = System.IO.Path.Combine(Me.DameRutaBaseEstructuraDocumental(), ind)
            Me.DameRutaEnAlmacenDeRutaArchivo(sFilepdf)
            SaveErrorInLogFile(sFilepdf)
            Dim iID As Integer = Me.GetCertificadoVigente(ind)
            ' -1 means no archive row matches the relative path. Nothing is then returned even if
            ' a file exists on disk.
            If iID <> -1 Then   ' primer caso no existe el certificado

                ' A registered certificate whose file is missing also yields Nothing.
                If File.Exists(sFilepdf) Then
                    Using oFile As Stream = New FileStream(sFilepdf, FileMode.Open, FileAccess.Read, FileShare.Read)
                        ' The buffer is sized to the whole file, and the Using block closes the
                        ' stream after the read.
                        Dim bytes(CInt(oFile.Length) - 1) As Byte
                        oFile.Read(bytes, 0, CInt(oFile.Length))

                        Return bytes
                    End Using

                End If

            End If
            Return Nothing
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try


    End Function


    Public Function DameNombreIndice(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As String
        Dim sNombreIndice As String

        Dim oExpediente As New Expediente
        Try
            ' The traza name is used only when ActivarTraza is 1 and the expediente has a
            ' professional work id greater than zero. AndAlso skips that database lookup when
            ' tracing is off.
            If ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 AndAlso oExpediente.DameTrabajoProfesionalDeExpediente(Nothing, iIdExpediente) > 0 Then
                sNombreIndice = ConfigurationSettings.AppSettings.Get("NombrePdfIndiceTraza")
                ' For example, base "IndiceTraza", code "E-12" and document 3 give
                ' "IndiceTraza_E-12-3.pdf".
                sNombreIndice = sNombreIndice & "_" & oExpediente.DameExpedienteCodigo(iIdExpediente) & "-" & (iIdDocumento.ToString) & ".pdf"
            Else
                ' Without tracing, every expediente shares the single configured index name.
                sNombreIndice = ConfigurationSettings.AppSettings.Get("NombrePdfIndice")

            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return sNombreIndice
    End Function

    '*******************************************************************/
    '*******************************************************************/
    '* Funciµn: GetCertificadoVigente 
    '* Parametros entrada:
    '*         sRuta: Ruta del certificado
    '*******************************************************************/
    '*******************************************************************/
    Private Function GetCertificadoVigente(ByVal sRuta As String) As Integer
        Dim dbCmd As IDbCommand
        Dim oDataSet As New DataSet
        Try

            ' Looks the archive up by its relative path. When several rows match, only the first
            ' one in query order supplies the Id_Archivo, and no match gives -1.
            dbCmd = ConsultasEstructuras.dbCmdSelectArchivoConRuta(sRuta)
            Database.GetDatabase("DBCentral").GetDataSetFromQuery(dbCmd, oDataSet, "Certificado")

            If oDataSet.Tables("Certificado").Rows.Count > 0 Then
                GetCertificadoVigente = oDataSet.Tables("Certificado").Rows(0).Item("Id_Archivo")
            Else
                GetCertificadoVigente = -1
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Function GetBytesCertificadoRegistro(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Byte()
        Dim oPdfManager As PdfManager = Nothing
        GetBytesCertificadoRegistro = Nothing
        Dim iIdTitulo As Integer
        Dim oDoc As Documento
        Try
            oDoc = New Documento
            ' Documents whose title id is 101 get no certificate. The function value was preset to
            ' Nothing, so that is what they return.
            iIdTitulo = oDoc.iDameIdTituloDocumento(iIdExpediente, iIdDocumento)

            If iIdTitulo <> 101 Then
                oPdfManager = New PdfManager
                GetBytesCertificadoRegistro = oPdfManager.GenerarCertificadoRegistro(iIdExpediente, iIdDocumento)
            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDoc = Nothing
            If Not oPdfManager Is Nothing Then oPdfManager = Nothing
        End Try

    End Function

    Public Function GetBytesCertificadoColegiacion(ByVal iIdColegiado As Integer, iIdioma As Integer, _
                                                   iIdDelegacion As Integer, sUsuario As String) As Byte()
        Try
            Dim oPdfManager As PdfManager
            Dim bytes As Byte()
            ' Ids from 9000 through 20000 inclusive get Nothing without any check. For example,
            ' 8999 and 20001 reach the generator, while 9000 and 20000 do not.
            If iIdColegiado < 9000 OrElse iIdColegiado > 20000 Then
                oPdfManager = New PdfManager
                bytes = oPdfManager.GenerarCertificadoColegiación(iIdColegiado, iIdioma, iIdDelegacion)
            Else
                bytes = Nothing
            End If

            Return bytes
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)

            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>Obtenemos bytes del pdf de la colegiación (con verificación may 09)</summary>
    ''' <returns>el pdf de verificación de la colegiación</returns>
    Public Function GetBytesCertificadoColegiacionCVE(ByVal iIdColegiado As Integer, iIdioma As Integer, _
                                                   iIdDelegacion As Integer, sUsuario As String, _
                                                   ByRef sRazon As String) As Byte()
        Dim oPdfManager As PdfManager
        Dim bytes As Byte()
        Dim dtColegiadosVisadoBloqueadoTesoreria As DataTable
        Dim oTesoreria As Navision
        Dim oArquitecto As New Arquitecto
        Try

            ' Uses the same inclusive 9000–20000 exclusion as the plain certificate. For ids in
            ' that range sRazon is left as the caller passed it.
            If iIdColegiado < 9000 OrElse iIdColegiado > 20000 Then

                oTesoreria = New Navision
                dtColegiadosVisadoBloqueadoTesoreria = oTesoreria.dTableGetColegiadosVisadoBloqueadoTesoreria(iIdColegiado)

                ' Gets the refusal reason with bCX False. When no check applies, the result is
                ' Nothing, which VB string comparison treats as equal to "", so the PDF is
                ' generated.
                sRazon = ComprobarCertificadoColegiacion(iIdColegiado)

                If sRazon = "" Then

                    oPdfManager = New PdfManager
                    bytes = oPdfManager.GenerarCertificadoColegiaciónCVE(iIdColegiado, iIdioma, iIdDelegacion, sUsuario)
                    sRazon = ""
                End If

            Else
                bytes = Nothing
            End If

            Return bytes
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)

            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>Obtenemos bytes del pdf de la colegiación (con verificación may 09)</summary>
    ''' <returns>el pdf de verificación de la colegiación</returns>
    Public Function GetBytesCertificadoColegiacionCVE(ByVal iIdColegiado As Integer, iIdioma As Integer, _
                                                   iIdDelegacion As Integer, sUsuario As String) As Byte()
        Try
            Dim sRazon As String = ""
            ' The reason is discarded here. Callers that need to know why Nothing came back should
            ' use the ByRef overload or GetErrorCertificadoColegiacion.
            Return GetBytesCertificadoColegiacionCVE(iIdColegiado, iIdioma, _
                                                  iIdDelegacion, sUsuario, sRazon)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)

            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>devolvemos el motivo de no poder realizar el Cert. de Colegiación</summary>
    ''' <returns>Descripción del motivo si existiera</returns>
    Public Function GetErrorCertificadoColegiacion(ByVal iIdColegiado As Integer, bCX As Boolean) As String
        Try
            Dim sRet As String
            ' Ids in the 9000–20000 range get "TextCertColNoDisponible" without any lookup. Other
            ' ids get the result of the check, which is Nothing when nothing blocks the
            ' certificate.
            If iIdColegiado < 9000 OrElse iIdColegiado > 20000 Then
                sRet = ComprobarCertificadoColegiacion(iIdColegiado, bCX)
            Else
                sRet = "TextCertColNoDisponible"
            End If

            Return sRet
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>devolvemos el motivo de no poder realizar el Cert. de Colegiación</summary>
    ''' <returns>Descripción del motivo si existiera</returns>
    Public Function GetErrorCertificadoColegiacion(ByVal iIdColegiado As Integer) As String
        Try
            ' Uses the generic reason texts (bCX False) rather than the specific ones.
            Return GetErrorCertificadoColegiacion(iIdColegiado, False)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>devolvemos el motivo de no poder realizar el Cert. de Colegiación</summary>
    ''' <returns>Descripción del motivo si existiera</returns>
    Private Function ComprobarCertificadoColegiacion(ByVal iIdColegiado As Integer, bCX As Boolean) As String
        Dim oArquitecto As New Arquitecto
        Dim dtColegiadosVisadoBloqueadoTesoreria As DataTable
        Dim oTesoreria As Navision
        Dim sRet As String

        Try
            oTesoreria = New Navision
            ' The checks run in a fixed order: treasury block, then sanctions, then Baja status,
            ' and the first hit wins. For example, with bCX True a colegiado who is both blocked
            ' and sanctioned gets "TextColegiadoBloqueado".
            dtColegiadosVisadoBloqueadoTesoreria = oTesoreria.dTableGetColegiadosVisadoBloqueadoTesoreria(iIdColegiado)


            If Not dtColegiadosVisadoBloqueadoTesoreria Is Nothing AndAlso dtColegiadosVisadoBloqueadoTesoreria.Rows.Count > 0 Then
                ' Without bCX, all three causes give the same generic text. bCX swaps in the
                ' specific reason.
                sRet = "TextCertificadoColegiacionNoExtraible"
                If bCX Then sRet = "TextColegiadoBloqueado"
            ElseIf oArquitecto.GetColegiadoSanciones(iIdColegiado).Rows.Count > 0 Then
                sRet = "TextCertificadoColegiacionNoExtraible"
                If bCX Then sRet = "TextSancionado"
            ElseIf oArquitecto.DameEstatusColegial(iIdColegiado).Tables("Estatus_Colegial").Rows(0).Item("id_estatus_colegial") = TiposEstatusColegial.Baja Then
                sRet = "TextCertificadoColegiacionNoExtraible"
                If bCX Then sRet = "TextBaja"
            Else
            End If

            ' When no branch matched, sRet was never assigned and Nothing is returned.
            Return sRet

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>devolvemos el motivo de no poder realizar el Cert. de Colegiación</summary>
    ''' <returns>Descripción del motivo si existiera</returns>
    Private Function ComprobarCertificadoColegiacion(ByVal iIdColegiado As Integer) As String
        Try
            ' Defaults to the generic reason texts.
            Return ComprobarCertificadoColegiacion(iIdColegiado, False)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    '<summary>
    ' Devuelve un array de bytes con el fichero pdf generado con los datos del colegiado
    ' para generar el certificado de colegiación
    '</summary>
    '<param name="iIdColegiado">Identificador del colegiado</param>
    Public Function GetBytesCertificadoColegiacion(ByVal iIdColegiado As Integer, iIdioma As Integer, _
                                                   iIdDelegacion As Integer) As Byte()
        Try
            ' Passes the fixed user "sa", so all generation rules are those of the four-argument
            ' overload.
            Return GetBytesCertificadoColegiacion(iIdColegiado, iIdioma, iIdDelegacion, "sa")
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)

            Throw New LogSavedException
        End Try
    End Function

    Public Function GetArchivosPendienteComprobacionOCSP() As DataSet
        Try
            Dim dbCmd As IDbCommand
            Dim oDataSet As New DataSet

            ' Fills a "Documentos" table with whatever the query selects as files still awaiting
            ' an OCSP status check.
            dbCmd = Consultas.dbCmdSelectArchivosPendienteComprobacionOCSP()
            Database.GetDatabase("DBCentral").GetDataSetFromQuery(dbCmd, oDataSet, "Documentos")

            Return oDataSet
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

End Class
