''' <summary>
''' Names the work queues an item can sit in, each with a fixed integer from 1 to 15; no member is
''' zero, so an unset variable holds a value outside the list.
''' </summary>
Public Enum ColasDeTrabajo
    PendienteIncorporarAGestion = 1
    PendienteRegistrar = 2
    PendienteEnTramite = 3
    PendienteRevisar = 4
    PendienteAprobadoTecnico = 5
    PendienteAprobadoTecnicoII = 6
    PendienteModificacionesTecnicas = 7
    PendienteBaremar = 8
    PendienteDatosEconomicosIntroducidos = 9
    PendienteSellar = 10
    PendienteRetirar = 11
    PendienteAlmacenar = 12
    RetiradoFinal = 13
    AlmacenadoFinal = 14
    ''' <summary>Received and waiting for the register (the queue before PendienteRegistrar).</summary>
    PendienteRecepcion = 15
End Enum
