' Wraps a value that may be missing so that it can stand for either a number or NULL. The
' constructor turns Nothing, DBNull and blank text into a missing value, unwraps another Number,
' parses other text as Decimal and keeps any other object as given. Widening conversions from the
' numeric types build instances implicitly. The narrowing conversions read the stored object back
' with the VB conversion functions, so a missing value becomes 0, or "" as text.
Namespace Generic.ServiceComponents

    ''' <summary>
    ''' A number that may be missing: built from Nothing, DBNull or an empty text it IsNothing, and the
    ''' queries then take it as NULL.
    ''' </summary>
    <Serializable()> _
    Public Class Number

        Private ReadOnly m_oValue As Object

        ''' <summary>A missing number.</summary>
        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(ByVal oValue As Object)
            If oValue Is Nothing OrElse TypeOf oValue Is DBNull OrElse _
               (TypeOf oValue Is String AndAlso CStr(oValue).Trim() = "") Then
                m_oValue = Nothing
            ElseIf TypeOf oValue Is Number Then
                ' Takes the inner value, so a Number built from a Number never nests, and a
                ' missing one stays missing.
                m_oValue = DirectCast(oValue, Number).Value
            ElseIf TypeOf oValue Is String Then
                ' Non-blank text is parsed with the current culture, so "1,5" gives 1.5 under a
                ' comma culture; text that is not a number throws InvalidCastException here.
                m_oValue = CDec(oValue)
            Else
                ' Any other object is stored unchecked; a non-numeric object only surfaces when a
                ' narrowing conversion reads it.
                m_oValue = oValue
            End If
        End Sub

        ''' <summary>The number, or Nothing when it is missing.</summary>
        Public ReadOnly Property Value() As Object
            Get
                Return m_oValue
            End Get
        End Property

        Public ReadOnly Property IsNothing() As Boolean
            Get
                Return m_oValue Is Nothing
            End Get
        End Property

        ''' <summary>The number as text; "" when it is missing.</summary>
        Public Overrides Function ToString() As String
            If m_oValue Is Nothing Then Return ""
            Return m_oValue.ToString()
        End Function

        Public Shared Widening Operator CType(ByVal iValue As Integer) As Number
            Return New Number(iValue)
        End Operator

        Public Shared Widening Operator CType(ByVal lValue As Long) As Number
            Return New Number(lValue)
        End Operator

        Public Shared Widening Operator CType(ByVal dValue As Double) As Number
            Return New Number(dValue)
        End Operator

        Public Shared Widening Operator CType(ByVal dValue As Decimal) As Number
            Return New Number(dValue)
        End Operator

        Public Shared Narrowing Operator CType(ByVal oNumber As Number) As Integer
            ' CInt rounds half to even and turns a missing value into 0, so a stored 2.5 gives 2
            ' and an empty Number gives 0.
            Return CInt(oNumber.m_oValue)
        End Operator

        Public Shared Narrowing Operator CType(ByVal oNumber As Number) As Long
            Return CLng(oNumber.m_oValue)
        End Operator

        Public Shared Narrowing Operator CType(ByVal oNumber As Number) As Double
            Return CDbl(oNumber.m_oValue)
        End Operator

        Public Shared Narrowing Operator CType(ByVal oNumber As Number) As Decimal
            Return CDec(oNumber.m_oValue)
        End Operator

        Public Shared Narrowing Operator CType(ByVal oNumber As Number) As String
            Return oNumber.ToString()
        End Operator

    End Class

End Namespace
