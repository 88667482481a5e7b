''' <summary>
''' Channel of a collection as CobrosPagos records it: the minutas are collected at the college's
''' cash desk (channel Caja of iTiposCanalesEconomicos).
''' </summary>
Friend Enum CanalCobro
    CAJA_XUNTA = ComponentesDeServidor.Constantes.iTiposCanalesEconomicos.Caja
End Enum
