' Keeps the document form's "new document" and "modifications" check boxes consistent with each
' other and with the selected document title, and shows the authorizations recorded for the
' current document. The two Comprueba handlers read the title's flags from the cached
' Tipos_Documentos_Titulos table and show or hide the three modification sub-type boxes. Both act
' only while the shared m_bLanzarEvento flag is True, and they clear it around their own box
' changes so those changes do not re-run the checks. Every method logs unexpected errors remotely
' and rethrows them as LogSavedException; one that is already a LogSavedException is rethrown
' unchanged.
Imports System.Windows.Forms
Imports Generic.DataManager
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.RegistroDocumental.Constantes
Imports SolteVan.EvlaRex.RegistroDocumental.CrearModificarEncargante

Partial Public Class FormDocumentosCode

#Region "Uso interno"
    ''' <summary>
    ''' Members take implicit values from 0 upward in declaration order, so Viv is 0 and
    ''' PendienteEncs is 10; inserting or reordering members shifts every later position.
    ''' </summary>
    Private Enum iColumnsDatosTecnicos
        Viv
        Sup
        Pem
        HonFinales
        PrecioFinal
        HonReales
        Aportaciones
        Minutas
        Asemas
        PendienteCols
        PendienteEncs
    End Enum

    ''' <summary>
    ''' Implicit values run from 0 (id_Expediente) to 4 (Valor), matching member order.
    ''' </summary>
    Private Enum iColumnsAtributos
        id_Expediente
        id_Documento
        id_Atributo
        Nombre
        Valor
    End Enum

    'AnchoColumnas
    Private Enum iColumnsAtributosWidth
        ''' <summary>
        ''' Widths pair with iColumnsAtributos by member name: the three id columns get 0, Nombre 84
        ''' and Valor 42.
        ''' </summary>
        id_Expediente = 0
        id_Documento = 0
        id_Atributo = 0
        Nombre = 84
        Valor = 42
    End Enum

    ''' <summary>
    ''' Implicit positions run from 0 (id_Encargante) to 6 (Tipo_Organismo).
    ''' </summary>
    Private Enum ColumnasEncargantes
        id_Encargante
        id_representante
        Nif
        Nombre
        Porcentaje
        id_entidad
        Tipo_Organismo
    End Enum

    ''' <summary>
    ''' Friend and implicitly numbered, so code elsewhere in the assembly that indexes by these
    ''' members depends on this order (id_colegiado is 0, ids_funciones is 14).
    ''' </summary>
    Friend Enum ColumnasColegiados
        id_colegiado
        Nombre
        Funcionalidad
        Porcentaje
        Firma
        CodigoFuncion
        IdGestionCobro
        idEntidad
        id_Sociedad
        id_Tipo_Colegiado
        nif
        id_Expediente
        id_documento
        id_funcion
        ids_funciones
    End Enum

    ''' <summary>
    ''' Friend and implicitly numbered from id_Profesional (0) to funciones (13); reordering shifts
    ''' the positions other code uses.
    ''' </summary>
    Friend Enum ColumnasProfesionales
        id_Profesional
        Nif
        Tipo
        Id_Colegiado
        Nombre
        Porcentaje
        firma
        Tipo_Organismo
        id_expediente
        id_documento
        id_tipo
        idsfunciones
        funcion
        funciones
    End Enum

