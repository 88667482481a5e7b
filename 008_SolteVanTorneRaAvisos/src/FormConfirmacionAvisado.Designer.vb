Partial Class FormConfirmacionAvisado
    Inherits EvlaRex.Avisos.FormConfirmacionAvisado

End Class
