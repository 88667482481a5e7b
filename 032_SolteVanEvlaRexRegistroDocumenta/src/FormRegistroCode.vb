' Code behind a document-registry entry form, driving its controls from data returned by the
' SecreRegistro server component. On load it fills m_dSetTipos with lookup tables in the current
' language and binds them to the combo boxes. When the form's IdNumeroRegistro is not -1, it also
' loads that entry into m_dSetRegistro and copies its fields into the controls; -1 marks a new,
' unsaved entry. Menu and button handlers switch between view and edit modes, and Aceptar either
' creates the entry, adopting the server's new id, or sends an update when any field differs from
' the loaded row. Each method passes a LogSavedException on unchanged and logs any other exception
' remotely before throwing a new LogSavedException.
Option Explicit On 

Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Gui.Forms
Imports Gui


Imports SolteVan.Arquitectos
Imports SolteVan.Avisos.ClientEntity
Imports SolteVan.Avisos.Forms

''' <summary>
''' Works on the controls of one FormRegistro instance, so every method other than the constructor
''' expects the form reference to be set.
''' </summary>
Public Class FormRegistroCode

#Region "Declaraciones"
    ''' <summary>
    ''' The form whose controls are read and written everywhere; WinButtonCancelar_Click sets it to
    ''' Nothing after closing a new entry's form, so no handler should run after that.
    ''' </summary>
    Private m_frmMeFormRegistro As FormRegistro

    ''' <summary>
    ''' The loaded entry, read as the first row of its first table; Nothing means no entry is
    ''' loaded, which LimpiarVariables sets and GuardarCambios checks.
    ''' </summary>
    Private m_dSetRegistro As DataSet
    ''' <summary>
    ''' Rebuilt as a brand-new DataSet on every call to CargarTablasTipos; its tables are found by
    ''' name through the constants below, so those names have to match the names of the tables the
    ''' server returns.
    ''' </summary>
    Friend m_dSetTipos As DataSet

    Private Const TIPOS_GRUPOS As String = "TIPOS_SECRE_Registro_Grupos"
    Private Const TIPOS_DOCUMENTOS As String = "TIPOS_SECRE_Documentos"
    Private Const TIPOS_DIRECCIONES As String = "TIPOS_SECRE_Remitentes_Destinos"
    Private Const TIPOS_DEPARTAMENTOS As String = "TIPOS_SECRE_Empleados_Departamentos"
    ''' <summary>
    ''' Used only as the name given to the DataSet created in CargarDataSetRegistro.
    ''' </summary>
    Private Const TABLA_REGISTRO As String = "SECRE_Registro"
    Private Const TABLA_ENTRADA_SALIDA As String = "TIPOS_SECRE_Registro_Grupos_ES"
    Private Const TIPOS_DELEGACIONES As String = "DATOS_ENTIDADES_Colegios_Delegaciones"
    Private Const TABLA_EMPLEADOS As String = "Empleados"

    ''' <summary>
    ''' Column names used to read the entry row; CAMPO_ID_GRUPO and CAMPO_ID_REGISTRO_GRUPO hold the
    ''' same column name and are used interchangeably.
    ''' </summary>
    Private Const CAMPO_ID_GRUPO As String = "Id_Registro_Grupo"
    Private Const CAMPO_ID_DOCUMENTO As String = "Id_Tipo_Documento"
    Private Const CAMPO_ID_REMITENTE_DESTINO As String = "Id"
    Private Const CAMPO_ID_REGISTRO As String = "Id_Registro"
    Private Const CAMPO_ID_REGISTRO_GRUPO As String = "Id_Registro_Grupo"
    Private Const CAMPO_ID_DEPARTAMENTO As String = "Id_Departamento"
    Private Const CAMPO_FECHA As String = "Fecha"
    Private Const CAMPO_DELEGACION As String = "Id_Delegacion"
    Private Const CAMPO_REVISION As String = "Revision"
    Private Const CAMPO_PROCEDENCIA_DESTINO As String = "Procedencia_Destino"
    Private Const CAMPO_REMITENTE_DESTINATARIO As String = "Remitente_Destinatario"
    Private Const CAMPO_EXTRACTO As String = "Extracto"
    Private Const CAMPO_CONTESTA As String = "Contesta"
    Private Const CAMPO_ES_ULTIMA_REVISION As String = "EsUltimaRevision"
    Private Const CAMPO_REMITENTE_DESTINATARIO_INTERNO As String = "Remitente_Destinatario_Interno"
    Private Const CAMPO_ULTIMO_USUARIO As String = "Ultima_Modificacion_Usuario"
    Private Const CAMPO_ENTRADA_SALIDA As String = "Entrada_Salida"

#End Region

#Region "Constructores"
    ''' <summary>
    ''' Only keeps the form reference; ByRef makes no difference because the argument is not
    ''' reassigned.
    ''' </summary>
    Public Sub New(ByRef frmFormRegistro As FormRegistro)
        Try
            m_frmMeFormRegistro = frmFormRegistro

        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Eventos Nuevos"

    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)


