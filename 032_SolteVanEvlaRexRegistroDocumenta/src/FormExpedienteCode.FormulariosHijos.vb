' Handles the result of the new-document wizard for an expediente. The wizard's choices arrive in
' a Hashtable keyed by fixed strings, the document is saved through Documento, the wizard is
' closed and the document list reloaded, and then a follow-up form is chosen. In encomenda mode
' the colegiado and encargante dialogs may run one after another; they are modal, so the second
' opens only after the first closes. Document forms are not shown here but handed to FormShow
' listeners. Unexpected errors are logged once and rethrown as LogSavedException.
Option Explicit On 

Imports Generic
Imports Generic.Resources
Imports Generic.UtilityForms
Imports Generic.ServiceComponents
Imports Generic.DataManager
Imports Generic.Log.Client.LogClient
Imports Generic.Security
Imports Generic.Databases
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Seguridad

Imports Gui.Forms


Partial Public Class FormExpedienteCode

#Region " Constants "
    ''' <summary>
    ''' Column positions by ordinal from 0, so id_colegiado is 0 and id_entidad is 4; reordering
    ''' members changes which column each name refers to.
    ''' </summary>
    Private Enum ColumnasColegiados
        id_colegiado
        Nombre
        Funcionalidad
        documento
        id_entidad
    End Enum
    Private Enum ColumnsListViewDocumentos As Integer
        id_Documento
        titulo
        Carpeta
        Fecha_Entrada
        Fecha_Visado
        incidencias
        pendienteCols
        pendienteEncs
        retenido
        preparado
        retirado
    End Enum
    Private Enum ColumnasEncargantes
        nif
        Nombre
        documento
        id_entidad
    End Enum
#End Region
#Region " Variables de clase "

#End Region
#Region " Private Events "

    ''' <summary>
    ''' Signature for FormShow listeners: the form to show, whether it has child forms, and an icon
    ''' index; the wizard handler below passes True and -1.
    ''' </summary>
    Public Delegate Sub FormShowEventHandler(ByVal frm As WinForm, ByVal bTieneHijos As Boolean, ByVal iIndexIcono As Integer)

#End Region

#Region " Propiedades "

#End Region

#Region "Objetos FORMULARIOS HIJOS"
#Region "Form Comunicación Encargo"
    ''' <summary>
    ''' Every key read here must be in the Hashtable, since a missing key reads as Nothing, which
    ''' CInt and CBool turn into 0 and False.
    ''' </summary>
    Private Sub m_oFormAsistenteDocNuevo_UserChoice(ByVal hChoice As System.Collections.Hashtable) Handles m_oFormAsistenteDocNuevo.UserChoice
        Try
            Me.m_frmMeFormExpediente.Cursor = Cursors.WaitCursor
            Me.m_frmMeFormExpediente.Refresh()

            Dim oBDDocumento As New Documento
            Dim iIdDocumento As Integer
            Dim iIdDocumentoGrupoTematico As Integer
            Dim iIdGrupoTematico As Integer = CInt(0)
            Dim iIdTituloDocumento As Integer

            Dim oDocEncomenda As FormDocumentos
            ' Colegiados are copied only when the copy option is chosen outside encomenda mode;
            ' copy=True with encomenda=True gives False, leaving them to be entered by hand below.
            Dim bCopiarColegiadosDeEncomenda As Boolean = CBool(hChoice(CStr("DOCUMENTONUEVOCOPIARCOLEGIADOS")) And Not hChoice(CStr("DOCUMENTOMODOCOMUNICACIONENCOMENDA")))

            ' The thematic group is passed as 0 along with the current UI language; the returned
            ' id is the document every later step works on.
            iIdDocumento = oBDDocumento.GuardarDocumentoTrabajoNuevoAsistente(Me.m_frmMeFormExpediente.IdExpediente, _
                                                                              CType(hChoice(CStr("DOCUMENTONUEVODATOS")), DataSet), _
                                                                              CInt(hChoice(CStr("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO"))), _
                                                                              CInt(hChoice(CStr("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL"))), _
                                                                              CByte(iIdGrupoTematico), _
                                                                              Generic.Resources.ResourcesPool.ActualLanguage, _
                                                                              bCopiarColegiadosDeEncomenda, _
                                                                              New Object() {EstadoDeUsuario.UsuarioConectado})

            ' The wizard is closed and disposed before the expediente screen and document list are
            ' reloaded.
            m_oFormAsistenteDocNuevo.Close()
            m_oFormAsistenteDocNuevo.Refresh()
            m_oFormAsistenteDocNuevo.Dispose()

            Me.m_frmMeFormExpediente.RefrescarPantalla(Nothing, Nothing)
            MostrarDatosDeDocumentos(True)
            Me.m_frmMeFormExpediente.Refresh()
            Me.m_frmMeFormExpediente.BringToFront()

            ' The saved title id is checked against 219; a mismatch only shows an error and the
            ' flow carries on.
            If CBool(hChoice(CStr("DOCUMENTOMODOCOMUNICACIONENCOMENDA"))) Then
                iIdTituloDocumento = oBDDocumento.iDameIdTituloDocumento(Me.m_frmMeFormExpediente.IdExpediente, iIdDocumento)
                If iIdTituloDocumento <> 219 Then
                    WinMsgForm.ShowError("Traballo debería ser Comunicación de Encargo")
                End If

                ' Without copied colegiados, the user enters colegiados first and then
                ' encargantes, in two modal dialogs.
                If Not hChoice(CStr("DOCUMENTONUEVOCOPIARCOLEGIADOS")) Then
                    Me.MostrarAltaColegiado(iIdDocumento)

                    Me.MostrarAltaEncargante(iIdDocumento)

                End If

            End If


            ' Encomenda mode without the trabajos option asks a question: Yes calls
            ' MostrarDocumentoNuevo, No opens the saved document through FormShow.
            If CBool(hChoice(CStr("DOCUMENTOMODOCOMUNICACIONENCOMENDA")) And Not hChoice(CStr("DOCUMENTOMODOTRABAJOSCONCOMUNICACIONENCOMENDA"))) Then
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextComunicacionEncargoRegistrada"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    MostrarDocumentoNuevo()
                Else
                    oDocEncomenda = New FormDocumentos(Me.m_frmMeFormExpediente.IdExpediente, iIdDocumento)
                    RaiseEvent FormShow(CType(oDocEncomenda, WinForm), True, -1)
                End If
            Else
                ' When the saved document's title id is 219, CompruebaDocumentoSiguiente may
                ' return another document to open instead; -1 means none, so the saved id is kept.
                If oBDDocumento.iDameIdTituloDocumento(Me.m_frmMeFormExpediente.IdExpediente, iIdDocumento) = 219 Then
                    iIdDocumentoGrupoTematico = oBDDocumento.CompruebaDocumentoSiguiente(Me.m_frmMeFormExpediente.IdExpediente, iIdDocumento)

                    If iIdDocumentoGrupoTematico <> -1 Then
                        iIdDocumento = iIdDocumentoGrupoTematico
                    End If
                End If

                oDocEncomenda = New FormDocumentos(Me.m_frmMeFormExpediente.IdExpediente, iIdDocumento)
                RaiseEvent FormShow(CType(oDocEncomenda, WinForm), True, -1)

            End If

            Me.m_frmMeFormExpediente.Refresh()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            Me.m_frmMeFormExpediente.Cursor = Cursors.Default
        End Try

    End Sub

