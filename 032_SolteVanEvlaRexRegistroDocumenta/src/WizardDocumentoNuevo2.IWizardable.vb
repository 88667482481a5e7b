' This partial class is the second page of the new-document wizard. SetUserChoice loads the
' dataset, file, thematic group, traceability and branch values that the first panel leaves in the
' shared choices Hashtable, then restores the layout. ComprobarDatos checks the user's choice
' between modifying existing documentation, adding new documentation and adding technical
' documents, and decides whether the branch is changing. GetUserChoice writes the result back
' under DOCUMENTONUEVO* keys for panel 3, so SetUserChoice must have run before either of the
' other two. Each method rethrows an already logged LogSavedException, and logs any other
' exception remotely before replacing it with a new LogSavedException.
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.UtilityForms
Imports Generic.Log.Client

Partial Public Class WizardDocumentoNuevo2
    Inherits Gui.Forms.WinUserControl
    Implements IWizardable, Generic.Resources.IResourceKeys

#Region " Declaraciones "

    'Expediente sobre el cual se trabajaremos

    'Desplazamento en pixels de los controles

    'Indica si los controles están a su ubicación original o se han desplazado

    'Indica si es posible modificar la documentación creada con anterioridad

    'Indica que es el primer documento del tipo de título que se quiere registrar

    'Indica si existe alguna versión de documentación con este título

    'Tipos de documentos técnicos seleccionados por el profesional   

    ' Ids de los tipos de documentos creables en cada fase


    'Posiciones ORIGINALES de los elementos del panel


    'Rama en la que se está creando el documento

#End Region

