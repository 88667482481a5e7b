Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui.Forms
Imports Gui

''' <summary>
''' Controller behind FormEstructuraDocumentalFasesTemporales. It holds the current phase in
''' m_iIdFase, where -1 means a new phase is being added, and m_bHuboCambios, which decides how
''' the form closes.
''' </summary>
Public Class FormEstructuraDocumentalFasesTemporalesCode

#Region "Constantes"
    ''' <summary>
    ''' This is always the description sent to the server for every phase. It also keeps the
    ''' description check in CompruebaDatos from failing.
    ''' </summary>
    Const NOMBRE_FASES_TEMPORALES As String = "Fase"
#End Region

#Region "Atributos"
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    Private m_oForm As FormEstructuraDocumentalFasesTemporales
    Private m_dSetTipos As DataSet
    Private m_dSet As DataSet
    ''' <summary>
    ''' This is -1 while a new phase is being added. Otherwise it holds the Id_Fase of the phase
    ''' chosen in comboFases. buttonGuardar_Click and CompruebaOrdinalExistente both use it to
    ''' choose between insert and update.
    ''' </summary>
    Private m_iIdFase As Integer
    ''' <summary>
    ''' This is set after every successful save or delete and never reset. buttonCancelar_Click
    ''' reads it to close with DialogResult.OK.
    ''' </summary>
    Private m_bHuboCambios As Boolean

#End Region

