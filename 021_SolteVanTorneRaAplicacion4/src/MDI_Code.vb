' Declares, as part of the form, menu item fields marked WithEvents so that methods with Handles
' clauses can receive their events.
Partial Public Class MDI
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Each field is Nothing until an item is assigned to it. Because it is WithEvents, each
    ''' assignment detaches any Handles-bound handlers from the previous item and attaches them to
    ''' the new one.
    ''' </summary>
    Friend WithEvents MenuArchivoSalir As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscar As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarArquitecto As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarExpediente As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarDocumento As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarPersona As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarOrganismo As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarEncargante As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarColegio As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarBanco As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarOficinaBancaria As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarRegistro As Gui.Forms.WinMenuItem

    ''' <summary>
    ''' Friend access lets any code in the same assembly read or replace these items, and the event
    ''' bindings follow each replacement.
    ''' </summary>
    Friend WithEvents MenuWebTORTAFEN As Gui.Forms.WinMenuItem
    Friend WithEvents MenuInformes As Gui.Forms.WinMenuItem
    Friend WithEvents MenuInformesSolicitar As Gui.Forms.WinMenuItem
    Friend WithEvents MenuInformesMisInformes As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientas As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasEditorHTML As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasRTFVisor As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasLogin As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasSincronizaTablaCertificados As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasCompruebaNuevaVersion As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasAltaAutorizado As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasGestionAutorizados As Gui.Forms.WinMenuItem

    ''' <summary>
    ''' Renaming or removing any of these fields breaks, at compile time, each Handles clause that
    ''' names it.
    ''' </summary>
    Friend WithEvents MenuHerramientasCambiarIdioma As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasBackup As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasRestore As Gui.Forms.WinMenuItem

    Friend WithEvents MenuHerramientasRenuevaCertificado As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasRotarPdfs As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasRegistrarCapicom As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasFirmarPdf As Gui.Forms.WinMenuItem
    Friend WithEvents MenuVerExplorardorExpedientes As Gui.Forms.WinMenuItem

    ''' <summary>
    ''' Setting one of these fields to Nothing detaches its handlers, so that item's events stop
    ''' reaching the bound methods.
    ''' </summary>
    Friend WithEvents MenuAdministracion As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionPermisos As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionAutenticacion As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionAvisos As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionAvisosPendientes As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionAvisosHistorico As Gui.Forms.WinMenuItem

    ''' <summary>
    ''' A Handles clause can only name a field declared WithEvents, so dropping the modifier here
    ''' would also fail to compile wherever this field is handled.
    ''' </summary>
    Friend WithEvents MenuAdministracionProteccionContrasena As Gui.Forms.WinMenuItem
#End Region

End Class
