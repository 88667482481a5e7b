Imports System.Web.Services

Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Gui.Forms.GridDeDatos
Imports System.Collections.Generic
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex
Imports WinControls
Imports Gui
Imports SolteVan.EvlaRex.Avisos
Imports WinControls.ListView
Imports System.windows.Forms
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Resources

Partial Public Class FormDocumentosCode

    Friend Sub RefrescarListViewEncargantes()

        ' The fetch and fill run only while the form's Tag equals the empty string; any other Tag
        ' value makes this a no-op.
        Try
            If m_frm.Tag = "" Then

                ' The server call writes the encargantes data into the shared m_dSetDocumento, and
                ' RellenarListViewEncargantes then builds the list from it, so this order must be
                ' kept.
                m_oDocumento.DameDocumentoInfoEncargantes(m_iIdExpediente, m_iIdDocumento, Me.m_dSetDocumento)
                RellenarListViewEncargantes()

            End If
        Catch ex As LogSavedException
        Catch ex As Exception
            ' LogSavedException is dropped on purpose because it was already logged; anything else
            ' is logged once here and not rethrown.
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try

    End Sub

    Friend Sub RefrescarListViewProfesionales()


        Try
            If m_frm.Tag = "" Then

                ' Same fetch-then-fill pattern as the encargantes list, for the profesionales
                ' slice of the shared DataSet.
                m_oDocumento.DameDocumentoInfoProfesionales(m_iIdExpediente, m_iIdDocumento, Me.m_dSetDocumento)
                RellenarListViewProfesionales()

            End If
        Catch ex As LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try

    End Sub

    Private Sub RefrescarMenuIncidencias(sender As Object, e As System.EventArgs)

        Try
            If m_frm.Tag = "" Then

                m_oDocumento.DameDocumentoInfoIncidencias(m_iIdExpediente, m_iIdDocumento, Me.m_dSetDocumento)
                m_frm.SuspendLayout()
                Try
                    ' The display mode is captured before the helpers run and passed back to
                    ' ChangeDisplayMode afterwards, so the form is set again to the mode it had on
                    ' entry.
                    Dim iMode As Gui.DisplayModes
                    iMode = m_frm.DisplayMode
                    ComprobarMenuIncidencias()
                    RellenarLabelVisador()
                    m_frm.ChangeDisplayMode(iMode)
                    RellenarTituloDocumento()
                Finally
                    m_frm.ResumeLayout(True)
                End Try
            End If
        Catch ex As LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
       
    End Sub

    ''' <summary>
    ''' Uses its own Documento instance and a separate DataSet instead of m_oDocumento, then merges
    ''' only selected results into m_dSetDocumento.
    ''' </summary>
    Private Sub RefrescarTiposModificacionesYSiExisteBaremacion()

        Dim oDoc As New Documento
        Dim dsetdocumento As DataSet
        Try
            dsetdocumento = oDoc.DameDocumentoInfoDatosTecnicosTiposModificaciones(m_iIdExpediente, m_iIdDocumento)
            ' The Tipos_Modificaciones table is swapped only if m_dSetDocumento already holds one;
            ' a copy is added because a DataTable can belong to one DataSet at a time.
            If m_dSetDocumento.Tables.Contains("Tipos_Modificaciones") = True Then
                Me.m_dSetDocumento.Tables.Remove("Tipos_Modificaciones")
                Me.m_dSetDocumento.Tables.Add(dsetdocumento.Tables("Tipos_Modificaciones").Copy)
            End If
            'Sí existe un honorario final, el documento estará baremado.
            If dsetdocumento.Tables("Honorarios").Rows.Count > 0 AndAlso (dsetdocumento.Tables("Honorarios").Rows(0)("Honorarios_Finales") IsNot System.DBNull.Value OrElse dsetdocumento.Tables("Honorarios").Rows(0)("Precio_Final") IsNot System.DBNull.Value) Then
                m_dSetDocumento.Tables("Documento").Rows(0)("Documento_Baremado") = True
            Else
                m_dSetDocumento.Tables("Documento").Rows(0)("Documento_Baremado") = False
            End If

        Catch ex As LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
            ' Only the reference is released here; the copied table added above stays in
            ' m_dSetDocumento.
            dsetdocumento = Nothing
        End Try

    End Sub
    Private Sub RefrescarMenuVisar(sender As Object, e As System.EventArgs)

        Try
            If m_frm.Tag = "" Then

                ' Visado data is loaded first because the incidencias and visar checks, the visado
                ' date and visador labels and the progress states all read it from
                ' m_dSetDocumento.
                m_oDocumento.DameDocumentoInfoVisado(m_iIdExpediente, m_iIdDocumento, Me.m_dSetDocumento)
                m_frm.SuspendLayout()
                Dim iMode As Gui.DisplayModes
                iMode = m_frm.DisplayMode
                ComprobarMenuIncidencias()
                ComprobarMenuVisar()
                RellenarLabelFechaVisado()

                RellenarLabelVisador()
                RecargarProgressEstados()

                ' Here ResumeLayout is not in a Finally, so it runs only when every step above
                ' completes.
                m_frm.ChangeDisplayMode(iMode)
                RellenarTituloDocumento()
                m_frm.ResumeLayout(True)
            End If
        Catch ex As LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Places CheckBoxITE over the attributes grid on the first row whose column 3 reads "4".
    ''' Column 5 reading "1" gives a checked box. If no row matches, the box stays hidden, unchecked
    ''' and enabled from OcultarCheckBoxAtributos.
    ''' </summary>
    Private Sub ComprobarCheckBoxAtributos()
        'Comprobamos como se encuentra el check esText a 1 (esText=1, está checked, sino, unchecked).
        Dim xx As Syncfusion.Windows.Forms.Grid.GridCurrentCell
        Try
            ' Resets the checkbox before the search, so a box from a previous refresh does not
            ' stay visible when no row matches now.
            OcultarCheckBoxAtributos()
            xx = m_frm.gridAtributos.CurrentCell
            Dim i As Integer
            Dim iReg As Integer
            iReg = m_frm.gridAtributos.Binder.RecordCount
            ' Rows are walked from 1 to the bound record count, which matches the use of i as a
            ' row multiplier in the position below.
            For i = 1 To iReg

                If m_frm.gridAtributos(i, 3).Text = "4" Then
                    m_frm.CheckBoxITE.Width = 39
                    m_frm.CheckBoxITE.Height = m_frm.gridAtributos.DefaultRowHeight - 1
                    ' The left edge is the group and grid offsets plus a fixed 86 pixels, which
                    ' puts the box over the attribute column.
                    m_frm.CheckBoxITE.Left = m_frm.groupgridatributos.Left + m_frm.gridAtributos.Left + 84 + 2
                    ' Vertical position is row index times row height plus offsets; e.g. with
                    ' DefaultRowHeight 20, group Top 10, grid Top 15 and i = 2 the box lands at 10
                    ' + 15 + 40 + 4 = 69.
                    m_frm.CheckBoxITE.Top = m_frm.groupgridatributos.Top + m_frm.gridAtributos.Top + m_frm.gridAtributos.DefaultRowHeight * i + 4
                    If m_frm.gridAtributos(i, 5).Text = "1" Then
                        m_frm.CheckBoxITE.Checked = True
                    Else
                        m_frm.CheckBoxITE.Checked = False
                    End If
                    m_frm.CheckBoxITE.Visible = True
                    PresentarCheckBoxAtributo()
                    ' Stops at the first match, so only one attribute row can ever carry the
                    ' checkbox.
                    Exit For
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Puts CheckBoxITE back to hidden, enabled and unchecked behind other controls;
    ''' ComprobarCheckBoxAtributos depends on this as its starting state.
    ''' </summary>
    Private Sub OcultarCheckBoxAtributos()

        Try
            m_frm.CheckBoxITE.Visible = False
            m_frm.CheckBoxITE.Enabled = True
            m_frm.CheckBoxITE.Checked = False

            m_frm.CheckBoxITE.SendToBack()
            m_frm.CheckBoxITE.Refresh()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub RefrescarMenuDatosTecnicos()
        Try
            If m_frm.Tag = "" Then

                ' Loads the technical data into m_dSetDocumento, which the datos técnicos menu
                ' check, the summary and the modification-type checkboxes all then read.
                m_oDocumento.DameDocumentoInfoDatosTecnicos(m_iIdExpediente, m_iIdDocumento, m_dSetDocumento)
                m_frm.SuspendLayout()

                Dim iMode As Gui.DisplayModes
                iMode = m_frm.DisplayMode
                ComprobarMenuDatosTecnicos()

                RellenarResumenDatosTecnicos()

                RellenarCheckBoxTiposDocumentoModificaciones()
                m_frm.ChangeDisplayMode(iMode)
                RellenarTituloDocumento()
                m_frm.ResumeLayout(True)

            End If
        Catch ex As LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub

    Friend Sub RefrescarMenuDatosEconomicos()
        Try
            If m_frm.Tag = "" Then

                ' Mirrors the technical refresh but reloads the economic slice; it also rebuilds
                ' the technical summary from the refreshed DataSet.
                m_oDocumento.DameDocumentoInfoDatosEconomicos(m_iIdExpediente, m_iIdDocumento, Me.m_dSetDocumento)
                m_frm.SuspendLayout()

                Dim iMode As Gui.DisplayModes
                iMode = m_frm.DisplayMode
                ComprobarMenuDatosEconomicos()

                RellenarResumenDatosTecnicos()

                m_frm.ChangeDisplayMode(iMode)
                RellenarTituloDocumento()
                m_frm.ResumeLayout(True)

            End If
        Catch ex As LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub

    Friend Sub RefrescarMenuRevisionAdm()

        Try
            If m_frm.Tag = "" Then

                ' No menu check follows this fetch; the display mode is reapplied straight away
                ' and only the title is rebuilt from the new data.
                m_oDocumento.DameDocumentoInfoRevsionAdm(m_iIdExpediente, m_iIdDocumento, m_dSetDocumento)
                m_frm.SuspendLayout()
                Dim iMode As Gui.DisplayModes
                iMode = m_frm.DisplayMode
                m_frm.ChangeDisplayMode(iMode)
                RellenarTituloDocumento()
                m_frm.ResumeLayout(True)

            End If
        Catch ex As LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub
    Friend Sub RefrescarListViewColegiados()


        Try
            If m_frm.Tag = "" Then

                m_oDocumento.DameDocumentoInfoColegiados(m_iIdExpediente, m_iIdDocumento, m_dSetDocumento)
                RellenarListViewColegiados()

            End If
        Catch ex As LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Event-handler signature that forwards to the parameterless Refrescar, letting it be wired to
    ''' control events; unlike the other refresh handlers it rethrows errors as LogSavedException
    ''' instead of swallowing them.
    ''' </summary>
    Friend Sub Refrescar(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Refrescar()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Menu colour follows the open-incidence count: a count above 0 gives red, while 0 or a
    ''' missing or empty count table gives the user's contextual label colour. With no Documento
    ''' table or no rows, the menu is left as it was.
    ''' </summary>
    Private Sub ComprobarMenuIncidencias()

        Try
            'Comprobamos el estado de las incidencias
            If Me.m_dSetDocumento.Tables("Documento") Is Nothing = False Then
                If (m_dSetDocumento.Tables("Documento").Rows.Count > 0) Then
                    If Me.m_dSetDocumento.Tables("NumIncidenciasAbiertasDocumento") Is Nothing = False AndAlso (Me.m_dSetDocumento.Tables("NumIncidenciasAbiertasDocumento").Rows.Count > 0) Then
                        If Me.m_dSetDocumento.Tables("NumIncidenciasAbiertasDocumento").Rows(0)("NumIncidenciasAbiertas") > 0 Then 'hay incidencias abiertas
                            m_frm.WinMenuSituacionesIncidencias.EnabledLinkColor = System.Drawing.Color.FromArgb(255, 0, 0)
                        Else
                            m_frm.WinMenuSituacionesIncidencias.EnabledLinkColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorMenuContextualLabel)
                        End If
                    Else
                        m_frm.WinMenuSituacionesIncidencias.EnabledLinkColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorMenuContextualLabel)
                    End If
                    ' The menu picture mirrors Documento_Pendiente_Modificacion in the first
                    ' Documento row, and the menu is enabled whenever that row exists.
                    If Me.m_dSetDocumento.Tables("Documento").Rows(0)("Documento_Pendiente_Modificacion") Then
                        m_frm.WinMenuSituacionesIncidencias.PictureVisible = True
                    Else
                        m_frm.WinMenuSituacionesIncidencias.PictureVisible = False
                    End If
                    m_frm.WinMenuSituacionesIncidencias.Enabled = True
                    m_frm.WinMenuSituacionesIncidencias.Refresh()
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub ComprobarMenuDatosTecnicos()

        Try
            If Me.m_dSetDocumento.Tables("Documento") Is Nothing = False Then
                If (m_dSetDocumento.Tables("Documento").Rows.Count > 0) Then
                    ' The picture on the datos técnicos menu mirrors
                    ' Documento_Baremacion_Confirmada; an empty or missing Documento table leaves
                    ' the menu unchanged.
                    If m_dSetDocumento.Tables("Documento").Rows(0)("Documento_Baremacion_Confirmada") Then
                        m_frm.WinMenuDatosTecnicos.PictureVisible = True
                        m_frm.WinMenuDatosTecnicos.Refresh()
                    Else
                        m_frm.WinMenuDatosTecnicos.PictureVisible = False
                        m_frm.WinMenuDatosTecnicos.Refresh()
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub ComprobarMenuDatosEconomicos()

        Try
            If Me.m_dSetDocumento.Tables("Documento") Is Nothing = False Then
                If (m_dSetDocumento.Tables("Documento").Rows.Count > 0) Then
                    If (m_dSetDocumento.Tables("Documento").Rows.Count > 0) Then
                        ' The picture on the conceptos económicos menu mirrors
                        ' Documento_Datos_Economicos_Confirmados in the first Documento row.
                        If m_dSetDocumento.Tables("Documento").Rows(0)("Documento_Datos_Economicos_Confirmados") Then
                            m_frm.WinMenuConceptosEconomicos.PictureVisible = True
                            m_frm.WinMenuConceptosEconomicos.Refresh()
                        Else
                            m_frm.WinMenuConceptosEconomicos.PictureVisible = False
                            m_frm.WinMenuConceptosEconomicos.Refresh()
                        End If
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub ComprobarMenuCFO()

        Try
            ' The whole check is skipped when TORNERA is set, so the CFO menus keep their
            ' current state.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' The CFO menu is hidden and tramitación disabled only when there is no Documento
                ' row or its title type is null. A non-null type that fails the test below leaves
                ' both controls as they were.
                If Me.m_dSetDocumento.Tables("Documento") IsNot Nothing AndAlso _
                    (m_dSetDocumento.Tables("Documento").Rows.Count > 0) AndAlso _
                    Not m_dSetDocumento.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo") Is System.DBNull.Value Then
                    ' The menu is shown for a final-works-certificate type as judged by
                    ' CompruebaEsDocumentoTipoCertificadoFinalObra, or for title type 95 or 103.
                    ' Tramitación is also enabled for every such type except 103.
                    If ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(Me.m_dSetDocumento.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo")) OrElse _
                                (Me.m_dSetDocumento.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo") = 95 Or Me.m_dSetDocumento.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo") = 103) Then
                        'Mostramos el menú
                        m_frm.WinMenuCFO.Visible = True
                        If Me.m_dSetDocumento.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo") <> 103 Then
                            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then m_frm.WinMenuCFOTramitacion.Enabled = True
                        End If
                    End If
                Else
                    m_frm.WinMenuCFO.Visible = False
                    If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then m_frm.WinMenuCFOTramitacion.Enabled = False
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows labelorigen with the text "Web" only when Id_Aplicacion_origen equals the Web origin
    ''' type, and clears and hides it for any other origin. A null origin, a missing row or TORNERA
    ''' being set leaves the label untouched.
    ''' </summary>
    Private Sub ComprobarAplicacionOrigen()

        Try
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                If Me.m_dSetDocumento.Tables("Documento") Is Nothing = False Then
                    If (m_dSetDocumento.Tables("Documento").Rows.Count > 0) Then
                        If Not m_dSetDocumento.Tables("Documento").Rows(0)("Id_Aplicacion_origen") Is System.DBNull.Value Then
                            If (m_dSetDocumento.Tables("Documento").Rows(0)("Id_Aplicacion_origen") = ComponentesDeServidor.Constantes.TiposAplicacionesOrigen.Web) Then
                                m_frm.labelorigen.Text = "Web"
                                m_frm.labelorigen.Visible = True
                            Else
                                m_frm.labelorigen.Text = ""
                                m_frm.labelorigen.Visible = False

                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The libro de órdenes menu is enabled only for title type 124 or 225. Any other type, a null
    ''' type or a missing Documento row disables it, and TORNERA being set leaves it as it is.
    ''' </summary>
    Private Sub ComprobarMenuLibroOrdenes()

        Try
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                If Me.m_dSetDocumento.Tables("Documento") Is Nothing = False AndAlso _
                    (m_dSetDocumento.Tables("Documento").Rows.Count > 0) AndAlso _
                    Not m_dSetDocumento.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo") Is System.DBNull.Value Then
                    If Me.m_dSetDocumento.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo") = 124 Or _
                        Me.m_dSetDocumento.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo") = 225 Then
                        m_frm.WinMenuLibroOrdenes.Enabled = True
                    Else
                        m_frm.WinMenuLibroOrdenes.Enabled = False

                    End If
                Else
                    m_frm.WinMenuLibroOrdenes.Enabled = False
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same rule as the libro de órdenes check, but it enables the libro de incidencias menu for
    ''' title type 125 or 224 only.
    ''' </summary>
    Private Sub ComprobarMenuLibroIncidencias()

        Try
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                If Me.m_dSetDocumento.Tables("Documento") Is Nothing = False AndAlso _
                    (m_dSetDocumento.Tables("Documento").Rows.Count > 0) AndAlso _
                    Not m_dSetDocumento.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo") Is System.DBNull.Value Then
                    If Me.m_dSetDocumento.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo") = 125 Or _
                        Me.m_dSetDocumento.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo") = 224 Then
                        m_frm.WinMenuLibroIncidencias.Enabled = True
                    Else
                        m_frm.WinMenuLibroIncidencias.Enabled = False

                    End If
                Else
                    m_frm.WinMenuLibroIncidencias.Enabled = False
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


End Class