#Region " Resources "
    ''' <summary>
    ''' Binds each control to a resource key so its text and image follow the active language. The
    ''' side-image keys are the construction set, and SetUserChoice replaces those images at run
    ''' time when the thematic group is 2.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.Text = Generic.Resources.ResourcesPool.GetString("TextFormWizardDocumentoNuevo")
        'Asignamos las nuevas rutas laterales:
        Me.picProyecto.ResourceKeyForImage = "imgAsistenteConstruccionProyecto"
        Me.picDirObra.ResourceKeyForImage = "imgAsistenteConstruccion"
        Me.picDirEjecucion.ResourceKeyForImage = "imgAsistenteConstruccionDireccionEjecucion"
        Me.picCoordSS.ResourceKeyForImage = "ImgAsistenteConstruccionCoordinacion"
        'Los títulos de cada documentación
        Me.labelTitulo.ResourceKeyForText = "TextTituloPaso2"
        Me.rbtProyecto.ResourceKeyForText = "TextProyecto"
        Me.rbtDireccionObra.ResourceKeyForText = "TextDireccionObra"
        Me.rbtCordinacionSS.ResourceKeyForText = "TextCordinacionSS"
        Me.rbtDireccionEjecucion.ResourceKeyForText = "TextDireccionEjecucion"
        Me.grpModificaciones.ResourceKeyForText = "TextWizardModificaciones"
        Me.LabelSelDocumentacion.ResourceKeyForText = "TextDocumentoModificar"
        Me.labelModDocVisada.ResourceKeyForText = "TextWizardModificacionesDocumentacionVisada"
        Me.rbtModificacionesSustanciales.ResourceKeyForText = "TextSustanciales"
        Me.rbtModificacionesNoSustanciales.ResourceKeyForText = "TextNoSustanciales"
        Me.grpNuevaDocumentacion.ResourceKeyForText = "TextTipoNuevoDocumento"
        Me.chkAdicional.ResourceKeyForText = "TextDocumentacionAdicional"
        Me.chkCambiosEdif.ResourceKeyForText = "TextWizardModificacionesAfectanEdificacion"
        Me.chkCambiosNonEdif.ResourceKeyForText = "TextWizardModificacionesNoAfectanEdificacion"
        ' grpNuevaDocumentacion already got a key a few lines above. This later assignment to the
        ' same property is the key left in place once the method ends.
        Me.grpNuevaDocumentacion.ResourceKeyForText = "TextPresentaFaseProyecto"
        Me.grpDocumentosTecnicos.ResourceKeyForText = "TextPresentaDocumentoTecnico"
        'Mensajes de error
        Me.labelAviso.ResourceKeyForText = "TextVacio"
    End Sub


    ''' <summary>
    ''' Adds nothing to the base behaviour. Language changes are handled by the base control through
    ''' the resource keys set in SetUserChoice's counterpart above.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        MyBase.ChangeLanguage(oMultiLanguage)

    End Sub

#End Region

#Region " Implementación de los métodos del interface del wizard "

    ''' <summary>
    ''' Only shows or hides the control. The function assigns no return value, so callers receive
    ''' Nothing.
    ''' </summary>
    Public Function ChangeVisibility(ByVal bVisible As Boolean) As Object Implements IWizardable.ChangeVisibility
        Try
            'Mostramos u ocultamos el control según bVisible
            If bVisible Then
                Me.Show()
            Else
                Me.Hide()
            End If
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            ' Logs the original error here so that higher layers, which only receive the bare
            ' LogSavedException, do not log it again.
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Always moves forward to panel 3, the panel for specific documentation types, whatever
    ''' hChoices contains.
    ''' </summary>
    Public Function GetNextPanel(ByVal hChoices As System.Collections.Hashtable) As Integer Implements IWizardable.GetNextPanel
        Try

            'Pasamos al panel especificamos tipos específicos de documentacción
            Return 3

        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Clears the web procedure controls before going back to panel 1. When the user comes forward
    ''' again, SetUserChoice sees previous panel 1 and rebuilds the page from scratch.
    ''' </summary>
    Public Function GetPreviousPanel() As Integer Implements IWizardable.GetPreviousPanel
        Try
            'Vaciamos los controles del panel
            EliminarControlesTramiteWeb()
            Return 1

        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the localized step title that the wizard shows for this panel.
    ''' </summary>
    Public Function GetName() As String Implements IWizardable.GetName
        Try

            Return Generic.Resources.ResourcesPool.GetString("TextSeleccionarTipoDocumentacion")

        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Validates the page before the wizard advances. In modification mode, a document must be
    ''' chosen (unless the combo is hidden) and at least one modification kind ticked. Building
    ''' changes also need the substantial or non-substantial option. Otherwise, new documentation or
    ''' technical documents must be chosen. Each failure shows a message and returns False. The
    ''' method also sets m_bCambioDeTituloDocumentoADistintaRama, which GetUserChoice later
    ''' publishes.
    ''' </summary>
    Public Function ComprobarDatos() As Boolean Implements IWizardable.ComprobarDatos
        Try

            If Me.grpModificaciones.Checked = True Then 'Modificacion de documentación existente
                ' Passes when the combo has a selected value, or when the combo is not visible at
                ' all.
                If Not (Me.cmbDocumentos.SelectedValue IsNot Nothing OrElse Not cmbDocumentos.Visible) Then
                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextSeleccionarDocumentacionModificar"))
                    Me.cmbDocumentos.Focus()
                    Return False
                End If
                If Not (Me.chkCambiosEdif.Checked OrElse Me.chkCambiosNonEdif.Checked OrElse Me.chkAdicional.Checked) Then
                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextSeleccionarTipoModificacion"))
                    Return False
                End If
                ' The substantial or non-substantial choice only matters when changes affecting
                ' the building are ticked.
                If Me.chkCambiosEdif.Checked And (Not Me.rbtModificacionesSustanciales.Checked) And (Not Me.rbtModificacionesNoSustanciales.Checked) Then
                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextSeleccionarTipoCambiosEdificacion"))
                    Return False
                End If
            Else : If Not Me.grpNuevaDocumentacion.Checked AndAlso Not Me.grpDocumentosTecnicos.Checked Then
                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextSelTipoTramite"))
                    Return False
                End If
            End If
            ' Nothing converts to 0 for an Integer, so this tests for a checked group with no item
            ' ticked in its list.
            If Me.grpNuevaDocumentacion.Checked AndAlso Me.chkListDocumentoNuevo.CheckedIndices.Count = Nothing Then
                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextSelTipoDocumentoNuevo"))
                Return False
            ElseIf Me.grpDocumentosTecnicos.Checked AndAlso Me.chkListDocumentosTecnicos.CheckedIndices.Count = Nothing Then
                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextSelTipoDocumentoTecnico"))
                Return False
            Else
                ' The branch comparison only applies when the document already belongs to a
                ' branch. Otherwise validation ends as successful.
                If Me.m_iIdTipoRamaDocumento <> TiposRamas.SIN_RAMA Then

                    ' Cleared first so that a flag left True by an earlier pass through this page
                    ' does not carry over.
                    Me.m_bCambioDeTituloDocumentoADistintaRama = False


                    ' For example, a stored branch of 2 with branch 3 selected enters here. With
                    ' traceability, the user is asked: Yes sets the flag and No clears it. Without
                    ' traceability, the flag is set without asking.
                    If CInt(Me.m_iIdTipoRamaDocumento) <> Me.GetTipoRamaDocumentoSeleccionado Then
                        If Me.m_bTieneTrazabilidad Then
                            Dim oDialog As DialogResult = Gui.Forms.WinMsgForm.ShowQuestion("Cambio de tipo de proxecto. ¿Está seguro de continuar? ", MessageBoxButtons.YesNo)

                            If oDialog = Windows.Forms.DialogResult.Yes Then
                                Me.m_bCambioDeTituloDocumentoADistintaRama = True
                                ' Both answers return True, so the question decides only the flag
                                ' and never blocks the step.
                                Return True
                            Else
                                Me.m_bCambioDeTituloDocumentoADistintaRama = False
                                Return True
                            End If
                        Else
                            Me.m_bCambioDeTituloDocumentoADistintaRama = True

                        End If
                    End If
                    Return True
                Else
                    Return True
                End If
            End If

        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Publishes the page's state into hChoices for the following panels. The scalar values set
    ''' first are partly overwritten by the branch for modification or for new documentation. The
    ''' selected title type, technical types and branch-change flag are added at the end.
    ''' </summary>
    Public Function GetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements IWizardable.GetUserChoice
        Try


            'Guardamos el valor del panel anterior
            'Devolvemos toda la información
            Dim iValor As Integer
            ' Records this page as panel 2. SetUserChoice tests the same key to tell whether it
            ' was reached from panel 1.
            hChoices("DOCUMENTONUEVOPANELPREVIO") = 2
            hChoices("DOCUMENTONUEVOTIPOFASE") = Me.m_iIdFase
            hChoices("DOCUMENTONUEVOTIPODOCUMENTOMODIFICAR") = Me.m_iIdDocumentoSeleccionadoModificar
            hChoices("DOCUMENTONUEVOVERSION") = -1
            ' This overwrites the -1 just written, so the version key starts as
            ' m_iIdVersionProcedencia. It is replaced below only when a later presented version is
            ' found.
            hChoices("DOCUMENTONUEVOVERSION") = Me.m_iIdVersionProcedencia
            hChoices("DOCUMENTONUEVOTIPORESET") = Me.m_iTipoReset.Variable

            If Me.grpModificaciones.Checked = True Then 'Modificacion de documentación existente                               
                hChoices("DOCUMENTONUEVOMODIFDOCVISADA") = 1

                ' Inside modification mode, new documentation counts only when its group is
                ' checked and has at least one ticked item.
                If Me.grpNuevaDocumentacion.Checked AndAlso Me.chkListDocumentoNuevo.CheckedItems.Count > 0 Then
                    hChoices("DOCUMENTONUEVONUEVADOC") = 1
                Else
                    hChoices("DOCUMENTONUEVONUEVADOC") = 0
                End If

                hChoices("DOCUMENTONUEVODOCMODIFICAR") = DBNull.Value

                'si ha seleccionado una documentación existente y se va a crear una modificación
                If Me.cmbDocumentos.SelectedValue > 0 Then

                    iValor = CInt(Me.cmbDocumentos.SelectedValue)
                    ' The selected value must match a row in Documentos_Expediente. If no row
                    ' matches, indexing the first result throws, and the generic handler logs the
                    ' error.
                    Dim dr As DataRow = Me.m_dSetDatos.Tables("Documentos_Expediente").Select("Id_Objeto_Unico_Workflow = " & iValor)(0)

                    ' These identifiers come from fields, not from the row just looked up.
                    hChoices("DOCUMENTONUEVODOCMODIFICAR") = Me.m_iIdDocumentoSeleccionado
                    hChoices("DOCUMENTONUEVOEXPMODIFICAR") = Me.m_iIdExpedienteSeleccionado
                    hChoices("DOCUMENTONUEVOTIPODOCUMENTOMODIFICAR") = Me.m_iIdDocumentoSeleccionadoModificar


                    ' When only a modification is being made, the title document type is taken
                    ' from the document's own row. It is published at the end under
                    ' DOCUMENTONUEVOTIPODOCUMENTOSELECCIONADO.
                    If hChoices("DOCUMENTONUEVONUEVADOC") = 0 Then
                        'Guardamos el tipo de documento de titulo para controlar como trabajaremos con el si es un documento de un titulo distinto 
                        'al que ya pertenece el documento
                        Me.m_iIdTipoDocumentoTituloSeleccionado = CInt(dr.Item("id_tipo_documento_titulo"))
                    End If
                    hChoices("DOCUMENTONUEVOTIPORAMA") = GetTipoRamaDocumentoSeleccionado()

                    'Obtenemos la última versión presentada del documento
                    Dim sWhere As String = "Id_Documento_Genera_version = " & Me.m_iIdDocumentoSeleccionado & " AND Id_Expediente_Genera_version = " & Me.m_iIdExpedienteSeleccionado
                    ' Sorting by Id_Version descending and taking the first row gives the newest
                    ' version. For example, versions 4, 7 and 5 give 7. With no match, the key
                    ' keeps the value set at the top.
                    If Me.m_dSetDatos.Tables("Versiones_Trabajo_Profesional").Select(sWhere, "Id_Version DESC").Length > 0 Then
                        hChoices("DOCUMENTONUEVOVERSION") = _
                         Me.m_dSetDatos.Tables("Versiones_Trabajo_Profesional").Select(sWhere, "Id_Version DESC")(0)("Id_Version")
                    End If
                Else
                    hChoices("DOCUMENTONUEVODOCMODIFICAR") = DBNull.Value
                    hChoices("DOCUMENTONUEVOEXPMODIFICAR") = DBNull.Value
                End If

                ' The sustancial and no sustancial keys are always written as a pair, 1/0 or 0/1,
                ' when building changes are ticked. Without building changes, both are DBNull.
                If chkCambiosEdif.Checked Then
                    hChoices("DOCUMENTONUEVOAFECTANEDIF") = 1

                    If Me.rbtModificacionesSustanciales.Checked Then
                        hChoices("DOCUMENTONUEVOMODIFSUSTANCIAL") = 1
                        hChoices("DOCUMENTONUEVOMODIFNOSUSTANCIAL") = 0
                    Else
                        hChoices("DOCUMENTONUEVOMODIFSUSTANCIAL") = 0
                        hChoices("DOCUMENTONUEVOMODIFNOSUSTANCIAL") = 1
                    End If

                Else
                    hChoices("DOCUMENTONUEVOAFECTANEDIF") = 0
                    hChoices("DOCUMENTONUEVOMODIFSUSTANCIAL") = DBNull.Value
                    hChoices("DOCUMENTONUEVOMODIFNOSUSTANCIAL") = DBNull.Value
                End If

                If chkCambiosNonEdif.Checked Then
                    hChoices("DOCUMENTONUEVONOAFECTANEDIF") = 1
                Else
                    hChoices("DOCUMENTONUEVONOAFECTANEDIF") = 0
                End If

                If chkAdicional.Checked Then
                    hChoices("DOCUMENTONUEVODOCADICIONAL") = 1
                Else
                    hChoices("DOCUMENTONUEVODOCADICIONAL") = 0
                End If

            Else
                ' Creating new documentation gives fixed values: no modification, no change kinds,
                ' and no document or file to modify.
                hChoices("DOCUMENTONUEVONUEVADOC") = 1
                hChoices("DOCUMENTONUEVOMODIFDOCVISADA") = 0
                hChoices("DOCUMENTONUEVOAFECTANEDIF") = 0
                hChoices("DOCUMENTONUEVOMODIFSUSTANCIAL") = DBNull.Value
                hChoices("DOCUMENTONUEVOMODIFNOSUSTANCIAL") = DBNull.Value
                hChoices("DOCUMENTONUEVONOAFECTANEDIF") = 0
                hChoices("DOCUMENTONUEVODOCADICIONAL") = 0
                hChoices("DOCUMENTONUEVODOCMODIFICAR") = DBNull.Value
                hChoices("DOCUMENTONUEVOEXPMODIFICAR") = DBNull.Value

            End If

            'Asignamos el tipo de documentación
            hChoices("DOCUMENTONUEVOTIPODOCUMENTOSELECCIONADO") = Me.m_iIdTipoDocumentoTituloSeleccionado

            'Comprobamos si ha añadido documentación técnica
            If Me.grpDocumentosTecnicos.Checked = True Then
                ' The list is emptied and refilled on every call from the first field of each
                ' ticked item. The Hashtable holds a reference to this same ArrayList.
                Me.m_iIdTipoDocumentoTecnicoSeleccionado.Clear()
                For Each iIndex As Integer In Me.chkListDocumentosTecnicos.CheckedIndices
                    Me.m_iIdTipoDocumentoTecnicoSeleccionado.Add(Me.chkListDocumentosTecnicos.Items(iIndex)(0))
                Next
                hChoices("DOCUMENTONUEVOTIPOSDOCUMENTOSTECNICOSSELECCIONADOS") = Me.m_iIdTipoDocumentoTecnicoSeleccionado
            End If

            ' The branch-change flag is only published when a title to change is present. Its
            ' value is the one ComprobarDatos decided.
            If hChoices("DOCUMENTONUEVOIDTITULOACAMBIAR") <> 0 Then
                If Me.m_bCambioDeTituloDocumentoADistintaRama = True Then
                    hChoices("DOCUMENTOCAMBIORAMA") = 1
                Else
                    hChoices("DOCUMENTOCAMBIORAMA") = 0
                End If

            End If

        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Prepares the page each time the wizard shows it. State is rebuilt only when arriving from
    ''' panel 1. Coming back from a later panel keeps the user's earlier selections. The navigation
    ''' buttons are set on every call.
    ''' </summary>
    Public Function SetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements IWizardable.SetUserChoice
        Try
            If hChoices("DOCUMENTONUEVOPANELPREVIO") = 1 Then
                Me.Cursor = Cursors.WaitCursor

                'Guardamos los datos de la clase
                Me.m_oIdsTiposDocumentosCreablesPorFase = New Hashtable
                ' These dataset and identifier references are the data that ComprobarDatos and
                ' GetUserChoice later read.
                Me.m_dSetTipos = hChoices("DOCUMENTONUEVOTIPOS")
                Me.m_dSetDatos = hChoices("DOCUMENTONUEVODATOS")
                Me.m_iIdExpediente = hChoices("DOCUMENTONUEVOEXPEDIENTE")
                Me.m_iIdGrupoTematico = hChoices("DOCUMENTONUEVOTIPOGRUPOTEMATICO")
                Me.m_bEsPrimerDocumento = IIf(hChoices("DOCUMENTONUEVOPRIMERDOCUMENTO") = 1, True, False)
                ' Modifying existing documentation is possible only when the previous panel did
                ' not mark the request as new documentation (value 0).
                Me.m_bEsPosibleModificacion = IIf(hChoices("DOCUMENTONUEVONUEVADOC") = 0, True, False)

                Me.m_bTieneTrazabilidad = IIf(hChoices("DOCUMENTONUEVOTIENETRAZABILIDAD") = 1, True, False)

                ' Resets the document to modify, the reset restriction and the technical type
                ' list, so values from a previous run of the wizard do not leak in.
                Me.m_iIdDocumentoSeleccionadoModificar = -1
                Me.m_iTipoReset.Variable = tiposRestriccionesReset.NOAPLICARESTRICCION
                Me.m_iIdTipoDocumentoTecnicoSeleccionado = New ArrayList

                Me.m_iIdTituloCambiar = hChoices("DOCUMENTONUEVOIDTITULOACAMBIAR")
                Me.m_iIdTipoRamaDocumento = hChoices("DOCUMENTORAMA")

                ' Only thematic groups 1 and 2 change the side images. Any other value leaves the
                ' images as they were.
                Select Case Me.m_iIdGrupoTematico
                    Case 1
                        'Asignamos las imagenes a los titulos.                          
                        Me.picProyecto.Image = Generic.Resources.ResourcesPool.GetBitmap("imgAsistenteConstruccionProyecto")
                        Me.picDirObra.Image = Generic.Resources.ResourcesPool.GetBitmap("imgAsistenteConstruccion")
                        Me.picDirEjecucion.Image = Generic.Resources.ResourcesPool.GetBitmap("imgAsistenteConstruccionDireccionEjecucion")
                        Me.picCoordSS.Image = Generic.Resources.ResourcesPool.GetBitmap("ImgAsistenteConstruccionCoordinacion")
                    Case 2
                        'Asignamos las imagenes a los titulos.                          
                        Me.picProyecto.Image = Generic.Resources.ResourcesPool.GetBitmap("imgAsistenteDemolicionProyecto")
                        Me.picDirObra.Image = Generic.Resources.ResourcesPool.GetBitmap("imgAsistenteDemolicion")
                        Me.picDirEjecucion.Image = Generic.Resources.ResourcesPool.GetBitmap("imgAsistenteDemolicion")
                        Me.picCoordSS.Image = Generic.Resources.ResourcesPool.GetBitmap("ImgAsistenteConstruccionCoordinacion") 'Todavia no hay imagen de seguridad para este grupo.
                End Select

                ' Puts the controls back to their original positions and clears the displacement
                ' state before the form properties are set.
                InicializarEmplazamientos()
                EstablecerPropiedadesFormulario()

                Me.Cursor = Cursors.Default
            End If
            '*Evento*
            RaiseEvent DisableFinish()
            RaiseEvent EnablePrevious()
            RaiseEvent EnableNext()
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Restores the normal cursor even when loading fails part way after the wait cursor
            ' was set.
            Me.Cursor = Cursors.Default
        End Try
    End Function

