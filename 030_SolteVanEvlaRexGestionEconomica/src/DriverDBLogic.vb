' Moves accounting movements between a local accounting database and the central-server economic
' components, and writes them to a fixed-width export file. iBaseInteraccion picks the database:
' SeleccionaDBLogic turns it into a connection name that each later Database(m_sBaseInteraccion)
' call reads, so that method has to run before any query. The pending-charge flow reads the
' movements, passes them to ResumenesEconomicos, and then marks them in the local movimientos
' table inside a transaction. Every method logs an unexpected exception remotely and rethrows it
' as a LogSavedException, and passes an existing LogSavedException on unchanged, so each error is
' logged only once up the call chain.
#Region " Imports "

Imports System.Text

Imports Generic
Imports Generic.Log.Shared
Imports Generic.Log.Client
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServicio
Imports SolteVan.ComponentesDeServidor.GestionEconomica

#End Region ' Imports


Public Class DriverDBLogic

    ''' <summary>
    ''' Values compared against m_iBaseInteraccion in SeleccionaDBLogic; only BASEEMPRESA (1)
    ''' selects the company database, and any other number, including the default 0, selects the
    ''' fiscal-year database.
    ''' </summary>
    Enum MDBLogic
        BASEEJERCICIO = 0
        BASEEMPRESA = 1
    End Enum

    'Textos constantes
    Private Const DOCUMENTO_VACIO As String = "      "
    ''' <summary>
    ''' Marker compared with the documento column to find movements still waiting to be sent; the
    ''' filter also accepts values matched by the pattern built beside it.
    ''' </summary>
    Private Const DOCUMENTO_A_INCLUIR As String = "     I"
    ''' <summary>
    ''' Value written into documento once the movements have been sent, and also matched by the
    ''' update's own filter, so running the update again on rows already marked leaves them
    ''' unchanged.
    ''' </summary>
    Private Const DOCUMENTO_INCLUIDO_PROV As String = "L     "

    ''' <summary>
    ''' Document state codes passed to the central components: traspasado after reconciliation, and
    ''' fichero and pendiente when the export file is generated.
    ''' </summary>
    Private Const ESTADO_TRASPASADO As String = "T"
    Private Const ESTADO_PENDIENTE As String = "P"
    Private Const ESTADO_FICHERO As String = "F"

    ''' <summary>
    ''' Connection name chosen by SeleccionaDBLogic; it is only valid after that call, and every
    ''' query in this class is built or run on it.
    ''' </summary>
    Private m_sBaseInteraccion As String
    ''' <summary>
    ''' Raw selector with MDBLogic values; set it before calling a public method, because
    ''' SeleccionaDBLogic reads it each time.
    ''' </summary>
    Private m_iBaseInteraccion As Integer

#Region "Gets y Sets Variablres"

    Public Property iBaseInteraccion() As Integer
        Get
            iBaseInteraccion = m_iBaseInteraccion
        End Get
        Set(ByVal Value As Integer)
            m_iBaseInteraccion = Value
        End Set
    End Property

#End Region ' Gets y Sets

