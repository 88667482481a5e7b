Option Strict On
Option Explicit On 
Imports Gui.Forms
Imports System.Windows.Forms
Imports Gui
Imports Generic.UtilityForms
Imports Generic.Security
Imports Syncfusion.Grid
Imports Generic.Application
Imports Gui.Controles
Imports Generic.Log
Imports Generic.Resources
Imports SolteVan.TorneRa.Aplicacion.ResourcesKeys

Partial Public Class MDI
    Inherits Gui.Forms.WinForm
    Implements IResourceKeys
#Region " Windows Form Designer generated code "

#End Region

End Class
