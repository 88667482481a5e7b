''' <summary>
''' The college server's synchronisation class. TorneRa names it (GetType(EnviarRecibirServidor).Name)
''' in its calls to the college's web service, Ejecutar(Clase, Metodo, Parametros), with the method
''' to run there: SincronizaInformacionEnServidor, ConsolidarDatos, SincronizaCache, NotificaSincronizacion,
''' ... Those methods run on the college's server, whose code is not in this repository.
''' </summary>
Public Class EnviarRecibirServidor
End Class