#End Region
#End Region
#Region "Funciones"
    ''' <summary>
    ''' Opens the colegiados dialog for the given document of the current expediente and blocks
    ''' until it closes; language and colour are applied before ShowDialog so it opens already
    ''' translated.
    ''' </summary>
    Friend Sub MostrarAltaColegiado(ByVal iIdDocumentoEncomenda As Integer)
        Dim frmAltaColegiadosDocumento As FormFichaColegiadosDocumento
        Try
            Me.m_frmMeFormExpediente.Cursor = Cursors.WaitCursor
            Me.m_frmMeFormExpediente.Refresh()

            frmAltaColegiadosDocumento = New FormFichaColegiadosDocumento(Me.m_frmMeFormExpediente.IdExpediente, iIdDocumentoEncomenda, Me.m_frmMeFormExpediente.CodigoExpediente)

            '3.- Cargamos la descripción multi-idiomas
            frmAltaColegiadosDocumento.ChangeLanguage(ResourcesPool.Manager)
            '4.- Establecemos el color de fondo
            frmAltaColegiadosDocumento.ChangeColor()

            '5.- Mostramos el Detalle del colegiado
            frmAltaColegiadosDocumento.ShowDialog()
            Me.m_frmMeFormExpediente.Refresh()
            Me.m_frmMeFormExpediente.Cursor = Cursors.Default

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            Me.m_frmMeFormExpediente.Cursor = Cursors.Default
            ' Forms shown with ShowDialog are not disposed when closed, so it is disposed here;
            ' the Nothing check covers a constructor that threw before assignment.
            If Not frmAltaColegiadosDocumento Is Nothing Then frmAltaColegiadosDocumento.Dispose()
            frmAltaColegiadosDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as MostrarAltaColegiado for the encargante dialog; the wizard handler calls it
    ''' right after that one.
    ''' </summary>
    Friend Sub MostrarAltaEncargante(ByVal iIdDocumentoEncomenda As Integer)
        Dim oWinFormEncargante As FormFichaEncargante

        Try
            Me.m_frmMeFormExpediente.Cursor = Cursors.WaitCursor
            Me.m_frmMeFormExpediente.Refresh()

            oWinFormEncargante = New FormFichaEncargante(Me.m_frmMeFormExpediente.IdExpediente, iIdDocumentoEncomenda, Me.m_frmMeFormExpediente.CodigoExpediente)

            '3.- Cargamos la descripción multi-idiomas
            oWinFormEncargante.ChangeLanguage(ResourcesPool.Manager)

            '4.- Establecemos el color de fondo
            oWinFormEncargante.ChangeColor()

            '5.- Mostramos el Detalle del encargante
            oWinFormEncargante.ShowDialog()
            Me.m_frmMeFormExpediente.Refresh()
            Me.m_frmMeFormExpediente.Cursor = Cursors.Default

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oWinFormEncargante Is Nothing Then oWinFormEncargante.Dispose()
            oWinFormEncargante = Nothing

            Me.m_frmMeFormExpediente.Cursor = Cursors.Default
        End Try

    End Sub
#End Region

End Class