#Region "Constructor"

    Public Sub New(ByRef oFormEstructuraDocumentalFasesTemporales As FormEstructuraDocumentalFasesTemporales)

        Try
            m_oForm = oFormEstructuraDocumentalFasesTemporales
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Métodos generales"

    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Se carga el formulario
    ''' </summary>
    Friend Sub Load()

        ' Refrescar must run first. The branch below depends on the combo items it binds.
        Try
            ' Hay que refrescar para traer los datos iniciales
            Refrescar()

            ' Ponemos el campo Descripcion en el comboFases
            m_oForm.TextBoxDescripcion.ChangeDisplayMode(Gui.DisplayModes.Edit)
            ' Se fija el nombre de Fase para el nombre de las fases temporales
            m_oForm.TextBoxDescripcion.Text = NOMBRE_FASES_TEMPORALES

            ' Si el expediente ya tiene fases temporales
            If m_oForm.comboFases.Items.Count > 1 Then

                ' El comboBox de fases selecciona el valor 0
                m_oForm.comboFases.SelectedIndex = 0

                ' Y cambiamos el texto del formulario
                m_oForm.Text = ResourcesPool.GetString("TextModificandoCarpetasFasesTemporales")

                ' Y si no tiene ninguna fase temporal
            Else

                ' Llamamos a la funcion Fase Nueva Temporal
                NuevaFaseTemporal()

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub

    ''' <summary>
    ''' Una vez que se ha dicho que el usuario quiere crear una fase temporal nueva
    ''' modificaremos el formulario para adecuarlo a tal ocasión
    ''' </summary>
    Friend Sub NuevaFaseTemporal()

        Try
            ' Ponemos a invisible el combo de las fases
            m_oForm.comboFases.Visible = False
            m_oForm.labelCarpetasfasestemporales.Visible = False

            ' Ponemos el campo Ordinal a vacio
            m_oForm.TextBoxOrdinal.Text = ""

            ' La fase seleccionada en el combo la ponemos a nulo
            m_oForm.comboFases.SelectedValue = Nothing

            ' Ponemos que el idFase es negativo, porque es nuevo
            m_iIdFase = -1
            ' Ponemos todos los checkBox a falso
            Dim iIndiceCarpeta As Integer
            ' The new phase starts with no folders ticked. CompruebaDatos refuses to save
            ' until at least one is ticked.
            For iIndiceCarpeta = 0 To m_oForm.checkedListCarpetas.Items.Count - 1

                m_oForm.checkedListCarpetas.SetItemChecked(iIndiceCarpeta, False)

            Next

            ' Ponemos el campo ordinal en modo de entrada de datos
            m_oForm.TextBoxOrdinal.ChangeDisplayMode(DisplayModes.Edit)
            m_oForm.TextBoxOrdinal.Focus()

            ' Desactivamos temporalmente el boton de borrar y el de nueva fase
            m_oForm.buttonEliminar.Enabled = False
            ' These buttons stay disabled while a new phase is being added.
            ' comboFases_SelectedValueChanged enables them again when a phase is selected.
            m_oForm.buttonNuevaFase.Enabled = False
            ' Cambiamos el texto del form
            m_oForm.Text = ResourcesPool.GetString("TextAnhadiendoCarpetasFasesTemporales")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Procedimiento que gestiona el evento Click del Boton Guardar
    ''' </summary>
    Friend Sub buttonGuardar_Click()

        Dim oEstructuraDocumental As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Try

            ' Finally restores the cursor, including when validation fails or a call throws.
            ' AndAlso skips the ordinal check, and its message, until CompruebaDatos passes.
            m_oForm.Cursor = Cursors.WaitCursor
            ' Se comprueba que todos los datos de la ventana tengan valores válidos y que el ordinal no esté repetido

            If CompruebaDatos() AndAlso Not CompruebaOrdinalExistente(m_iIdFase) Then
                ' The branch is chosen from the value before the insert path overwrites
                ' m_iIdFase with the id the server returns.
                Dim m_iIdFase_int As Integer
                m_iIdFase_int = m_iIdFase
                Select Case m_iIdFase_int
                    ' This is the insert path. The phase row is created first because every
                    ' folder link needs the id it returns.
                    Case -1
                        ' Guardamos tanto los datos del comboBox como los de la fase
                        m_iIdFase = oEstructuraDocumental.InsertarCarpetaFaseTemporal(Nothing, m_oForm.TextBoxDescripcion.Text, m_oForm.TextBoxOrdinal.Text, New Object() {EstadoDeUsuario.UsuarioConectado})
                        ' Insertamos las carpetas que se han seleccionado
                        Dim iIndiceCarpeta As Integer
                        For iIndiceCarpeta = 0 To m_oForm.checkedListCarpetas.Items.Count - 1

                            If m_oForm.checkedListCarpetas.CheckedItems.Contains(m_oForm.checkedListCarpetas.Items.Item(iIndiceCarpeta)) Then

                                oEstructuraDocumental.InsertarCarpetaFaseTemporalEstructuraDocumental(Nothing, m_iIdFase, CInt(m_oForm.checkedListCarpetas.Items.Item(iIndiceCarpeta).Item("id_estructura")), New Object() {EstadoDeUsuario.UsuarioConectado})

                            End If

                        Next

                        ' Hubo cambios, asi que en Form Principal Gestion lo comprobara para actualizar
                        m_bHuboCambios = True

                        ' Se refresca el formulario y se deja como estaba (Fase seleccionada en el modo de consulta)
                        Refrescar()

                        ' Refrescar has just rebound the combo, so the saved phase is selected
                        ' again by its id.
                        m_oForm.comboFases.SelectedValue = m_iIdFase

                        ' Ponemos visible de nuevo el combo de las fases temporales
                        m_oForm.comboFases.Visible = True
                        m_oForm.labelCarpetasfasestemporales.Visible = False
                        m_oForm.buttonCancelar.Text = ResourcesPool.GetString("TextFinalizar")
                        m_oForm.Text = ResourcesPool.GetString("TextModificandoCarpetasFasesTemporales")

                    ' This is the update path. Every folder is visited on each save, not only
                    ' the ones the user changed.
                    Case Else
                        ' Modificamos los datos del comboBox
                        oEstructuraDocumental.ActualizarCarpetaFaseTemporal(Nothing, m_iIdFase, m_oForm.TextBoxDescripcion.Text, m_oForm.TextBoxOrdinal.Text, Nothing, New Object() {EstadoDeUsuario.UsuarioConectado})
                        ' Insertamos las carpetas que se han seleccionado
                        Dim iIndiceCarpeta As Integer
                        For iIndiceCarpeta = 0 To m_oForm.checkedListCarpetas.Items.Count - 1

                            ' An unticked folder gets the current time passed with its link. A
                            ' ticked folder is first updated with Nothing and is inserted only
                            ' when that update reports 0 rows.
                            If Not m_oForm.checkedListCarpetas.CheckedItems.Contains(m_oForm.checkedListCarpetas.Items.Item(iIndiceCarpeta)) Then
                                ' Si antes estaba seleccionada y ahora no, hay que borrar la correspondencia
                                oEstructuraDocumental.ActualizarCarpetaFaseTemporalEstructuraDocumental(Nothing, m_iIdFase, CInt(m_oForm.checkedListCarpetas.Items.Item(iIndiceCarpeta).Item("id_estructura")), Now, New Object() {EstadoDeUsuario.UsuarioConectado})
                            Else
                                'Por defecto inserto como si estuviera histórica, pero, el Update solo intenta actualizar las que estan en BD.
                                'si el update no ha hecho nada, es que la carpeta estaba siendo usada para esta fase, por lo que tengo q insertarla.
                                If oEstructuraDocumental.ActualizarCarpetaFaseTemporalEstructuraDocumental(Nothing, m_iIdFase, CInt(m_oForm.checkedListCarpetas.Items.Item(iIndiceCarpeta).Item("id_estructura")), Nothing, New Object() {EstadoDeUsuario.UsuarioConectado}) = 0 Then
                                    ' Si no estaba seleccionada y ahora sí, hay que insertarla
                                    oEstructuraDocumental.InsertarCarpetaFaseTemporalEstructuraDocumental(Nothing, m_iIdFase, CInt(m_oForm.checkedListCarpetas.Items.Item(iIndiceCarpeta).Item("id_estructura")), New Object() {EstadoDeUsuario.UsuarioConectado})
                                End If
                            End If

                        Next

                        ' Hubo cambios, asi que en Form Principal Gestion lo comprobara para actualizar
                        m_bHuboCambios = True

                        ' Se refresca el formulario y se deja como estaba (Fase seleccionada en el modo de consulta)
                        Refrescar()
                        m_oForm.comboFases.SelectedValue = m_iIdFase
                        m_oForm.buttonNuevaFase.Enabled = True
                        m_oForm.buttonEliminar.Enabled = True
                        ' Ponemos visible de nuevo el combo de las fases temporales
                        m_oForm.comboFases.Visible = True
                        m_oForm.labelCarpetasfasestemporales.Visible = False
                        m_oForm.buttonCancelar.Text = ResourcesPool.GetString("TextFinalizar")
                        m_oForm.Text = ResourcesPool.GetString("TextModificandoCarpetasFasesTemporales")

                End Select

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

            oEstructuraDocumental = Nothing

            m_oForm.Cursor = Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' Procedimiento que gestiona el evento Click del boton Eliminar.
    ''' </summary>
    Friend Sub buttonEliminar_Click()

        Dim oEstructuraDocumental As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        ' The form is refreshed only when the delete reports at least one affected row.
        ' Otherwise it is left as it was.
        Try

            ' Se borran todas las estructuras de carpetas de la carpeta temporal
            If oEstructuraDocumental.BorrarCarpetaFaseTemporal(Nothing, m_iIdFase, _
                                                                    m_oForm.TextBoxDescripcion.Text.Trim, _
                                                                    m_oForm.TextBoxOrdinal.Text.Trim, _
                                                                    Now, _
                                                                    New Object() {EstadoDeUsuario.UsuarioConectado}) > 0 Then

                ' Se vuelve a refrescar
                Refrescar()

                m_bHuboCambios = True

                ' Load refreshes again. It then selects the first phase or switches to
                ' new-phase mode, using the same item-count test as on opening.
                Load()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' The caller can rely on DialogResult.OK only when something was saved or deleted in this
    ''' session.
    ''' </summary>
    Friend Sub buttonCancelar_Click()

        Try

            ' Si ha habido cambios hay que cerrar el formulario con OK
            ' para que se actualicen los datos
            If m_bHuboCambios Then
                m_oForm.DialogResult = DialogResult.OK
            End If

            ' Cerramos el formulario

            m_oForm.Close()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub


    Friend Sub comboFases_SelectedValueChanged()

        Dim dSetFaseConCarpetas As New DataSet
        Dim oEstructuraDocumental As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        ' Rows.Item(0) expects DameFaseTemporal to return the phase row. If no row comes back,
        ' the error is logged and rethrown as LogSavedException.
        Try

            ' Si el combo no esta a nulo
            If Not m_oForm.comboFases.SelectedValue Is Nothing Then

                ' Traemos la fase temporal y sus carpetas corespondientes
                dSetFaseConCarpetas = oEstructuraDocumental.DameFaseTemporal(CInt(m_oForm.comboFases.SelectedValue))

                ' Asignamos la fase temporal que tiene el combo
                m_iIdFase = CInt(m_oForm.comboFases.SelectedValue)

                ' Se asigna el nombre de las fases temporales
                m_oForm.TextBoxDescripcion.Text = NOMBRE_FASES_TEMPORALES

                ' Asignamos el valor del campo Ordinal
                m_oForm.TextBoxOrdinal.Text = CStr(dSetFaseConCarpetas.Tables("tpfase").Rows.Item(0).Item("id_ordinal"))

                ' Ponemos a check los valores de las carpetas asociadas a la fase temporal
                Dim iIndiceCarpeta As Integer
                ' A folder is ticked when this phase's TpFasesDeIdsEstructurasPadre has a row
                ' whose id_estructura_padre equals the folder's id_estructura. The filter text
                ' is built by concatenation, so the id is inserted as written in the row.
                For iIndiceCarpeta = 0 To m_oForm.checkedListCarpetas.Items.Count - 1
                    If dSetFaseConCarpetas.Tables("TpFasesDeIdsEstructurasPadre").Select("id_estructura_padre= " & m_oForm.checkedListCarpetas.Items.Item(iIndiceCarpeta).Item("id_estructura")).GetLength(0) > 0 Then
                        ' La carpeta es seleccionada
                        m_oForm.checkedListCarpetas.SetItemChecked(iIndiceCarpeta, True)
                    Else
                        m_oForm.checkedListCarpetas.SetItemChecked(iIndiceCarpeta, False)
                    End If
                Next
                ' Activamos los botones de borrar y guardar
                m_oForm.buttonEliminar.Enabled = True
                m_oForm.buttonGuardar.Enabled = True
                m_oForm.buttonNuevaFase.Enabled = True

                ' Cambiamos el texto del formulario
                m_oForm.Text = ResourcesPool.GetString("TextModificandoCarpetasFasesTemporales")

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
#End Region

#Region "Métodos privados"

    ''' <summary>
    ''' Reloads phases and folders for the form's dossier and document. m_dSet stays the source
    ''' for the ordinal check until the next call.
    ''' </summary>
    Private Sub Refrescar()

        Try
            ' Nos traemos las FasesTemporales que existen para ese Expediente + Documento
            Dim oEstructuraDocumental As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
            m_dSet = oEstructuraDocumental.DameInfoParaGestionFasesTemporales(m_oForm.m_IdExpediente, m_oForm.m_IdDocumento)

            ' Las ponemos en el combo
            m_oForm.comboFases.DataSource = m_dSet.Tables("TpFases")
            m_oForm.comboFases.DisplayMember = "Nombre"
            m_oForm.comboFases.ValueMember = "Id_Fase"

            ' Rellenamos el listBox con las estructuras existentes para ese Expediente + Documento
            m_oForm.checkedListCarpetas.DataSource = Nothing
            ' The list is unbound before it is rebound. Check states are rebuilt below from
            ' the new data set.
            m_oForm.checkedListCarpetas.DataSource = m_dSet.Tables("EstructurasDirectorio")
            m_oForm.checkedListCarpetas.DisplayMember = "Titulo"
            m_oForm.checkedListCarpetas.ValueMember = "Id_Estructura"

            ' Dependiendo del ordinal pondremos en check las carpetas que haya
            Dim dtOrdinal() As DataRow
            Dim ind As Integer
            ' A folder is ticked if any row of TpFasesDeIdsEstructurasPadre in this data set
            ' names it as id_estructura_padre. No phase filter is applied here.
            For ind = 0 To m_oForm.checkedListCarpetas.Items.Count - 1

                ' Buscamos si hay alguna carpeta con el ordinal de esta fase temporal
                dtOrdinal = m_dSet.Tables("TpFasesDeIdsEstructurasPadre").Select("Id_estructura_padre = " & m_oForm.checkedListCarpetas.Items.Item(ind).Item("Id_estructura"))

                ' Si hay carpetas asociadas con ese ordinal
                If dtOrdinal.Length > 0 Then
                    m_oForm.checkedListCarpetas.SetItemChecked(ind, True)
                    ' Sino hubiera carpetas con ese ordinal
                Else
                    m_oForm.checkedListCarpetas.SetItemChecked(ind, False)
                End If
            Next


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Returns True and shows an error when the typed ordinal is already used. The check runs
    ''' only against TpFases as loaded by the last Refrescar, with no server call. For a new
    ''' phase (-1) every row counts. Otherwise the phase's own row is excluded, so saving
    ''' without changing the ordinal passes.
    ''' </summary>
    Private Function CompruebaOrdinalExistente(ByVal iIdFaseActual As Integer) As Boolean
        Dim bRes As Boolean
        Try
            Dim datarow As DataRow
            Dim bloqueCondiciones As Boolean
            ' Si estamos añadiendo una nueva
            If iIdFaseActual = -1 Then
                For Each datarow In m_dSet.Tables("TpFases").Rows
                    ' The ordinal is trimmed before comparing, so "3 " matches an existing 3.
                    If datarow("id_ordinal") = Me.m_oForm.TextBoxOrdinal.Text.Trim Then
                        bRes = True
                    End If
                Next
            Else
                For Each datarow In m_dSet.Tables("TpFases").Rows
                    bloqueCondiciones = (datarow("id_ordinal") = Me.m_oForm.TextBoxOrdinal.Text.Trim And _
                                        iIdFaseActual <> datarow("id_fase"))
                    If bloqueCondiciones Then
                        bRes = True
                    End If
                Next
            End If


            If bRes Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCarpetasFasesTemporalesMessageOrdinalRepetido"))
            End If

            Return bRes

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Returns False after showing one message. The folder check runs only when the text fields
    ''' pass, so the user sees one error at a time.
    ''' </summary>
    Private Function CompruebaDatos() As Boolean
        Dim bResultado As Boolean
        Try
            ' The ordinal is trimmed for this test and the description is not. An ordinal of
            ' only spaces counts as missing.
            bResultado = True

            ' Se comprueban los datos del formulario para asegurarse de que tienen valores válidos
            If (Me.m_oForm.TextBoxDescripcion.Text = "" Or Me.m_oForm.TextBoxOrdinal.Text.Trim = "") Then
                bResultado = False
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                Me.m_oForm.TextBoxOrdinal.Focus()
            End If

            If bResultado AndAlso Me.m_oForm.checkedListCarpetas.CheckedItems.Count = 0 Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCarpetasFasesTemporalesMessageSeleccionarCarpeta"))
                bResultado = False
                Me.m_oForm.checkedListCarpetas.Focus()
            End If

            Return bResultado

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


#End Region

End Class
