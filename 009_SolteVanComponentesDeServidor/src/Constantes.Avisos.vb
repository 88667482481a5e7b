''' <summary>
''' The enumerations the server's avisos (SolteVan.ComponentesDeServidor.Avisos) compare with the
''' rows they read; the rest of the module is in Constantes.vb.
''' </summary>
Partial Public Module Constantes

    ''' <summary>Language ids (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma): the default, Español.</summary>
    Public Enum TiposIdioma
        Predeterminado = TiposIdiomas.Español
    End Enum

    ''' <summary>Id_Estatus_Diligencia of a CFO diligence that is optional (after TiposEstadosCFODiligencia's).</summary>
    Public Enum TipoEstatusDiligencia
        Opcional = 5
    End Enum

    ''' <summary>The classes of incidence whose open ones hold an aviso of retention.</summary>
    Public Enum ClasificacionResoluciones
        eIncidenciaTipo2 = 2
    End Enum

    ''' <summary>CFO document codes that take no retention aviso.</summary>
    Public Enum ETitulosDocumentos
        CFO_JuntaAndalucia = 1
    End Enum

    ''' <summary>Id_Tipo_Archivo of the generated files of a visado: the proof of payment.</summary>
    Public Enum TiposVisadosArchivosGenerados
        eDocPagoVisado = 1
    End Enum

    ''' <summary>Id_Tipo_Archivo of a file attached to a renuncia: the supporting annex.</summary>
    Public Enum ETipoArchivo
        AnexoAcreditativo = 1
    End Enum

End Module
