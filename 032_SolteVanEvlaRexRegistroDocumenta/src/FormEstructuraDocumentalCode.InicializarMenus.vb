' Sets the enabled state, captions and icons of the document-structure context menu entries on the
' form held in m_frm, according to whether the selected tree node is a directory, a file or the
' case file, and according to that node's attributes. Each Inicializar method first resets a
' shared group of entries, then applies rules driven by the node's complete-send and endorsed
' flags, the form's historical and thematic-view modes, the TORNERA constant and the connected
' user's name or permissions. Later blocks overwrite earlier ones, so the order of blocks decides
' the final state. The directory and file variants finish by calling IconosDatosTecEcoMenu with
' the node, while the case-file variant hides the technical and economic data icons itself.
' ComprobarMenuCFO and bHayMenuCFO test document type codes, for the selected node and for every
' row of the case file's Documentos table, with CompruebaEsDocumentoTipoCertificadoFinalObra or
' the value 95.
Imports Gui
Imports GUIFORMSC
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.OperadoresGestius
Imports System.Windows.Forms
Imports SolteVan.ComponentesDeServidor
Imports RegistroDocumentalDatos = SolteVan.ComponentesDeServidor.RegistroDocumental.RegistroDocumentalDatos
Imports SolteVan.EvlaRex.Avisos.Avisos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex.Arquitectos.ListasTablas
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Utilidades
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Resources
Imports Services.Utilidades
Imports Resources
Imports SolteVan.EvlaRex.Seguridad.DatosPantalla
Imports SolteVan.ComponentesDeServidor.Operadores
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports System.Runtime.InteropServices
Imports Generic
Imports SolteVan.ComponentesDeServidor.OperadoresGeneric


