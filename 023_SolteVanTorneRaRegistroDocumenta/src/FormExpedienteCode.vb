' Runs the actions of an expediente form. It keeps the FormExpediente it serves and opens child
' forms for documents, document structure, incidents, orders, addresses, colegiados, encargantes
' and cloning. Most of these go back through the host's OnFormShow, but the clone and architect
' card raise this class's own FormShow event. The new-document wizard saves the document in its
' UserChoice handler and then runs the encargo steps or opens the structure. The host's Tag passes
' a one-shot request from the menu methods to MostrarEstructuraDocumental, which clears it. Every
' method except the constructor logs unexpected exceptions remotely and rethrows them as
' LogSavedException.
Imports Gui
Imports Gui.Forms
Imports Gui.FormsC
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.UtilityForms
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Databases
Imports Syncfusion.Windows.Forms.Grid

Namespace SolteVan.TorneRa.RegistroDocumental
Public Class FormExpedienteCode
    ''' <summary>
    ''' Host form that every method reads for IdExpediente, its datasets and controls. It is also
    ''' used to set the cursor and to show child forms through OnFormShow.
    ''' </summary>
    Private m_frmExpediente As FormExpediente

#Region " Constantes "
    ''' <summary>
    ''' Names of the tables inside the host's dSetExpediente. They are passed to the libro forms or
    ''' indexed by the selected list item.
    ''' </summary>
    Const TABLA_DOCUMENTOS As String = "Documentos"
    ''' <summary>
    ''' Id of an expediente that has not been saved yet. MenuVerEditarIncidencias and
    ''' MenuVerEditarOrdenes refuse to open their books while IdExpediente equals it.
    ''' </summary>
    Const ID_EXPEDIENTE_NUEVO As Integer = -1
    Const TABLA_COLEGIADOS As String = "Colegiados"
    Const TABLA_ENCARGANTES As String = "Encargantes"
    ''' <summary>
    ''' Columns read from the first row of the first table of the host's dSetDirecciones.
    ''' </summary>
    Const CAMPO_CALLE As String = "Calle"
    Const CAMPO_MUNICIPIO As String = "Municipio"

#End Region

    Public Sub New(ByVal frm As FormExpediente)
        m_frmExpediente = frm
    End Sub

#Region "Constantes"

    ''' <summary>
    ''' Column of the Documentos table that holds the id of the document opened on double click.
    ''' </summary>
    Const ID_DOCUMENTO As String = "id_documento"
    Const ID_COLEGIADO As String = "id_colegiado"
    ''' <summary>
    ''' Compared with the result of CompruebaDocumentoSiguiente in UserChoice. Any other value
    ''' replaces the document that the structure opens on.
    ''' </summary>
    Const ID_NUEVO_EXPEDIENTE As Integer = -1

#End Region

#Region "Datos miembro"
    Friend m_iIdTrabajoProfesional As Integer
    Friend m_iIdUltimaVersionTrazaCliente As Integer

#End Region

#Region "Atributos privados"
    ''' <summary>
    ''' Both datasets are passed to GetWizardDocumentoNuevo2 each time the wizard is launched.
    ''' </summary>
    Private m_dSetTiposAsistente As DataSet
    ''' <summary>
    ''' Declared WithEvents so that the UserChoice handler follows whatever wizard is assigned here.
    ''' The handler resizes, retitles and hides this same instance.
    ''' </summary>
    Private WithEvents m_oFormAsistenteDocNuevo As Generic.UtilityForms.FormWizardNuevo
    Private m_dSetDatosAsistente As DataSet

#End Region

#Region "Eventos"
    ''' <summary>
    ''' Raised only by MenuClonarExpediente and MostrarColegiado, both with True. If no handler is
    ''' attached, RaiseEvent does nothing and those forms never appear.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)
#End Region