#End Region

#Region "Codigo Modificado de Windows Form Designer"

#End Region

#Region "SAMPLE GENERATED Regions"
#Region "Region del método cargaros eventos entre la interfaz de usuario y los objetos de negocio"
    ''' <summary>
    ''' Load order matters: lookup tables must exist before the combos are bound, and the combos
    ''' must be bound before the entry is loaded, because entry values are assigned through
    ''' SelectedValue and only match once a ValueMember is set.
    ''' </summary>
    Friend Sub FormRegistro_Load()

        Try
            'Carga DataSets
            CargarTablasTipos()
            'Rellenar Combos
            RellenarCombos()

            ' An existing entry opens read-only, in view mode with the panel disabled; a new one
            ' opens ready for input.
            If m_frmMeFormRegistro.IdNumeroRegistro <> -1 Then
                CargarDataSetRegistro()
                CargarDataSetRegistroEnControles()

                m_frmMeFormRegistro.SuspendLayout()
                m_frmMeFormRegistro.ChangeDisplayMode(Gui.DisplayModes.View)
                m_frmMeFormRegistro.WinRoundPanel1.Enabled = False
            Else
                m_frmMeFormRegistro.ChangeDisplayMode(Gui.DisplayModes.Edit)
                m_frmMeFormRegistro.WinRoundPanel1.Enabled = True

                ' The number boxes stay read-only even in edit mode because the id comes from the
                ' server when a new entry is saved.
                m_frmMeFormRegistro.textNumero.ChangeDisplayMode(Gui.DisplayModes.View)
                m_frmMeFormRegistro.textNumeroReg.ChangeDisplayMode(Gui.DisplayModes.View)
            End If

        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

#End Region
#End Region

#Region "Metodos generados del proyecto"

    ''' <summary>
    ''' Switches an already loaded entry to edit mode; a new entry (id -1) is already editable, so
    ''' the menu only reports an error for it.
    ''' </summary>
    Friend Sub MenuEditarDatos()
        Try

            If m_frmMeFormRegistro.IdNumeroRegistro <> -1 Then
                m_frmMeFormRegistro.SuspendLayout()
                m_frmMeFormRegistro.ChangeDisplayMode(Gui.DisplayModes.Edit)
                ' The extract box is switched separately, both here and when returning to view
                ' mode, so it gets the same mode as the rest of the form.
                m_frmMeFormRegistro.textExtracto.ChangeDisplayMode(Gui.DisplayModes.Edit)

                m_frmMeFormRegistro.textNumero.ChangeDisplayMode(Gui.DisplayModes.View)
                m_frmMeFormRegistro.textNumeroReg.ChangeDisplayMode(Gui.DisplayModes.View)

                m_frmMeFormRegistro.ResumeLayout()
                m_frmMeFormRegistro.WinRoundPanel1.Enabled = True
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("MSG_CONDICION_EDITAR"))
            End If

        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Opens the group maintenance dialog modally; because the dialog may have changed the groups
    ''' table, all lookup tables are reloaded afterwards and the group combo is rebound, showing
    ''' column 9 and keyed on column 0.
    ''' </summary>
    Friend Sub MenuEditarGrupos()
        ' Load form FormabmGrupos to edit table
        Dim frm As FormABMGruposSecreRegistro

        Try
            frm = New FormABMGruposSecreRegistro
            frm.ChangeLanguage(ResourcesPool.Manager)
            frm.ApplyStyle(Constantes.oEstilo)
            frm.ShowDialog()

            'Recargar Tablas
            CargarTablasTipos()

            CargarCombo(m_frmMeFormRegistro.comboGrupoReg, TIPOS_GRUPOS, 9)

        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs even when the dialog or the reload throws, so the dialog is always disposed.
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same steps as MenuEditarGrupos for the senders and recipients table, rebinding only
    ''' comboDestinatario to display column 8.
    ''' </summary>
    Friend Sub MenuEditarRemitentesDestinos()
        ' Load form FormabmGrupos to edit table
        Dim frm As FormABMRemitDestSecre
        Try
            frm = New FormABMRemitDestSecre
            frm.ChangeLanguage(ResourcesPool.Manager)
            frm.ApplyStyle(Constantes.oEstilo)
            frm.ShowDialog()

            'Recargar Tablas
            CargarTablasTipos()

            CargarCombo(m_frmMeFormRegistro.comboDestinatario, TIPOS_DIRECCIONES, 8)

        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same steps as MenuEditarGrupos for the document types table, rebinding only comboCalseDocReg
    ''' to display column 8.
    ''' </summary>
    Friend Sub MenuEditarDocumentos()
        ' Load form FormabmGrupos to edit table
        Dim frm As FormABMDocumentosSecre
        Try
            frm = New FormABMDocumentosSecre
            frm.ChangeLanguage(ResourcesPool.Manager)
            frm.ApplyStyle(Constantes.oEstilo)
            frm.ShowDialog()

            'Recargar Tablas
            CargarTablasTipos()

            CargarCombo(m_frmMeFormRegistro.comboCalseDocReg, TIPOS_DOCUMENTOS, 8)

        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same steps as MenuEditarGrupos for the departments table, rebinding comboDeptReg to display
    ''' column 8; comboDestInt, which is also bound to departments, is not rebound here.
    ''' </summary>
    Friend Sub MenuEditarDepartamentos()
        ' Load form FormabmGrupos to edit table
        Dim frm As FormABMDepartamentosSecre

        Try
            frm = New FormABMDepartamentosSecre
            frm.ChangeLanguage(ResourcesPool.Manager)
            frm.ApplyStyle(Constantes.oEstilo)
            frm.ShowDialog()

            'Recargar Tablas
            CargarTablasTipos()

            CargarCombo(m_frmMeFormRegistro.comboDeptReg, TIPOS_DEPARTAMENTOS, 8)

        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Resets the form for a new entry: LimpiarControles sets the id to -1 and enables editing, and
    ''' LimpiarVariables drops the loaded entry so that nothing left over from the previous one is
    ''' compared or restored.
    ''' </summary>
    Friend Sub MenuNuevo()

        Try
            LimpiarControles()
            LimpiarVariables()
            m_frmMeFormRegistro.textNumero.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmMeFormRegistro.textNumeroReg.ChangeDisplayMode(Gui.DisplayModes.View)
        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Both branches validate first and stay in edit mode when validation fails; after a successful
    ''' save the form returns to view mode with the panel disabled.
    ''' </summary>
    Friend Sub WinButtonAceptar_Click()

        Try
            If m_frmMeFormRegistro.IdNumeroRegistro <> -1 Then
                If ComprobarCamposObligatorios() = True Then

                    GuardarCambios()

                    m_frmMeFormRegistro.SuspendLayout()
                    m_frmMeFormRegistro.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormRegistro.textExtracto.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormRegistro.ResumeLayout()
                    m_frmMeFormRegistro.WinRoundPanel1.Enabled = False
                End If
            Else

                If ComprobarCamposObligatorios() = True Then

                    ' Sets IdNumeroRegistro from the server's reply, so the next Aceptar on this
                    ' form takes the update branch above.
                    GuardarNuevoRegistro()

                    m_frmMeFormRegistro.SuspendLayout()
                    m_frmMeFormRegistro.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormRegistro.textExtracto.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormRegistro.ResumeLayout()
                    m_frmMeFormRegistro.WinRoundPanel1.Enabled = False
                End If
            End If


        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Shows the labels for an incoming ("E") or outgoing ("S") entry according to the
    ''' Entrada_Salida value of the selected group; any other value leaves the labels as they are.
    ''' </summary>
    Friend Sub comboGrupoReg_SelectedValueChanged()
        Dim foundRows As DataRow()
        Try

            m_frmMeFormRegistro.SuspendLayout()
            ' The filter is built by concatenation, e.g. a SelectedValue of 4 gives
            ' "Id_Registro_Grupo=4"; when no row matches, foundRows(0) throws, and that is logged
            ' and rethrown as LogSavedException.
            foundRows = m_dSetTipos.Tables(TABLA_ENTRADA_SALIDA).Select("Id_Registro_Grupo=" & m_frmMeFormRegistro.comboGrupoReg.SelectedValue)
            Select Case foundRows(0).Item(CAMPO_ENTRADA_SALIDA)
                Case "E"
                    m_frmMeFormRegistro.labelContestadoPor.Visible = True
                    m_frmMeFormRegistro.labelContestadoa.Visible = False
                    m_frmMeFormRegistro.labelProcedencia.Visible = True
                    m_frmMeFormRegistro.labelDestino.Visible = False
                    m_frmMeFormRegistro.labelRemitente.Visible = True
                    m_frmMeFormRegistro.labelDestinatario.Visible = False
                    m_frmMeFormRegistro.labelProcInt.Visible = True
                    m_frmMeFormRegistro.labelDestInt.Visible = False
                Case "S"
                    m_frmMeFormRegistro.labelContestadoPor.Visible = False
                    m_frmMeFormRegistro.labelContestadoa.Visible = True
                    m_frmMeFormRegistro.labelProcedencia.Visible = False
                    m_frmMeFormRegistro.labelDestino.Visible = True
                    m_frmMeFormRegistro.labelRemitente.Visible = False
                    m_frmMeFormRegistro.labelDestinatario.Visible = True
                    m_frmMeFormRegistro.labelProcInt.Visible = False
                    m_frmMeFormRegistro.labelDestInt.Visible = True
            End Select

            m_frmMeFormRegistro.ResumeLayout()


        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Cancelling an existing entry discards the edits by copying the stored row back into the
    ''' controls; cancelling a new entry closes and disposes the whole form.
    ''' </summary>
    Friend Sub WinButtonCancelar_Click()
        Try
            'se debe refrescar el estado de los campos
            If m_frmMeFormRegistro.IdNumeroRegistro <> -1 Then

                ' Relies on m_dSetRegistro being loaded, which Load does for existing entries and
                ' GuardarNuevoRegistro does after creating one.
                CargarDataSetRegistroEnControles()

                m_frmMeFormRegistro.SuspendLayout()
                m_frmMeFormRegistro.ChangeDisplayMode(Gui.DisplayModes.View)
                m_frmMeFormRegistro.textExtracto.ChangeDisplayMode(Gui.DisplayModes.View)
                m_frmMeFormRegistro.ResumeLayout()
                m_frmMeFormRegistro.WinRoundPanel1.Enabled = False
            Else
                m_frmMeFormRegistro.Close()
                m_frmMeFormRegistro.Dispose()
                ' From here on the class has no form, so no other method should be called.
                m_frmMeFormRegistro = Nothing
            End If
        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Reloads the lookup tables in ResourcesPool.ActualLanguage and rebinds every combo; the
    ''' loaded entry itself is not reloaded.
    ''' </summary>
    Friend Sub ChangeLanguage()
        Try
            CargarTablasTipos()
            RellenarCombos()

        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Metodos De Eventos De Servidor"


#End Region

#Region "Métodos Auxiliares"

    ''' <summary>
    ''' Builds m_dSetTipos from six server tables: four language-dependent lookup tables, the group
    ''' entrada/salida table, and the employees table.
    ''' </summary>
    Private Sub CargarTablasTipos()
        Dim Secre As SolteVan.ComponentesDeServidor.RegistroDocumental.SecreRegistro

        Try

            Secre = New SolteVan.ComponentesDeServidor.RegistroDocumental.SecreRegistro

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Se OBTIENE una tabla TIPO conforme a un identificador y el siguiente idioma
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            m_dSetTipos = New DataSet

            ' Each call passes the table name, its key column and the current language, and the
            ' returned table is added under the name the server gives it.
            m_dSetTipos.Tables.Add(Secre.DameTablaTiposconIdioma(TIPOS_DEPARTAMENTOS, CAMPO_ID_DEPARTAMENTO, ResourcesPool.ActualLanguage))
            m_dSetTipos.Tables.Add(Secre.DameTablaTiposconIdioma(TIPOS_DIRECCIONES, CAMPO_ID_REMITENTE_DESTINO, ResourcesPool.ActualLanguage))
            m_dSetTipos.Tables.Add(Secre.DameTablaTiposconIdioma(TIPOS_DOCUMENTOS, CAMPO_ID_DOCUMENTO, ResourcesPool.ActualLanguage))
            m_dSetTipos.Tables.Add(Secre.DameTablaTiposconIdioma(TIPOS_GRUPOS, CAMPO_ID_GRUPO, ResourcesPool.ActualLanguage))

            m_dSetTipos.Tables.Add(Secre.DametablaEntradaSalida())

            m_dSetTipos.Tables.Add(Secre.DameEmpleados(TABLA_EMPLEADOS))

        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Only releases the local reference; the server component is not disposed.
            If Not Secre Is Nothing Then
                Secre = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fetches one entry for the user's delegation, using the form's IdNumeroRegistro and
    ''' NumeroRevision as the key.
    ''' </summary>
    Private Sub CargarDataSetRegistro()
        Dim Secre As SolteVan.ComponentesDeServidor.RegistroDocumental.SecreRegistro

        Try

            'Asignar Documentos
            Secre = New SolteVan.ComponentesDeServidor.RegistroDocumental.SecreRegistro

            ' The returned DataSet replaces the empty one just created, so m_dSetRegistro ends up
            ' holding whatever the server component returns.
            m_dSetRegistro = New DataSet(TABLA_REGISTRO)
            m_dSetRegistro = Secre.DameDatosEntradaRegistro(EstadoDeUsuario.CodigoDelegacion, m_frmMeFormRegistro.IdNumeroRegistro, m_frmMeFormRegistro.NumeroRevision)

        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not Secre Is Nothing Then
                Secre = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Copies the first row of the loaded entry into the controls, substituting defaults for null
    ''' columns: empty text, SelectedValue 0, the current date and time, revision 0, and
    ''' last-revision checked; an empty result makes Rows(0) throw, which is logged and rethrown.
    ''' </summary>
    Private Sub CargarDataSetRegistroEnControles()
        Dim Rw As DataRow
        Dim fila() As DataRow

        Try

            Rw = m_dSetRegistro.Tables(0).Rows(0)
            'carga el Id 
            If Not IsDBNull(Rw(CAMPO_ID_REGISTRO)) Then
                m_frmMeFormRegistro.textNumeroReg.Text = CStr(Rw(CAMPO_ID_REGISTRO))
            Else
                m_frmMeFormRegistro.textNumeroReg.Text = ""
            End If

            If Not IsDBNull(Rw(CAMPO_ID_GRUPO)) Then
                ' Assigning SelectedValue selects the bound row whose column 0 equals the stored
                ' id, since RellenarCombos uses column 0 as ValueMember.
                m_frmMeFormRegistro.comboGrupoReg.SelectedValue = Rw(CAMPO_ID_GRUPO)
            Else
                ' 0 stands for no selection; ComprobarCamposObligatorios rejects a group value of
                ' 0.
                m_frmMeFormRegistro.comboGrupoReg.SelectedValue = 0
            End If

            If Not IsDBNull(Rw(CAMPO_ID_DEPARTAMENTO)) Then
                m_frmMeFormRegistro.comboDeptReg.SelectedValue = Rw(CAMPO_ID_DEPARTAMENTO)
            Else
                m_frmMeFormRegistro.comboDeptReg.SelectedValue = 0
            End If

            If Not IsDBNull(Rw(CAMPO_ID_DOCUMENTO)) Then
                m_frmMeFormRegistro.comboCalseDocReg.SelectedValue = Rw(CAMPO_ID_DOCUMENTO)
            Else
                m_frmMeFormRegistro.comboCalseDocReg.SelectedValue = 0
            End If

            If Not IsDBNull(Rw(CAMPO_FECHA)) Then
                m_frmMeFormRegistro.dtPickerFechaEntrada.Value = CDate(Rw(CAMPO_FECHA))
            Else
                m_frmMeFormRegistro.dtPickerFechaEntrada.Value = Now()
            End If

            If Not IsDBNull(Rw(CAMPO_REVISION)) Then
                m_frmMeFormRegistro.nupdownRevision.Value = CDec(Rw(CAMPO_REVISION))
            Else
                m_frmMeFormRegistro.nupdownRevision.Value = CDec(0)
            End If

            If Not IsDBNull(Rw(CAMPO_PROCEDENCIA_DESTINO)) Then
                m_frmMeFormRegistro.textProcDest.Text = CStr(Rw(CAMPO_PROCEDENCIA_DESTINO))
            Else
                m_frmMeFormRegistro.textProcDest.Text = ""
            End If

            If Not IsDBNull(Rw(CAMPO_REMITENTE_DESTINATARIO)) Then
                ' Sender or recipient goes into the combo's Text rather than SelectedValue, so the
                ' stored value is plain text and need not match a list item.
                m_frmMeFormRegistro.comboDestinatario.Text = CStr(Rw(CAMPO_REMITENTE_DESTINATARIO))
            Else
                m_frmMeFormRegistro.comboDestinatario.Text = ""
            End If

            If Not IsDBNull(Rw(CAMPO_EXTRACTO)) Then
                m_frmMeFormRegistro.textExtracto.Text = CStr(Rw(CAMPO_EXTRACTO))
            Else
                m_frmMeFormRegistro.textExtracto.Text = ""
            End If

            ' Null clears the employee combo and a non-blank value is shown; a blank or
            ' whitespace-only value, e.g. "  ", leaves whatever text the combo already had.
            If IsDBNull(Rw(CAMPO_CONTESTA)) OrElse Not String.Equals(Trim(CStr(Rw(CAMPO_CONTESTA))), "") Then
                If Not IsDBNull(Rw(CAMPO_CONTESTA)) Then
                    m_frmMeFormRegistro.comboEmpleado.Text = CStr(Rw(CAMPO_CONTESTA))
                Else
                    m_frmMeFormRegistro.comboEmpleado.Text = ""
                End If
            End If

            ' Sets the revision again with the same rule as above, so the result is the same
            ' value.
            If Not IsDBNull(Rw(CAMPO_REVISION)) Then
                m_frmMeFormRegistro.nupdownRevision.Value = CDec(Rw(CAMPO_REVISION))
            Else
                m_frmMeFormRegistro.nupdownRevision.Value = CDec(0)
            End If

            If Not IsDBNull(Rw(CAMPO_ES_ULTIMA_REVISION)) Then
                m_frmMeFormRegistro.checkEsUltimaRevision.Checked = CBool(Rw(CAMPO_ES_ULTIMA_REVISION))
            Else
                ' A null flag defaults to checked here, whereas LimpiarControles unchecks it for a
                ' new entry.
                m_frmMeFormRegistro.checkEsUltimaRevision.Checked = True
            End If

            If Not IsDBNull(Rw(CAMPO_REMITENTE_DESTINATARIO_INTERNO)) Then
                m_frmMeFormRegistro.comboDestInt.SelectedValue = Rw(CAMPO_REMITENTE_DESTINATARIO_INTERNO)
            Else
                m_frmMeFormRegistro.comboDestInt.SelectedValue = 0
            End If

        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not Rw Is Nothing Then
                Rw = Nothing
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Rebinds one combo to a named table from m_dSetTipos, showing column iColumna and using
    ''' column 0 as the value, e.g. iColumna 9 for the groups table and 8 for the others.
    ''' </summary>
    Private Sub CargarCombo(ByRef combo As WinComboBox, ByVal sdTable As String, ByVal iColumna As Integer)
        Try
            With combo

                ' Carga las tuplas del dataset 
                'Dado que existe problema con el borrado y limpiado de las tuplas , se resuelve con estas dos instrucciones
                .DataSource = Nothing
                .Items.Clear()

                'Rellenar los combos
                .DataSource = m_dSetTipos.Tables(sdTable)
                .DisplayMember = m_dSetTipos.Tables(sdTable).Columns(iColumna).ColumnName
                .ValueMember = m_dSetTipos.Tables(sdTable).Columns(0).ColumnName
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Binds all six combos at once, using the same unbind, clear and rebind sequence as
    ''' CargarCombo.
    ''' </summary>
    Private Sub RellenarCombos()
        Try
            With m_frmMeFormRegistro
                'Rellena el combo Tipo de Documento
                'Dado que existe problema con el borrado y limpiado de las tuplas , se resuelve con estas dos instrucciones
                .comboCalseDocReg.DataSource = Nothing
                .comboCalseDocReg.Items.Clear()
                .comboCalseDocReg.DataSource = m_dSetTipos.Tables(TIPOS_DOCUMENTOS)
                ' Every lookup table uses column 0 as the key; column 8 is the display text for
                ' documents, departments and senders, and column 9 for groups.
                .comboCalseDocReg.DisplayMember = m_dSetTipos.Tables(TIPOS_DOCUMENTOS).Columns(8).ColumnName
                .comboCalseDocReg.ValueMember = m_dSetTipos.Tables(TIPOS_DOCUMENTOS).Columns(0).ColumnName

                'Rellena el combo Departmento
                .comboDeptReg.DataSource = Nothing
                .comboDeptReg.Items.Clear()
                .comboDeptReg.DataSource = m_dSetTipos.Tables(TIPOS_DEPARTAMENTOS)
                .comboDeptReg.DisplayMember = m_dSetTipos.Tables(TIPOS_DEPARTAMENTOS).Columns(8).ColumnName
                .comboDeptReg.ValueMember = m_dSetTipos.Tables(TIPOS_DEPARTAMENTOS).Columns(0).ColumnName

                'Rellena el combo Interno
                .comboDestInt.DataSource = Nothing
                .comboDestInt.Items.Clear()
                ' comboDestInt and comboDeptReg are bound to the same departments table object.
                .comboDestInt.DataSource = m_dSetTipos.Tables(TIPOS_DEPARTAMENTOS)
                .comboDestInt.DisplayMember = m_dSetTipos.Tables(TIPOS_DEPARTAMENTOS).Columns(8).ColumnName
                .comboDestInt.ValueMember = m_dSetTipos.Tables(TIPOS_DEPARTAMENTOS).Columns(0).ColumnName

                .comboGrupoReg.DataSource = Nothing
                .comboGrupoReg.Items.Clear()
                .comboGrupoReg.DataSource = m_dSetTipos.Tables(TIPOS_GRUPOS)
                .comboGrupoReg.DisplayMember = m_dSetTipos.Tables(TIPOS_GRUPOS).Columns(9).ColumnName
                .comboGrupoReg.ValueMember = m_dSetTipos.Tables(TIPOS_GRUPOS).Columns(0).ColumnName

                .comboEmpleado.DataSource = Nothing
                .comboEmpleado.Items.Clear()
                .comboEmpleado.DataSource = m_dSetTipos.Tables(TABLA_EMPLEADOS)
                ' Employees display column 1; GuardarCambios and the server calls send this
                ' combo's Text, not its value.
                .comboEmpleado.DisplayMember = m_dSetTipos.Tables(TABLA_EMPLEADOS).Columns(1).ColumnName
                .comboEmpleado.ValueMember = m_dSetTipos.Tables(TABLA_EMPLEADOS).Columns(0).ColumnName

                .comboDestinatario.DataSource = Nothing
                .comboDestinatario.Items.Clear()
                .comboDestinatario.DataSource = m_dSetTipos.Tables(TIPOS_DIRECCIONES)
                .comboDestinatario.DisplayMember = m_dSetTipos.Tables(TIPOS_DIRECCIONES).Columns(8).ColumnName
                .comboDestinatario.ValueMember = m_dSetTipos.Tables(TIPOS_DIRECCIONES).Columns(0).ColumnName
            End With
            

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Compares every editable control with the loaded row, setting one flag for any difference,
    ''' and sends all values to the server only when something changed.
    ''' </summary>
    Private Sub GuardarCambios()
        Dim bHaHabidoCambios As Boolean
        Dim oRow As DataRow

        Try

            Dim Secre As New SolteVan.ComponentesDeServidor.RegistroDocumental.SecreRegistro

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Primero debemos comprobar que haya habido algún cambio en el formulario
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Si habido algún cambio se actualiza la tabla SECR_Registros "Entrada_Salida"
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            If m_dSetRegistro Is Nothing Then
                ' No se ha cargado una entrada de registro

                ' Cargamos los datos del registro conforme a los datos del formulario 
                CargarDataSetRegistro()
                CargarDataSetRegistroEnControles()
            End If

            oRow = m_dSetRegistro.Tables(0).Rows(0)

            ' Free-text fields, including the two text-based combos, are compared as trimmed text
            ' against the stored value.
            HaHabidocambioEnTextBox(bHaHabidoCambios, m_frmMeFormRegistro.textProcDest, oRow, CAMPO_PROCEDENCIA_DESTINO)
            HaHabidocambioEnTextBox(bHaHabidoCambios, m_frmMeFormRegistro.comboDestinatario, oRow, CAMPO_REMITENTE_DESTINATARIO)
            HaHabidocambioEnTextBox(bHaHabidoCambios, m_frmMeFormRegistro.comboEmpleado, oRow, CAMPO_CONTESTA)
            HaHabidocambioEnTextBox(bHaHabidoCambios, m_frmMeFormRegistro.textExtracto, oRow, CAMPO_EXTRACTO)

            ' Id-based combos are compared through SelectedValue.
            HaHabidocambioEnCombo(bHaHabidoCambios, m_frmMeFormRegistro.comboCalseDocReg, oRow, CAMPO_ID_DOCUMENTO)
            HaHabidocambioEnCombo(bHaHabidoCambios, m_frmMeFormRegistro.comboDeptReg, oRow, CAMPO_ID_DEPARTAMENTO)
            HaHabidocambioEnCombo(bHaHabidoCambios, m_frmMeFormRegistro.comboDestInt, oRow, CAMPO_REMITENTE_DESTINATARIO_INTERNO)
            HaHabidocambioEnCombo(bHaHabidoCambios, m_frmMeFormRegistro.comboGrupoReg, oRow, CAMPO_ID_REGISTRO_GRUPO)


            ' Chequear Flags Próximos
            If m_frmMeFormRegistro.checkEsUltimaRevision.Checked <> oRow.Item(CAMPO_ES_ULTIMA_REVISION) Then
                bHaHabidoCambios = True
            End If

            If m_frmMeFormRegistro.nupdownRevision.Value <> oRow.Item(CAMPO_REVISION) Then
                bHaHabidoCambios = True
            End If

            If m_frmMeFormRegistro.dtPickerFechaEntrada.Value <> oRow.Item(CAMPO_FECHA) Then
                bHaHabidoCambios = True
            End If

            If bHaHabidoCambios Then
                ' The form's NumeroRevision identifies the entry, while nupdownRevision supplies
                ' the revision value stored in it; every field is sent, not only the changed ones.
                Secre.ActualizarEntradaDeRegistro(m_frmMeFormRegistro.IdNumeroRegistro, m_frmMeFormRegistro.NumeroRevision, _
                                    New Number(m_frmMeFormRegistro.comboGrupoReg.SelectedValue), New Number(m_frmMeFormRegistro.comboDeptReg.SelectedValue), New Number(m_frmMeFormRegistro.comboCalseDocReg.SelectedValue), m_frmMeFormRegistro.dtPickerFechaEntrada.Value, _
                                    CInt(m_frmMeFormRegistro.nupdownRevision.Value), _
                                    m_frmMeFormRegistro.textProcDest.Text.Trim, m_frmMeFormRegistro.comboDestinatario.Text.Trim, _
                                    m_frmMeFormRegistro.textExtracto.Text.Trim, m_frmMeFormRegistro.comboEmpleado.Text.Trim, _
                                    m_frmMeFormRegistro.checkEsUltimaRevision.Checked, New Number(m_frmMeFormRegistro.comboDestInt.SelectedValue), _
                                    EstadoDeUsuario.UsuarioConectado)

            End If

            ' Outside the If, so the success message appears even when nothing changed and no
            ' update was sent.
            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSaveChangesOk"))

        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oRow = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Creates the entry on the server, stores the returned id on the form and shows it in both
    ''' number boxes, then loads the new entry so that later Cancel and save calls have a row to
    ''' restore and compare.
    ''' </summary>
    Private Function GuardarNuevoRegistro()
        Dim bHaHabidoCambios As Boolean
        Dim odtDatosChequeo As DataTable
        Dim id As Integer


        Dim oValues(12) As Object
        Dim Secre As SolteVan.ComponentesDeServidor.RegistroDocumental.SecreRegistro


        Try

            Secre = New SolteVan.ComponentesDeServidor.RegistroDocumental.SecreRegistro

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Grabar Nuevo Registro para obtener un identificador, luego llamar a
            ' CargarDataSetRegistro() para ver los datos
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            m_frmMeFormRegistro.IdNumeroRegistro = Secre.GuardarNuevoRegistro(m_frmMeFormRegistro.NumeroRevision, New Number(m_frmMeFormRegistro.comboGrupoReg.SelectedValue), New Number(m_frmMeFormRegistro.comboDeptReg.SelectedValue), New Number(m_frmMeFormRegistro.comboCalseDocReg.SelectedValue), EstadoDeUsuario.CodigoDelegacion, m_frmMeFormRegistro.dtPickerFechaEntrada.Value, _
                                CInt(m_frmMeFormRegistro.nupdownRevision.Value), _
                                m_frmMeFormRegistro.textProcDest.Text.Trim, m_frmMeFormRegistro.comboDestinatario.Text.Trim, _
                                m_frmMeFormRegistro.textExtracto.Text.Trim, m_frmMeFormRegistro.comboEmpleado.Text.Trim, _
                                m_frmMeFormRegistro.checkEsUltimaRevision.Checked, New Number(m_frmMeFormRegistro.comboDestInt.SelectedValue), _
                                EstadoDeUsuario.UsuarioConectado)

            m_frmMeFormRegistro.textNumero.Text = m_frmMeFormRegistro.IdNumeroRegistro
            m_frmMeFormRegistro.textNumeroReg.Text = m_frmMeFormRegistro.IdNumeroRegistro
            'el registro ya tiene id
            CargarDataSetRegistro()
            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSaveChangesOk"))


        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Puts every control back to its new-entry default, sets the id to -1 so that Aceptar creates
    ''' rather than updates, and switches the form to edit mode with the panel enabled.
    ''' </summary>
    Private Sub LimpiarControles()
        Try
            m_frmMeFormRegistro.IdNumeroRegistro = -1
            m_frmMeFormRegistro.textNumero.Text = ""
            m_frmMeFormRegistro.textNumeroReg.Text = ""
            m_frmMeFormRegistro.comboGrupoReg.SelectedValue = 0
            m_frmMeFormRegistro.comboDeptReg.SelectedValue = 0
            m_frmMeFormRegistro.comboCalseDocReg.SelectedValue = 0
            m_frmMeFormRegistro.dtPickerFechaEntrada.Value = Now()
            m_frmMeFormRegistro.nupdownRevision.Value = 0
            m_frmMeFormRegistro.textProcDest.Text = ""
            m_frmMeFormRegistro.comboDestinatario.Text = ""
            m_frmMeFormRegistro.textExtracto.Text = ""
            m_frmMeFormRegistro.comboEmpleado.Text = ""
            m_frmMeFormRegistro.checkEsUltimaRevision.Checked = False
            m_frmMeFormRegistro.comboDestInt.SelectedValue = 0

            m_frmMeFormRegistro.SuspendLayout()
            m_frmMeFormRegistro.ChangeDisplayMode(Gui.DisplayModes.Edit)
            m_frmMeFormRegistro.ResumeLayout()
            m_frmMeFormRegistro.WinRoundPanel1.Enabled = True
        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Clearing m_dSetRegistro makes GuardarCambios fetch the entry again before comparing if it is
    ''' ever reached without one.
    ''' </summary>
    Private Sub LimpiarVariables()
        Try
            m_dSetRegistro = Nothing
        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Only the group is mandatory: a SelectedValue of 0 fails, and so does Nothing, because Visual
    ''' Basic compares Nothing as 0; on failure the error is shown and False is returned.
    ''' </summary>
    Private Function ComprobarCamposObligatorios() As Boolean
        Dim bResultado As Boolean
        Try
            'Comprobar que el grupo no es nulo
            If m_frmMeFormRegistro.comboGrupoReg.SelectedValue <> 0 Then
                bResultado = True
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanCamposObligatorios"))
                m_frmMeFormRegistro.comboDestinatario.Focus()
            End If

            Return bResultado
        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Sets bCambio to True when the control's trimmed text differs from the stored value; it never
    ''' resets the flag, so calling it repeatedly accumulates any change, e.g. "Madrid " against
    ''' stored "Madrid" counts as no change, because only the control side is trimmed.
    ''' </summary>
    Private Sub HaHabidocambioEnTextBox(ByRef bCambio As Boolean, ByVal oControl As Control, ByVal dRowRegistro As DataRow, ByVal sCampo As String)
        Try

            If oControl.Text.Trim <> dRowRegistro.Item(sCampo) Then
                bCambio = True
            End If

        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Leaves the flag untouched when nothing is selected; otherwise it uses IsNot, an identity
    ''' test on the two objects rather than a comparison of their values, and only ever sets the
    ''' flag to True.
    ''' </summary>
    Private Sub HaHabidocambioEnCombo(ByRef bCambio As Boolean, ByVal oControl As Control, ByVal dRowRegistro As DataRow, ByVal sCampo As String)
        Try


            ' Chequear el campo Grupo Registro
            If Not CType(oControl, WinComboBox).SelectedValue Is Nothing Then
                If CType(oControl, WinComboBox).SelectedValue IsNot dRowRegistro.Item(sCampo) Then
                    bCambio = True
                End If
            End If

        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub
#End Region

End Class
