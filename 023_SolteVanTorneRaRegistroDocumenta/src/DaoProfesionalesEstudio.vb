Imports Generic.Resources

Namespace SolteVan.TorneRa.RegistroDocumental

    ''' <summary>
    ''' The professionals of the architect's studio in TorneRa: the subtypes a studio's professional takes,
    ''' the types of professional grouped for the studio (AgrupadoresTipos.Estudio), through the cache.
    ''' </summary>
    Public NotInheritable Class DaoProfesionalesEstudio

        Public Shared ReadOnly Property objectSubTipoProfesional() As DataTable
            Get
                Return New EvlaRex.CacheBDCliente().DameTablaAgrupadaEnIdioma(New DataSet, "TIPOS_Profesionales", "Id_Tipo_Profesional", ResourcesPool.ActualLanguage, _
                                                                            ComponentesDeServidor.Constantes.AgrupadoresTipos.Estudio)
            End Get
        End Property

    End Class

End Namespace
