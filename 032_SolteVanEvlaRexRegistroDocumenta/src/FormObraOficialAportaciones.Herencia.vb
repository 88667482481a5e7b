Option Strict Off 
Option Explicit On

Imports System.Windows.Forms

Imports Generic

Imports Gui.Forms
Imports Gui.Tools
Imports Gui.UserControls

Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Class FormObraOficialAportaciones
    Inherits WinForm
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

#Region " Windows Form Designer generated code "
#End Region

End Class
