' Part of ConceptosEconomicos that merges recalculated economic concepts with negative collegiate
' amounts, loads a document's existing concepts for recalculation from two databases, and builds
' and checks tokens for payment gateway URLs. The URL builder and the validator hash the same
' concatenation of concept ids, entity id and random id, cut to 8 characters, so a URL from
' daUrlPagoConceptos validates when its parameters come back unchanged. Every method logs
' unexpected exceptions and replaces them with LogSavedException, while an already-raised
' LogSavedException is rethrown untouched.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web
Imports System.Security.Cryptography

Imports SolteVan.ComponentesDeServidor
Imports Generic.WorkFlow
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.Reports
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas
Imports Generic.Resources


Partial Public Class ConceptosEconomicos
    Inherits MarshalByRefObject


#Region " CLASES "

#Region " COMPONENTES ESTATICOS "

#End Region

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Adds the summed negative rows onto the first recalculated row and appends rows with a
    ''' nonzero rounded total to dTableResultados; no Return is reached, so callers get Nothing and
    ''' the effect is only on dTableResultados.
    ''' </summary>
    Private Function RestarEfectosEntidadColegiado(ByRef dTableResultados As DataTable, _
                                                  ByVal dRowNegativosCol As DataRow(), _
                                                  ByVal dRowRecalculados As DataRow(), _
                                                  ByVal iIdIdentificador As Integer) As DataRow

        Dim iRow As Integer
        Dim iConcept As Integer

        Dim dImporte As Double
        Dim dIva As Double
        Dim dIrpf As Double


        Try

            ' An empty negatives array leaves all three sums at zero.
            For iRow = 0 To dRowNegativosCol.GetLength(0) - 1
                dImporte += dRowNegativosCol(iRow).Item(IMPORTE)
                dIva += dRowNegativosCol(iRow).Item(IVA)
                dIrpf += dRowNegativosCol(iRow).Item("Irpf")
            Next

            ' Only dRowRecalculados(0) is used; any further recalculated rows are ignored.
            If dRowRecalculados.GetLength(0) > 0 And dRowNegativosCol.GetLength(0) > 0 Then
                dRowRecalculados(0).Item(IMPORTE) += dImporte
                dRowRecalculados(0).Item("Irpf") += dIrpf
                ' If the base cancels out, e.g. 100 plus -100, IVA is forced to 0 instead of
                ' summed, so no rounding residue of tax survives.
                If Utilities.Round(dRowRecalculados(0).Item(IMPORTE), 2) <> 0 Then
                    dRowRecalculados(0).Item(IVA) += dIva
                Else
                    dRowRecalculados(0).Item(IVA) = 0
                End If

                ' Total is base plus IVA minus Irpf, e.g. 100 + 21 - 15 = 106.
                dRowRecalculados(0).Item(IMPORTETOTAL) = dRowRecalculados(0).Item(IMPORTE) + dRowRecalculados(0).Item(IVA) - dRowRecalculados(0).Item("Irpf")
                If Utilities.Round(dRowRecalculados(0).Item(IMPORTETOTAL), 2) <> 0 Then
                    dTableResultados.NewRow()
                    ' Rows.Add with ItemArray adds a new row built from the values, not the source
                    ' row itself.
                    dTableResultados.Rows.Add(dRowRecalculados(0).ItemArray())
                Else : If dRowRecalculados(0).Item(IMPORTETOTAL) = 0 And iIdIdentificador = 6 Then
                    End If
                End If

            End If

            ' With no negatives, the recalculated row is kept as is when its total is nonzero.
            If dRowRecalculados.GetLength(0) > 0 And dRowNegativosCol.GetLength(0) = 0 Then
                If Utilities.Round(dRowRecalculados(0).Item(IMPORTETOTAL), 2) <> 0 Then
                    dTableResultados.NewRow()
                    dTableResultados.Rows.Add(dRowRecalculados(0).ItemArray())
                End If
            End If

            ' With no recalculated row, each negative row with a nonzero total is added
            ' separately.
            If dRowRecalculados.GetLength(0) = 0 And dRowNegativosCol.GetLength(0) > 0 Then
                For iRow = 0 To dRowNegativosCol.GetLength(0) - 1
                    If Utilities.Round(dRowNegativosCol(iRow).Item(IMPORTETOTAL), 2) <> 0 Then
                        dTableResultados.NewRow()
                        dTableResultados.Rows.Add(dRowNegativosCol(iRow).ItemArray())
                    End If
                Next
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
        End Try

    End Function

    ''' <summary>
    ''' Navision concepts land in a table suffixed "dynamicsnav", DBCentral concepts in
    ''' CONCEPTOS_ECONOMICOS_DOCUMENTO, then the Navision rows are appended so the caller reads one
    ''' merged table; the suffixed table also stays in the DataSet.
    ''' </summary>
    Public Function dSetGetConceptosEconomicosDocumentoExistentesParaRecalculo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bSoloAutomaticos As Boolean, ByVal bSoloEditables As Boolean) As DataSet

        Dim dbCmd As IDbCommand
        Dim dSet As DataSet

        Try

            dSet = New DataSet

            dbCmd = dbCmdSelectConceptosEconomicosDocumentoExistentesParaRecalculoNavision(iIdExpediente, iIdDocumento, bSoloAutomaticos, bSoloEditables)
            Database("DBCentralNavision").GetDataSetFromQuery(dbCmd, dSet, CONCEPTOS_ECONOMICOS_DOCUMENTO & "dynamicsnav")

            dbCmd = dbCmdSelectConceptosEconomicosDocumentoExistentesParaRecalculo(iIdExpediente, iIdDocumento, bSoloAutomaticos, bSoloEditables)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, CONCEPTOS_ECONOMICOS_DOCUMENTO)

            Utilities.AppendRowsToDataTable(dSet.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO), dSet.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO & "dynamicsnav"))        'AÑADIMOS TABLA CONCEPTOS DE NAVISION A TABLA DE CONCEPTOS RECALCULAR 


            Return dSet


        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            'componentes de clases
            dbCmd = Nothing
            ' The return value was already taken, so clearing dSet here does not affect what the
            ' caller receives.
            dSet = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Builds the gateway URL from the UrlPasarelaVisado setting plus the concept ids, entity, a
    ''' random 5-character id and an 8-character hash code.
    ''' </summary>
    Public Function daUrlPagoConceptos(ByVal sIdConceptos As String, ByVal iIdEntidad As Integer) As String
        Dim sUrlPago As String
        Dim oUtilidades As New Utilities
        Dim sId As String
        Dim sHash As String
        Try

            sUrlPago = ConfigurationSettings.AppSettings("UrlPasarelaVisado")

            sId = Utilities.CadenaAleatoria(5)
            ' The Integer is turned into text by &, so ids "12,13", entity 7 and id "aB3xZ" hash
            ' the string "12,137aB3xZ".
            sHash = Utilities.GeneraHash(sIdConceptos & iIdEntidad & sId)
            ' Substring throws if the hash is shorter than 8 characters, which ends in a logged
            ' LogSavedException.
            sHash = sHash.Substring(0, 8)

            sUrlPago = sUrlPago & "?idconceptos=" & sIdConceptos & "&identidad=" & iIdEntidad & "&id=" & sId & "&cod=" & sHash

            Return sUrlPago

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try
    End Function
    ''' <summary>
    ''' Recomputes the code from the returned parameters and reports whether it equals sHash.
    ''' </summary>
    Public Function ValidarHashPagoConceptos(ByVal sIdConceptos As String, ByVal iIdEntidad As Integer, ByVal sId As String, ByVal sHash As String) As Boolean
        Dim sHashAgenerar As String
        Dim oUtilidades As New Utilities
        Dim bValido As Boolean
        Try
            bValido = False
            ' Must keep the same input order and truncation as daUrlPagoConceptos, or valid URLs
            ' would fail.
            sHashAgenerar = Utilities.GeneraHash(sIdConceptos & iIdEntidad & sId)
            sHashAgenerar = sHashAgenerar.Substring(0, 8)
            If sHashAgenerar = sHash Then
                bValido = True
            Else
                bValido = False
            End If
            Return bValido
        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try
    End Function

#End Region

End Class
