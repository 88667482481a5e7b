' Adds a single button field to the partial form class, declared WithEvents so that event handlers
' can be bound to it through Handles clauses.
Imports System.Data.Common
Imports System.Data.SqlTypes
Imports SolteVan.EvlaRex
Imports Generic.Security
Imports Generic.Databases
Imports SolteVan.EvlaRex.Seguridad
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.ComponentesDeServidor
Imports Generic.ServiceComponents.ServiciosGenericos
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.GestionEconomica
Imports Generic.DataManager
Imports Gui.Forms
Imports Gui.FormsC
Imports Generic.Resources

Partial Public Class FormDatosTecnicosNuevoCalculo
	Inherits Gui.Forms.WinForm
	Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

	''' <summary>
	''' Because the field is WithEvents, assigning a new WinButton to it detaches Handles-bound
	''' handlers from the old instance and attaches them to the new one, and while it is Nothing no
	''' such handler runs.
	''' </summary>
	Public WithEvents buttonGuardar As Gui.Forms.WinButton
End Class
