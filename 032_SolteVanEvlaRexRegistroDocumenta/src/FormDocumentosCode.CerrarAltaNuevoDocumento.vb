' Part of the FormDocumentosCode partial class. It lays out and decorates the document form from
' the loaded dataset m_dSetDocumento, and it finishes the new-document workflow when a sub-editor
' closes. The CerrarAlta methods share the form flags bEsDocumentoNuevo and
' bEditando...NuevoDocumento. Only the close that finds the document still new, an empty form Tag
' and no later-stage editor flagged reloads the dataset, switches to Edit mode and refills the
' controls; it then clears its own and earlier flags. The private helpers let LogSavedException
' pass and turn other errors into a remotely logged LogSavedException, while the CerrarAlta
' methods swallow both.
Option Strict Off
Option Explicit On


Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.EvlaRex.Entidades
Imports Gui
Imports Gui.Forms
Imports SolteVan.EvlaRex.GestionEconomica
Imports Generic.DataManager
Imports Generic.Security.ApplicationContext
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Databases.DatabaseEnterprise
Imports Generic.Databases
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Seguridad
Imports Generic
Imports System
Imports System.Windows.Forms
Imports System.Web.Services
Imports System.Data
Imports Generic.UtilityForms
Imports Gui.SavableForms
Imports System.Object

Partial Public Class FormDocumentosCode


#Region "Atributos"


#End Region

#Region "TorneRa"