#Region "Publicos"

    ''' <summary>
    ''' Returns the CodigoCuenta and Cuenta of every row in the chart of accounts, in a table named
    ''' CANALES_COBRO; the brackets are needed because the table name has spaces.
    ''' </summary>
    Public Function GetCanalesCobro() As DataTable

        Try
            Dim dSet As New Data.DataSet
            Dim sSQL As New System.Text.StringBuilder
            Dim Contabilidad As New Contabilidad

            SeleccionaDBLogic()

            sSQL.Append("SELECT [Plan de cuentas].CodigoCuenta , [Plan de cuentas].Cuenta ")
            sSQL.Append(" FROM [Plan de cuentas]")

            Return DameTablaSelect(dSet, "CANALES_COBRO", sSQL.ToString)

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Parameterless form; -1 means "all members" throughout this class, so no account filter is
    ''' applied.
    ''' </summary>
    Public Function CargosAbonosLogicToServidorCentral()
        Try
            CargosAbonosLogicToServidorCentral(-1)

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Reads the pending charge and credit movements, passes them with the user's delegation code
    ''' and user to InsertaConceptosEconomicosContabilidad, and then marks them as sent. The central
    ''' insert comes first, so a failure there leaves the local rows unmarked and they are picked up
    ''' on the next run. A failure in the later update rolls back only the local transaction.
    ''' </summary>
    Public Function CargosAbonosLogicToServidorCentral(ByVal id_colegiado As Integer)

        Dim dbCmd As IDbCommand
        Dim dTblCargosAbono As DataTable
        Dim dbConnection As IDbConnection
        Dim dbTransaction As IDbTransaction
        Dim ResumenesEconomicos As ComponentesDeServidor.GestionEconomica.ResumenesEconomicos

        Try

            SeleccionaDBLogic()

            If id_colegiado = -1 Then
                dTblCargosAbono = dTableGetCargosAbonosPendientesLiquidar()
            Else
                dTblCargosAbono = dTableGetCargosAbonosPendientesLiquidar(id_colegiado)
            End If

            ' With no pending rows nothing is sent and no transaction is opened, so the Finally
            ' block skips the close calls.
            If dTblCargosAbono.Rows.Count > 0 Then

                ResumenesEconomicos = New ComponentesDeServidor.GestionEconomica.ResumenesEconomicos

                ResumenesEconomicos.InsertaConceptosEconomicosContabilidad(id_colegiado, dTblCargosAbono, _
                                                                           EstadoDeUsuario.CodigoDelegacion, EstadoDeUsuario.UsuarioConectado)

                dbTransaction = Database(m_sBaseInteraccion).OpenTransaction
                dbConnection = dbTransaction.Connection

                ' The update uses the same -1 or member filter as the read, so it marks the same
                ' set of rows that was just sent.
                If id_colegiado = -1 Then
                    dbCmd = dbCmdUpdateActualizarCargosAbonosAPendientes()
                Else
                    dbCmd = dbCmdUpdateActualizarCargosAbonosAPendientes(id_colegiado)
                End If

                dbCmd.Connection = dbConnection
                dbCmd.Transaction = dbTransaction
                Database(m_sBaseInteraccion).ExecuteQuery(dbCmd)

                dbTransaction.Commit()

            End If

        Catch exLog As Log.LogSavedException
            ' A rollback is attempted only when the transaction was actually opened and still has
            ' a connection; a failure before OpenTransaction leaves dbTransaction as Nothing.
            If Not dbTransaction Is Nothing AndAlso Not dbTransaction.Connection Is Nothing Then
                dbTransaction.Rollback()
            End If
            Throw exLog
        Catch ex As Exception
            If Not dbTransaction Is Nothing AndAlso Not dbTransaction.Connection Is Nothing Then
                dbTransaction.Rollback()
            End If
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            dbCmd = Nothing
            ResumenesEconomicos = Nothing
            If Not dbTransaction Is Nothing Then
                Database("DBCentral").CloseTransaction(dbTransaction)
                Database("DBCentral").CloseConnection(dbConnection)
            End If
        End Try
    End Function

    Private Function dTableGetCargosAbonosPendientesLiquidar() As DataTable
        Try
            Return dTableGetCargosAbonosPendientesLiquidar(-1)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' For a real member id, the account filter comes from
    ''' Contabilidad.GetCuentaCorrienteColegiado; for -1 every pending row is read. It relies on the
    ''' caller having already run SeleccionaDBLogic.
    ''' </summary>
    Private Function dTableGetCargosAbonosPendientesLiquidar(ByVal id_colegiado As Integer) As DataTable

        Try
            Dim dSet As New DataSet

            Dim Contabilidad As New Contabilidad
            Dim dbcmd As IDbCommand

            If id_colegiado <> -1 Then
                dbcmd = dbCmdSelectCargosyAbonosPendientes(Contabilidad.GetCuentaCorrienteColegiado(CObj(id_colegiado)))
            Else
                dbcmd = dbCmdSelectCargosyAbonosPendientes()
            End If

            Database(m_sBaseInteraccion).GetDataSetFromQuery(dbcmd, dSet, "CARGOS_ABONOS_LOGIC")

            ' The DataSet is new, so the filled table is the only one and index 0 is it.
            Return dSet.Tables(0)


        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Fills the caller's DataSet under sNombreTabla and returns that table by name; the command is
    ''' disposed in Finally whether or not the query succeeds.
    ''' </summary>
    Private Function DameTablaSelect(ByVal dSet As System.Data.DataSet, ByVal sNombreTabla As String, ByVal sSQL As String) As System.Data.DataTable

        Dim dbCmd As System.Data.IDbCommand

        Try

            dbCmd = Database(m_sBaseInteraccion).NewCommand(sSQL)
            Database(m_sBaseInteraccion).GetDataSetFromQuery(dbCmd, dSet, sNombreTabla)

            Return dSet.Tables(sNombreTabla)

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Maps the selector to a connection name: 1 gives DBLogicEmpresa, and every other value gives
    ''' DBLogicEjercicio.
    ''' </summary>
    Private Sub SeleccionaDBLogic()

        Try

            If m_iBaseInteraccion = MDBLogic.BASEEMPRESA Then
                m_sBaseInteraccion = "DBLogicEmpresa"
            Else
                m_sBaseInteraccion = "DBLogicEjercicio"

            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Asks the central components which documents for the year and delegation need checking. It
    ''' then looks up which of them exist in the local movimientos table and hands those rows to
    ''' MovimientosContables to set them to ESTADO_TRASPASADO.
    ''' </summary>
    Public Function ActualizaEstadoMovimientosServidorCentral(ByVal iano As Integer, ByVal iIdDelegacion As Integer) As DataTable


        Dim dbcmd As IDbCommand
        Dim dSet As Data.DataSet
        Dim sDocumentos As StringBuilder
        Dim iPosFila As Integer
        Dim ResumenesEconomicos As ComponentesDeServidor.GestionEconomica.ResumenesEconomicos
        Dim dSetDocumentos As Data.DataSet
        Dim MovimientosContables As ComponentesDeServidor.GestionEconomica.MovimientosContables

        Try

            dSetDocumentos = New Data.DataSet
            ResumenesEconomicos = New ComponentesDeServidor.GestionEconomica.ResumenesEconomicos
            sDocumentos = New StringBuilder

            dSetDocumentos = ResumenesEconomicos.dSetGetMovimientosContablesVerificarImportacion(iano, iIdDelegacion)

            ' The row check also guarantees that the IN list built below holds at least one value
            ' and never comes out as "()".
            If dSetDocumentos.Tables(0).Rows.Count > 0 Then

                ' Each document is turned into a literal by QueryLiteral.FromString and followed
                ' by a comma; for two documents with literals L1 and L2, the builder holds
                ' "L1,L2,".
                For iPosFila = 0 To dSetDocumentos.Tables(0).Rows.Count - 1

                    sDocumentos.Append(Database("DBCentral").QueryLiteral.FromString(dSetDocumentos.Tables(0).Rows(iPosFila).Item(0).ToString))
                    sDocumentos.Append(",")

                Next

                ' Wraps the list and drops the trailing comma: "L1,L2," becomes "(L1,L2,", then
                ' "(L1,L2", then "(L1,L2)".
                sDocumentos.Insert(0, "(")
                sDocumentos.Remove(sDocumentos.Length - 1, 1)
                sDocumentos.Append(")")

                SeleccionaDBLogic()

                dSet = New Data.DataSet

                dbcmd = dbCmdSelectDocumentosConClausula(sDocumentos.ToString)
                Database(m_sBaseInteraccion).GetDataSetFromQuery(dbcmd, dSet, "Documentos_Actualizar")


                ' Only documents found locally are passed on; if none of the requested documents
                ' exist here, no state is changed.
                If dSet.Tables(0).Rows.Count > 0 Then
                    MovimientosContables = New ComponentesDeServidor.GestionEconomica.MovimientosContables
                    MovimientosContables.ActualizaEstadoDocumentos(dSet, ESTADO_TRASPASADO, iano, iIdDelegacion)

                End If

            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Writes every movement pending export for the year and delegation as one fixed-width line to
    ''' a temporary file next to the calling assembly. It copies that file to the configured path,
    ''' deletes the temporary copy, and then updates the document states using ESTADO_FICHERO and
    ''' ESTADO_PENDIENTE. An empty result still produces an empty file, and the state update still
    ''' runs.
    ''' </summary>
    Public Function GeneraArchivoMovimientos(ByVal iAno As Integer, ByVal iIdDelegacion As Integer)

        Dim dTbl As DataTable
        Dim iFila As Integer
        Dim CallingAsembly As CallingAssembly
        Dim ResumenEconomico As ComponentesDeServidor.GestionEconomica.ResumenesEconomicos
        Dim ResumenesEconomicos As ComponentesDeServidor.GestionEconomica.ResumenesEconomicos
        Dim StreamWriterMovimientos As IO.StreamWriter
        Dim sfilaMovimiento As StringBuilder

        Try

            ResumenEconomico = New ComponentesDeServidor.GestionEconomica.ResumenesEconomicos
            dTbl = New DataTable

            dTbl = ResumenEconomico.dSetGetMovimientosContablesPendientesExportar(iAno, iIdDelegacion).Tables(0)

            ResumenEconomico = Nothing

            Dim sFichero As String = "TmpContabilidad.txt"

            'Asignacion de fichero
            CallingAsembly = New CallingAssembly
            Dim sFicheroTemp As String = CallingAsembly.Directory & "\" & sFichero
            'Creamos fichero temporal
            StreamWriterMovimientos = New IO.StreamWriter(sFicheroTemp, False)
            sfilaMovimiento = New StringBuilder

            'Formato de fila en el fichero de asiento de resumen
            For iFila = 0 To dTbl.Rows.Count - 1

                ' One builder is reused for every row, so it is cleared first to keep the previous
                ' line out of this one.
                sfilaMovimiento.Remove(0, sfilaMovimiento.Length)
                ' Text fields are trimmed and right-padded with spaces, and amounts are
                ' right-aligned; when every value fits its width, each line is 347 characters
                ' long.
                sfilaMovimiento.Append(sCompletaCampoConEspacios(dTbl.Rows(iFila).Item("CargoAbono").ToString, 1))
                ' CType to String fails on a database null, whereas the ToString calls on other
                ' fields turn a null into an empty field.
                sfilaMovimiento.Append(sCompletaCampoConEspacios(CType(dTbl.Rows(iFila).Item("CuentaCargo"), String), 15))
                sfilaMovimiento.Append(Space(15))
                sfilaMovimiento.Append(sCompletaCampoConEspacios(dTbl.Rows(iFila).Item("Periodo").ToString, 2))
                sfilaMovimiento.Append(sCompletaCampoConEspacios(dTbl.Rows(iFila).Item("Asiento").ToString, 5))
                sfilaMovimiento.Append(sCompletaCampoConEspacios(dTbl.Rows(iFila).Item("Documento").ToString, 6))
                sfilaMovimiento.Append(sCompletaCampoConEspacios(dTbl.Rows(iFila).Item("Comentario").ToString, 25))
                ' VB Format gives six digits (day, month, two-digit year), so the value fills its
                ' 6-character slot exactly.
                sfilaMovimiento.Append(sCompletaCampoConEspacios(Format(dTbl.Rows(iFila).Item("Fecha"), "ddMMyy").ToString, 6))
                sfilaMovimiento.Append(Space(6))
                ' Amounts are rounded to two decimals before padding; for example 1234.567 becomes
                ' 1234.57 and is written as eight spaces followed by "1234.57".
                sfilaMovimiento.Append(sCompletaImporteConCaracter(Generic.ServiceComponents.Utilities.Round(CType(dTbl.Rows(iFila).Item("Importe"), Double), 2), 15, " "))
                sfilaMovimiento.Append(Space(3))  'L=1
                sfilaMovimiento.Append(Space(3))  'L=1
                sfilaMovimiento.Append(Space(3))  'L=2
                sfilaMovimiento.Append(Space(3))  'L=2
                sfilaMovimiento.Append(Space(1))
                sfilaMovimiento.Append(sCompletaCampoConEspacios(dTbl.Rows(iFila).Item("Serie").ToString, 2))
                sfilaMovimiento.Append(sCompletaCampoConEspacios(dTbl.Rows(iFila).Item("FacturaRegistro").ToString, 7))
                sfilaMovimiento.Append(Space(1))
                sfilaMovimiento.Append(sCompletaCampoConEspacios(dTbl.Rows(iFila).Item("CtaClienteProv").ToString, 9))
                sfilaMovimiento.Append(sCompletaCampoConEspacios(dTbl.Rows(iFila).Item("NifClienteProv").ToString, 9))
                sfilaMovimiento.Append(sCompletaCampoConEspacios(dTbl.Rows(iFila).Item("NombreClienteProv").ToString, 25))
                sfilaMovimiento.Append(Space(1))
                sfilaMovimiento.Append(Space(1))
                sfilaMovimiento.Append(Space(5))
                sfilaMovimiento.Append(sCompletaCampoConEspacios(dTbl.Rows(iFila).Item("L1_IVA").ToString, 5))
                sfilaMovimiento.Append(Space(5))
                sfilaMovimiento.Append(Space(1))
                sfilaMovimiento.Append(Space(1))
                sfilaMovimiento.Append(sCompletaImporteConCaracter(Generic.ServiceComponents.Utilities.Round(CType(dTbl.Rows(iFila).Item("L1BaseIVA"), Double), 2), 15, " "))
                sfilaMovimiento.Append(Space(1))
                sfilaMovimiento.Append(sCompletaImporteConCaracter(Generic.ServiceComponents.Utilities.Round(CType(dTbl.Rows(iFila).Item("L1CuotaIVA"), Double), 2), 15, " "))
                sfilaMovimiento.Append(Space(13))
                sfilaMovimiento.Append(Space(5))
                sfilaMovimiento.Append(Space(5))
                sfilaMovimiento.Append(Space(5))
                sfilaMovimiento.Append(Space(1))
                sfilaMovimiento.Append(Space(1))
                sfilaMovimiento.Append(Space(15))
                sfilaMovimiento.Append(Space(1))
                sfilaMovimiento.Append(Space(15))
                sfilaMovimiento.Append(Space(13))
                sfilaMovimiento.Append(Space(5))
                sfilaMovimiento.Append(Space(5))
                sfilaMovimiento.Append(Space(5))
                sfilaMovimiento.Append(Space(1))
                sfilaMovimiento.Append(Space(1))
                sfilaMovimiento.Append(Space(15))
                sfilaMovimiento.Append(Space(1))
                sfilaMovimiento.Append(Space(15))
                sfilaMovimiento.Append(Space(13))
                StreamWriterMovimientos.WriteLine(sfilaMovimiento.ToString)

            Next

            ' Flush and Close must come before File.Copy so the copied file contains every line.
            StreamWriterMovimientos.Flush()
            StreamWriterMovimientos.Close()


            Dim sEmpresaContabiliad As String = System.Configuration.ConfigurationSettings.AppSettings("EmpresaContabilidad")
            Dim sPathFicheroMovimientos As String = System.Configuration.ConfigurationSettings.AppSettings("PATHFicheroContabilidad")

            ' The copy overwrites an existing file of the same name; the name is the configured
            ' path plus "\MOV", the company setting, the year and ".txt".
            IO.File.Copy(sFicheroTemp, sPathFicheroMovimientos & sNombreFicheroMovExp(sEmpresaContabiliad, iAno), True)
            IO.File.Delete(sFicheroTemp)

            ResumenesEconomicos = New ComponentesDeServidor.GestionEconomica.ResumenesEconomicos
            ResumenesEconomicos.ActualizaEstadoDocumentos(ESTADO_FICHERO, ESTADO_PENDIENTE, iAno, iIdDelegacion)
            ResumenesEconomicos = Nothing

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' Closes the writer again for the error path; a second Close on an already closed
            ' StreamWriter does nothing.
            If Not StreamWriterMovimientos Is Nothing Then
                StreamWriterMovimientos.Close()
            End If
            ResumenEconomico = Nothing
            ResumenesEconomicos = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Right-pads the trimmed text to iLongitud characters: "AB " with length 5 trims to "AB", the
    ''' loop runs from 0 to 2 and adds three spaces, giving "AB   ". Text longer than iLongitud is
    ''' kept whole and is not cut.
    ''' </summary>
    Private Function sCompletaCampoConEspacios(ByVal sCampo As String, ByVal iLongitud As Integer) As String

        Dim iPosFila As Integer
        Dim sReturn As String

        Try

            sReturn = ""
            sReturn += sCampo.Trim

            ' The upper bound goes negative when the text is at least as long as the field, so the
            ' loop body never runs.
            For iPosFila = 0 To iLongitud - sCampo.Trim.Length - 1

                sReturn += " "

            Next

            Return sReturn

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Formats with at least one integer digit and one to two decimals, so 0 gives "0.0" and 5.25
    ''' gives "5.25". It swaps a comma decimal separator for a dot, then left-pads with sCaracter to
    ''' iLongitud. For 1234.5 and length 15, "1234.5" is six characters, so nine pad characters come
    ''' first.
    ''' </summary>
    Private Function sCompletaImporteConCaracter(ByVal dCampo As Double, ByVal iLongitud As Integer, ByVal sCaracter As String) As String

        Dim iPosFila As Integer
        Dim sReturn As String
        Dim sCampo As String

        Try

            sReturn = ""
            sCampo = dCampo.ToString("#0.0#")
            ' The "#0.0#" format has no group separator, so any comma here can only be the current
            ' culture's decimal separator.
            sCampo = sCampo.Replace(",", ".")

            For iPosFila = 0 To iLongitud - sCampo.Length - 1

                sReturn += sCaracter

            Next

            sReturn += sCampo

            Return sReturn

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' The leading backslash joins the name onto the configured directory, which therefore must not
    ''' end with a separator.
    ''' </summary>
    Private Function sNombreFicheroMovExp(ByVal nEmpresa As String, ByVal nEjercicio As String) As String

        Try

            Return "\MOV" & nEmpresa & nEjercicio & ".txt"

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Function

