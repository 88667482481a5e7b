' Loads an expediente's addresses with their georeference data into a caller's DataSet, and
' declares nested XML-serializable classes and enums for the Expediente class. The routine queries
' DBCentral for the address rows and then runs one extra query per row to fill three added
' georeference columns. It renames the table and its key column, can filter the rows by a
' comma-separated id list, and adds a copy to the caller's DataSet. The nested classes form a
' tree: Trabajo_Profesional holds NodoExpediente items, which hold NodoDocumento items with
' participants, surfaces, a delivery record and a structure of folders and files.
Option Strict Off
Option Explicit On

Imports Generic.Log
Imports Generic.Databases
Imports Generic.Components
Imports Generic.Xml
Imports Generic.WorkFlow
Imports Generic.Resources
Imports System.Web.HttpContext
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Drawing
Imports SolteVan.WeltaTro.ComponentesDeServidor
Imports Generic
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Reports.EventEngineLibrary
Imports System.Xml.Serialization
Imports System.Data.OleDb
Imports Generic.Log.Server
Imports System.IO.Path
Imports itextsharp.text.pdf
Imports System.Security.Cryptography
Imports ZipForge
Imports System.Web
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.ServiceComponents.ServicesOutput
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Provider
Imports Reports.export

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable

    ''' <summary>
    ''' dSet must already exist, because its Tables collection is read and added to. Any failure
    ''' except LogSavedException is written to the log file and turned into a LogSavedException, so
    ''' callers only see already-logged errors.
    ''' </summary>
    Private Sub WebCeGetDireccionesExpediente(ByVal iIdExpediente As Integer, ByRef dSet As DataSet, ByVal iIdioma As Integer, ByVal sFiltroResultados As String)
        'lanzamos consulta
        Dim mdbDataCmd As IDbCommand = Nothing
        Dim dsResultado As DataSet
        Try
            dsResultado = New DataSet
            mdbDataCmd = ComponentesDeServidor.Consultas.dbCmdSelectDomiciliosCeWeb(iIdExpediente, iIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(mdbDataCmd, dsResultado, TABLA_DIRECCIONES)
            'Obtenemos las georreferencias
            dsResultado.Tables(TABLA_DIRECCIONES).Columns.Add("Georeferencia")
            dsResultado.Tables(TABLA_DIRECCIONES).Columns.Add("Longitud")
            dsResultado.Tables(TABLA_DIRECCIONES).Columns.Add("Latitud")
            Dim dr As DataRow
            Dim mdbDataComand2 As IDbCommand
            Dim sSql As String
            For Each dr In dsResultado.Tables(TABLA_DIRECCIONES).Rows
                ' One extra query runs per address row. CInt throws if Id_Domicilio is DBNull.
                mdbDataComand2 = ComponentesDeServidor.Consultas.dbCmdSelectDatosGeoreferencias(CInt(dr("Id_Domicilio")))
                Database.Item("DBCentral").GetDataSetFromQuery(mdbDataComand2, dsResultado, "Georeferencias")
                mdbDataComand2.Dispose()
                ' Only the first georeference row is used. If there is none, the three new columns
                ' stay DBNull for this address.
                If dsResultado.Tables("Georeferencias").Rows.Count > 0 Then
                    ' IIf turns a DBNull column into an empty string, so the empty checks below
                    ' compare against text.
                    dr("Georeferencia") = IIf(dsResultado.Tables("Georeferencias").Rows(0)("georeferencia") Is System.DBNull.Value, "", dsResultado.Tables("Georeferencias").Rows(0)("georeferencia"))
                    dr("Longitud") = IIf(dsResultado.Tables("Georeferencias").Rows(0)("longitud") Is System.DBNull.Value, "", dsResultado.Tables("Georeferencias").Rows(0)("longitud"))
                    dr("Latitud") = IIf(dsResultado.Tables("Georeferencias").Rows(0)("latitud") Is System.DBNull.Value, "", dsResultado.Tables("Georeferencias").Rows(0)("latitud"))
                    If Not dr("Longitud") = "" Then
                        ' Decimal commas become points, for example "42,88" becomes "42.88".
                        ' Column lookup by name ignores case, so "longitud" finds the Longitud
                        ' column.
                        dr("Longitud") = dr("longitud").ToString.Replace(",", ".")
                    End If
                    If Not dr("Latitud") = "" Then
                        dr("Latitud") = dr("Latitud").ToString.Replace(",", ".")
                    End If
                End If
                ' Dropping the helper table means the next iteration's fill builds a fresh one, so
                ' Rows(0) always belongs to the current address and not to an earlier one.
                dsResultado.Tables.Remove("Georeferencias")
                ' Marks the edited rows as Unchanged. The CurrentRows view built later includes
                ' them either way.
                dsResultado.AcceptChanges()
            Next

            ' DataTableCollection returns Nothing for an unknown name, so this removes only an
            ' address table the caller already holds.
            If Not dSet.Tables(TABLA_DIRECCIONES) Is Nothing Then
                dSet.Tables.Remove(TABLA_DIRECCIONES)
            End If

            ' The key column is renamed to Id_Emplazamiento and the table to Emplazamientos. These
            ' are the names the filter below and the caller's table use.
            dsResultado.Tables(TABLA_DIRECCIONES).Columns("id_domicilio").ColumnName = "Id_Emplazamiento"
            dsResultado.Tables(TABLA_DIRECCIONES).TableName = "Emplazamientos"

            ' An empty filter string keeps every row.
            If sFiltroResultados <> "" Then
                Dim lIds As New List(Of String)
                For Each sId As String In sFiltroResultados.Split(","c)
                    Dim iId As Integer
                    ' Only pieces that parse as integers are kept, and they are rewritten from the
                    ' parsed value. For example, "12, x ,7" gives 12 and 7, so the filter becomes
                    ' "id_emplazamiento in (12,7)" and holds nothing but numbers.
                    If Integer.TryParse(sId.Trim, iId) Then lIds.Add(iId.ToString)
                Next
                Dim dvDatos As DataView
                ' If no piece parsed, the "1 = 0" filter matches nothing, which yields an empty
                ' table with the same columns instead of an invalid "in ()" expression.
                dvDatos = New DataView(dsResultado.Tables("Emplazamientos"), If(lIds.Count = 0, "1 = 0", "id_emplazamiento in (" & String.Join(",", lIds) & ")"), "", DataViewRowState.CurrentRows)
                dsResultado.Tables.Remove("Emplazamientos")
                ' ToTable copies the filtered rows into a new table that keeps the source name, so
                ' the lookup by "Emplazamientos" below still works.
                dsResultado.Tables.Add(dvDatos.ToTable)
            End If
            ' A DataTable can belong to only one DataSet, so a copy is added rather than the table
            ' itself.
            dSet.Tables.Add(dsResultado.Tables("Emplazamientos").Copy)
        Catch ex As LogSavedException
            ' Rethrown unchanged so an error logged further down is not logged a second time.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Only the first command is disposed here. The per-row commands are disposed inside
            ' the loop.
            If Not mdbDataCmd Is Nothing Then
                mdbDataCmd.Dispose()
                mdbDataCmd = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Root of the serialized tree: one professional job with its location, typology descriptions
    ''' in two languages, and its expedientes.
    ''' </summary>
    Public Class Trabajo_Profesional
        Public Trazabilidad As Boolean
        Public Codigo_Trabajo_Profesional As String
        Public Objeto_Trabajo_Profesional As String
        Public Tipologia As String
        Public Ubicacion As String
        Public Identificador_Ayuntamiento As Integer
        ''' <summary>
        ''' XmlSerializer writes this array as an Expedientes element wrapping one Expediente
        ''' element per item.
        ''' </summary>
        <XmlArray("Expedientes"), XmlArrayItem("Expediente")>
        Public Expedientes As NodoExpediente()
        Public Identificador_Tipologia_Grupo_Tematico As String
        Public Identificador_Tipologia_Tipo_Tramitacion_Municipal As String
        Public Descripcion_Tipologia_Grupo_Tematico_Castellano As String
        Public Descripcion_Tipologia_Grupo_Tematico_Gallego As String
        Public Descripcion_Tipologia_Tipo_Tramitacion_Municipal_Castellano As String
        Public Descripcion_Tipologia_Tipo_Tramitacion_Municipal_Gallego As String
        Public Referencia_Catastral As String
    End Class

    Public Class NodoExpediente
        Public Codigo_Expediente As String
        Public Objeto_Expediente As String
        ''' <summary>
        ''' Serialized as Documentos with Documento children.
        ''' </summary>
        <XmlArray("Documentos"), XmlArrayItem("Documento")>
        Public Documentos As NodoDocumento()
    End Class

    Public Class NodoDocumento
        Public Identificador_Documento As Integer
        Public Identificador_Tipo_Documento As Integer
        Public Descripcion_Tipo_Documento_Castellano As String
        Public Descripcion_Tipo_Documento_Gallego As String
        Public Titulo_Documento As String
        Public Titulo_Complementario As String
        Public Visado As Boolean
        ''' <summary>
        ''' DateTime is not nullable, so an unvisaed document still serializes a date, which is
        ''' DateTime.MinValue unless it is set.
        ''' </summary>
        Public Fecha_Visado As DateTime
        Public Numero_Rama As String
        Public Identificador_Tipo_Rama As Integer
        Public Tipo_Rama As String
        Public Descripcion_Tipo_Rama_Castellano As String
        Public Descripcion_Tipo_Rama_Gallego As String
        Public Numero_Version As String
        Public Identificador_Tipologia_Grupo_Tematico As String
        Public Identificador_Tipologia_Tipo_Tramitacion_Municipal As String
        Public Identificador_Fase As String
        Public Identificador_Tramite_Colegial As String
        Public Descripcion_Tipologia_Grupo_Tematico_Castellano As String
        Public Descripcion_Tipologia_Grupo_Tematico_Gallego As String
        Public Descripcion_Tipologia_Tipo_Tramitacion_Municipal_Castellano As String
        Public Descripcion_Tipologia_Tipo_Tramitacion_Municipal_Gallego As String
        Public Descripcion_Fase_Castellano As String
        Public Descripcion_Fase_Gallego As String
        Public Descripcion_Tramite_Colegial_Castellano As String
        Public Descripcion_Tramite_Colegial_Gallego As String
        Public Nuevo As String
        Public Modificacion_Correccion_Basica As String
        Public Modificacion_Sustancial As String
        Public Modificacion_Requerido_Administracion As String
        ''' <summary>
        ''' A single nested element holding the document's delivery-to-administration state.
        ''' </summary>
        Public Envio_Administracion As EnvioAdministracion
        ''' <summary>
        ''' Each participant list gets its own wrapper and item element names: Arquitecto, Promotor
        ''' and Tecnico.
        ''' </summary>
        <XmlArray("Arquitectos_Participantes"), XmlArrayItem("Arquitecto")>
        Public Arquitectos_Participantes As NodoArquitecto()
        <XmlArray("Promotores_Participantes"), XmlArrayItem("Promotor")>
        Public Promotores_Participantes As NodoPromotor()
        <XmlArray("OtrosTecnicos_Participantes"), XmlArrayItem("Tecnico")>
        Public OtrosTecnicos_Participantes As NodoOtroTecnico()
        ''' <summary>
        ''' No XmlArrayItem is given, so each item is written under its type name, Superficie.
        ''' </summary>
        <XmlArray("Superficies")>
        Public Superficies As Superficie()
        ''' <summary>
        ''' Groups the document's folder structure and its files.
        ''' </summary>
        Public Estructura_Documental As NodoEstructuraDocumental
    End Class

    ''' <summary>
    ''' One surface entry per floor type and use, with the built area stored as a Double.
    ''' </summary>
    Public Class Superficie
        Public Identificador_Tipo_Planta As Integer
        Public Descripcion_Tipo_Planta_Castellano As String
        Public Descripcion_Tipo_Planta_Gallego As String
        Public Nivel As String
        Public Repeticiones_Planta As Integer
        Public Identificador_Tipo_Uso As Integer
        Public Descripcion_Tipo_Uso_Castellano As String
        Public Descripcion_Tipo_Uso_Gallego As String
        Public Superficie_Reforma As Boolean
        Public Superficie_Construida As Double
    End Class

    Public Class NodoArquitecto
        Public Numero_Colegiado As String
        Public Nombre_Colegiado As String
        Public Nif_Colegiado As String
        Public Numero_Colegiado_Sociedad As String
        Public Identificador_Tipo_Colegiado As String
        Public Identificadores_Funciones As String
        Public Descripcion_Tipo_Colegiado_Castellano As String
        Public Descripcion_Tipo_Colegiado_Gallego As String
        Public Descripcion_Funciones_Castellano As String
        Public Descripcion_Funciones_Gallego As String
    End Class

    Public Class NodoPromotor
        Public Nif_Promotor As String
        Public Nombre_Promotor As String
    End Class

    Public Class NodoOtroTecnico
        Public Nif_Tecnico As String
        Public Nombre_Tecnico As String
        Public Tipo_Tecnico As String
        Public Identificador_Tipo_Tecnico As String
        Public Descripcion_Tipo_Tecnico_Castellano As String
        Public Descripcion_Tipo_Tecnico_Gallego As String
        Public Identificadores_Funciones As String
        Public Descripciones_Funciones_Castellano As String
        Public Descripciones_Funciones_Gallego As String
    End Class

    ''' <summary>
    ''' Fecha_Autorizacion and Fecha_Ultima_Descarga also default to DateTime.MinValue when unset.
    ''' </summary>
    Public Class EnvioAdministracion
        Public Codigo_Envio As String
        Public Autorizado As Boolean
        Public Fecha_Autorizacion As DateTime
        Public Descargable As Boolean
        Public Descargado As Boolean
        Public Fecha_Ultima_Descarga As DateTime
    End Class

    Public Class NodoEstructuraDocumental
        <XmlArray("Estructuras")>
        Public Estructuras As Estructura()
        <XmlArray("Archivos")>
        Public Archivos As Archivo()
    End Class

    ''' <summary>
    ''' XmlRoot only takes effect when an Estructura is serialized on its own; inside the
    ''' Estructuras array the item element name comes from the type.
    ''' </summary>
    <XmlRoot("Estructura")>
    Public Class Estructura
        Public Identificador_Tipo_Estructura As Integer
        Public Descripcion_Tipo_Estructura_Castellano As String
        Public Descripcion_Tipo_Estructura_Gallego As String
        Public Identificador_Tipo_Carpeta As Integer
        Public Descripcion_Tipo_Carpeta_Castellano As String
        Public Descripcion_Tipo_Carpeta_Gallego As String
        Public Identificador_Estructura As Integer
        ''' <summary>
        ''' Identificador_Estructura_Padre points to another Estructura's Identificador_Estructura,
        ''' which is how the flat array describes a folder tree.
        ''' </summary>
        Public Identificador_Estructura_Padre As Integer
        Public Nombre_Estructura As String
        Public Orden As Integer
        ''' <summary>
        ''' Links a structure entry to an Archivo through Identificador_Archivo.
        ''' </summary>
        Public Identificador_Archivo As Integer
        Public Orden_Documentacion As Integer
        Public Nivel_Documentacion As Integer
        Public Identificador_Tipo_Carpeta_Padre As Integer
    End Class

    ''' <summary>
    ''' As with Estructura, XmlRoot applies only when an Archivo is the root of serialization.
    ''' </summary>
    <XmlRoot("Archivo")>
    Public Class Archivo
        Public Identificador_Archivo As Integer
        Public Nombre_Archivo As String
        Public Clave_Desproteccion As String
        Public Hash As String
        Public Size As Double
        Public Formato As String
        Public Cve As String
        ''' <summary>
        ''' Fecha_Cve defaults to DateTime.MinValue when no value is assigned.
        ''' </summary>
        Public Fecha_Cve As DateTime
        Public Cumple_Politica_Firma As Boolean
        Public Modificado_Version_Anterior As Boolean
        Public Version_Anterior_Comparada As String
    End Class

    ''' <summary>
    ''' Wrapper that lets a list of Archivo items be serialized as one document under an Archivos
    ''' element.
    ''' </summary>
    Public Class Archivos_Info_Propiedades
        <XmlArray("Archivos")>
        Public Archivos As Archivo()
    End Class

    ''' <summary>
    ''' Each enum gives its members explicit integer values, so reordering the members does not
    ''' change the numbers that are stored or compared.
    ''' </summary>
    Public Enum TiposCodigos As Integer
        TrabajoProfesional = 0
        Envio = 1
        Expediente = 2
    End Enum

    Public Enum TiposFasesDocumentos As Integer
        ComunicacionEncomenda = 0
        DireccionObra = 1
        Basico = 2
        Ejecucion = 3
    End Enum

    Public Enum iTipoSuperficieHistorico As Integer
        Actual = 0
        Historica = 1
        Anulada = 2
    End Enum

    Public Enum iTipoSuperficieOperacion As Integer
        Actual = 0
        Añadir = 1
        Modificar = 2
        Eliminar = 3
    End Enum

End Class
