Partial Public Class FormEstructuraDocumental
    Inherits Gui.Forms.WinForm

#Region " EVENTOS"
    Public Event FormEstructuraDocumentalAExplorador As FormEstructuraDocumentalAExploradorEventHandler
    Public Event EliminarDocumento As EliminarDocumentoEventHandler
    Public Event RetenerDocumentoTorneRa As RetenerDocumentoTorneRaEventHandler
    Public Event VisadoUrgenteDocumentoTorneRa As VisadoUrgenteDocumentoTorneRaEventHandler
#End Region

#Region " HANDLES "
    Public Event ComprobarOCSP As ComprobarOCSPEventHandler


#End Region


#Region "Declaraciones de menú"


    Public WithEvents m_oContextMenu As Gui.Forms.WinXPContextMenuGroup
    Public WithEvents m_MenuCrearEstructuraBasica As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuEnvioCompleto As New Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuDeshacerRetencion As New Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuAniadirDirectorio As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuRetenerDocumento As New Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuVisadoUrgente As New Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuGestionarDirectoriosFasesTemporales As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuBorrarDirectorio As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuBorrarDirectorioFaseTemporal As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuAniadirFichero As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuBorrarFichero As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuSustituirFichero As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenurestaurarFichero As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenurestaurarFicherosExcluidos As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenusubirordenFichero As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenubajarordenFichero As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuVisar As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuDenegarVisado As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuExportarADisco As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuGenerarCompendioTorneRa As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuExpandirContraer As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuSiguiente As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuAnterior As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuRefrescar As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuAbrirCompendio As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuGenerarCompendio As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuIrADocumento As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuIrADatosTecnicos As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuNuevoDocumento As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuNuevaEncomenda As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuEliminarTrabajo As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuIrADatosEconomicos As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuVerificarVerificado As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuVerificarIncorrecto As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuPrevisar As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuPlantillas As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuIrAExpediente As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuBorrarCarpeta As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuBorrarEntrega As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuRenombrarDirectorio As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuAsesoria As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuDocumentacionFisica As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuVistaTematica As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuVistaDocumentos As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuVistaHistoricoenvios As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuVistaHistoricoversions As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuDocumentacionaFecha As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuEnRevision As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuFirmar As Gui.Forms.WinXPContextMenuItem
    Public WithEvents m_MenuBorrarFirma As Gui.Forms.WinXPContextMenuItem


#End Region

End Class
