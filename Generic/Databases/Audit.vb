Imports System.Configuration

Namespace Generic.Databases

    ''' <summary>
    ''' The audit columns Ultima_Modificacion_Usuario and Ultima_Modificacion_Fecha, which the database's
    ''' tables carry when the setting AuditColumnsPresent is True. Each fragment starts with its own
    ''' comma, to follow the columns, values or SET items of the caller's statement. The audit values
    ''' are the user first; the date is the time of the call.
    ''' </summary>
    Public Class Audit

        Private Const KEY_AUDIT_COLUMNS_PRESENT As String = "AuditColumnsPresent"

        Public Shared Function IsAuditColumnsPresent() As Boolean
            Dim sValue As String = ConfigurationManager.AppSettings.Get(KEY_AUDIT_COLUMNS_PRESENT)
            Return Not String.IsNullOrEmpty(sValue) AndAlso Boolean.Parse(sValue)
        End Function

        Public Shared Function GetSqlInsertIntoStringForAuditColumns() As String
            Return ", Ultima_Modificacion_Usuario, Ultima_Modificacion_Fecha"
        End Function

        Public Shared Function GetSqlInsertValuesStringForAuditColumns(ByVal oAuditValues As Object) As String
            Return ", " & UserLiteral(oAuditValues) & ", " & Database.Item(0).QueryLiteral.FromDateTime(DateTime.Now)
        End Function

        Public Shared Function GetSqlUpdateValuesStringForAuditColumns(ByVal oAuditValues As Object) As String
            Return ", Ultima_Modificacion_Usuario = " & UserLiteral(oAuditValues) & ", Ultima_Modificacion_Fecha = " & Database.Item(0).QueryLiteral.FromDateTime(DateTime.Now)
        End Function

        ''' <summary>The user: the value given, or the first of the values given.</summary>
        Private Shared Function UserLiteral(ByVal oAuditValues As Object) As String
            Dim oUser As Object = oAuditValues
            If TypeOf oAuditValues Is Array Then oUser = CType(oAuditValues, Array).GetValue(0)
            Return Database.Item(0).QueryLiteral.FromString(If(oUser Is Nothing OrElse TypeOf oUser Is DBNull, Nothing, CStr(oUser)))
        End Function

    End Class

End Namespace