#End Region

    Public Delegate Sub FormShowEventHandler(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

    ''' <summary>
    ''' Keeps at least one of the two boxes checked, and when both are checked for a title with
    ''' fixed price or fixed difficulty, keeps "new document" and drops "modifications". Example:
    ''' the user clears "new document" while "modifications" is off, so a message appears and "new
    ''' document" is checked again.
    ''' </summary>
    Friend Sub CompruebaCheckNuevoDocumento()

        Try
            If m_bLanzarEvento = True Then

                If Me.m_frm.CheckBoxNuevoDocumento.Checked = False And
                   Me.m_frm.CheckBoxModificacions.Checked = False Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDebeSeleccionarTipoModificacionesDocumento"))

                    Me.m_frm.CheckBoxNuevoDocumento.Checked = True
                End If

                ' AndAlso short-circuits, so the cache lookup runs only when both boxes are
                ' checked.
                If Me.m_frm.CheckBoxNuevoDocumento.Checked = True AndAlso
                   Me.m_frm.CheckBoxModificacions.Checked = True AndAlso
                   bCompruebaPrecioFijoDificultadFijaSegunTipoDocumento() Then

                    m_frm.CheckBoxModificacions.Checked = False

                    ' We don't want the event to fire off because it will undo all of the conditions of our DoubleCheck
                    m_bLanzarEvento = False

                    OcultarCheckBoxesTipoModificaciones()

                    ' It's okay for the event to fire now, we've already done the operations we needed to do in the DoubleCheck
                    m_bLanzarEvento = True

                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Counterpart for the "modifications" box, and it also decides whether the sub-type boxes are
    ''' shown. Example: for a title with fixed price, checking "modifications" while "new document"
    ''' is on hides the sub-types and clears "new document". The result is that "modifications"
    ''' stays checked with no sub-type selected.
    ''' </summary>
    Friend Sub CompruebaCheckModificaciones()
        Try

            If m_bLanzarEvento = True Then
                ' Unlike the other handler, this branch also clears and hides the sub-type boxes,
                ' because "modifications" is off here.
                If Me.m_frm.CheckBoxNuevoDocumento.Checked = False And Me.m_frm.CheckBoxModificacions.Checked = False Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDebeSeleccionarTipoModificacionesDocumento"))
                    Me.m_frm.CheckBoxNuevoDocumento.Checked = True
                    OcultarCheckBoxesTipoModificaciones()

                End If

                ' Sub-types are offered only for titles without fixed price or difficulty. In
                ' every other case they are hidden with the flag cleared. The lookup can run again
                ' at the next condition, which means a second cache query.
                If Me.m_frm.CheckBoxModificacions.Checked = True AndAlso Not bCompruebaPrecioFijoDificultadFijaSegunTipoDocumento() Then
                    MostrarCheckBoxesTipoModificaciones()
                Else
                    m_bLanzarEvento = False
                    OcultarCheckBoxesTipoModificaciones()
                    m_bLanzarEvento = True
                End If

                ' Here it is "new document" that is dropped, so each handler keeps the box it
                ' handles.
                If Me.m_frm.CheckBoxNuevoDocumento.Checked = True AndAlso
                   Me.m_frm.CheckBoxModificacions.Checked = True AndAlso
                   bCompruebaPrecioFijoDificultadFijaSegunTipoDocumento() Then
                    m_frm.CheckBoxNuevoDocumento.Checked = False

                    ' We don't want the event to fire off because it will undo all of the conditions of our DoubleCheck
                    m_bLanzarEvento = False

                    OcultarCheckBoxesTipoModificaciones()

                    ' It's okay for the event to fire now, we've already done the operations we needed to do in the DoubleCheck
                    m_bLanzarEvento = True

                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Clears each sub-type box before hiding it, so no hidden box is left checked.
    ''' </summary>
    Private Sub OcultarCheckBoxesTipoModificaciones()
        Try
            Me.m_frm.CheckBoxCambiosEdif.Checked = False
            Me.m_frm.CheckBoxCambiosNonEdif.Checked = False
            Me.m_frm.CheckBoxAdicional.Checked = False
            Me.m_frm.CheckBoxAdicional.Visible = False
            Me.m_frm.CheckBoxCambiosEdif.Visible = False
            Me.m_frm.CheckBoxCambiosNonEdif.Visible = False
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Shows the sub-types with CambiosEdif preselected and the other two cleared, so one option is
    ''' always chosen when they appear.
    ''' </summary>
    Private Sub MostrarCheckBoxesTipoModificaciones()
        Try
            Me.m_frm.CheckBoxCambiosEdif.Checked = True
            Me.m_frm.CheckBoxAdicional.Checked = False
            Me.m_frm.CheckBoxCambiosNonEdif.Checked = False
            Me.m_frm.CheckBoxAdicional.Visible = True
            Me.m_frm.CheckBoxCambiosEdif.Visible = True
            Me.m_frm.CheckBoxCambiosNonEdif.Visible = True
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Returns True if the cached title table has a row for the current title with Precio_Fijo=1 or
    ''' Dificultad_Fija=1. Example: for title 7 the filter is "id_tipo_documento_titulo=7 and (
    ''' Precio_Fijo=1 or Dificultad_Fija=1) ".
    ''' </summary>
    Private Function bCompruebaPrecioFijoDificultadFijaSegunTipoDocumento()
        Dim oCache As CacheBDCliente = New CacheBDCliente
        Dim ds As DataSet = New DataSet
        Dim sWhere As String
        Dim bEncontrado As Boolean

        Try
            ' Any lookup failure is caught here: an error message is shown and the method returns
            ' False, so callers treat the title as having no fixed values.
            Try
                Dim iIdTitulo As Integer
                ' Uses the combo selection when there is one and otherwise falls back to the
                ' form's stored title id; the implicit conversion to Integer fails into the inner
                ' catch if the value is not numeric.
                If Me.m_frm.comboTitulo.SelectedValue IsNot Nothing Then
                    iIdTitulo = Me.m_frm.comboTitulo.SelectedValue
                Else
                    iIdTitulo = m_frm.IdTituloDocumento
                End If

                sWhere = "id_tipo_documento_titulo=" & iIdTitulo.ToString & " and ( Precio_Fijo=1 or Dificultad_Fija=1) "
                If oCache.DameTabla(ds, "Tipos_Documentos_Titulos", sWhere).Rows.Count > 0 Then
                    bEncontrado = True
                End If

            Catch ex As Exception
                ' The wording of the message depends on the TORNERA setting.
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageFaltanTipos"))
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageFaltanTiposCX"))
                End If
            End Try
            Return bEncontrado

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs on every exit path, including the early Return inside the Try.
            oCache = Nothing
        End Try

    End Function



    ''' <summary>
    ''' Same lookup and fallback as the fixed-price check, but it tests Solo_Modificados=1 and
    ''' returns True only when such a row exists. Failures show the missing-types message and yield
    ''' False.
    ''' </summary>
    Private Function bTrabajoSoloModificaciones() As Boolean
        Dim oCache As CacheBDCliente = New CacheBDCliente
        Dim ds As DataSet = New DataSet
        Dim sWhere As String
        Dim bEncontrado As Boolean

        Try
            Try

                Dim iIdTitulo As Integer
                If Me.m_frm.comboTitulo.SelectedValue IsNot Nothing Then
                    iIdTitulo = Me.m_frm.comboTitulo.SelectedValue
                Else
                    iIdTitulo = m_frm.IdTituloDocumento
                End If

                sWhere = "id_tipo_documento_titulo=" & iIdTitulo.ToString & " and ( Solo_Modificados=1) "
                If oCache.DameTabla(ds, "Tipos_Documentos_Titulos", sWhere).Rows.Count > 0 Then
                    bEncontrado = True
                End If
            Catch ex As Exception
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageFaltanTipos"))
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageFaltanTiposCX"))
                End If
            End Try
            Return bEncontrado

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Loads the authorizations for m_iIdExpediente and m_iIdDocumento. When there is no data set,
    ''' no table, or an empty first table, it only shows a message and returns. Otherwise it lists
    ''' the first table in a selection dialog.
    ''' </summary>
    Friend Sub VerAutorizacionesEnvioAdministracion()
        Try
            Try
                Dim oDocument As New Documento
                Dim dsAutorizaciones = oDocument.GetAutorizacionesDocumento(m_iIdExpediente, m_iIdDocumento)
                If dsAutorizaciones Is Nothing OrElse dsAutorizaciones.Tables.Count = 0 OrElse dsAutorizaciones.Tables(0).Rows.Count = 0 Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoSinAutorizaciones"))
                    Exit Sub
                End If
                Dim sTitulo = ResourcesPool.GetString("TextMessageColegiadosAutorizanDocumento")
                ' The dialog's selection values come from the Autorizacion column, which is itself
                ' hidden along with the ids and the modification date, and Cancel is disabled.
                ' Nothing the dialog returns is read afterwards.
                Dim frmautoriz As New FormSeleccionElementos(dsAutorizaciones.Tables(0), New Boolean() {True}, sTitulo, {"Autorizado"})
                frmautoriz.Width = 550
                frmautoriz.ColumnasOcultas = {"Id_Expediente", "Id_Documento", "Autorizacion", "Ultima_Modificacion_Fecha"}
                frmautoriz.SeleccionElementosPorTabla = True
                frmautoriz.NombresColumnasValoresSeleccion = {"Autorizacion"}
                frmautoriz.DisabledButtonCancelar = True
                frmautoriz.ChangeLanguage(ResourcesPool.Manager)
                frmautoriz.ShowDialog()
                ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
                ' here explicitly.
                frmautoriz.Dispose()

            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        Finally
        End Try
    End Sub

#Region "Tortafen"
    ''' <summary>
    ''' Returns True when the given thematic group's root group in
    ''' Tipos_Wizard_Grupos_Raiz_Tematicos is Obras. A group id of zero or less returns False
    ''' without reading the cache. A group with no matching row, or an id too large for CByte,
    ''' throws, and the error is logged and rethrown as LogSavedException.
    ''' </summary>
    Private Function CompruebaEsDocumentoTipoObras(ByVal iIdGrupoTematico As SolteVan.ComponentesDeServidor.Constantes.tiposGrupostematicos) As Boolean
        Dim bEnc As Boolean
        Dim ds As DataSet = New DataSet
        Dim wcacheDB As CacheBDCliente = New CacheBDCliente

        Try
            If iIdGrupoTematico > 0 Then
                wcacheDB.DameTabla(ds, "Tipos_Wizard_Grupos_Raiz_Tematicos")

                ' Only the first row matching the group id is checked, and its id_tipo_grupo_raiz
                ' is compared with the Obras value.
                If (ds.Tables("Tipos_Wizard_Grupos_Raiz_Tematicos").Select("Id_tipo_grupo_tematico=" & CByte(iIdGrupoTematico))(0)("id_tipo_grupo_raiz")) = SolteVan.ComponentesDeServidor.Constantes.tiposGruposRaiz.Obras Then
                    bEnc = True
                End If

            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            wcacheDB = Nothing
            ds = Nothing
        End Try

        Return bEnc
    End Function
#End Region

End Class