#End Region


    ''' <summary>
    ''' Decides whether the professionals grid is shown. It is shown either when TORNERA and
    ''' m_bActivarProfesionales are both set and the selected title is a final-works certificate or
    ''' 95 or 103, or when the new work model is active and the group type is a works type. The
    ''' group box is then resized so it ends 10 px below the lowest visible grid. For example, a
    ''' professionals grid with Top 200 and Height 120 gives a group box height of 330.
    ''' </summary>
    Private Sub MoverGridColegiadosEncargantesParaVerProfesionales()
        Try
            If (((SolteVan.ComponentesDeServidor.Constantes.TORNERA And m_bActivarProfesionales) AndAlso _
                (SolteVan.ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(m_frm.comboTitulo.SelectedValue) Or _
                m_frm.comboTitulo.SelectedValue = 95 Or m_frm.comboTitulo.SelectedValue = 103)) OrElse _
                (m_bNuevoModeloTrabajos = True AndAlso CompruebaEsDocumentoTipoObras(m_frm.comboTipoGrupoObra.SelectedValue))) Then
                m_frm.WinDataGridProfesionales.Visible = True
                Me.m_frm.pictureOtrosTecnicos.Visible = True
                ' The add and remove links are stacked beside the encargantes grid with 6 px gaps.
                ' With a grid Top of 20 and an add-link Height of 15, the add link goes to 26 and
                ' the remove link to 47.
                m_frm.WinLinkLabelAltapromotores.Top = m_frm.winDataGridEncargantesDocumento.Top + 6
                m_frm.WinLinkLabelBajapromotores.Top = m_frm.winDataGridEncargantesDocumento.Top + 6 + m_frm.WinLinkLabelAltapromotores.Height + 6
                m_frm.GroupboxColegiadosEncargantes.Height = m_frm.WinDataGridProfesionales.Top + m_frm.WinDataGridProfesionales.Height + 10
            Else
                m_frm.WinDataGridProfesionales.Visible = False
                Me.m_frm.pictureOtrosTecnicos.Visible = False
                m_frm.GroupboxColegiadosEncargantes.Height = m_frm.winDataGridEncargantesDocumento.Top + m_frm.winDataGridEncargantesDocumento.Height + 10
            End If
            ' The group box caption is refreshed only after the visibility decision, so it matches
            ' the grids actually shown.
            MostrarTextoGroupBoxColegiadosEncargantes()
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                If ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                    MostrarButonesAltaBajaAgentes()
                    ' In a modal works window with title 219, the form itself is shrunk or grown
                    ' to end 50 px below the group box.
                    If m_frm.comboTitulo.SelectedValue = 219 Then
                        m_frm.Height = m_frm.GroupboxColegiadosEncargantes.Top + m_frm.GroupboxColegiadosEncargantes.Height + 50
                    End If
                End If
            End If
            ' This must run after the group box height is set above, because the technical-data
            ' list is placed 8 px below the box's new bottom. Under TORNERA the list is hidden
            ' instead.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA = False Then
                m_frm.listViewDatosTecnicos.Top = m_frm.GroupboxColegiadosEncargantes.Top + m_frm.GroupboxColegiadosEncargantes.Height + 8
            Else
                Me.m_frm.listViewDatosTecnicos.Visible = False
            End If
        Catch generateException As LogSavedException
            Throw generateException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Reflects the administrative-review state from the first Documento row. When it is confirmed,
    ''' the menu shows its picture and is disabled so the review cannot be repeated. Otherwise it is
    ''' enabled without the picture. A missing or empty table leaves the menu untouched. A DBNull
    ''' value makes CBool throw, and that error ends up logged as LogSavedException.
    ''' </summary>
    Private Sub ComprobarMenuRevisionAdministrativa()
        Try

            If Me.m_dSetDocumento.Tables.Item("Documento") IsNot Nothing Then
                If Me.m_dSetDocumento.Tables.Item("Documento").Rows.Count > 0 Then
                    If CBool(Me.m_dSetDocumento.Tables.Item("Documento").Rows.Item(0).Item("Documento_Rev_Adm_confirmada")) = True Then
                        Me.m_frm.WinMenuRevisionAdm.PictureVisible = True
                        Me.m_frm.WinMenuRevisionAdm.Enabled = False
                        Me.m_frm.WinMenuRevisionAdm.Refresh()
                    Else
                        Me.m_frm.WinMenuRevisionAdm.PictureVisible = False
                        Me.m_frm.WinMenuRevisionAdm.Enabled = True
                        Me.m_frm.WinMenuRevisionAdm.Refresh()
                    End If
                End If
            End If
        Catch generateException As LogSavedException
            Throw generateException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Marks the documentation menu in red with its picture when DocumentacionNumero converts to
    ''' True. Otherwise it uses the user's context-menu colour.
    ''' </summary>
    Private Sub ComprobarMenuDocumentacion()
        Try

            If (Me.m_dSetDocumento.Tables.Item("Documento") IsNot Nothing) Then
                If Me.m_dSetDocumento.Tables.Item("Documento").Rows.Count > 0 Then
                    ' The DBNull guard keeps CBool from throwing. In that case the menu keeps
                    ' whatever appearance it had before.
                    If (Me.m_dSetDocumento.Tables.Item("Documento").Rows.Item(0).Item("DocumentacionNumero") IsNot System.DBNull.Value) Then
                        If CBool(Me.m_dSetDocumento.Tables.Item("Documento").Rows.Item(0).Item("DocumentacionNumero")) = True Then
                            Me.m_frm.WinMenuDocumentacion.PictureVisible = True
                            Me.m_frm.WinMenuDocumentacion.EnabledLinkColor = Color.FromArgb(255, 0, 0)
                            Me.m_frm.WinMenuDocumentacion.Refresh()
                        Else
                            Me.m_frm.WinMenuDocumentacion.PictureVisible = False
                            Me.m_frm.WinMenuDocumentacion.EnabledLinkColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                            Me.m_frm.WinMenuDocumentacion.Refresh()
                        End If
                    End If
                End If
            End If
            ' Enabled regardless of the data, including when the Documento table is missing or
            ' empty.
            Me.m_frm.WinMenuDocumentacion.Enabled = True
        Catch generateException As LogSavedException
            Throw generateException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Any row in DocumentacionFisica turns the menu link red. A missing or empty table gives the
    ''' user's context-menu colour. AndAlso ensures Rows is not read when the table is absent.
    ''' </summary>
    Private Sub ComprobarMenuDocumentacionFisica()
        Try

            If Me.m_dSetDocumento.Tables.Item("DocumentacionFisica") IsNot Nothing AndAlso Me.m_dSetDocumento.Tables.Item("DocumentacionFisica").Rows.Count > 0 Then
                Me.m_frm.WinMenuDocumentacionFisica.EnabledLinkColor = Color.FromArgb(255, 0, 0)
                Me.m_frm.WinMenuDocumentacionFisica.Refresh()
            Else
                Me.m_frm.WinMenuDocumentacionFisica.EnabledLinkColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                Me.m_frm.WinMenuDocumentacionFisica.Refresh()
            End If
            Me.m_frm.WinMenuDocumentacionFisica.Enabled = True
        Catch generateException As LogSavedException
            Throw generateException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Only the picture is toggled here, from Documento_Visado; the menu's enabled state is not
    ''' touched. Unlike the documentation check, there is no DBNull guard before CBool.
    ''' </summary>
    Private Sub ComprobarMenuVisar()
        Try
            If (Me.m_dSetDocumento.Tables.Item("Documento") IsNot Nothing) Then
                If Me.m_dSetDocumento.Tables.Item("Documento").Rows.Count > 0 Then
                    If Me.m_dSetDocumento.Tables.Item("Documento").Rows.Count > 0 Then
                        If CBool(Me.m_dSetDocumento.Tables.Item("Documento").Rows.Item(0).Item("Documento_Visado")) = True Then
                            Me.m_frm.WinMenuVisar.PictureVisible = True
                            Me.m_frm.WinMenuVisar.Refresh()
                        Else
                            Me.m_frm.WinMenuVisar.PictureVisible = False
                            Me.m_frm.WinMenuVisar.Refresh()
                        End If
                    End If
                End If
            End If
        Catch generateException As LogSavedException
            Throw generateException
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Closing the colegiados editor completes the new document only if the Tag is empty, the
    ''' document is still new and the encargantes editor is not open. In that case it reloads the
    ''' dataset from the server first and then rebuilds the controls from it. Every exception is
    ''' swallowed here, and any exception that is not a LogSavedException is logged first.
    ''' </summary>
    Friend Sub CerrarAltaColegiadosNuevoDocumento()
        Try
            Me.m_frm.Refresh()
            'Si tenemos el formulario de trabajos no se está modificando y el documento acaba de ser creado actualizamos las relaciones y los dataset
            If ((Me.m_frm.Tag = "") And Me.m_frm.bEsDocumentoNuevo = True And Me.m_frm.bEditandoEncargantesNuevoDocumento = False) Then
                'Actualizamos el dataset
                Me.m_oDocumento.DameDocumentoInfoFinIntroduccionNuevoDocumento(ResourcesPool.ActualLanguage, Me.m_iIdExpediente, Me.m_iIdDocumento, Me.m_dSetDocumento)
                ' Clearing this flag makes every later CerrarAlta call skip the reload, so the
                ' finish step runs once per document.
                Me.m_frm.bEsDocumentoNuevo = False
                Me.m_frm.ChangeDisplayMode(DisplayModes.Edit)
                Me.m_frm.TextoBoxTituloComplementario.ChangeDisplayMode(DisplayModes.Edit)
                'Creamos las relaciones en el grid
                Me.RellenarControlesDocumento()
                Me.m_frm.dtFechaVisado.Visible = False
                Me.DeshabilitarBotones()
            End If
        Catch ex1 As LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
            ' Runs in Finally, so the colegiados flag is cleared even when the reload or refill
            ' fails.
            Me.m_frm.bEditandoColegiadosNuevoDocumento = False
        End Try
    End Sub
    ''' <summary>
    ''' Closing the encargantes editor defers the finish step while the technical, economic or
    ''' professionals editor is still flagged. For example, if técnicos is open, nothing is reloaded
    ''' now, and the later close of técnicos does the reload and clears this flag.
    ''' </summary>
    Friend Sub CerrarAltaEncargantesNuevoDocumento()
        Try
            'Si tenemos el formulario de trabajos no se está modificando y el documento acaba de ser creado actualizamos las relaciones y los dataset
            If ((Me.m_frm.Tag = "") And m_frm.bEsDocumentoNuevo = True And Me.m_frm.bEditandoDatosTecnicosNuevoDocumento = False And Me.m_frm.bEditandoDatosEconomicosNuevoDocumento = False And Me.m_frm.bEditandoProfesionalesNuevoDocumento = False) Then
                Me.m_frm.Refresh()
                'Actualizamos el dataset
                Me.m_oDocumento.DameDocumentoInfoFinIntroduccionNuevoDocumento(ResourcesPool.ActualLanguage, Me.m_iIdExpediente, Me.m_iIdDocumento, Me.m_dSetDocumento)
                Me.m_frm.bEsDocumentoNuevo = False
                Me.m_frm.ChangeDisplayMode(DisplayModes.Edit)
                'Creamos las relaciones en el grid
                RellenarControlesDocumento()
                m_frm.ChangeDisplayMode(DisplayModes.Edit)
                Me.m_frm.dtFechaVisado.Visible = False
                Me.DeshabilitarBotones()
            End If
            Me.m_frm.Refresh()
        Catch ex1 As LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
            ' Clears its own flag and the earlier colegiados flag in Finally, whether or not the
            ' finish step ran.
            Me.m_frm.bEditandoEncargantesNuevoDocumento = False
            Me.m_frm.bEditandoColegiadosNuevoDocumento = False
        End Try
    End Sub
    ''' <summary>
    ''' Closing the professionals editor waits only on the technical and economic editors, so it
    ''' ranks above encargantes in the chain.
    ''' </summary>
    Friend Sub CerrarAltaProfesionalesNuevoDocumento()
        Try
            'Si tenemos el formulario de trabajos no se está modificando y el documento acaba de ser creado actualizamos las relaciones y los dataset
            If ((Me.m_frm.Tag = "") And m_frm.bEsDocumentoNuevo = True And Me.m_frm.bEditandoDatosTecnicosNuevoDocumento = False And Me.m_frm.bEditandoDatosEconomicosNuevoDocumento = False) Then
                Me.m_frm.Refresh()
                'Actualizamos el dataset
                Me.m_oDocumento.DameDocumentoInfoFinIntroduccionNuevoDocumento(ResourcesPool.ActualLanguage, Me.m_iIdExpediente, Me.m_iIdDocumento, Me.m_dSetDocumento)
                Me.m_frm.bEsDocumentoNuevo = False
                Me.m_frm.ChangeDisplayMode(DisplayModes.Edit)
                'Creamos las relaciones en el grid
                RellenarControlesDocumento()
                m_frm.ChangeDisplayMode(DisplayModes.Edit)
                Me.m_frm.dtFechaVisado.Visible = False
                Me.DeshabilitarBotones()
            End If
            ' These resets sit inside Try after the conditional block. An exception raised earlier
            ' skips them.
            Me.m_frm.bEditandoProfesionalesNuevoDocumento = False
            Me.m_frm.bEditandoEncargantesNuevoDocumento = False
            Me.m_frm.bEditandoColegiadosNuevoDocumento = False
            Me.m_frm.Refresh()
        Catch ex1 As LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Closing the technical-data editor is blocked only by an open economic editor.
    ''' </summary>
    Friend Sub CerrarAltaDatosTecnicosNuevoDocumento()
        Try
            'Si tenemos el formulario de trabajos no se está modificando y el documento acaba de ser creado actualizamos las relaciones y los dataset
            If ((Me.m_frm.Tag = "") And m_frm.bEsDocumentoNuevo = True And Me.m_frm.bEditandoDatosEconomicosNuevoDocumento = False) Then
                Me.m_frm.Refresh()
                'Actualizamos el dataset
                Me.m_oDocumento.DameDocumentoInfoFinIntroduccionNuevoDocumento(ResourcesPool.ActualLanguage, Me.m_iIdExpediente, Me.m_iIdDocumento, Me.m_dSetDocumento)

                Me.m_frm.bEsDocumentoNuevo = False
                Me.m_frm.ChangeDisplayMode(DisplayModes.Edit)
                'Creamos las relaciones en el grid
                RellenarControlesDocumento()
                Me.m_frm.TextoBoxTituloComplementario.ChangeDisplayMode(DisplayModes.Edit)
                m_frm.ChangeDisplayMode(DisplayModes.Edit)
                Me.m_frm.dtFechaVisado.Visible = False
                Me.DeshabilitarBotones()
                Me.m_frm.Refresh()
            End If
            ' Clears the técnicos, encargantes and colegiados flags, but not profesionales.
            Me.m_frm.bEditandoEncargantesNuevoDocumento = False
            Me.m_frm.bEditandoColegiadosNuevoDocumento = False
            Me.m_frm.bEditandoDatosTecnicosNuevoDocumento = False
            Me.m_frm.Refresh()
        Catch ex1 As LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Closing the economic editor checks no other editor flag. Whenever the document is still new
    ''' and the Tag is empty, this close always performs the finish step.
    ''' </summary>
    Friend Sub CerrarAltaDatosEconomicosNuevoDocumento()
        Try
            'Si tenemos el formulario de trabajos no se está modificando y el documento acaba de ser creado actualizamos las relaciones y los dataset
            If ((Me.m_frm.Tag = "") And m_frm.bEsDocumentoNuevo = True) Then
                Me.m_frm.Refresh()
                'Actualizamos el dataset
                Me.m_oDocumento.DameDocumentoInfoFinIntroduccionNuevoDocumento(ResourcesPool.ActualLanguage, Me.m_iIdExpediente, Me.m_iIdDocumento, Me.m_dSetDocumento)

                Me.m_frm.bEsDocumentoNuevo = False
                Me.m_frm.TextoBoxTituloComplementario.ChangeDisplayMode(DisplayModes.Edit)
                Me.m_frm.ChangeDisplayMode(DisplayModes.Edit)
                'Creamos las relaciones en el grid
                RellenarControlesDocumento()
                Me.m_frm.dtFechaVisado.Visible = False
                Me.DeshabilitarBotones()
                Me.m_frm.Refresh()

            End If
            Me.m_frm.Refresh()
            ' Resets the four stage flags up to economic. The professionals and document-structure
            ' flags are left as they are.
            Me.m_frm.bEditandoEncargantesNuevoDocumento = False
            Me.m_frm.bEditandoColegiadosNuevoDocumento = False
            Me.m_frm.bEditandoDatosTecnicosNuevoDocumento = False
            Me.m_frm.bEditandoDatosEconomicosNuevoDocumento = False
        Catch ex1 As LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Closing the document-structure editor never reloads or refills anything. It only clears the
    ''' five editing flags, profesionales excluded.
    ''' </summary>
    Friend Sub CerrarAltaEstructuraDocumentalNuevoDocumento()
        Try
            Me.m_frm.bEditandoEncargantesNuevoDocumento = False
            Me.m_frm.bEditandoColegiadosNuevoDocumento = False
            Me.m_frm.bEditandoDatosTecnicosNuevoDocumento = False
            Me.m_frm.bEditandoDatosEconomicosNuevoDocumento = False
            Me.m_frm.bEditandoEstDocNuevoDocumento = False
        Catch ex1 As LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Sets up the title combo and m_bModoNuevosTitulos. The flag starts False and is set True for
    ''' a new document, for an existing one whose Id_Tipo_Documento_Titulo is greater than 0, or
    ''' when there is no dataset or no Documento row. DropDownStyle is always DropDown, and only
    ''' AutoComplete varies.
    ''' </summary>
    Private Sub SeleccionaModoCombosTituloTipoTrabajo()
        Try
            m_bModoNuevosTitulos = False

            Me.m_frm.comboTrabajoDe.ChangeDisplayMode(DisplayModes.Edit)

            If Me.m_frm.bEsDocumentoNuevo = True Then
                Me.m_frm.comboTitulo.AutoComplete = True
                Me.m_frm.comboTitulo.DropDownStyle = ComboBoxStyle.DropDown
                m_bModoNuevosTitulos = True
            End If
            If Me.m_frm.bEsDocumentoNuevo = False Then
                ' A missing dataset or an empty Documento table is handled like the new-titles
                ' mode.
                If m_dSetDocumento IsNot Nothing AndAlso (m_dSetDocumento.Tables.Item("Documento").Rows.Count > 0) Then
                    If m_dSetDocumento.Tables.Item("Documento").Rows.Item(0)("Id_Tipo_Documento_Titulo") Is System.DBNull.Value Then
                        Me.m_frm.comboTitulo.AutoComplete = False
                        Me.m_frm.comboTitulo.DropDownStyle = ComboBoxStyle.DropDown
                    Else
                        ' This check and the greater-than-zero check below are evaluated
                        ' independently. Whichever matches last decides AutoComplete.
                        If m_dSetDocumento.Tables.Item("Documento").Rows.Item(0)("Id_Tipo_Documento_Titulo") = CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE Then
                            Me.m_frm.comboTitulo.AutoComplete = False
                            Me.m_frm.comboTitulo.DropDownStyle = ComboBoxStyle.DropDown
                        End If
                        If m_dSetDocumento.Tables.Item("Documento").Rows.Item(0)("Id_Tipo_Documento_Titulo") > 0 Then
                            Me.m_frm.comboTitulo.AutoComplete = True
                            Me.m_frm.comboTitulo.DropDownStyle = ComboBoxStyle.DropDown
                            m_bModoNuevosTitulos = True
                        End If
                    End If
                Else
                    Me.m_frm.comboTitulo.AutoComplete = True
                    Me.m_frm.comboTitulo.DropDownStyle = ComboBoxStyle.DropDown
                    m_bModoNuevosTitulos = True
                End If

                ' Called only for existing documents, after the title mode is known.
                OcultarMostrarTipologiasTramitacionMunicipalTipoTrabajo()
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' In read mode, clicking an encargantes row shows that entity's details. Edit mode exits
    ''' immediately. Grid row 0 is skipped, and the row index is shifted down by one to reach the
    ''' dataset row, so RowIndex 3 reads Encargantes row 2.
    ''' </summary>
    Friend Sub WinDataGridEncargantesDocumento_CellClick(ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        ' se rellenan los campos derechos en modo lectura y se muestran los cargo y posición. (Caso Peligro)
        Try
            If m_frm.DisplayMode = DisplayModes.Edit Then Exit Sub
            If e.RowIndex > 0 Then
                Dim iIdEntidad As Integer
                Dim iTipoOrganismo As Integer
                iIdEntidad = m_dSetDocumento.Tables.Item("Encargantes").Rows.Item(e.RowIndex - 1)("id_entidad")
                ' An empty TipoOrganismo, which includes DBNull since it converts to an empty
                ' string, is passed as -1 instead of being converted.
                If (m_dSetDocumento.Tables.Item("Encargantes").Rows.Item(e.RowIndex - 1)("TipoOrganismo").ToString()) = "" Then
                    iTipoOrganismo = -1
                Else
                    iTipoOrganismo = m_dSetDocumento.Tables.Item("Encargantes").Rows.Item(e.RowIndex - 1)("TipoOrganismo")
                End If
                MostrarEncargate(iIdEntidad, iTipoOrganismo)
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


End Class
