Option Explicit On
Option Strict Off
Imports Gui.Forms
Imports Generic.Resources
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.UtilityForms
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports Generic.DataManager
Imports Generic.Security
Imports Generic.Databases
Imports Syncfusion
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Avisos

''' ---------------------------------------------------------------------------------------
''' <summary>
'''   Formulario principal de visualización de la estructura documental.
'''   Asimila el explorador de ficheros de Windows
'''   En la parte derecha nos aparecerán todos los
'''   ficheros que serán manejados por el TreeView de la izquierda.
'''   Existe una opción como parte del menú llamada documentacion aportada con fecha,
'''   esta opción realizará una consulta a la base de datos teniendo en cuenta las fases
'''   por las que ha pasado el trabajo y ascendiendo cronológicamente de una a otra, obteniendo
'''   la estructura documental en todo momento del trabajo.
'''   Este control, también disponen de opciones "Sobre toda la estructura" definidas para
'''   realizar acciones masivas.
''' </summary>
''' <eventsender>ClaseGestorComunicaciones</eventsender>
''' ---------------------------------------------------------------------------------------

Partial Public Class FormEstructuraDocumental
    Inherits WinForm
    Implements IContextMenuProvider, IResourceKeys, ISolapa

#Region " Cabeceras de las funciones "

    ''' <summary>
    ''' With Option Strict Off, an implicit narrowing assignment to these Integer fields compiles. A
    ''' value outside -2,147,483,648 to 2,147,483,647 fails only at run time, with
    ''' OverflowException. Until set, each field holds 0.
    ''' </summary>
    Public m_iIdExpediente As Integer
    Public m_iIdDocumento As Integer
    ''' <summary>
    ''' A class-level Dim is Private, so only this class can reach this object. It is Nothing until
    ''' assigned.
    ''' </summary>
    Dim m_oFrmCode As FormEstructuraDocumentalCode
    ''' <summary>
    ''' This DataSet is Nothing until assigned, so anything reading its tables must run after it has
    ''' been set.
    ''' </summary>
    Public m_dSetTipos As System.Data.DataSet
    ''' <summary>
    ''' This array is declared without bounds, so it is Nothing rather than empty until assigned.
    ''' Reading its Length or looping over it before then throws NullReferenceException.
    ''' </summary>
    Public m_oMenusDirectorios() As Gui.Forms.WinXPContextMenuItem
    ''' <summary>
    ''' These flags start False. Being Public, they can be set by any code holding a reference to
    ''' the form, so their value need not come from this class alone.
    ''' </summary>
    Public m_bCambiosEstructuraDocumental As Boolean
    Public m_bAnadiendoBorrandoFicheros As Boolean
    Public m_bIgnorarEvento As Boolean
    ''' <summary>
    ''' Unlike the flags beside it, this one is Friend, so only code in this assembly can change it.
    ''' </summary>
    Friend m_bRefrescando As Boolean
    Public m_bVerificandoIncidencias As Boolean
    Public m_bSeHaFirmadoConExito As Boolean
#End Region

    '*************************************************************************************
    '**** GENERADOR WIZARD-DESIGN  (No modificar o borrar este bloque	)****************
    '*************************************************************************************
#Region "Definición Generator Code"

#Region "Definiciones Menu"
    ''' <summary>
    ''' This item is Public and not declared WithEvents, unlike the menu items around it. No method
    ''' can bind to it through a Handles clause, so its events can only be reached with AddHandler.
    ''' Code outside the assembly can also replace the instance.
    ''' </summary>
    Public m_oMenuComunicacionesVisado As Gui.Forms.WinXPContextMenuItem
    ''' <summary>
    ''' This menu is not declared WithEvents, so Handles clauses cannot name it. Only the item on
    ''' the next line can be bound that way.
    ''' </summary>
    Friend WinMenuCFO As Gui.Forms.WinXPContextMenu
    Friend WithEvents WinMenuCFOTramitacion As Gui.Forms.WinXPContextMenuItem
#End Region

#Region "Definiciones Controles"
    ''' <summary>
    ''' These are plain state flags placed among the control fields, not controls. All start False,
    ''' and the Public ones can be changed from outside the assembly.
    ''' </summary>
    Friend bModoVistaDocumentos As Boolean
    Friend bModoMostrarEntregas As Boolean
    Public bModoVistatematica As Boolean
    Public bModoHistorico As Boolean

#End Region

#Region "Wizard State Machine Code"

    ''' <summary>
    ''' This field holds Nothing until assigned, and using it before then throws
    ''' NullReferenceException.
    ''' </summary>
    Friend m_dlgBeforeCloseAction As BeforeCloseAction

#End Region

#Region "Windows Controls"

#End Region


#End Region

End Class
