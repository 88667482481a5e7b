' Declares the document form's context-menu items and provides a permission loader and properties
' that pass through to the FormDocumentosCode object held in m_oFormDocumentosCode. The menu
' fields are declared WithEvents so that handler methods can bind to their events with Handles
' clauses. CargarPermisos fills five boolean permission flags from
' Seguridad.Permisos.PermisosUsuario. Most getters share the same error handling: a
' LogSavedException shows its own message, and any other exception is sent to the remote log
' before the generic error text is shown.
Imports Generic.Log.Client
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log

Partial Public Class FormDocumentos
    Inherits Gui.Forms.WinForm

#Region "Propiedades"


#Region "Propiedadades del Menu"
    ''' <summary>
    ''' Each of these fields stays Nothing until it is assigned, so it raises no events before then.
    ''' </summary>
    Public WithEvents m_oWCMEditarDatos As WinXPContextMenuItem
    Public WithEvents m_oWCMEditarTitulo As WinXPContextMenuItem
    Public WithEvents WinMenuEditarEstadosDocumentos As WinXPContextMenuItem


    Public WithEvents m_oMenuAltaColegiado As WinXPContextMenuItem
    Public WithEvents m_oMenuBajaColegiado As WinXPContextMenuItem
    Public WithEvents m_oMenuAltaEncargante As WinXPContextMenuItem
    Public WithEvents m_oMenuAltaProfesional As WinXPContextMenuItem
    Public WithEvents m_oMenuBajaEncargante As WinXPContextMenuItem
    Public WithEvents m_oMenuBajaProfesional As WinXPContextMenuItem
    Public WithEvents m_oMenuEditartipologiaEncargo As WinXPContextMenuItem
    Public WithEvents WinMenuFases As WinXPContextMenuItem
    Public WithEvents WinMenuDatosTecnicos As WinXPContextMenuItem
    Public WithEvents WinMenuVisar As WinXPContextMenuItem
    Public WithEvents WinMenuRevisionAdm As WinXPContextMenuItem
    Public WithEvents WinMenuBaremacionOtrosTrabajos As WinXPContextMenuItem
    Public WithEvents WinMenuSituacionesIncidencias As WinXPContextMenuItem
    Public WithEvents WinMenuConceptosEconomicos As WinXPContextMenuItem
    Public WithEvents WinMenuEstructuraDocumental As WinXPContextMenuItem
    Public WithEvents WinMenuCambioFechaVisado As WinXPContextMenuItem
    Public WithEvents WinMenuDocumentosRelacionados As WinXPContextMenuItem
    Public WithEvents WinMenuDocumentoEliminar As WinXPContextMenuItem
    Public WithEvents WinMenuClonarDocumento As WinXPContextMenuItem
    Public WithEvents WinMenuDocumentoTitulares As WinXPContextMenuItem
    Public WithEvents WinMenuDocumentoEliminarDeColas As WinXPContextMenuItem
    Public WithEvents WinMenuDocumentoSiguiente As WinXPContextMenuItem
    Public WithEvents WinMenuDocumentoAnterior As WinXPContextMenuItem
    Public WithEvents WinMenuMostrarExpediente As WinXPContextMenuItem
    Public WithEvents WinMenuRefrescar As WinXPContextMenuItem
    Public WithEvents WinMenuPegatinaVisado As WinXPContextMenuItem
    Public WithEvents WinMenuInformes As WinXPContextMenuItem
    ''' <summary>
    ''' This field and WinMenuCFO and WinMenuRenuncias are typed WinXPContextMenu, unlike the
    ''' WinXPContextMenuItem fields around them.
    ''' </summary>
    Public WithEvents WinMenuESS As WinXPContextMenu
    Public WithEvents WinMenuESSNuevaFase As WinXPContextMenuItem
    Public WithEvents WinMenuESSMostrarFases As WinXPContextMenuItem
    Public WithEvents WinMenuCFO As WinXPContextMenu
    Public WithEvents WinMenuAvisosRenuncia As WinXPContextMenuItem
    Public WithEvents WinMenuCertificadoRegistro As WinXPContextMenuItem
    Public WithEvents WinMenuDocumentacion As WinXPContextMenuItem
    Public WithEvents WinMenuDocumentacionFisica As WinXPContextMenuItem
    Public WithEvents WinMenuCFOTramitacion As WinXPContextMenuItem
    Public WithEvents WinMenuEnvioAdministracion As WinXPContextMenuItem
    Public WithEvents WinMenuInterterritorial As WinXPContextMenuItem
    Public WithEvents WinMenuRenuncias As WinXPContextMenu
    Public WithEvents WinMenuRenunciasTramitacion As WinXPContextMenuItem
    Public WithEvents WinMenuLibroOrdenes As WinXPContextMenuItem
    Public WithEvents WinMenuLibroIncidencias As WinXPContextMenuItem
#End Region
#Region "Variables"
    ''' <summary>
    ''' Every property below reads from or writes to this object, so it must be assigned before any
    ''' of them is used. Otherwise the access fails with a NullReferenceException, which only the
    ''' accessors with a Try block catch and report.
    ''' </summary>
    Private WithEvents m_oFormDocumentosCode As FormDocumentosCode


