Namespace Generic.Resources

    Public Class LanguagesClass

        ''' <summary>Languages of the resources; the values are the id_idioma of the database.</summary>
        Public Enum Languages
            Spanish = 1
            Galician = 2
            English = 3
            ''' <summary>The main window's language switch (021) names the program's second language so: Galician.</summary>
            Catalan = Galician
        End Enum

    End Class

End Namespace
