' Deletes the structure titled sEntrega under a case file and document, together with structure
' rows read for it, inside one transaction on the central database. The structure id is looked up
' by title, its rows are read into a DataSet, and BorrarEstructuraPorId is called for filtered
' groups of those rows and last for the structure itself, all on the same transaction. On failure
' the transaction is rolled back and the caller receives a logged LogSavedException.
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumentalBBDD
Imports Generic.FileServers.Server
Imports Generic.Databases
Imports Generic.Reports
Imports Generic.Server
Imports System.Data.SqlClient
Imports System.Xml.XPath
Imports System.Runtime.Serialization.Formatters.Binary
Imports SolteVan.ComponentesDeServidor.WorkFlow.Workflows
Imports Generic.Date.Servers
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.BusinessEntities
Imports SolteVan.ComponentesDeServidor.Servers
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Security.Cryptography
Imports Generic.Servers

Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject

#Region "Atributos"

#End Region

    Public Function BorrarEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sEntrega As String, ByVal sUsuario As String) As Integer
        Dim dsEstructuras As DataSet
        Dim iIdEstructura As Integer
        Dim dvEstructuras As DataView
        Dim drEstructura As DataRow
        Dim oTransaccion As IDbTransaction = Nothing
        Dim oConexion As IDbConnection = Nothing

        Try
            ' Single quotes in sEntrega are doubled so the title stays one SQL string literal;
            ' this lookup and the read below run before the transaction opens, so they are outside
            ' it.
            iIdEstructura = CInt(Utilidades.DameValorCampoEnTabla("Estructura_Documental", "id_estructura", "id_Expediente=" & CStr(iIdExpediente) & " And id_documento=" & CStr(iIdDocumento) & " and titulo='" & Replace(sEntrega, "'", "''") & "'"))
            dsEstructuras = m_oEstructuraDocBBDD.WebCeGetEstructurasDocumentales(iIdExpediente, iIdDocumento, iIdEstructura, True, False, False, False, 2, False)

            oTransaccion = Database.Item("DBCentral").OpenTransaction()
            oConexion = oTransaccion.Connection

            dvEstructuras = New DataView(dsEstructuras.Tables("EstructurasDocumentales"))
            dvEstructuras.RowFilter = "id_tipo_estructura=" & CStr(4)
            ' ToTable copies the filtered rows, so each loop walks a snapshot that the deletions
            ' cannot alter.
            For Each drEstructura In dvEstructuras.ToTable().Rows
                BorrarEstructuraPorId(oTransaccion, CInt(drEstructura("id_estructura")), True, New Object() {sUsuario})
            Next

            ' Each pass builds a fresh view to replace the previous filter; type 1 rows at
            ' nivel_documentacion 2 are deleted before those at level 1.
            dvEstructuras = New DataView(dsEstructuras.Tables("EstructurasDocumentales"))
            dvEstructuras.RowFilter = "nivel_documentacion=2 And id_tipo_estructura=" & CStr(1)
            For Each drEstructura In dvEstructuras.ToTable().Rows
                BorrarEstructuraPorId(oTransaccion, CInt(drEstructura("id_estructura")), True, New Object() {sUsuario})
            Next

            dvEstructuras = New DataView(dsEstructuras.Tables("EstructurasDocumentales"))
            dvEstructuras.RowFilter = "nivel_documentacion=1 And id_tipo_estructura=" & CStr(1)
            For Each drEstructura In dvEstructuras.ToTable().Rows
                BorrarEstructuraPorId(oTransaccion, CInt(drEstructura("id_estructura")), True, New Object() {sUsuario})
            Next

            ' The looked-up structure is deleted only after all the filtered groups.
            BorrarEstructuraPorId(oTransaccion, iIdEstructura, True, New Object() {sUsuario})

            oTransaccion.Commit()

            ' The count comes from the DataSet read before deleting, so it reports rows fetched,
            ' not rows confirmed removed: six fetched rows return 6.
            Return dsEstructuras.Tables("EstructurasDocumentales").Rows.Count

        Catch ex As Generic.Log.LogSavedException
            ' This exception is already logged, so it is only rolled back and rethrown.
            If oTransaccion IsNot Nothing Then oTransaccion.Rollback()
            Throw ex
        Catch ex As Exception
            If oTransaccion IsNot Nothing Then oTransaccion.Rollback()
            ' Other errors are logged here and replaced by LogSavedException, so callers see a
            ' single exception type.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, New String() {})
            Throw New Generic.Log.LogSavedException()
        Finally
            ' Runs on success and on failure to release the transaction and its connection.
            Database.Item("DBCentral").CloseTransaction(oTransaccion)
            Database.Item("DBCentral").CloseConnection(oConexion)
        End Try
    End Function

End Class
