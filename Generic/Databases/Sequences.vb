Namespace Generic.Databases

    ''' <summary>
    ''' The counters of table Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual), read by id
    ''' or by description. The counter of row 0 is the last Id_Secuencia given out. A database whose
    ''' Ascending is False (TorneRa's local file) counts down, so its ids never meet the server's.
    ''' </summary>
    Public Class Sequences

        Private ReadOnly m_oDatabase As DBProvider
        Private m_bAscending As Boolean = True

        Friend Sub New(ByVal oDatabase As DBProvider)
            m_oDatabase = oDatabase
        End Sub

        Public Property Ascending() As Boolean
            Get
                Return m_bAscending
            End Get
            Set(ByVal value As Boolean)
                m_bAscending = value
            End Set
        End Property

        ''' <summary>Moves the counter with this Id_Secuencia one step and returns its new value.</summary>
        Public Function GetNextSequence(ByVal iIdSequence As Integer) As Integer
            Return NextValue("Id_Secuencia", iIdSequence)
        End Function

        ''' <summary>
        ''' Moves the counter with this description one step and returns its new value. Text that is a
        ''' number and no counter's description (CInt(id).ToString) names the counter by its id.
        ''' </summary>
        Public Function GetNextSequence(ByVal sSequence As String) As Integer
            Dim iIdSequence As Integer
            If Integer.TryParse(sSequence, iIdSequence) AndAlso Not HasDescription(sSequence) Then Return NextValue("Id_Secuencia", iIdSequence)
            Return NextValue("Descripcion_Secuencia", sSequence)
        End Function

        Private Function HasDescription(ByVal sSequence As String) As Boolean
            Using dbCmd As IDbCommand = NewCommand("SELECT COUNT(*) FROM Secuencias WHERE Descripcion_Secuencia = {0}", sSequence)
                Return CInt(m_oDatabase.GetScalarFromQuery(dbCmd)) > 0
            End Using
        End Function

        ''' <summary>The counter's current value; fails when no counter has this description.</summary>
        Public Function GetSequence(ByVal sSequence As String) As Integer
            Using dbCmd As IDbCommand = NewCommand("SELECT Cuenta_Actual FROM Secuencias WHERE Descripcion_Secuencia = {0}", sSequence)
                Return CurrentValue(m_oDatabase.GetScalarFromQuery(dbCmd), sSequence)
            End Using
        End Function

        ''' <summary>Adds a counter with this description, starting at the value given.</summary>
        Public Sub InitializeSequence(ByVal sSequence As String, Optional ByVal iValue As Integer = 0)
            Dim dbTrans As IDbTransaction = m_oDatabase.OpenTransaction()
            Dim dbConn As IDbConnection = dbTrans.Connection
            Try
                Dim iIdSequence As Integer
                Using dbCmd As IDbCommand = m_oDatabase.NewCommand("SELECT MAX(Id_Secuencia) FROM Secuencias")
                    dbCmd.Transaction = dbTrans
                    Dim oMax As Object = m_oDatabase.GetScalarFromQuery(dbCmd)
                    iIdSequence = If(oMax Is Nothing OrElse TypeOf oMax Is DBNull, 0, CInt(oMax)) + 1
                End Using
                Using dbCmd As IDbCommand = NewCommand("INSERT INTO Secuencias (Id_Secuencia, Descripcion_Secuencia, Cuenta_Actual) VALUES ({0}, {1}, {2})", iIdSequence, sSequence, iValue)
                    dbCmd.Transaction = dbTrans
                    m_oDatabase.ExecuteQuery(dbCmd)
                End Using
                Using dbCmd As IDbCommand = NewCommand("UPDATE Secuencias SET Cuenta_Actual = {0} WHERE Id_Secuencia = 0", iIdSequence)
                    dbCmd.Transaction = dbTrans
                    m_oDatabase.ExecuteQuery(dbCmd)
                End Using
                dbTrans.Commit()
            Finally
                m_oDatabase.CloseTransaction(dbTrans)
                m_oDatabase.CloseConnection(dbConn)
            End Try
        End Sub

        ''' <summary>Moves and reads the counter in one transaction of its own.</summary>
        Private Function NextValue(ByVal sKeyColumn As String, ByVal oKey As Object) As Integer
            Dim dbTrans As IDbTransaction = m_oDatabase.OpenTransaction()
            Dim dbConn As IDbConnection = dbTrans.Connection
            Try
                Dim iNext As Integer
                Using dbCmd As IDbCommand = NewCommand("UPDATE Secuencias SET Cuenta_Actual = Cuenta_Actual " & If(m_bAscending, "+", "-") & " 1 WHERE " & sKeyColumn & " = {0}", oKey)
                    dbCmd.Transaction = dbTrans
                    m_oDatabase.ExecuteQuery(dbCmd)
                End Using
                Using dbCmd As IDbCommand = NewCommand("SELECT Cuenta_Actual FROM Secuencias WHERE " & sKeyColumn & " = {0}", oKey)
                    dbCmd.Transaction = dbTrans
                    iNext = CurrentValue(m_oDatabase.GetScalarFromQuery(dbCmd), oKey)
                End Using
                dbTrans.Commit()
                Return iNext
            Finally
                m_oDatabase.CloseTransaction(dbTrans)
                m_oDatabase.CloseConnection(dbConn)
            End Try
        End Function

        Private Shared Function CurrentValue(ByVal oValue As Object, ByVal oKey As Object) As Integer
            If oValue Is Nothing OrElse TypeOf oValue Is DBNull Then
                Throw New ArgumentException("There is no sequence '" & Convert.ToString(oKey) & "'.")
            End If
            Return CInt(oValue)
        End Function

        ''' <summary>
        ''' A command whose {n} marks are parameters holding the values: @pn for SQL Server, ? for the
        ''' Access file's OleDb.
        ''' </summary>
        Private Function NewCommand(ByVal sQuery As String, ByVal ParamArray aoValues() As Object) As IDbCommand
            Dim asMarks(aoValues.Length - 1) As Object
            Dim dbCmd As IDbCommand = m_oDatabase.NewCommand()
            For i As Integer = 0 To aoValues.Length - 1
                Dim dbParam As IDbDataParameter = dbCmd.CreateParameter()
                dbParam.ParameterName = "@p" & i
                dbParam.Value = aoValues(i)
                dbCmd.Parameters.Add(dbParam)
                asMarks(i) = If(m_oDatabase.CurrentDBProvider = Database.SupportedDBProviders.OleDB, "?", "@p" & i)
            Next
            dbCmd.CommandText = String.Format(sQuery, asMarks)
            Return dbCmd
        End Function

    End Class

End Namespace
