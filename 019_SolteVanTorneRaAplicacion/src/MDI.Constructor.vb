' Sets up the main MDI form. The constructor creates the MDICode helper from this form, builds the
' designer controls and sets up colours. CommonInit is a separate step that builds the menu,
' applies resources and language, prepares panels, toolbar, the helper's context menu and the
' expedientes explorer. Any failure there ends with the generic error message instead of
' propagating.
#Region " Importaciones "

Option Explicit On 
Option Strict On

Imports SolteVan.EvlaRex.Seguridad
Imports SD.Arquitectos
Imports SD.GSD.Entidades
Imports SD.GSD
Imports SD.Comun.Componentes
Imports System.Windows.Forms
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Arquitectos


#End Region


Partial Public Class MDI
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys

#Region " Métodos generados por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        ' Created before InitializeComponent, so the designer controls do not yet exist at this
        ' point.
        Me.m_oMDI = New MDICode(Me)

        'Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()
        Call InicializarColores()
    End Sub

    Friend Sub CommonInit()
        Try
            ConstruyeMenu()
            SetResourceKeys()
            ChangeLanguage(Generic.Resources.ResourcesPool.Manager)

            IniciaPanelBusqueda()
            IniciaBarraDeHerramientas()
            IniciaPanelesDecorativos()
            Me.TabbedForm = False

            m_oMDI.InicializaMenuContextual()
            m_oMDI.AltaDelegacionTramiteTorneRa()

            Me.UcExploradorExpedientes1.InicializarExploradorExpedientes()
            ' Brings the token-state label above any controls placed over it.
            With Me.labelEstadoToken
                .BringToFront()
            End With
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub


    'Descriptor reemplazado por eliminar limpio del formulario.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Designer components are released only on an explicit Dispose, not during finalization.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region
End Class