#End Region ' Publicos

#Region "Privados"

    ''' <summary>
    ''' Builds the select of pending movements. A blank or whitespace account omits the account
    ''' condition, leaving only the documento condition. Any failure disposes a partly built command
    ''' before it rethrows.
    ''' </summary>
    Private Function dbCmdSelectCargosyAbonosPendientes(ByVal snumcuentacorr As String) As IDbCommand

        Dim dbCmd As IDbCommand = Nothing
        Dim sSQL As System.Text.StringBuilder

        Try
            sSQL = New System.Text.StringBuilder(367)
            sSQL.Append("SELECT movposicion , cargoabono , importe , codigocuenta , documento ")
            sSQL.Append(", comentario ")
            sSQL.Append("FROM movimientos ")
            sSQL.Append("WHERE ")

            ' The " AND " is appended only together with the account condition, so the WHERE stays
            ' valid whether or not the condition is present.
            If snumcuentacorr.Trim <> "" Then
                sSQL.Append("codigocuenta LIKE ")
                sSQL.Append(Database("DBCentral").QueryLiteral.FromString(snumcuentacorr) & " AND ")
            End If

            sSQL.Append("  ( documento = ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromString(DOCUMENTO_A_INCLUIR))
            sSQL.Append(" OR documento LIKE " & Database("DBCentral").QueryLiteral.FromString("i*") & " )")

            dbCmd = Database(m_sBaseInteraccion).NewCommand(sSQL.ToString)

        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException

        Finally
            sSQL = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Delegates with an empty account, which the check in the main overload reads as "no account
    ''' filter".
    ''' </summary>
    Private Function dbCmdSelectCargosyAbonosPendientes() As IDbCommand

        Try
            Return dbCmdSelectCargosyAbonosPendientes("")
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Builds the update that sets documento to the sent marker. It uses the same account and
    ''' pending conditions as the select, and also matches rows that already hold the marker. The
    ''' member account is resolved through Contabilidad only when the id is not -1.
    ''' </summary>
    Private Function dbCmdUpdateActualizarCargosAbonosAPendientes(ByVal iIdColegiado As Integer) As IDbCommand

        Dim dbCmd As IDbCommand = Nothing
        Dim Contabilidad As Contabilidad
        Dim sSQL As System.Text.StringBuilder

        Try

            Contabilidad = New Contabilidad
            sSQL = New System.Text.StringBuilder(367)

            sSQL.Append(" UPDATE movimientos ")
            sSQL.Append(" set documento= ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromString(DOCUMENTO_INCLUIDO_PROV))
            sSQL.Append(" WHERE ")

            If iIdColegiado <> -1 Then

                sSQL.Append(" codigocuenta LIKE ")
                sSQL.Append(Database("DBCentral").QueryLiteral.FromString(Contabilidad.GetCuentaCorrienteColegiado(CObj(iIdColegiado))) & " AND ")

            End If

            sSQL.Append("  ( documento = ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromString(DOCUMENTO_A_INCLUIR))
            sSQL.Append(" OR documento LIKE " & Database("DBCentral").QueryLiteral.FromString("i*") & " ")
            sSQL.Append(" OR documento = ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromString(DOCUMENTO_INCLUIDO_PROV) & ") ")

            dbCmd = Database(m_sBaseInteraccion).NewCommand(sSQL.ToString)

        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException

        Finally
            sSQL = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' sClausula is placed into the SQL as given, so it must already be a complete, parenthesised
    ''' list of literals, such as the one built in ActualizaEstadoMovimientosServidorCentral.
    ''' </summary>
    Private Function dbCmdSelectDocumentosConClausula(ByVal sClausula As String) As IDbCommand

        Dim dbCmd As IDbCommand = Nothing
        Dim sSQL As System.Text.StringBuilder

        Try


            sSQL = New System.Text.StringBuilder(367)

            sSQL.Append("SELECT  documento ")
            sSQL.Append("FROM movimientos ")
            sSQL.Append("WHERE ")
            sSQL.Append("  documento in ")
            sSQL.Append(sClausula)

            dbCmd = Database(m_sBaseInteraccion).NewCommand(sSQL.ToString)

        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException

        Finally
            sSQL = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' The -1 passed here skips the account condition, so the update affects every pending or
    ''' already-marked row.
    ''' </summary>
    Private Function dbCmdUpdateActualizarCargosAbonosAPendientes() As IDbCommand

        Try
            Return dbCmdUpdateActualizarCargosAbonosAPendientes(-1)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Function

#End Region

End Class
