' Prepares the wizard step where the user picks which documents to create or modify.
' EstablecerPropiedadesFormulario runs first: it styles the group boxes, then chooses a layout by
' thematic group. For the four work-type groups it sets the phase, asks the server for signed
' documents, shifts the groups upward and calls CargarControles; any other group only shows the
' documentation group. CargarControles fills the new-document checklist from the creatable type
' ids cached per phase in m_oIdsTiposDocumentosCreablesPorFase, and may add the technical list,
' the web-procedure links built by CrearEnlacesTramitesWeb and the signed-document combo. Every
' method logs unexpected errors remotely and rethrows them as LogSavedException.
Imports Generic
Imports Generic.Log
Imports Generic.SecurityData
Imports Generic.ServiceComponents
Imports Generic.DataManager
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.UtilityForms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad

''' <summary>
''' Clase parcial que contiene los atributos y los métodos que se utilizan en el formulario WizardDocumentoNuevo2
''' </summary>
''' <remarks></remarks>
Partial Public Class WizardDocumentoNuevo2
  Inherits Gui.Forms.WinUserControl
  Implements Generic.UtilityForms.IWizardable
  Implements Generic.Resources.IResourceKeys


#Region "Datos miembro"


  'Constantes para los tamaños del panel de los CheckBox de documentación
#End Region

#Region "Controles"

#End Region