#Region "Métodos Privados"

    ''' <summary>
    ''' Builds the wizard for the current expediente and passes both mode flags straight through
    ''' (each defaults to False). It then attaches the finalizing delegate and shows the wizard
    ''' modally. The Finally restores the cursor even if the factory or the dialog throws.
    ''' </summary>
    Friend Sub LanzarAsistenteDocumentoNuevo(Optional ByVal bModoComunicacionEncomendaExclusiva As Boolean = False, Optional ByVal bModoComunicacionEncomendaYOtrosTrabajos As Boolean = False)
        Try
            m_frmExpediente.Cursor = Cursors.WaitCursor
            m_frmExpediente.Refresh()

            m_oFormAsistenteDocNuevo = EvlaRex.RegistroDocumental.Utilidades.GetWizardDocumentoNuevo2(m_frmExpediente.IdExpediente, _
                                                                                                m_dSetDatosAsistente, _
                                                                                                m_dSetTiposAsistente, _
                                                                                                m_frmExpediente.CodigoExpediente, _
                                                                                                bModoComunicacionEncomendaExclusiva, _
                                                                                                bModoComunicacionEncomendaYOtrosTrabajos)

            ' When the wizard finalizes it calls VolverAFormularioActual, which hands a fresh
            ' FormExpediente for the same id to the host.
            m_oFormAsistenteDocNuevo.FinalizingDelegate = New Generic.UtilityForms.FormWizardNuevo.FinalizingAction(AddressOf VolverAFormularioActual)

            m_oFormAsistenteDocNuevo.BackColor = Color.White
            m_oFormAsistenteDocNuevo.Icon = ResourcesPool.GetIcon("imgIconoCe")

            ' Blocks until the wizard closes. The cursor goes back to default only after that.
            m_oFormAsistenteDocNuevo.ShowDialog()

        Catch osle As Generic.Log.LogSavedException
            ' An exception that is already logged passes through unchanged so it is not logged
            ' twice. Any other exception is logged and replaced, so callers only ever see
            ' LogSavedException.
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            m_frmExpediente.Cursor = Cursors.Default

        End Try
    End Sub

    ''' <summary>
    ''' Builds a new FormExpediente from the current IdExpediente rather than reusing the host
    ''' instance, and shows it with True.
    ''' </summary>
    Private Sub VolverAFormularioActual()
        Try
            Dim frm As New FormExpediente(m_frmExpediente.IdExpediente)
            m_frmExpediente.OnFormShow(frm, True)
        Catch osle As Generic.Log.LogSavedException
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Handles the wizard's result. It strips temporary colegiados unless combined mode is on,
    ''' saves the document, and refreshes the host. In encargo mode it checks the title and may run
    ''' the colegiado and encargante alta dialogs. Finally it either asks whether to add another
    ''' encargo or opens the document structure. hChoice values are used late-bound, and a missing
    ''' key gives Nothing, which converts to False.
    ''' </summary>
    Private Sub m_oFormAsistenteDocNuevo_UserChoice(ByVal hChoice As System.Collections.Hashtable) Handles m_oFormAsistenteDocNuevo.UserChoice
        Dim bRefrescarPantalla As Boolean = False
        Try
            m_frmExpediente.Cursor = Cursors.WaitCursor
            m_frmExpediente.Refresh()

            Dim oDoc As New Documento()
            Dim iIdObjetoUnicoWorkflow As Integer
            Dim iIdTrabajoModoNuevaComunicacionEncargo As Integer

            ' The attribute is narrowed with CByte in the save call. A value outside 0 to 255
            ' raises OverflowException there, which surfaces as LogSavedException.
            Dim iEnvioAdministracion As Integer = ComponentesDeServidor.Utilidades.DameValorDeAtributo("EnvioAdministracion")

            ' se guardan los colegiados si se pidió copiarlos y no estamos en modo comunicación de encargo
            Dim bGuardarColegiados As Boolean = (hChoice("DOCUMENTONUEVOCOPIARCOLEGIADOS") And Not hChoice("DOCUMENTOMODOCOMUNICACIONENCOMENDA"))
            ' The dataset filled by the wizard. CType throws InvalidCastException if the entry
            ' holds some other type.
            Dim dSetDocumento As DataSet = CType(hChoice("DOCUMENTONUEVODATOS"), DataSet)

            ' Nos desharemos de los colegiados temporales
            If hChoice("DOCUMENTOMODOTRABAJOSCONCOMUNICACIONENCOMENDA") Is Nothing OrElse hChoice("DOCUMENTOMODOTRABAJOSCONCOMUNICACIONENCOMENDA") = 0 Then
                ' Runs when the combined-mode key is missing or 0. Clear removes the rows outright
                ' and AcceptChanges leaves no pending changes, so the save receives an empty
                ' Colegiados table.
                dSetDocumento.Tables(TABLA_COLEGIADOS).Clear()
                dSetDocumento.Tables(TABLA_COLEGIADOS).AcceptChanges()
            End If

            ' The returned workflow object id is used from here on as the document id: for the
            ' title checks, the alta dialogs and the structure form.
            iIdObjetoUnicoWorkflow = oDoc.GuardarDocumentoTrabajoNuevoAsistente(m_frmExpediente.IdExpediente, _
                                                                                dSetDocumento, _
                                                                                hChoice("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO"), _
                                                                                hChoice("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL"), _
                                                                                CByte(iEnvioAdministracion), CInt(ResourcesPool.ActualLanguage), _
                                                                                bGuardarColegiados, _
                                                                                New Object() {EvlaRex.EstadoDeUsuario.UsuarioConectado})

            ' Refreshes the host before the branches below, which read dataGridColegiados.Binder
            ' and reopen host views.
            m_frmExpediente.RefrescarPantalla(Nothing, Nothing)
            m_frmExpediente.Refresh()

            ' profilaxis para dejar el formulario delante
            m_frmExpediente.BringToFront()

            ' Encargo mode applies whether or not combined mode is set. Only the colegiado-copy
            ' flag decides whether the alta dialogs run.
            If hChoice("DOCUMENTOMODOCOMUNICACIONENCOMENDA") Then

                ' el documento guardado debe ser una comunicación de encargo
                If oDoc.iDameIdTituloDocumento(m_frmExpediente.IdExpediente, iIdObjetoUnicoWorkflow) <> 219 Then

                    ' Only a warning. Processing continues with the same saved id even when its
                    ' title id is not 219.
                    WinMsgForm.ShowError("Traballo debería ser Comunicación de Encargo")

                End If

                ' desplazamos el asistente al centro de la pantalla
                m_oFormAsistenteDocNuevo.Top = CType(System.Windows.Forms.Screen.GetBounds(New Point(0, 0)).Height / 2, Integer)
                ' Sets Left and Top to half the width and height of the screen containing (0,0),
                ' which puts the top-left corner at the screen centre. On a 1920x1080 screen the
                ' result is Left 960 and Top 540.
                m_oFormAsistenteDocNuevo.Left = CType(System.Windows.Forms.Screen.GetBounds(New Point(0, 0)).Width / 2, Integer)

                ' The alta dialogs run only when the wizard did not copy colegiados. Colegiados
                ' come first, then encargantes, both tied to the saved document.
                If Not hChoice("DOCUMENTONUEVOCOPIARCOLEGIADOS") Then

                    ' cambiar el tamaño del formulario asistente para esconder casi todos los tabs
                    m_oFormAsistenteDocNuevo.Width = 200
                    m_oFormAsistenteDocNuevo.Height = 0

                    ' The wizard's caption is changed before each dialog so that it names the
                    ' current step.
                    m_oFormAsistenteDocNuevo.Text = Generic.Resources.ResourcesPool.GetString("TextAltaColegiado")
                    ' Recoger los colegiados y los encargantes 
                    MostrarAltaColegiado(iIdObjetoUnicoWorkflow)

                    ' If the grid has a binder and shows 0 records after the colegiado alta, the
                    ' host is refreshed now and again after the encargante alta. With no binder,
                    ' or with any records, neither of these extra refreshes happens.
                    If Not m_frmExpediente.dataGridColegiados.Binder Is Nothing Then
                        If m_frmExpediente.dataGridColegiados.Binder.RecordCount = 0 Then
                            bRefrescarPantalla = True
                            m_frmExpediente.RefrescarPantalla(Nothing, Nothing)
                        End If
                    End If

                    m_oFormAsistenteDocNuevo.Text = Generic.Resources.ResourcesPool.GetString("TextAltaencargante")
                    MostrarAltaEncargante(iIdObjetoUnicoWorkflow)

                    ' que traiga colegiados y encargantes terminado el proceso de alta
                    If bRefrescarPantalla Then
                        m_frmExpediente.RefrescarPantalla(Nothing, Nothing)
                    End If
                End If
            End If

            ' Only encargo mode without combined works asks the question. Combined mode and normal
            ' mode fall to the Else and open the structure.
            If hChoice("DOCUMENTOMODOCOMUNICACIONENCOMENDA") And Not hChoice("DOCUMENTOMODOTRABAJOSCONCOMUNICACIONENCOMENDA") Then
                ' hay que preguntar al usuario si quiere abrir el documento o quiere añadir otra comunicación de encargo             

                ' dejamos el formulario con un tamaño para meter texto
                m_oFormAsistenteDocNuevo.Width = 160
                m_oFormAsistenteDocNuevo.Text = Generic.Resources.ResourcesPool.GetString("TextNuevoDocumento")

                'si el usuario elige una nueva comunicación de encargo se quedará en el asistente 
                ' si elige la estructura documental cerrará el asistente y se pasará a la misma
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextComunicacionEncargoRegistrada"), MessageBoxButtons.YesNo) = DialogResult.Yes Then

                    ' Yes goes through MenuNuevoDocumento, so the same address check and
                    ' work-model choice apply as from the menu. Its return value is ignored.
                    MenuNuevoDocumento()

                Else
                    ' No hides the wizard before opening the structure on the saved document.
                    m_oFormAsistenteDocNuevo.Visible = False

                    MostrarEstructuraDocumental(iIdObjetoUnicoWorkflow)

                End If

            Else ' hay que abrir la estructura documental
                ' For a document with title id 219, CompruebaDocumentoSiguiente may return another
                ' workflow object. For example, a result of 5230 opens the structure on 5230,
                ' while -1 keeps the saved document.
                If oDoc.iDameIdTituloDocumento(m_frmExpediente.IdExpediente, iIdObjetoUnicoWorkflow) = 219 Then
                    iIdTrabajoModoNuevaComunicacionEncargo = oDoc.CompruebaDocumentoSiguiente(m_frmExpediente.IdExpediente, iIdObjetoUnicoWorkflow)

                    If iIdTrabajoModoNuevaComunicacionEncargo <> ID_NUEVO_EXPEDIENTE Then
                        'hay encargo previo
                        iIdObjetoUnicoWorkflow = iIdTrabajoModoNuevaComunicacionEncargo
                    End If

                End If

                ' Mostramos la estructura documental
                MostrarEstructuraDocumental(iIdObjetoUnicoWorkflow)

            End If

            ' Repaints the host once whichever branch ran.
            m_frmExpediente.Refresh()

        Catch osle As Generic.Log.LogSavedException
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            m_frmExpediente.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region "Métodos Friend"


    ''' <summary>
    ''' Reads street and municipality from the first address row and opens the incidents book with
    ''' the expediente's codes, title and Encargantes table. When dSetDirecciones is Nothing, both
    ''' values become a single space. When it exists but its first table has no rows, both stay
    ''' Nothing.
    ''' </summary>
    Friend Sub MenuVerEditarIncidencias()
        Try

            ' una condición: que el expediente exista
            Dim strCalleFacultativa As String
            Dim strMunicipioFacultativa As String
            Dim oFormLibroIncidencias As FormLibroIncidencias

            If Not m_frmExpediente.dSetDirecciones Is Nothing Then
                If m_frmExpediente.dSetDirecciones.Tables(0).Rows.Count > 0 Then
                    strCalleFacultativa = m_frmExpediente.dSetDirecciones.Tables(0).Rows(0)(CAMPO_CALLE)
                End If
                If m_frmExpediente.dSetDirecciones.Tables(0).Rows.Count > 0 Then
                    strMunicipioFacultativa = m_frmExpediente.dSetDirecciones.Tables(0).Rows(0)(CAMPO_MUNICIPIO)
                End If
            Else
                strCalleFacultativa = " "
                strMunicipioFacultativa = " "
            End If

            ' Only a saved expediente opens the book. A new one gets the TextCondicionEditar
            ' message instead.
            If m_frmExpediente.IdExpediente <> ID_EXPEDIENTE_NUEVO Then
                oFormLibroIncidencias = New FormLibroIncidencias(m_frmExpediente.IdExpediente, m_frmExpediente.CodigoExpediente, m_frmExpediente.CodigoArchivoExpediente, m_frmExpediente.dSetExpediente.Tables(TABLA_ENCARGANTES), m_frmExpediente.sTituloExped, strCalleFacultativa, strMunicipioFacultativa)
                m_frmExpediente.OnFormShow(oFormLibroIncidencias, False)
            Else
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextCondicionEditar"))
            End If


        Catch osle As Generic.Log.LogSavedException
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the incidents book, but only the street is read. The Colegiados and Encargantes
    ''' tables are both passed to FormLibroOrdenes.
    ''' </summary>
    Friend Sub MenuVerEditarOrdenes()

        Try

            Dim strCalleFacultativa As String
            Dim oFormLibroOrdenes As FormLibroOrdenes

            If Not m_frmExpediente.dSetDirecciones Is Nothing Then
                If m_frmExpediente.dSetDirecciones.Tables(0).Rows.Count > 0 Then
                    strCalleFacultativa = m_frmExpediente.dSetDirecciones.Tables(0).Rows(0)(CAMPO_CALLE)
                End If
            Else
                strCalleFacultativa = " "
            End If

            If m_frmExpediente.IdExpediente <> ID_EXPEDIENTE_NUEVO Then
                oFormLibroOrdenes = New FormLibroOrdenes(m_frmExpediente.IdExpediente, m_frmExpediente.CodigoExpediente, m_frmExpediente.CodigoArchivoExpediente, m_frmExpediente.dSetExpediente.Tables(TABLA_COLEGIADOS), m_frmExpediente.dSetExpediente.Tables(TABLA_ENCARGANTES), m_frmExpediente.sTituloExped, strCalleFacultativa)
                m_frmExpediente.OnFormShow(oFormLibroOrdenes, False)
            Else
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextCondicionEditar"))
            End If

        Catch osle As Generic.Log.LogSavedException
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Needs at least one address in WinListViewDirecciones. Under the old work model it opens
    ''' FormDocumento. Under the new model, and only if ComprobarNuevasTablasTipos passes, it
    ''' requests a new work in the document structure.
    ''' </summary>
    Friend Function MenuNuevoDocumento() As Integer
        Dim oFormDocumento As FormDocumento
        Dim oExp As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente

        Try
            If m_frmExpediente.WinListViewDirecciones.Items.Count > 0 Then

                If m_frmExpediente.bNuevoModeloTrabajos = False Then
                    oFormDocumento = New FormDocumento(m_frmExpediente.IdExpediente)
                    m_frmExpediente.OnFormShow(oFormDocumento, True)
                Else
                    If EvlaRex.RegistroDocumental.Utilidades.ComprobarNuevasTablasTipos() Then
                        oExp = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente

                        ' The Tag must be set before the call. MostrarEstructuraDocumental reads
                        ' it to hide host panels and to call NuevoTrabajo(False), then resets it
                        ' to "".
                        m_frmExpediente.Tag = "nuevotrabajo"
                        MostrarEstructuraDocumental()
                    End If
                End If

            Else
                WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextNuevoDocumentoRequisitos"))
            End If
        Catch osle As Generic.Log.LogSavedException
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            oExp = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Mirrors MenuNuevoDocumento. The only difference is that the "nuevoencargo" tag makes the
    ''' structure start NuevoTrabajo(True).
    ''' </summary>
    Friend Function MenuNuevoComunicacionEncomenda() As Integer

        Dim oFormDocumento As FormDocumento
        Dim oExp As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim bProgramar As Boolean = True

        Try

            If m_frmExpediente.WinListViewDirecciones.Items.Count > 0 Then

                If m_frmExpediente.bNuevoModeloTrabajos = False Then
                    oFormDocumento = New FormDocumento(m_frmExpediente.IdExpediente)
                    m_frmExpediente.OnFormShow(oFormDocumento, True)
                Else
                    If EvlaRex.RegistroDocumental.Utilidades.ComprobarNuevasTablasTipos() Then

                        m_frmExpediente.Tag = "nuevoencargo"
                        MostrarEstructuraDocumental()
                    End If
                End If

            Else
                WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextNuevoDocumentoRequisitos"))
            End If

        Catch osle As Generic.Log.LogSavedException
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            oExp = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Returns the workflow id of the last row with title id 219 whose titulo_complementario does
    ''' not contain "[anulado]" in any letter case, or 0 if there is none. For example, rows A (219,
    ''' "obra") and B (219, "Obra [ANULADO]") give A's id. With bComprobarAntecedente, a match in
    ''' the antecedent table overrides the result.
    ''' </summary>
    Private Function ComprobarComunicacionEncomenda(ByVal dSetDatosAsistente As DataSet, Optional ByVal bComprobarAntecedente As Boolean = False) As Integer
        Try
            Dim row As DataRow
            Dim iIdObjetoUnicoWorkflow As Integer

            'primero buscamos en los documentos "aparentes"
            For Each row In dSetDatosAsistente.Tables("Documentos_Expediente").Rows
                If row("id_tipo_documento_titulo") = 219 AndAlso _
                    row("titulo_complementario").ToString.ToLower.IndexOf("[anulado]") = -1 Then
                    iIdObjetoUnicoWorkflow = CInt(row("id_objeto_unico_workflow"))
                End If
            Next
            If bComprobarAntecedente Then
                'buscamos en los visados usando el dataset completo
                For Each row In dSetDatosAsistente.Tables("Documentos_Expediente_Antecedente").Rows
                    ' In the antecedent table a row also needs a non-null fecha_visado to count.
                    If (row("id_tipo_documento_titulo") = 219 And Not row("fecha_visado") Is DBNull.Value) AndAlso _
                    row("titulo_complementario").ToString.ToLower.IndexOf("[anulado]") = -1 Then
                        iIdObjetoUnicoWorkflow = CInt(row("id_objeto_unico_workflow"))
                    End If
                Next
            End If

            Return iIdObjetoUnicoWorkflow

        Catch osle As Generic.Log.LogSavedException
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' The user setting TrabajosEnVentanaModal chooses between the document structure, positioned
    ''' on this document with Tag "0", and FormDocumento. Only the structure branch sets the wait
    ''' cursor, but the Finally resets it in both branches.
    ''' </summary>
    Friend Sub MostrarDocumentoDeExpediente(ByVal iIdDocumento As Integer)
        Try
            If ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                Dim oFormEstructuraDocumental As FormEstructuraDocumental
                m_frmExpediente.Cursor = Cursors.WaitCursor
                oFormEstructuraDocumental = New FormEstructuraDocumental(m_frmExpediente.IdExpediente, iIdDocumento)
                ' Same Tag value that MostrarEstructuraDocumental gives the structure when the
                ' host's Tag is empty.
                oFormEstructuraDocumental.Tag = "0"
                m_frmExpediente.OnFormShow(oFormEstructuraDocumental, True)
            Else
                Dim oFormDocumento As FormDocumento
                oFormDocumento = New FormDocumento(m_frmExpediente.IdExpediente, iIdDocumento)
                m_frmExpediente.OnFormShow(oFormDocumento, True)
            End If

        Catch osle As Generic.Log.LogSavedException
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            m_frmExpediente.Cursor = Cursors.Default
        End Try
    End Sub

    Friend Sub WinListViewDocumentos_ItemDblClick()
        Try
            Dim iIdDocumento As Integer
            ' Maps the selected item to a row by index, so the list order must match the row order
            ' of the Documentos table. With no selection, SelectedItems(0) throws, and the
            ' exception surfaces as LogSavedException.
            iIdDocumento = CInt(m_frmExpediente.dSetExpediente.Tables(TABLA_DOCUMENTOS).Rows(m_frmExpediente.WinListViewDocumentos.SelectedItems(0).Index)(ID_DOCUMENTO))

            MostrarDocumentoDeExpediente(iIdDocumento)

        Catch osle As Generic.Log.LogSavedException
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Without any address it shows an error and opens the address editor instead. The structure is
    ''' not opened afterwards, so the user has to repeat the action.
    ''' </summary>
    Friend Sub MostrarEstructuraDocumental()
        Dim oFormEstructuraDocumental As FormEstructuraDocumental

        Try
            If m_frmExpediente.WinListViewDirecciones.Items.Count > 0 Then
                oFormEstructuraDocumental = New FormEstructuraDocumental(m_frmExpediente.IdExpediente)
                If m_frmExpediente.Tag = "" Then
                    oFormEstructuraDocumental.Tag = "0"
                End If
                ' For any of the three creation requests, hides the host's state and date group,
                ' attributes grid and panel before the structure is shown.
                If m_frmExpediente.Tag = "nuevoexpediente" Or m_frmExpediente.Tag = "nuevotrabajo" Or m_frmExpediente.Tag = "nuevoencargo" Then
                    m_frmExpediente.WinGroupBoxEstadoFechas.Visible = False
                    m_frmExpediente.gridAtributos.Visible = False
                    m_frmExpediente.WinRoundPanel1.Visible = False
                End If
                m_frmExpediente.OnFormShow(oFormEstructuraDocumental, True)

                ' The Tag is reset to "" before NuevoTrabajo so that a later call opens in normal
                ' mode. "nuevoexpediente" and "nuevotrabajo" start with False, "nuevoencargo" with
                ' True.
                If m_frmExpediente.Tag = "nuevoexpediente" Or m_frmExpediente.Tag = "nuevotrabajo" Then
                    m_frmExpediente.Tag = ""
                    oFormEstructuraDocumental.NuevoTrabajo(False)
                End If
                If m_frmExpediente.Tag = "nuevoencargo" Then
                    m_frmExpediente.Tag = ""
                    oFormEstructuraDocumental.NuevoTrabajo(True)
                End If
            Else
                WinMsgForm.ShowError("" & ResourcesPool.GetString("textemplazamiento") & " inexistente.")
                MenuEditarDirecciones()
            End If

        Catch osle As Generic.Log.LogSavedException
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Opens the structure directly on a given document, with no address check and no Tag handling.
    ''' UserChoice uses this overload after saving.
    ''' </summary>
    Friend Sub MostrarEstructuraDocumental(ByVal iIdDocumento As Integer)
        Dim oFormEstructuraDocumental As FormEstructuraDocumental

        Try
            oFormEstructuraDocumental = New FormEstructuraDocumental(m_frmExpediente.IdExpediente, iIdDocumento)
            m_frmExpediente.OnFormShow(oFormEstructuraDocumental, True)

        Catch osle As Generic.Log.LogSavedException
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows the clone dialog modally. Only OK with a non-zero cloned id raises FormShow with a new
    ''' FormExpediente for the clone; an id of 0 opens nothing. The cursor is reset on the OK path
    ''' and in both catches, and the Finally closes and disposes the dialog.
    ''' </summary>
    Friend Sub MenuClonarExpediente()
        Dim frmClonadoExpediente As SolteVan.EvlaRex.RegistroDocumental.FormClonadoExpediente
        Dim iIdExpedienteClonado As Integer
        Dim frmExpediente As FormExpediente
        Dim rDialogResult As DialogResult

        Try
            frmClonadoExpediente = New SolteVan.EvlaRex.RegistroDocumental.FormClonadoExpediente(m_frmExpediente.IdExpediente)
            frmClonadoExpediente.ChangeLanguage(ResourcesPool.Manager)
            frmClonadoExpediente.StartPosition = FormStartPosition.CenterParent
            rDialogResult = frmClonadoExpediente.ShowDialog()
            If rDialogResult = DialogResult.OK Then
                iIdExpedienteClonado = CInt(frmClonadoExpediente.IdExpedienteClonado)
                If iIdExpedienteClonado <> 0 Then
                    frmClonadoExpediente.Close()
                    frmClonadoExpediente.Dispose()
                    m_frmExpediente.Refresh()
                    m_frmExpediente.Cursor = Cursors.WaitCursor
                    frmExpediente = New FormExpediente(iIdExpedienteClonado)
                    RaiseEvent FormShow(frmExpediente, True)
                End If
                m_frmExpediente.Cursor = Cursors.Default
            End If



        Catch osle As Generic.Log.LogSavedException
            m_frmExpediente.Cursor = Cursors.Default
            Throw osle

        Catch ex As Exception
            m_frmExpediente.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not frmClonadoExpediente Is Nothing Then
                frmClonadoExpediente.Close()
                frmClonadoExpediente.Dispose()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Ignored in View display mode. Otherwise, column 1 of the clicked row is taken as the
    ''' colegiado id and that colegiado's card is opened.
    ''' </summary>
    Friend Sub WinDataGridColegiadosDocumento_CellClick(ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        ' el evento click no estaba definido en el control
        Try
            ' si esta cremallando no hacemos intercepcion
            If m_frmExpediente.DisplayMode = DisplayModes.View Then
                Exit Sub
            End If

            If e.RowIndex > 0 Then  ' la primera es el grid correspondiente a tabname=""
                Dim iIdColegiado As Integer
                ' CInt throws if the cell is empty or not numeric, and the exception surfaces as
                ' LogSavedException.
                iIdColegiado = CInt(m_frmExpediente.dataGridColegiados(e.RowIndex, 1).CellValue)

                MostrarColegiado(iIdColegiado)
            End If

        Catch osle As Generic.Log.LogSavedException
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Shows the architect card through this class's FormShow event, not through the host's
    ''' OnFormShow.
    ''' </summary>
    Private Sub MostrarColegiado(ByVal iIdColegiado As Integer)

        Try
            Dim frmArquitecto As SolteVan.TorneRa.Arquitectos.FormFichaArquitecto
            frmArquitecto = New SolteVan.TorneRa.Arquitectos.FormFichaArquitecto(iIdColegiado)

            RaiseEvent FormShow(frmArquitecto, True)

        Catch osle As Generic.Log.LogSavedException
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Opens the address editor modally for this expediente with the Expediente grouper. The
    ''' Finally disposes it even when showing it fails. MostrarEstructuraDocumental calls this when
    ''' no address exists.
    ''' </summary>
    Friend Sub MenuEditarDirecciones()


        Dim oFormDirecciones As TorneRa.Entidades.FormDirecciones

        Try

            oFormDirecciones = New SolteVan.TorneRa.Entidades.FormDirecciones(m_frmExpediente.IdExpediente, ComponentesDeServidor.Constantes.AgrupadoresTipos.Expediente, False)
            oFormDirecciones.ChangeLanguage(ResourcesPool.Manager)
            oFormDirecciones.ChangeColor()
            oFormDirecciones.ShowDialog()
            oFormDirecciones.Close()

            m_frmExpediente.Refresh()

        Catch osle As Generic.Log.LogSavedException
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            If Not oFormDirecciones Is Nothing Then
                oFormDirecciones.Dispose()
                oFormDirecciones = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Modal colegiado alta for the given document, called from UserChoice between wizard steps.
    ''' The dialog is disposed in Finally whatever happens.
    ''' </summary>
    Friend Sub MostrarAltaColegiado(ByVal iIdDocumentoEncomenda As Integer)

        Dim frmFichaColegiadosDocumento As FormFichaColegiadosDocumento

        Try
            m_frmExpediente.Cursor = Cursors.WaitCursor
            m_frmExpediente.Refresh()

            frmFichaColegiadosDocumento = New FormFichaColegiadosDocumento(m_frmExpediente.IdExpediente, iIdDocumentoEncomenda, m_frmExpediente.CodigoExpediente)
            frmFichaColegiadosDocumento.ChangeLanguage(ResourcesPool.Manager)
            frmFichaColegiadosDocumento.ChangeColor()


            frmFichaColegiadosDocumento.ShowDialog()

            m_frmExpediente.Refresh()
            m_frmExpediente.Cursor = Cursors.Default

        Catch osle As Generic.Log.LogSavedException
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            If Not frmFichaColegiadosDocumento Is Nothing Then
                frmFichaColegiadosDocumento.Dispose()
                frmFichaColegiadosDocumento = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Modal encargante alta for the given document, run after the colegiado alta in UserChoice.
    ''' The Finally disposes the dialog and also restores the cursor.
    ''' </summary>
    Friend Sub MostrarAltaEncargante(ByVal iIdDocumentoEncomenda As Integer)

        Dim frmFichaEncargante As FormFichaEncargante

        Try
            m_frmExpediente.Cursor = Cursors.WaitCursor
            m_frmExpediente.Refresh()

            frmFichaEncargante = New FormFichaEncargante(m_frmExpediente.IdExpediente, iIdDocumentoEncomenda, m_frmExpediente.CodigoExpediente)
            frmFichaEncargante.ChangeLanguage(ResourcesPool.Manager)
            frmFichaEncargante.ChangeColor()

            frmFichaEncargante.ShowDialog()

            m_frmExpediente.Refresh()
            m_frmExpediente.Cursor = Cursors.Default

        Catch osle As Generic.Log.LogSavedException
            Throw osle

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            If Not frmFichaEncargante Is Nothing Then
                frmFichaEncargante.Dispose()
                frmFichaEncargante = Nothing
            End If
            m_frmExpediente.Cursor = Cursors.Default

        End Try

    End Sub
#End Region

End Class
End Namespace