#End Region

    Private Sub UserControl1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Try


        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the movable groups anchored to their designer layout. The first call, while
    ''' m_bPrimeraEntrada is True, records the original positions. Later calls move the controls
    ''' back to those positions. Both paths finish with zero displacement and the moved flag
    ''' cleared.
    ''' </summary>
    Private Sub InicializarEmplazamientos()
        Try

            If Me.m_bPrimeraEntrada Then
                Me.m_PosOriginalGrpDocumentacion = Me.grpDocumentacion.Location
                Me.m_PosOriginalGrpModificaciones = Me.grpModificaciones.Location
                Me.m_PosOriginalChkNuevaDocumentacion = Me.grpNuevaDocumentacion.Location
                Me.m_PosOriginalChkDocumentosTecnicos = Me.grpDocumentosTecnicos.Location
                Me.m_PosOriginalChkListDocumentosTecnicos = Me.chkListDocumentosTecnicos.Location
                Me.m_bPrimeraEntrada = False
            Else
                Me.grpDocumentacion.Location = Me.m_PosOriginalGrpDocumentacion
                Me.grpModificaciones.Location = Me.m_PosOriginalGrpModificaciones
                Me.grpNuevaDocumentacion.Location = Me.m_PosOriginalChkNuevaDocumentacion
                Me.grpDocumentosTecnicos.Location = Me.m_PosOriginalChkDocumentosTecnicos
                Me.chkListDocumentosTecnicos.Location = Me.m_PosOriginalChkListDocumentosTecnicos
            End If
            Me.m_iDesplazamiento = 0
            Me.m_bDesplazados = False

        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

End Class