#Region "Métodos del Formulario"

  ''' <summary>
  ''' Método que inicializa  propiedades de cada control
  ''' </summary>
  ''' <remarks>Parametros de origen: ningunos</remarks>
  Private Sub EstablecerPropiedadesFormulario()
    Try
      ' Clears any earlier warning and keeps the label above the group boxes, which may later be
      ' moved over it.
      labelAviso.Text = ""
      labelAviso.BringToFront()

      ' FORMATOS PARA LAS IMÁGENES DE LOS GRUPOS
      grpDocumentacion.PictureLocation = New Drawing.Point(grpDocumentacion.Size.Width - 24, 0)
      grpDocumentacion.PictureTag = 1
      grpDocumentacion.Checked = True

      grpModificaciones.PictureLocation = New Drawing.Point(grpModificaciones.Size.Width - 24, 0)
      grpModificaciones.PictureTag = 2

      grpNuevaDocumentacion.PictureLocation = New Drawing.Point(grpNuevaDocumentacion.Size.Width - 24, 0)
      grpNuevaDocumentacion.PictureTag = 3

      grpDocumentosTecnicos.PictureLocation = New Drawing.Point(grpDocumentosTecnicos.Size.Width - 24, 0)
      grpDocumentosTecnicos.PictureTag = 4

      'Por defecto se oculta la imagen del checkGroup
      chkCambiosEdif.PictureVisible = False


      'Formato de labels de texto
      LabelSelDocumentacion.BackColor = Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)
      labelDocAModificar.BackColor = Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)
      labelModDocVisada.BackColor = Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)

      ' LIMPIAMOS UNA POSIBLE SELECCIÓN ANTERIOR
      chkListDocumentoNuevo.DataSource = Nothing
      chkListDocumentosTecnicos.DataSource = Nothing

      ' SEGÚN GRUPO TEMÁTICO VISIBILIDAD DE OPCIONES
      If m_iIdGrupoTematico = ComponentesDeServidor.Constantes.tiposGrupostematicos.Valla_Obra _
      Or m_iIdGrupoTematico = ComponentesDeServidor.Constantes.tiposGrupostematicos.Actualización_Proyecto _
      Or m_iIdGrupoTematico = ComponentesDeServidor.Constantes.tiposGrupostematicos.Alta_Estructura _
      Or m_iIdGrupoTematico = ComponentesDeServidor.Constantes.tiposGrupostematicos.Certificado_Visado_Tecnico_Urbanistico_Cam Then
        ' Each radio button is unchecked with rbt_CheckedChanged detached, so the reset does not
        ' run the handler; the handler is attached again right after.
        RemoveHandler rbtProyecto.CheckedChanged, AddressOf rbt_CheckedChanged
        rbtProyecto.Checked = False
        AddHandler rbtProyecto.CheckedChanged, AddressOf rbt_CheckedChanged

        RemoveHandler rbtDireccionObra.CheckedChanged, AddressOf rbt_CheckedChanged
        rbtDireccionObra.Checked = False
        AddHandler rbtDireccionObra.CheckedChanged, AddressOf rbt_CheckedChanged

        RemoveHandler rbtCordinacionSS.CheckedChanged, AddressOf rbt_CheckedChanged
        rbtCordinacionSS.Checked = False
        AddHandler rbtCordinacionSS.CheckedChanged, AddressOf rbt_CheckedChanged

        RemoveHandler rbtDireccionEjecucion.CheckedChanged, AddressOf rbt_CheckedChanged
        rbtDireccionEjecucion.Checked = False
        AddHandler rbtDireccionEjecucion.CheckedChanged, AddressOf rbt_CheckedChanged

        grpDocumentacion.Visible = False

        ' In work-type groups the documentation group is hidden, so this group's title asks the
        ' user to choose a job instead.
        grpNuevaDocumentacion.text = Generic.Resources.ResourcesPool.GetString("TextSeleccionarTrabajo")

        ' Si es un grupo temático de trabajo los patrones son falta docu y modificaciones a proyecto
        Select Case m_iIdGrupoTematico
          ' The phase chosen here is used by both the signed-documents query below and the
          ' creatable-types lookup in CargarControles, so it must be set before either runs.
          Case ComponentesDeServidor.Constantes.tiposGrupostematicos.Valla_Obra
            m_iIdFase = ComponentesDeServidor.Constantes.tiposFases.FasePataformaTrabajo
          Case ComponentesDeServidor.Constantes.tiposGrupostematicos.Actualización_Proyecto
            m_iIdFase = ComponentesDeServidor.Constantes.tiposFases.FasePataformaModificarProyecto
          Case ComponentesDeServidor.Constantes.tiposGrupostematicos.Alta_Estructura
            m_iIdFase = ComponentesDeServidor.Constantes.tiposFases.FaseAltaEstructura
          Case ComponentesDeServidor.Constantes.tiposGrupostematicos.Certificado_Visado_Tecnico_Urbanistico_Cam
            m_iIdFase = 8
        End Select

        ' ¿EL EXPEDIENTE TIENE DOCUMENTACION VISADA PARA MODIFICAR?
        Dim oDocumento As New Documento
        ' The returned rows are kept in a field because CargarControles checks them again later to
        ' decide whether to fill the document combo.
        m_dRowDocumentosVisados = oDocumento.GetDocumentosGrupoTematicoSeleccionado(m_iIdExpediente, m_iIdGrupoTematico, m_iIdFase, True, False, True, CType(ResourcesPool.ActualLanguage, Integer))
        ' A modification is offered only when the file has at least one signed document; an empty
        ' result means only new documentation is possible.
        m_bEsPosibleModificacion = (m_dRowDocumentosVisados.Length > 0)

        If m_bEsPosibleModificacion Then
          ' The offset moves the modifications group up into the place of the hidden documentation
          ' group, less 4 px. For example, groups at Y=20 and Y=120 give 96, so the modifications
          ' group moves to Y=24.
          m_iDesplazamiento = (grpModificaciones.Location.Y - grpDocumentacion.Location.Y) - 4

          ' Both options start unchecked with the new-document list disabled, so the user must
          ' first pick between modifying and creating.
          grpNuevaDocumentacion.Checked = False
          chkListDocumentoNuevo.Enabled = False

          ' INICIAMOS DESMARCADO EL GRUPO GENERAL
          grpModificaciones.Checked = False
          chkCambiosEdif.Checked = False
          chkCambiosNonEdif.Checked = False
          chkAdicional.Checked = False

          'MOSTRAMOS GRUPO DE MODIFICACIONES
          grpModificaciones.Visible = True

          grpModificaciones.Location = New System.Drawing.Point(grpModificaciones.Location.X, grpModificaciones.Location.Y - m_iDesplazamiento)
        Else
          ' Without modifications, the new-document group takes the documentation group's place
          ' instead. It is checked and disabled, so the user cannot untick the only option.
          m_iDesplazamiento = (grpNuevaDocumentacion.Location.Y - grpDocumentacion.Location.Y) - 4
          grpModificaciones.Visible = False
          grpNuevaDocumentacion.Checked = True
          grpNuevaDocumentacion.enabled = False
        End If

        ' The same offset from either branch is applied, so the new-document group stays in line
        ' with whichever group now sits above it.
        grpNuevaDocumentacion.Location = New System.Drawing.Point(grpNuevaDocumentacion.Location.X, grpNuevaDocumentacion.Location.Y - m_iDesplazamiento)
        grpNuevaDocumentacion.Visible = True
        chkListDocumentoNuevo.Visible = True

        ' PARA GRUPOS TEMÁTICOS DE TRABAJO HACEMOS INVISIBLE LOS DOCUMENTOS TÉCNICOS
        grpDocumentosTecnicos.Visible = False
        chkListDocumentosTecnicos.Visible = False

        ' The work-type layout uses the enlarged heights. CargarControles may later reset these to
        ' the standard heights plus extra rows when more than 12 types are listed.
        grpNuevaDocumentacion.Size = New System.Drawing.Size(grpNuevaDocumentacion.Size.Width, ALTURA_AMPLIADA_GRP)
        chkListDocumentoNuevo.Size = New System.Drawing.Size(chkListDocumentoNuevo.Size.Width, ALTURA_AMPLIADA_CHKLIST)

        ' Loading happens only on this path, after the phase, the signed rows and the group
        ' positions are all set, because CargarControles reads those values.
        CargarControles()

      Else
        'GRUPO TEMÁTICO ES **VISAR**
        grpNuevaDocumentacion.Size = New System.Drawing.Size(grpNuevaDocumentacion.Size.Width, ALTURA_ESTANDAR_GRP)
        chkListDocumentoNuevo.Size = New System.Drawing.Size(chkListDocumentoNuevo.Size.Width, ALTURA_ESTANDAR_CHKLIST)

        ' The offset and the m_bDesplazados flag are stored for later use; nothing is moved yet in
        ' this branch, and only the documentation group is shown.
        m_iDesplazamiento = grpNuevaDocumentacion.Location.Y - grpModificaciones.Location.Y
        m_bDesplazados = False
        grpDocumentacion.Visible = True
        grpModificaciones.Visible = False
        grpNuevaDocumentacion.Visible = False
        chkListDocumentoNuevo.Visible = False
        grpDocumentosTecnicos.Visible = False
        chkListDocumentosTecnicos.Visible = False

        ' The group and radio resets detach their handlers first, so clearing them does not fire
        ' the change logic during setup.
        RemoveHandler grpNuevaDocumentacion.CheckedChanged, AddressOf chkNuevaDocumentacion_CheckedChanged
        grpNuevaDocumentacion.Checked = False
        AddHandler grpNuevaDocumentacion.CheckedChanged, AddressOf chkNuevaDocumentacion_CheckedChanged

        RemoveHandler grpDocumentosTecnicos.CheckedChanged, AddressOf chkDocumentosTecnicos_CheckedChanged
        grpDocumentosTecnicos.Checked = False
        AddHandler grpDocumentosTecnicos.CheckedChanged, AddressOf chkDocumentosTecnicos_CheckedChanged

        RemoveHandler rbtProyecto.CheckedChanged, AddressOf rbt_CheckedChanged
        rbtProyecto.Checked = False
        AddHandler rbtProyecto.CheckedChanged, AddressOf rbt_CheckedChanged

        RemoveHandler rbtDireccionObra.CheckedChanged, AddressOf rbt_CheckedChanged
        rbtDireccionObra.Checked = False
        AddHandler rbtDireccionObra.CheckedChanged, AddressOf rbt_CheckedChanged

        RemoveHandler rbtCordinacionSS.CheckedChanged, AddressOf rbt_CheckedChanged
        rbtCordinacionSS.Checked = False
        AddHandler rbtCordinacionSS.CheckedChanged, AddressOf rbt_CheckedChanged

        RemoveHandler rbtDireccionEjecucion.CheckedChanged, AddressOf rbt_CheckedChanged
        rbtDireccionEjecucion.Checked = False
        AddHandler rbtDireccionEjecucion.CheckedChanged, AddressOf rbt_CheckedChanged
      End If

    Catch ex As Generic.Log.LogSavedException
      ' A LogSavedException has already been logged and passes through unchanged. Any other
      ' exception is sent to the remote log once and replaced by a LogSavedException.
      Throw ex
    Catch ex As Exception
      Client.LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New Generic.Log.LogSavedException()
    End Try
  End Sub

  ''' <summary>
  ''' Fills the new-document checklist for the current phase, then adds technical documents,
  ''' web-procedure links and the signed-document combo when they apply. It reads m_iIdFase,
  ''' m_iIdGrupoTematico and m_dRowDocumentosVisados, which EstablecerPropiedadesFormulario sets
  ''' first.
  ''' </summary>
  Private Sub CargarControles()
    Dim oDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento = Nothing
    Dim oListaIdsTiposDocumentosOtrosTramitesWeb As ArrayList = Nothing
    Dim dSetDocumentos As New DataSet
    Dim dTableDocumentos As DataTable
    Try
      chkListDocumentoNuevo.DataSource = Nothing
      chkListDocumentoNuevo.Items.Clear()
      oDocumento = New Documento()
      ' Processes pending window messages so the form can repaint before the server calls below.
      Application.DoEvents()

      'Tenemos que sacar los tiposDocumentoTitulo que hay que mostrar
      'Dependiendo del Grupo tematico y la fase.
      Dim oListaIdsTiposDocumentosCreables As ArrayList
      ' Creatable type ids are cached per phase, so the server is asked only once for each phase.
      ' On a cache hit the web-procedure id list stays Nothing, so no links are built on that
      ' pass.
      If m_oIdsTiposDocumentosCreablesPorFase(m_iIdFase) IsNot Nothing Then
        oListaIdsTiposDocumentosCreables = CType(m_oIdsTiposDocumentosCreablesPorFase(m_iIdFase), System.Collections.ArrayList)
      Else
        'Sacamos los id's de los tipos documentos creables;
        'los id's de los tipos documentos de otros tramites web
        'se utilizan despues, en el metodo CrearEnlacesTramitesWeb.
        oListaIdsTiposDocumentosOtrosTramitesWeb = New ArrayList
        ' The call also fills oListaIdsTiposDocumentosOtrosTramitesWeb, which is passed in empty
        ' and used below for the web-procedure links.
        oListaIdsTiposDocumentosCreables = oDocumento.GetTiposDocumentosCreables(m_iIdExpediente, m_iIdGrupoTematico, m_iIdFase, _
                                                                                 CType(ResourcesPool.ActualLanguage, Integer), "", _
                                                                                 oListaIdsTiposDocumentosOtrosTramitesWeb, Nothing)

        m_oIdsTiposDocumentosCreablesPorFase(m_iIdFase) = oListaIdsTiposDocumentosCreables
      End If

      ComprobarIdTituloDocumentoACambiarEnDatarowDocumentos(oListaIdsTiposDocumentosCreables)

      ' Builds an SQL IN list from the ids. For example, ids 3 and 7 give "(3,7," and the trailing
      ' comma is cut to give "(3,7)". The Count > 0 check ensures a comma exists before
      ' LastIndexOf is used.
      Dim sWhereTiposIN As String = "("
      If Not oListaIdsTiposDocumentosCreables Is Nothing AndAlso oListaIdsTiposDocumentosCreables.Count > 0 Then
        grpNuevaDocumentacion.enabled = True
        For Each iIdTitulo As Integer In oListaIdsTiposDocumentosCreables
          sWhereTiposIN = sWhereTiposIN & iIdTitulo.ToString & ","
        Next
        sWhereTiposIN = sWhereTiposIN.Substring(0, sWhereTiposIN.LastIndexOf(",")) & ")"
        dSetDocumentos = oDocumento.GetTiposDocumentos(sWhereTiposIN)
        ' The table is copied so that renaming its first column to match the ValueMember below
        ' does not alter the DataSet returned by the server.
        dTableDocumentos = dSetDocumentos.Tables("Tipos_Documentos").Copy
        dTableDocumentos.Columns(0).ColumnName = "Id_Tipo_Documento_Titulo"

        'Si son grupos temáticos de trabajo podemos meter más de 12 documentos en el checkListBox 
        If m_iIdGrupoTematico = ComponentesDeServidor.Constantes.tiposGrupostematicos.Valla_Obra _
        Or m_iIdGrupoTematico = ComponentesDeServidor.Constantes.tiposGrupostematicos.Actualización_Proyecto _
        Or m_iIdGrupoTematico = ComponentesDeServidor.Constantes.tiposGrupostematicos.Alta_Estructura _
        Or m_iIdGrupoTematico = ComponentesDeServidor.Constantes.tiposGrupostematicos.Certificado_Visado_Tecnico_Urbanistico_Cam Then
          ' Up to 12 types fit in the standard height. Each further pair adds 18 px, rounded up.
          ' For example, 15 types leave 3 extra, which is odd, giving (1+1)*18 = 36; 16 types
          ' leave 4, giving 4/2*18 = 36.
          If dTableDocumentos.Rows.Count > 12 Then
            Dim iNumeroRows As Integer = dTableDocumentos.Rows.Count - 12
            Dim iAlturaPicto As Integer
            If iNumeroRows Mod 2 = 0 Then
              iAlturaPicto = CInt(((CDbl(iNumeroRows) / CDbl(2)) * CDbl(18)))
            Else
              iAlturaPicto = ((iNumeroRows \ 2) + 1) * 18
            End If

            'Si hay más de 12 hay que aumentar el tamaño del Panel.
            grpNuevaDocumentacion.Size = New System.Drawing.Size(grpNuevaDocumentacion.Size.Width, ALTURA_ESTANDAR_GRP + iAlturaPicto)
            chkListDocumentoNuevo.Size = New System.Drawing.Size(chkListDocumentoNuevo.Size.Width, ALTURA_ESTANDAR_CHKLIST + iAlturaPicto)
          End If
        End If

        ' Binding is done with layout suspended. SelectedIndex is set to -1 afterwards so no
        ' document type appears selected when the list is first shown.
        chkListDocumentoNuevo.SuspendLayout()
        chkListDocumentoNuevo.DataSource = Nothing
        chkListDocumentoNuevo.Items.Clear()
        chkListDocumentoNuevo.DataSource = dTableDocumentos
        chkListDocumentoNuevo.DisplayMember = "Nombre"
        chkListDocumentoNuevo.ValueMember = "Id_Tipo_Documento_Titulo"
        chkListDocumentoNuevo.ResumeLayout()
        chkListDocumentoNuevo.SelectedIndex = -1
      Else
        ' With no creatable types, the new-document group and its list are disabled and hidden.
        grpNuevaDocumentacion.enabled = False
        chkListDocumentoNuevo.Enabled = False
        grpNuevaDocumentacion.Visible = False
        chkListDocumentoNuevo.Visible = False
      End If

      'CREAR LABELS CON TEXTO Y CREAR LINKLABEL CON LINK PARA IR A TRAMITES WEB
      If Not oListaIdsTiposDocumentosOtrosTramitesWeb Is Nothing AndAlso oListaIdsTiposDocumentosOtrosTramitesWeb.Count > 0 Then
        CrearEnlacesTramitesWeb(oListaIdsTiposDocumentosOtrosTramitesWeb)
      End If


      ' The technical list always uses the start-of-process phase, cached under its own key.
      ' Throwaway lists are passed, so any web-procedure ids from this call are discarded.
      If chkListDocumentosTecnicos.Visible Then
        Dim oListaIdsTiposDocumentosCreablesWeb As New ArrayList
        oListaIdsTiposDocumentosCreablesWeb.Clear()

        If Not m_oIdsTiposDocumentosCreablesPorFase(ComponentesDeServidor.Constantes.tiposFases.FaseInicioTramite) Is Nothing Then
          oListaIdsTiposDocumentosCreablesWeb = CType(m_oIdsTiposDocumentosCreablesPorFase(ComponentesDeServidor.Constantes.tiposFases.FaseInicioTramite), Global.System.Collections.ArrayList)
        Else
          oListaIdsTiposDocumentosCreablesWeb = oDocumento.GetTiposDocumentosCreables(m_iIdExpediente, m_iIdGrupoTematico, _
                                                                                      ComponentesDeServidor.Constantes.tiposFases.FaseInicioTramite, _
                                                                                      CType(ResourcesPool.ActualLanguage, Integer), _
                                          "", New ArrayList, New ArrayList)
          m_oIdsTiposDocumentosCreablesPorFase(ComponentesDeServidor.Constantes.tiposFases.FaseInicioTramite) = oListaIdsTiposDocumentosCreablesWeb
        End If
        ComprobarIdTituloDocumentoACambiarEnDatarowDocumentos(oListaIdsTiposDocumentosCreablesWeb)


        sWhereTiposIN = "("

        ' The technical list is bound only when start-phase types exist. The IN list is built the
        ' same way as above.
        If Not oListaIdsTiposDocumentosCreablesWeb Is Nothing AndAlso oListaIdsTiposDocumentosCreablesWeb.Count > 0 Then
          For Each iIdTitulo As Integer In oListaIdsTiposDocumentosCreablesWeb
            sWhereTiposIN = sWhereTiposIN & iIdTitulo.ToString & ","
          Next
          sWhereTiposIN = sWhereTiposIN.Substring(0, sWhereTiposIN.LastIndexOf(",")) & ")"
          BindListBoxDocumentosTecnicos(sWhereTiposIN)
        End If
      End If


      ' The combo is filled only when EstablecerPropiedadesFormulario found at least one signed
      ' document.
      If Not (m_dRowDocumentosVisados Is Nothing) AndAlso (m_dRowDocumentosVisados.Length > 0) Then
        CargarComboDocumentos()
      End If
    Catch ex As Generic.Log.LogSavedException
      Throw ex
    Catch ex As Exception
      Client.LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New Generic.Log.LogSavedException()
    Finally
      If Not oDocumento Is Nothing Then oDocumento = Nothing
    End Try
  End Sub

  ''' <summary>
  ''' Adds a group holding one row for each web-procedure document type: a read-only name label and
  ''' a link whose data is that type's Url_Tramite_Web. Both values are read from m_dSetTipos.
  ''' </summary>
  Private Sub CrearEnlacesTramitesWeb(ByVal oIdsTiposDocumentosOtrosTramitesWeb As ArrayList)
    Try
      Dim iIdDocumento As Integer
      Dim iAltoGrpDoc As Integer
      ' When the checklist is shown, the new group goes 6 px below the new-document group. When it
      ' is hidden, the new group takes that group's place, 4 px lower.
      If chkListDocumentoNuevo.Visible Then
        iAltoGrpDoc = grpNuevaDocumentacion.Location.Y + grpNuevaDocumentacion.Size.Height + 6
      Else
        iAltoGrpDoc = grpNuevaDocumentacion.Location.Y + 4
      End If

      ' The group is created with the form's components container and added to the form's
      ' Controls, so it is laid out with the other groups.
      Dim nuevoGrp As New Gui.Forms.WinCheckGroup(Me.components)
      nuevoGrp.SuspendLayout()
      nuevoGrp.AllowChangeColor = False
      nuevoGrp.Checked = True
      nuevoGrp.CheckVisible = False
      nuevoGrp.enabled = True
      nuevoGrp.FlatStyle = System.Windows.Forms.FlatStyle.System
      nuevoGrp.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
      nuevoGrp.Location = New System.Drawing.Point(grpNuevaDocumentacion.Location.X, iAltoGrpDoc)
      nuevoGrp.Name = "TramiteWeb_grpCheckGroup"
      nuevoGrp.PictureTag = 5
      nuevoGrp.PictureVisible = True
      nuevoGrp.ResourceKeyForImage = "imgHelp16"
      ' The height reserves the checklist's top offset plus 22 px per entry. For example, a list
      ' at Y=30 and 3 entries give 30 + 66 = 96.
      nuevoGrp.Size = New System.Drawing.Size(grpNuevaDocumentacion.Size.Width, chkListDocumentoNuevo.Location.Y + (22 * oIdsTiposDocumentosOtrosTramitesWeb.Count))
      nuevoGrp.PictureLocation = New Drawing.Point(nuevoGrp.Size.Width - 24, 0)
      nuevoGrp.PictureSize = New System.Drawing.Size(16, 16)
      nuevoGrp.text = Generic.Resources.ResourcesPool.GetString("TextTramitesWeb")
      nuevoGrp.UseLabelTitle = True
      ' Clicks on the help picture (tag 5) go to PicAyuda_MouseClick.
      AddHandler nuevoGrp.PicMouseClick, AddressOf PicAyuda_MouseClick
      Me.Controls.Add(nuevoGrp)
      nuevoGrp.ResumeLayout()
      nuevoGrp.PerformLayout()
      ' Applies the current language resources to the new group after layout.
      nuevoGrp.ChangeLanguage(ResourcesPool.Manager)

      Dim oLabelDocumento As Gui.Forms.WinLabel
      Dim oLinkLabel As Gui.Forms.WinLinkLabel
      Dim ilinkData As System.Windows.Forms.LinkLabel.Link

      Dim iPosicionRelativaAltoLink As Integer = 0 'Para los label de texto y para los linkLabels
      ' Rows start at the checklist's Y position, so the first label lines up with where the
      ' checklist's items begin. Each entry then moves 20 px further down.
      Dim iPosicionAbsolutaAltoLink As Integer = chkListDocumentoNuevo.Location.Y

      Dim sTextoDocumento As String
      For Each iIdDocumento In oIdsTiposDocumentosOtrosTramitesWeb
        oLabelDocumento = New Gui.Forms.WinLabel
        oLabelDocumento.AllowChangeColor = False
        oLabelDocumento.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        oLabelDocumento.BorderStyle = System.Windows.Forms.BorderStyle.None
        oLabelDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        oLabelDocumento.Location = New System.Drawing.Point(chkListDocumentoNuevo.Location.X, iPosicionAbsolutaAltoLink + iPosicionRelativaAltoLink)
        ' Adding the type id to the control names keeps each name unique within the group.
        oLabelDocumento.Name = "TramiteWeb_label_" & iIdDocumento.ToString
        oLabelDocumento.ReadOnly = True
        oLabelDocumento.Size = New System.Drawing.Size(500, 20)
        ' The name is looked up by type id. If no row matches, indexing (0) throws, and the error
        ' is logged and rethrown as LogSavedException.
        sTextoDocumento = CStr(m_dSetTipos.Tables("Tipos_Documentos_Titulos").Select("Tipos_Documentos_Titulos.Id_Tipo_Documento_Titulo = " & iIdDocumento)(0).Item("Nombre"))
        oLabelDocumento.Text = sTextoDocumento
        nuevoGrp.Controls.Add(oLabelDocumento)


        oLinkLabel = New Gui.Forms.WinLinkLabel
        oLinkLabel.AutoSize = True
        oLinkLabel.Cursor = System.Windows.Forms.Cursors.Hand
        oLinkLabel.Font = New System.Drawing.Font("Tahoma", 8.0!)
        oLinkLabel.IsBlinking = False
        oLinkLabel.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        ' The link sits 100 px from the group's right edge, on the same row as its label.
        oLinkLabel.Location = New System.Drawing.Point(nuevoGrp.Size.Width - 100, iPosicionAbsolutaAltoLink + iPosicionRelativaAltoLink)
        oLinkLabel.Name = "TramiteWeb_Linklabel_" & iIdDocumento.ToString
        oLinkLabel.Size = New System.Drawing.Size(88, 20)
        oLinkLabel.Text = Generic.Resources.ResourcesPool.GetString("TextIrTramite")
        ' The link covers the first 18 characters of the text, and its LinkData carries the URL
        ' that LinkTramiteWeb_LinkClicked receives.
        ilinkData = New System.Windows.Forms.LinkLabel.Link(0, 18)
        ilinkData.LinkData = m_dSetTipos.Tables("Tipos_Documentos_Titulos").Select("Tipos_Documentos_Titulos.Id_Tipo_Documento_Titulo = " & iIdDocumento)(0).Item("Url_Tramite_Web")
        oLinkLabel.Links.Add(ilinkData)
        AddHandler oLinkLabel.LinkClicked, AddressOf LinkTramiteWeb_LinkClicked
        nuevoGrp.Controls.Add(oLinkLabel)

        ' Advances to the next row. For example, the third entry sits at the start Y plus 40.
        iPosicionRelativaAltoLink = iPosicionRelativaAltoLink + 20
      Next

    Catch ex As Generic.Log.LogSavedException
      Throw ex
    Catch ex As Exception
      Client.LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New Generic.Log.LogSavedException()
    End Try
  End Sub

#End Region

End Class
