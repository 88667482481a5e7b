Namespace Generic.Resources

    Public Class LanguagesClass

        ''' <summary>Languages of the resources; the values are the id_idioma of the database.</summary>
        Public Enum Languages
            Spanish = 1
            Galician = 2
            English = 3
            Catalan = 4
        End Enum

    End Class

End Namespace
