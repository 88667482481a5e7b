' Server-side data access for predefined texts, exposed as a MarshalByRefObject so it can be
' called across a remoting boundary. Each method builds its command or commands through Consultas
' and runs them against the database registered as "DBCentral". Single reads and the delete run as
' one query, while updates and inserts are grouped into an array passed to ExecuteTransaction.
' Every method uses the same error pattern: a LogSavedException passes through unchanged, and any
' other exception is written to the log and replaced by a new LogSavedException, so an error is
' logged only once.
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.Log

Public Class TextosPredefinidos : Inherits MarshalByRefObject
    '''<summary>
    ''' Obtiene los Textos Predefinidos
    ''' <param name="iTipoTexto">Indica el tipo de texto a buscar</param>
    ''' </summary>
    Public Function GetNombreDeTextosPredefinidos(ByVal iTipoTexto As Integer) As DataSet
        Dim cmd As IDbCommand
        Dim ds As DataSet


        Try
            cmd = Consultas.dbCmdSelectNombresDeTextosPredefinidos(iTipoTexto)
            ds = New DataSet
            ' The rows are loaded into a table named "Textos", so callers must read that table
            ' name from the returned DataSet.
            Database.Item("DBCentral").GetDataSetFromQuery(cmd, ds, "Textos")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return ds
    End Function


    '''<summary>
    ''' Retorna el contenido de un <paramref name="iId_Texto"/> predefinido.
    ''' </summary>
    Public Function GetTextoPredefinido(ByVal iId_Texto As Integer) As String
        Dim cmd As IDbCommand
        Dim sTexto As String

        Try
            cmd = Consultas.dbCmdSelectTextoPredefinido(iId_Texto)
            ' The scalar result of the query is converted with CStr and returned as the text
            ' content.
            sTexto = CStr(Database.Item("DBCentral").GetScalarFromQuery(cmd))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return sTexto

    End Function
    '''<summary>
    ''' Actualiza el texto predefinido <paramref name="iId_Texto"/>.
    ''' </summary>
    Public Function ActualizaTextoPredefinido(ByVal iId_Texto As Integer, ByVal sNombreTexto As String, ByVal sNuevoTexto As String, ByVal iFormatoTexto As TiposFormatoTexto, ByVal iIdTipoTexto As Integer, ByVal iIdNuevoTipoTexto As Integer, ByVal bActualizaTipoTexto As Boolean) As Boolean
        Dim cmds() As IDbCommand
        Dim cmd As IDbCommand
        Dim cmdActualiza As IDbCommand
        Dim cmdActulizaType As IDbCommand

        Try
            Dim myArray As New ArrayList

            ' The update of the text row always goes first in the list, and the type-change
            ' commands are appended only when bActualizaTipoTexto is True, so the list holds
            ' either one or three commands.
            cmdActualiza = Consultas.dbCmdUpdateTextosPredefinidos(iId_Texto, sNombreTexto, sNuevoTexto, iFormatoTexto)
            myArray.Add(cmdActualiza)

            If bActualizaTipoTexto = True Then
                ' The link to the old type, passed here as a string, is deleted before the link to
                ' iIdNuevoTipoTexto is inserted with "sistema" as user, and both run in the same
                ' transaction as the text update.
                cmd = Consultas.dbCmdDeleteTipoTextos(iId_Texto, CStr(iIdTipoTexto))
                myArray.Add(cmd)

                cmdActulizaType = Consultas.dbCmdInsertTextosTiposTexto(iId_Texto, iIdNuevoTipoTexto, "sistema")
                myArray.Add(cmdActulizaType)
            End If

            ' ReDim to Count - 1 gives exactly Count slots (three commands give indices 0 to 2),
            ' so CopyTo fills the typed array that ExecuteTransaction takes.
            ReDim cmds(myArray.Count - 1)
            myArray.CopyTo(cmds)
            Database.Item("DBCentral").ExecuteTransaction(cmds)

            ' Success returns True, and any failure leaves by an exception, so the function never
            ' returns False.
            Return True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    '''<summary>
    ''' Elimina un <paramref name="iId_Texto"/>.
    ''' </summary>
    Public Sub EliminaTextoPredefinido(ByVal iId_Texto As Integer, ByVal iId_Tipo_Texto As Integer)
        Dim cmd As IDbCommand

        Try
            cmd = Consultas.dbCmdDeleteTextosTiposTextos(iId_Texto, iId_Tipo_Texto)
            ' The delete is run through GetScalarFromQuery and its return value is discarded.
            Database.Item("DBCentral").GetScalarFromQuery(cmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    '''<summary>
    ''' Verifica si ya existe un texto con el nombre y tipo de texto seleccionado.
    ''' </summary>
    Public Function ExisteNombreDeTextoPredefinido(ByVal sNombre As String, ByVal iTipoTexto As Integer) As Boolean
        Dim cmd As IDbCommand
        Dim iTotal As Integer

        Try
            cmd = Consultas.dbCmdSelectTextoPredefinidos(sNombre, iTipoTexto)
            ' The scalar is read as a count of matching rows, so a result of 1 makes the function
            ' return True.
            iTotal = CInt(Database.Item("DBCentral").GetScalarFromQuery(cmd))

            ' When the count is 0 no Return runs, and the function falls through to End Function,
            ' returning the default False.
            If iTotal > 0 Then
                Return True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Sub GrabarNuevoTexto(ByVal sNombre As String, ByVal sTexto As String, ByVal iTipoTexto As Integer, ByVal iFormatoTexto As TiposFormatoTexto, ByVal sUsuario As String)
        Dim cmds(1) As IDbCommand
        Dim iIdTexto As Integer

        Try
            ' The new id is taken from the sequence first because both inserts below need the same
            ' id.
            iIdTexto = Database.Item("DBCentral").Sequences.GetNextSequence(5)

            ' The text row and its type link are inserted together in one transaction, both
            ' recorded with sUsuario.
            cmds(0) = Consultas.dbCmdInsertTextosPredefinidos(iIdTexto, sNombre, sTexto, iFormatoTexto, sUsuario)
            cmds(1) = Consultas.dbCmdInsertTextosTiposTexto(iIdTexto, iTipoTexto, sUsuario)
            Database.Item("DBCentral").ExecuteTransaction(cmds)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