Partial Public Class FormEstructuraDocumentalCode

    ''' <summary>
    ''' Configures the menu for a directory node; it reads node attributes both through
    ''' m_frm.ObtenerValorAtributoEnNodo and through this class's own ObtenerValorAtributoEnNodo,
    ''' and the two flags read first drive the signing, verification, comparison and review entries
    ''' below.
    ''' </summary>
    Private Sub InicializarMenuDirectorio(ByVal oNodoSeleccionado As TreeNode)
        Try
            ' CBool converts the attribute; a value it cannot convert, such as DBNull, throws and
            ' ends in the logging catch at the end of the method.
            Dim bEnvioCompleto As Boolean = CBool(m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EnvioCompleto))
            Dim bVisado As Boolean = CBool(m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.Visado))

            ' Going to the document is allowed in every mode except the thematic view.
            m_frm.m_MenuIrADocumento.Enabled = (Not m_frm.bModoVistatematica)

            ' The node's document title type selects the wording: for type 219 the third context
            ' menu entry and the go-to and delete captions use the Encargo resources, otherwise
            ' the document resources.
            If m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdTipoTituloDocumento) = 219 Then

                ' The resource key is assigned before ChangeLanguage is called with the shared
                ' manager, so that call works with the new key; Item(2) is the third entry of the
                ' context menu.
                m_frm.m_oContextMenu.Item(2).ResourceKeyForText = "TextEncargo"
                m_frm.m_oContextMenu.Item(2).ChangeLanguage(ResourcesPool.Manager)

                m_frm.m_MenuIrADocumento.Text = ResourcesPool.GetString("TextIraEncargo")
                If m_frm.m_MenuEliminarTrabajo IsNot Nothing Then
                    m_frm.m_MenuEliminarTrabajo.Text = ResourcesPool.GetString("TextEliminarEncargo")
                End If
            Else
                m_frm.m_oContextMenu.Item(2).ResourceKeyForText = "Textdocumentos"
                m_frm.m_oContextMenu.Item(2).ChangeLanguage(ResourcesPool.Manager)

                m_frm.m_MenuIrADocumento.Text = ResourcesPool.GetString("TextIraDocumento")
                If m_frm.m_MenuEliminarTrabajo IsNot Nothing Then
                    m_frm.m_MenuEliminarTrabajo.Text = ResourcesPool.GetString("TextDocumentoEliminar")
                End If
            End If

            ' Under TORNERA the delete-work entry is disabled, whatever caption it was given
            ' above.
            If ComponentesDeServidor.Constantes.TORNERA Then
                If m_frm.m_MenuEliminarTrabajo IsNot Nothing Then
                    m_frm.m_MenuEliminarTrabajo.Enabled = False
                End If

            End If


            ' Baseline reset: export, compendium, folder, delivery, retention, endorsement and
            ' file deletion start disabled, while incidents and the technical and economic data
            ' entries start enabled; the rules below adjust from this state.
            If m_frm.m_MenuExportarADisco IsNot Nothing Then
                m_frm.m_MenuExportarADisco.Enabled = False
            End If

            If m_frm.m_MenuGenerarCompendioTorneRa IsNot Nothing Then
                m_frm.m_MenuGenerarCompendioTorneRa.Enabled = False
            End If

            m_frm.m_MenuAbrirCompendio.Enabled = False
            m_frm.m_MenuGenerarCompendio.Enabled = False
            m_frm.m_MenuAbrirCompendio.PictureVisible = False

            m_oMenuIncidencias.Enabled = True
            m_frm.m_MenuIrADatosTecnicos.Enabled = True
            m_frm.m_MenuIrADatosEconomicos.Enabled = True
            If m_frm.m_MenuBorrarCarpeta IsNot Nothing Then
                m_frm.m_MenuBorrarCarpeta.Enabled = False
            End If
            If m_frm.m_MenuBorrarEntrega IsNot Nothing Then
                m_frm.m_MenuBorrarEntrega.Enabled = False
            End If
            If m_frm.m_MenuDeshacerRetencion IsNot Nothing Then
                m_frm.m_MenuDeshacerRetencion.Enabled = False
            End If

            m_frm.m_MenuVisar.Enabled = False
            If m_frm.m_MenuBorrarFichero IsNot Nothing Then
                m_frm.m_MenuBorrarFichero.Enabled = False
            End If

            ' Once the complete send is done, the editing entries (sign, add or delete directories
            ' and files) are locked, and only verification stays available outside historical and
            ' thematic modes.
            If bEnvioCompleto Then
                If m_frm.m_MenuFirmar IsNot Nothing Then
                    m_frm.m_MenuFirmar.Enabled = False
                End If
                If m_frm.m_MenuBorrarDirectorio IsNot Nothing Then
                    m_frm.m_MenuBorrarDirectorio.Enabled = False
                End If
                If m_frm.m_MenuEnvioCompleto IsNot Nothing Then
                    m_frm.m_MenuEnvioCompleto.Enabled = False
                End If
                If m_frm.m_MenuAniadirDirectorio IsNot Nothing Then
                    m_frm.m_MenuAniadirDirectorio.Enabled = False
                End If

                If m_frm.m_MenuAniadirFichero IsNot Nothing Then
                    m_frm.m_MenuAniadirFichero.Enabled = False
                End If
                If m_frm.m_MenuBorrarFichero IsNot Nothing Then
                    m_frm.m_MenuBorrarFichero.Enabled = False
                End If

                ' Example: bModoHistorico False and bModoVistatematica False give True for both
                ' verification entries; either mode True gives False.
                m_frm.m_MenuVerificarVerificado.Enabled = (Not m_frm.bModoHistorico) And (Not m_frm.bModoVistatematica)
                m_frm.m_MenuVerificarIncorrecto.Enabled = (Not m_frm.bModoHistorico) And (Not m_frm.bModoVistatematica)
            Else
                ' Signing needs neither historical nor thematic mode and an
                ' EstructuraIdDocumentacion other than 100; with both modes off, a value of 100
                ' disables it and a value of 5 enables it.
                If m_frm.m_MenuFirmar IsNot Nothing Then
                    m_frm.m_MenuFirmar.Enabled = (Not m_frm.bModoHistorico) And (Not m_frm.bModoVistatematica) _
                                                                 And Not (ObtenerValorAtributoEnNodo(oNodoSeleccionado, _
                                                                TipoAtributos.EstructuraIdDocumentacion) = 100)
                End If
                If m_frm.m_MenuAniadirDirectorio IsNot Nothing Then
                    m_frm.m_MenuAniadirDirectorio.Enabled = False
                End If


                ' A node whose structure type is Fichero never allows deleting a directory; any
                ' other structure type allows deleting the directory but not a file.
                If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdTipoEstructura) = TiposEstructuras.Fichero Then
                    If m_frm.m_MenuBorrarDirectorio IsNot Nothing Then
                        m_frm.m_MenuBorrarDirectorio.Enabled = False
                    End If

                    If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdDocumentacion) <> -1 _
                            And ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdDocumentacion) <> 8 _
                            And ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdGrupoDocumental) IsNot Nothing _
                            AndAlso Not ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdGrupoDocumental).isnothing Then

                    End If
                Else
                    If m_frm.m_MenuBorrarDirectorio IsNot Nothing Then
                        m_frm.m_MenuBorrarDirectorio.Enabled = True
                    End If
                    If m_frm.m_MenuBorrarFichero IsNot Nothing Then
                        m_frm.m_MenuBorrarFichero.Enabled = False
                    End If
                End If
                ' The And requires both the node's DirectorioPermiteAnexarArchivos attribute and
                ' the TORNERA constant to be True, so outside TORNERA this gives False unless the
                ' permission block further down enables it again.
                If m_frm.m_MenuAniadirFichero IsNot Nothing Then
                    m_frm.m_MenuAniadirFichero.Enabled = (ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DirectorioPermiteAnexarArchivos) And ComponentesDeServidor.Constantes.TORNERA)
                End If
                ' Before the complete send, the verification entries are not available.
                m_frm.m_MenuVerificarVerificado.Enabled = False
                m_frm.m_MenuVerificarIncorrecto.Enabled = False


                If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then
                    m_frm.m_MenuCrearEstructuraBasica.Enabled = False
                End If

            End If
            ' Whatever the branches above chose, the complete-send entry ends disabled for
            ' directory nodes.
            If m_frm.m_MenuEnvioCompleto IsNot Nothing Then
                m_frm.m_MenuEnvioCompleto.Enabled = False
            End If
            ' Overrides the earlier directory-deletion state: under TORNERA, one specific
            ' connected user name can delete directories.
            If ComponentesDeServidor.Constantes.TORNERA AndAlso EstadoDeUsuario.UsuarioConectado = "userwebcall" Then
                If m_frm.m_MenuBorrarDirectorio IsNot Nothing Then
                    m_frm.m_MenuBorrarDirectorio.Enabled = True
                End If

            End If

            If m_frm.m_MenuFirmasDocumento IsNot Nothing Then
                m_frm.m_MenuFirmasDocumento.Enabled = (Not m_frm.bModoHistorico) And (Not m_frm.bModoVistatematica)
            End If

            ' Comparison is adjusted only when the class has a professional work; it is then
            ' allowed only for a node that is not endorsed and outside historical and thematic
            ' modes, so bVisado True disables it even with both modes off.
            If m_bHayTrabajoProfesional Then
                If m_frm.m_MenuCompararVersiones IsNot Nothing Then
                    m_frm.m_MenuCompararVersiones.Enabled = (Not bVisado) And (Not m_frm.bModoHistorico) And (Not m_frm.bModoVistatematica)
                End If
            End If

            ' Outside TORNERA the physical documentation entry is disabled for directory and file
            ' nodes; only the case-file variant enables it.
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                If m_frm.m_MenuDocumentacionFisica IsNot Nothing Then
                    m_frm.m_MenuDocumentacionFisica.Enabled = False
                End If
            End If

            'POSIBILIDAD DE MARCAR COMO "EN REVISIÓN" UN DIRECTORIO PARA COLABORACIÓN DEL ESTUDIO EN UN TEXTO DEL PROYECTO
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                ' The review entry is offered only after the complete send and before endorsement;
                ' its picture reflects the node's current EnRevision value.
                If Not m_frm.m_MenuEnRevision Is Nothing Then
                    If bEnvioCompleto AndAlso Not bVisado Then
                        m_frm.m_MenuEnRevision.Enabled = True
                        ' AndAlso stops before the second read when the attribute is DBNull, so
                        ' only a real value is converted to Boolean; DBNull and False both hide
                        ' the picture.
                        If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EnRevision) IsNot DBNull.Value AndAlso ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EnRevision) Then
                            m_frm.m_MenuEnRevision.PictureVisible = True
                        Else
                            m_frm.m_MenuEnRevision.PictureVisible = False
                        End If
                    Else
                        m_frm.m_MenuEnRevision.Enabled = False
                        m_frm.m_MenuEnRevision.PictureVisible = False
                    End If
                End If
            End If
            'Icono comunicaciones visado
            m_frm.m_oMenuComunicacionesVisado.Enabled = True

            m_frm.m_MenuVisadoUrgente.Enabled = True

            ' Final override outside TORNERA: one specific connected user name, or any user with
            ' the GestorDocumental permission, may delete directories and add files here while
            ' file deletion stays disabled; it runs after the other rules, so it wins over them.
            If ComponentesDeServidor.Constantes.TORNERA = False AndAlso (EstadoDeUsuario.UsuarioConectado = "usercoag" Or PermisosUsuario.TienePermisosPara(Funcionalidades.GestorDocumental)) Then
                If Not m_frm.m_MenuBorrarDirectorio Is Nothing Then
                    m_frm.m_MenuBorrarDirectorio.Enabled = True
                End If
                If Not m_frm.m_MenuAniadirFichero Is Nothing Then
                    m_frm.m_MenuAniadirFichero.Enabled = True
                End If
                If Not m_frm.m_MenuBorrarFichero Is Nothing Then
                    m_frm.m_MenuBorrarFichero.Enabled = False
                End If
            End If

            ' Called last with the same node, after every entry's state has been set.
            IconosDatosTecEcoMenu(oNodoSeleccionado)

        Catch geEx As Generic.Log.LogSavedException
            Throw geEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Configures the menu for a file node, from the same baseline as the directory variant but
    ''' with file-specific rules for complete send, signing and file deletion.
    ''' </summary>
    Private Sub InicializarMenuFichero(ByVal oNodoSeleccionado As TreeNode)
        Try
            Dim bEnvioCompleto As Boolean = CBool(m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EnvioCompleto))
            Dim bVisado As Boolean = CBool(m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.Visado))

            ' Same baseline reset as for directories: export, compendium, folder, delivery and
            ' retention entries start disabled.
            If m_frm.m_MenuExportarADisco IsNot Nothing Then
                m_frm.m_MenuExportarADisco.Enabled = False
            End If

            If m_frm.m_MenuGenerarCompendioTorneRa IsNot Nothing Then
                m_frm.m_MenuGenerarCompendioTorneRa.Enabled = False
            End If

            m_frm.m_MenuAbrirCompendio.Enabled = False
            m_frm.m_MenuGenerarCompendio.Enabled = False
            m_frm.m_MenuAbrirCompendio.PictureVisible = False

            If m_frm.m_MenuBorrarCarpeta IsNot Nothing Then
                m_frm.m_MenuBorrarCarpeta.Enabled = False
            End If
            If m_frm.m_MenuBorrarEntrega IsNot Nothing Then
                m_frm.m_MenuBorrarEntrega.Enabled = False
            End If
            If m_frm.m_MenuDeshacerRetencion IsNot Nothing Then
                m_frm.m_MenuDeshacerRetencion.Enabled = False
            End If

            ' Same caption switch as for directories: type 219 selects the Encargo resources for
            ' the third context entry and for the go-to and delete captions.
            If m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdTipoTituloDocumento) = 219 Then

                m_frm.m_oContextMenu.Item(2).ResourceKeyForText = "TextEncargo"
                m_frm.m_oContextMenu.Item(2).ChangeLanguage(ResourcesPool.Manager)

                m_frm.m_MenuIrADocumento.Text = ResourcesPool.GetString("TextIraEncargo")
                If m_frm.m_MenuEliminarTrabajo IsNot Nothing Then
                    m_frm.m_MenuEliminarTrabajo.Text = ResourcesPool.GetString("TextEliminarEncargo")
                End If

            Else

                m_frm.m_oContextMenu.Item(2).ResourceKeyForText = "Textdocumentos"
                m_frm.m_oContextMenu.Item(2).ChangeLanguage(ResourcesPool.Manager)

                m_frm.m_MenuIrADocumento.Text = ResourcesPool.GetString("TextIraDocumento")
                If m_frm.m_MenuEliminarTrabajo IsNot Nothing Then
                    m_frm.m_MenuEliminarTrabajo.Text = ResourcesPool.GetString("TextDocumentoEliminar")
                End If

            End If

            ' Under TORNERA the delete-work entry is disabled after its caption is set.
            If ComponentesDeServidor.Constantes.TORNERA Then
                If m_frm.m_MenuEliminarTrabajo IsNot Nothing Then
                    m_frm.m_MenuEliminarTrabajo.Enabled = False
                End If

            End If

            m_frm.m_MenuIrADocumento.Enabled = (Not m_frm.bModoVistatematica)
            If m_frm.m_MenuAniadirDirectorio IsNot Nothing Then
                m_frm.m_MenuAniadirDirectorio.Enabled = False
            End If
            m_oMenuIncidencias.Enabled = True
            m_frm.m_MenuIrADatosTecnicos.Enabled = True
            m_frm.m_MenuIrADatosEconomicos.Enabled = True

            ' Adding and deleting files start disabled; only the permission block near the end
            ' enables deletion.
            If m_frm.m_MenuAniadirFichero IsNot Nothing Then
                m_frm.m_MenuAniadirFichero.Enabled = False
            End If
            If m_frm.m_MenuBorrarFichero IsNot Nothing Then
                m_frm.m_MenuBorrarFichero.Enabled = False
            End If

            'TORTAFEN Envio Completo
            If bEnvioCompleto Or m_frm.bModoHistorico Or m_frm.bModoVistatematica Then
                ' Any of complete send, historical mode or thematic view blocks sending and
                ' signing.
                If m_frm.m_MenuEnvioCompleto IsNot Nothing Then
                    m_frm.m_MenuEnvioCompleto.Enabled = False
                End If
                ' Verification follows bEnvioCompleto alone here: historical mode with no complete
                ' send leaves both verification entries disabled, while a completed send enables
                ' them even in thematic view.
                m_frm.m_MenuVerificarVerificado.Enabled = bEnvioCompleto
                m_frm.m_MenuVerificarIncorrecto.Enabled = bEnvioCompleto
                If m_frm.m_MenuFirmar IsNot Nothing Then
                    m_frm.m_MenuFirmar.Enabled = False
                End If

            Else
                ' Reached only with no complete send and neither mode active, so Firmar below
                ' always receives True.
                If m_frm.m_MenuEnvioCompleto IsNot Nothing Then
                    m_frm.m_MenuEnvioCompleto.Enabled = True
                End If

                m_frm.m_MenuVerificarVerificado.Enabled = False
                m_frm.m_MenuVerificarIncorrecto.Enabled = False
                If m_frm.m_MenuFirmar IsNot Nothing Then
                    m_frm.m_MenuFirmar.Enabled = Not bEnvioCompleto
                End If

            End If

            m_frm.m_MenuVisar.Enabled = False
            If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then
                m_frm.m_MenuCrearEstructuraBasica.Enabled = False
            End If
            ' Whatever the branch above chose, the complete-send entry ends disabled for file
            ' nodes.
            If m_frm.m_MenuEnvioCompleto IsNot Nothing Then
                m_frm.m_MenuEnvioCompleto.Enabled = False
            End If

            If Not m_frm.m_MenuFirmasDocumento Is Nothing Then

                m_frm.m_MenuFirmasDocumento.Enabled = (Not m_frm.bModoHistorico) And (Not m_frm.bModoVistatematica)
            End If


            ' Same comparison rule as for directories: allowed only when not endorsed and outside
            ' historical and thematic modes.
            If m_bHayTrabajoProfesional Then
                If m_frm.m_MenuCompararVersiones IsNot Nothing Then
                    m_frm.m_MenuCompararVersiones.Enabled = (Not bVisado) And (Not m_frm.bModoHistorico) And (Not m_frm.bModoVistatematica)
                End If
            End If

            If ComponentesDeServidor.Constantes.TORNERA = False Then
                If m_frm.m_MenuDocumentacionFisica IsNot Nothing Then
                    m_frm.m_MenuDocumentacionFisica.Enabled = False
                End If
            End If

            'POSIBILIDAD DE MARCAR COMO "EN REVISIÓN" UN DIRECTORIO PARA COLABORACIÓN DEL ESTUDIO EN UN TEXTO DEL PROYECTO
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                ' Same review rule as for directories: enabled after complete send and before
                ' endorsement, with the picture shown only for a non-null, True EnRevision value.
                If m_frm.m_MenuEnRevision IsNot Nothing Then
                    If bEnvioCompleto AndAlso Not bVisado Then
                        m_frm.m_MenuEnRevision.Enabled = True
                        If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EnRevision) IsNot DBNull.Value AndAlso ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EnRevision) Then
                            m_frm.m_MenuEnRevision.PictureVisible = True
                        Else
                            m_frm.m_MenuEnRevision.PictureVisible = False
                        End If
                    Else
                        m_frm.m_MenuEnRevision.Enabled = False
                        m_frm.m_MenuEnRevision.PictureVisible = False
                    End If
                End If
            End If
            'Icono comunicaciones visado
            m_frm.m_oMenuComunicacionesVisado.Enabled = True

            m_frm.m_MenuVisadoUrgente.Enabled = True

            ' Final override outside TORNERA: for the named user or a GestorDocumental permission
            ' holder, a file node allows deleting the file but not adding another one.
            If ComponentesDeServidor.Constantes.TORNERA = False AndAlso (EstadoDeUsuario.UsuarioConectado = "usercoag" Or PermisosUsuario.TienePermisosPara(Funcionalidades.GestorDocumental)) Then
                If m_frm.m_MenuAniadirFichero IsNot Nothing Then
                    m_frm.m_MenuAniadirFichero.Enabled = False
                End If
                If m_frm.m_MenuBorrarFichero IsNot Nothing Then
                    m_frm.m_MenuBorrarFichero.Enabled = True
                End If

            End If
            ' Called last with the same node, after every entry's state has been set.
            IconosDatosTecEcoMenu(oNodoSeleccionado)


        Catch geEx As Generic.Log.LogSavedException
            Throw geEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Configures the menu for the case-file node: nearly every document-level entry is disabled,
    ''' TORNERA enables creation and navigation entries, and outside TORNERA the physical
    ''' documentation entry is enabled; the technical and economic icons are hidden at the end
    ''' instead of calling IconosDatosTecEcoMenu.
    ''' </summary>
    Private Sub InicializarMenuExpediente(ByVal oNodoSeleccionado As TreeNode)
        Try
            ' Under TORNERA, creating documents and encomendas and going to the case file are
            ' enabled; export to disk also needs a non-zero m_iIdExpediente and is blocked in
            ' thematic view.
            If ComponentesDeServidor.Constantes.TORNERA Then
                m_frm.m_MenuNuevoDocumento.Enabled = True
                m_frm.m_MenuNuevaEncomenda.Enabled = True
                m_frm.m_MenuIrAExpediente.Enabled = True

                If m_frm.m_iIdExpediente <> 0 Then
                    m_frm.m_MenuExportarADisco.Enabled = (Not m_frm.bModoVistatematica)
                    m_frm.m_MenuGenerarCompendioTorneRa.Enabled = False
                End If

            End If

            m_frm.m_MenuAbrirCompendio.Enabled = False
            m_frm.m_MenuGenerarCompendio.Enabled = False
            m_frm.m_MenuAbrirCompendio.PictureVisible = False


            ' Unlike the directory and file variants, incidents and the technical and economic
            ' data entries are disabled for the case-file node.
            m_oMenuIncidencias.Enabled = False
            m_frm.m_MenuIrADatosTecnicos.Enabled = False
            m_frm.m_MenuIrADatosEconomicos.Enabled = False

            If m_frm.m_MenuBorrarCarpeta IsNot Nothing Then
                m_frm.m_MenuBorrarCarpeta.Enabled = False
            End If
            If m_frm.m_MenuBorrarEntrega IsNot Nothing Then
                m_frm.m_MenuBorrarEntrega.Enabled = False
            End If
            If m_frm.m_MenuDeshacerRetencion IsNot Nothing Then
                m_frm.m_MenuDeshacerRetencion.Enabled = False
            End If

            m_frm.m_MenuIrADocumento.Enabled = False
            If m_frm.m_MenuAniadirDirectorio IsNot Nothing Then
                m_frm.m_MenuAniadirDirectorio.Enabled = False
            End If
            If m_frm.m_MenuAniadirFichero IsNot Nothing Then
                m_frm.m_MenuAniadirFichero.Enabled = False
            End If
            If m_frm.m_MenuBorrarFichero IsNot Nothing Then
                m_frm.m_MenuBorrarFichero.Enabled = False
            End If
            If m_frm.m_MenuEliminarTrabajo IsNot Nothing Then
                m_frm.m_MenuEliminarTrabajo.Enabled = False
            End If

            If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.Visado) IsNot Nothing Then
                m_frm.m_MenuVisar.Enabled = False
            Else
                m_frm.m_MenuVisar.Enabled = False
            End If

            m_frm.m_MenuVerificarVerificado.Enabled = False
            m_frm.m_MenuVerificarIncorrecto.Enabled = False

            If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then
                m_frm.m_MenuCrearEstructuraBasica.Enabled = False
            End If

            If m_frm.m_MenuEnvioCompleto IsNot Nothing Then
                m_frm.m_MenuEnvioCompleto.Enabled = False
            End If

            If m_frm.m_MenuFirmar IsNot Nothing Then
                m_frm.m_MenuFirmar.Enabled = False
            End If

            If m_frm.m_MenuFirmasDocumento IsNot Nothing Then
                m_frm.m_MenuFirmasDocumento.Enabled = False
            End If

            ' Comparison is disabled only when the class has a professional work and the node's
            ' TipoNodo attribute equals TipoNodo.Expediente; otherwise its previous state is kept.
            If m_bHayTrabajoProfesional Then
                If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TipoNodo) = TipoNodo.Expediente And m_frm.m_MenuCompararVersiones IsNot Nothing Then
                    m_frm.m_MenuCompararVersiones.Enabled = False
                End If
            End If
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                If m_frm.m_MenuDocumentacionFisica IsNot Nothing Then
                    ' The link colour flags physical documentation: red when the node's
                    ' DocumentacionFisica attribute is True, otherwise the user's
                    ' ColorMenuContextualLabel setting converted to RGB.
                    If CBool(m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DocumentacionFisica)) Then
                        m_frm.m_MenuDocumentacionFisica.EnabledLinkColor = Color.Red
                    Else
                        m_frm.m_MenuDocumentacionFisica.EnabledLinkColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                    End If
                    m_frm.m_MenuDocumentacionFisica.Enabled = True

                    ' The CFO processing entry starts disabled for the case-file node;
                    ' ComprobarMenuCFO sets it from the selected node's document type.
                    If m_frm.WinMenuCFO IsNot Nothing Then
                        m_frm.WinMenuCFOTramitacion.Enabled = False
                    End If
                End If
            End If

            If ComponentesDeServidor.Constantes.TORNERA = False Then
                If m_frm.m_MenuEnRevision IsNot Nothing Then
                    m_frm.m_MenuEnRevision.Enabled = False
                    m_frm.m_MenuEnRevision.PictureVisible = False
                End If
            End If

            ' Endorsement communications and urgent endorsement are disabled here, while the
            ' directory and file variants enable them.
            m_frm.m_oMenuComunicacionesVisado.Enabled = False

            m_frm.m_MenuVisadoUrgente.Enabled = False
            m_frm.m_MenuIrADatosTecnicos.PictureVisible = False
            m_frm.m_MenuIrADatosEconomicos.PictureVisible = False


        Catch geEx As Generic.Log.LogSavedException
            Throw geEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Outside TORNERA and when the CFO menu exists, enables the CFO processing entry only if the
    ''' selected tree node's document title type passes CompruebaEsDocumentoTipoCertificadoFinalObra
    ''' or equals 95; any other type disables it.
    ''' </summary>
    Private Sub ComprobarMenuCFO()
        Dim iTipoDoc As Integer
        Try
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                If Not m_frm.WinMenuCFO Is Nothing Then
                    ' CInt of a value it cannot convert throws and ends in the logging catch
                    ' below.
                    iTipoDoc = CInt(m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento))


                    If SolteVan.ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(iTipoDoc) OrElse iTipoDoc = 95 Then
                        m_frm.WinMenuCFOTramitacion.Enabled = True

                    Else
                        m_frm.WinMenuCFOTramitacion.Enabled = False

                    End If
                End If
            End If
        Catch geEx As Generic.Log.LogSavedException
            Throw geEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether any document in the case file qualifies for the CFO menu; returns False
    ''' under TORNERA, when m_dSetExpediente is Nothing, or when no row qualifies.
    ''' </summary>
    Private Function bHayMenuCFO() As Boolean
        Dim drFilaDocumento As DataRow
        Dim bRes As Boolean = False
        Try

            If ComponentesDeServidor.Constantes.TORNERA = False Then
                If m_dSetExpediente IsNot Nothing Then

                    'Comprobar si alguno de los documentos es de Certificado Final de Obra
                    For Each drFilaDocumento In m_dSetExpediente.Tables("Documentos").Rows
                        ' Rows with a null id_tipo_documento_titulo are skipped, so they neither
                        ' match nor reach CInt.
                        If drFilaDocumento("id_tipo_documento_titulo") IsNot DBNull.Value Then
                            ' One matching row sets bRes and later rows cannot reset it to False;
                            ' for example, rows whose types are DBNull and 95 give True through
                            ' the second row regardless of the first.
                            If SolteVan.ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(CInt(drFilaDocumento("id_tipo_documento_titulo"))) OrElse _
                                                   drFilaDocumento("id_tipo_documento_titulo") = 95 Then
                                bRes = True
                            End If
                        End If
                    Next
                End If
            End If
            ' The return sits inside Try, so any exception from the dataset access, such as a
            ' missing Documentos table giving Nothing for Tables, goes to the catches instead.
            Return bRes
        Catch geEx As Generic.Log.LogSavedException
            Throw geEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
End Class