#End Region

#Region "Permisos"
    ''' <summary>
    ''' This method is Overridable, so a derived form can replace it. When no user permissions
    ''' object exists, all five flags are set to False, so a missing permissions object denies each
    ''' function rather than granting it.
    ''' </summary>
    Protected Overridable Sub CargarPermisos()

        Try

            If Seguridad.Permisos.PermisosUsuario IsNot Nothing Then
                bPermisoGestionYRegistroDeDocumentos = Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.GestionYRegistroDeDocumentos)
                bPermisosGestorDocumental = Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.GestorDocumental)
                bPermisosAdministrador = Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.AdministradorGlobal)
                bPermisosVisadoAdm = Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.VisadoADM)
                bPermisosVisado = Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.Visado)
            Else
                bPermisoGestionYRegistroDeDocumentos = False
                bPermisosGestorDocumental = False
                bPermisosAdministrador = False
                bPermisosVisadoAdm = False
                bPermisosVisado = False
            End If
        Catch ex As LogSavedException
            ' This exception has already been logged, so only its message is shown. VB uses the
            ' first Catch that matches, so this handler must come before the general Exception
            ' handler or it would never run.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Other failures are written to the remote log first and then reported with the
            ' generic message only.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
#End Region

#Region "Variables y Propiedades"
    Public ReadOnly Property TipoFormato As ComponentesDeServidor.Constantes.TiposFormatos
        Get
            ' If the read fails, the error is shown and the getter returns the default
            ' TiposFormatos value, because the implicit return variable was never assigned.
            Try
                TipoFormato = m_oFormDocumentosCode.TipoFormato
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The getter returns 0 after showing the error if the read fails. The setter has no Try block,
    ''' so an error there propagates to the caller.
    ''' </summary>
    Public Property IdDocumento() As Integer
        Get
            Try
                IdDocumento = m_oFormDocumentosCode.IdDocumento
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
        Set(Value As Integer)
            m_oFormDocumentosCode.IdDocumento = Value
        End Set
    End Property

    ''' <summary>
    ''' Neither accessor here handles exceptions, so any error from m_oFormDocumentosCode reaches
    ''' the caller directly.
    ''' </summary>
    Public Property IdExpediente() As Integer
        Get
            IdExpediente = m_oFormDocumentosCode.IdExpediente
        End Get
        Set(Value As Integer)
            m_oFormDocumentosCode.IdExpediente = Value
        End Set
    End Property

    Public ReadOnly Property IdTituloDocumento() As Integer
        Get
            Try
                ' This is the same delegation pattern as IdDocumento, and a failed read yields 0.
                IdTituloDocumento = m_oFormDocumentosCode.IdTituloDocumento
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property
    Public ReadOnly Property IdTipoTrabajo() As ComponentesDeServidor.Constantes.TiposTrabajos
        Get
            Try
                ' On failure this returns the default TiposTrabajos value, which is the enum
                ' member with value 0 if one is defined.
                IdTipoTrabajo = m_oFormDocumentosCode.IdTipoTrabajo
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property

    Public ReadOnly Property IdDelegacionTramite() As Integer
        Get
            Try
                ' After a failed read this returns 0, which is indistinguishable from a stored 0.
                IdDelegacionTramite = m_oFormDocumentosCode.IdDelegacionTramite
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property

    Public ReadOnly Property bNuevoModeloTrabajos() As Boolean
        Get
            Try
                ' This reads the public field m_bNuevoModeloTrabajos directly rather than through
                ' a property. If the read fails, the result is False.
                bNuevoModeloTrabajos = m_oFormDocumentosCode.m_bNuevoModeloTrabajos
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property
#End Region

#Region "Menu"
    ''' <summary>
    ''' This implements IContextMenuProvider by returning the panel held in m_WXPContextMenuGroup
    ''' unchanged. It returns Nothing if that field has not been set.
    ''' </summary>
    Protected ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPContextMenuGroup
        End Get
    End Property
#End Region

#End Region

End Class
