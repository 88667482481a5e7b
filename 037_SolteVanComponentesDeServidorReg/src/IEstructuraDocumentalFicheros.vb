''' <summary>
''' Abstracts file-system access for the document structure: a path separator, a base directory,
''' creating directories, moving, copying and deleting files, and reading a file's last modification
''' time.
''' </summary>
Friend Interface IEstructuraDocumentalFicheros

    ReadOnly Property SeparadorDirectorio() As String

    ReadOnly Property DirectorioBase() As String

    Sub CrearDirectorio(ByVal sDirectorio As String)

    Sub MoverArchivo(ByVal sRutaAntigua As String, ByVal sRutaNueva As String)

    Sub CopiarArchivo(ByVal sRutaAntigua As String, ByVal sRutaNueva As String)

    Sub EliminarArchivo(ByVal sRutaArchivo As String)

    Function DameFechaUltimaModificacionFichero(ByVal sRutaFichero As String) As DateTime

End Interface
