Partial Class FormAvisosPendientes
	Inherits EvlaRex.Avisos.FormAvisosPendientes

End Class
