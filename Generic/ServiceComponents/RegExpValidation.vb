Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Generic.ServiceComponents

    ''' <summary>Checks a value against the pattern of a kind of data.</summary>
    Public Class RegExpValidation

        Public Enum TypeValidation
            Mail
            Telephone
            DecimalScientific
        End Enum

        Private Const PATRON_MAIL As String = "^[\w.+'-]+@[\w-]+(\.[\w-]+)+$"
        Private Const PATRON_TELEFONO As String = "^\+?\d+$"

        ''' <summary>True when the value (as text, trimmed) has the form of the kind asked for; Nothing and DBNull do not.</summary>
        Public Function Validate(ByVal oValor As Object, ByVal iTipo As TypeValidation) As Boolean
            If oValor Is Nothing OrElse TypeOf oValor Is DBNull Then Return False
            Dim sValor As String = oValor.ToString().Trim()
            Select Case iTipo
                Case TypeValidation.Mail
                    Return Regex.IsMatch(sValor, PATRON_MAIL)
                Case TypeValidation.Telephone
                    Return Regex.IsMatch(sValor, PATRON_TELEFONO)
                Case TypeValidation.DecimalScientific
                    Return Regex.IsMatch(sValor, PatronDecimal()) AndAlso Regex.IsMatch(sValor, "\d")
            End Select
            Return False
        End Function

        ''' <summary>A number with the current culture's separators, optionally with an exponent ("1.234,5e-3" in Spanish).</summary>
        Private Shared Function PatronDecimal() As String
            Dim oFormato As NumberFormatInfo = CultureInfo.CurrentCulture.NumberFormat
            Dim sDecimal As String = Regex.Escape(oFormato.NumberDecimalSeparator)
            Dim sGrupo As String = Regex.Escape(oFormato.NumberGroupSeparator)
            Return "^[+-]?(\d{1,3}(" & sGrupo & "\d{3})+|\d*)(" & sDecimal & "\d*)?([eE][+-]?\d+)?$"
        End Function

    End Class

End Namespace
