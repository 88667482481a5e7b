Imports Generic.Log
Imports Generic.Resources
Imports Gui
Imports Gui.Forms

''' <summary>
''' Code side of FormTareas: it fills the filter combos, lists the tasks (Persona.GetTareas) that pass
''' the screen's fields, registers a new task from those fields, shows a task's data in them and
''' deletes the task of the current row.
''' </summary>
Public Class FormTareasCode

    Private m_frm As FormTareas

    'Las tareas de la última consulta y las tablas de los combos
    Private m_dSet As DataSet
    Private m_dSetTipos As DataSet

    ''' <summary>Raised for a form this screen opens, with the form to show.</summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

    ''' <summary>The columns of Persona.GetTareas' table, in its order (grid column = value + 1).</summary>
    Private Enum Columnas As Integer
        iIdTarea = 0
        iIdEstado = 1
        sAsunto = 2
        sDescripcion = 3
        iIdEntidad = 4
        iIdColegiado = 5
        iIdUsuario = 6
        sdtFechaInicial = 7
        sdtFechaFinal = 8
        iPrioridad = 9
        iIdTipo = 10
        iIdAmbito = 11
        sExpedienteCodigo = 12
        iIdDocumento = 13
        iDuracion = 14
    End Enum

    Public Sub New(ByVal frmForm As FormTareas)
        m_frm = frmForm
    End Sub

    ''' <summary>Fills the combos (states, users) with no choice made, and lists the tasks.</summary>
    Friend Sub Load()
        Try
            m_dSetTipos = New DataSet

            Dim dTableEstados As New DataTable("Tipos_Estados_Tareas")
            dTableEstados.Columns.Add("Id_Estado", GetType(Integer))
            dTableEstados.Columns.Add("Descripcion", GetType(String))
            For Each iEstado As ComponentesDeServidor.Entidades.Persona.TiposEstadosTareas In [Enum].GetValues(GetType(ComponentesDeServidor.Entidades.Persona.TiposEstadosTareas))
                dTableEstados.Rows.Add(CInt(iEstado), iEstado.ToString())
            Next
            m_dSetTipos.Tables.Add(dTableEstados)
            m_dSetTipos.Tables.Add(New ComponentesDeServidor.Seguridad.Usuarios().GetUsuariosEntidad().Tables(0).Copy())
            m_dSetTipos.Tables(1).TableName = "SEG_Usuarios"

            Cargar(m_frm.comboEstado, m_dSetTipos.Tables("Tipos_Estados_Tareas"), "Descripcion", "Id_Estado")
            Cargar(m_frm.comboUsuario, m_dSetTipos.Tables("SEG_Usuarios"), "Id_Nombre_Usuario", "Id_Entidad")
            Cargar(m_frm.comboUsuarioCreador, m_dSetTipos.Tables("SEG_Usuarios").Copy(), "Id_Nombre_Usuario", "Id_Entidad")

            m_frm.TextoBoxRegistros.ChangeDisplayMode(DisplayModes.View)
            Refrescar()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub Cargar(ByVal oCombo As WinComboBox, ByVal dTable As DataTable, ByVal sDisplay As String, ByVal sValue As String)
        oCombo.DataSource = dTable
        oCombo.DisplayMember = sDisplay
        oCombo.ValueMember = sValue
        oCombo.SelectedIndex = -1
    End Sub

    ''' <summary>Lists the tasks that pass the screen's fields and shows how many there are.</summary>
    Friend Sub Refrescar()
        Try
            m_frm.Cursor = Cursors.WaitCursor
            Dim sdtFechaInicial As String
            If m_frm.WinDateTimePickerFechaEntradaI.Checked Then sdtFechaInicial = m_frm.WinDateTimePickerFechaEntradaI.Value.ToShortDateString
            Dim sdtFechaFinal As String
            If m_frm.WinDateTimePickerFechaEntradaII.Checked Then sdtFechaFinal = m_frm.WinDateTimePickerFechaEntradaII.Value.ToShortDateString

            m_dSet = New ComponentesDeServidor.Entidades.Persona().GetTareas(Id(m_frm.comboEstado.SelectedValue), Id(m_frm.comboUsuario.SelectedValue), _
                        Id(m_frm.comboUsuarioCreador.SelectedValue), Id(m_frm.textboxcolegiado.Text), Id(m_frm.comboTipo.SelectedValue), _
                        Id(m_frm.comboAmbito.SelectedValue), m_frm.textboxAsunto.Text.Trim, m_frm.textboxTarea.Text.Trim, m_frm.txtCodExpediente.Text.Trim, _
                        Id(m_frm.txtDocumento.Text), sdtFechaInicial, sdtFechaFinal)

            With m_frm.GridTareas
                .Bind(m_dSet.Tables(0))
                .ChangeDisplayMode(DisplayModes.View)
                .SetColHidden(Columnas.iIdEntidad + 1, Columnas.iIdUsuario + 1, True)
                .SetColHidden(Columnas.iPrioridad + 1, Columnas.iIdAmbito + 1, True)
                .SetColHidden(Columnas.iDuracion + 1, Columnas.iDuracion + 1, True)
            End With
            m_frm.TextoBoxRegistros.Text = CStr(m_dSet.Tables(0).Rows.Count)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Registers a task with the screen's fields (subject, details, state, requesting user or member,
    ''' file, document, the two dates) as the connected user, and lists the tasks again.
    ''' </summary>
    Friend Sub Nuevo(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim iIdEstado As Integer = Id(m_frm.comboEstado.SelectedValue)
            If iIdEstado = -1 Then iIdEstado = ComponentesDeServidor.Entidades.Persona.TiposEstadosTareas.NoComenzada
            Dim iIdEntidad As Integer = Id(m_frm.comboUsuario.SelectedValue)
            If iIdEntidad = -1 Then iIdEntidad = EstadoDeUsuario.IdEntidadUsuario

            Call New ComponentesDeServidor.Entidades.Persona().InsertarTarea(iIdEntidad, Id(m_frm.textboxcolegiado.Text), EstadoDeUsuario.IdEntidadUsuario, _
                        m_frm.textboxAsunto.Text.Trim, m_frm.textboxTarea.Text.Trim, m_frm.WinDateTimePickerFechaEntradaI.Value, m_frm.WinDateTimePickerFechaEntradaII.Value, _
                        iIdEstado, Id(m_frm.comboTipo.SelectedValue), Id(m_frm.comboAmbito.SelectedValue), m_frm.txtCodExpediente.Text.Trim, Id(m_frm.txtDocumento.Text), _
                        EstadoDeUsuario.UsuarioConectado)
            Refrescar()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>Deletes the task of the current row and lists the tasks again.</summary>
    Friend Sub Eliminar()
        Try
            Dim dRow As DataRow = FilaActual()
            If dRow Is Nothing Then Return
            Call New ComponentesDeServidor.Entidades.Persona().EliminarTarea(CInt(dRow(Columnas.iIdTarea)))
            Refrescar()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>Shows the data of the task of the current row in the screen's fields.</summary>
    Friend Sub Grid_CellClick()
        Try
            Dim dRow As DataRow = FilaActual()
            If dRow Is Nothing Then Return
            m_frm.textboxAsunto.Text = Texto(dRow(Columnas.sAsunto))
            m_frm.textboxTarea.Text = Texto(dRow(Columnas.sDescripcion))
            m_frm.textboxcolegiado.Text = Texto(dRow(Columnas.iIdColegiado))
            m_frm.txtCodExpediente.Text = Texto(dRow(Columnas.sExpedienteCodigo))
            m_frm.txtDocumento.Text = Texto(dRow(Columnas.iIdDocumento))
            m_frm.comboEstado.SelectedValue = If(IsDBNull(dRow(Columnas.iIdEstado)), Nothing, CInt(dRow(Columnas.iIdEstado)))
            m_frm.comboUsuario.SelectedValue = If(IsDBNull(dRow(Columnas.iIdEntidad)), Nothing, CInt(dRow(Columnas.iIdEntidad)))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        m_frm.Text = ResourcesPool.GetString("TextTareas")
    End Sub

    ''' <summary>The task of the grid's current row (row 0 is the header), or Nothing.</summary>
    Private Function FilaActual() As DataRow
        If m_dSet Is Nothing Then Return Nothing
        Dim iFila As Integer = m_frm.GridTareas.CurrentCell.RowIndex
        If iFila < 1 OrElse iFila > m_dSet.Tables(0).Rows.Count Then Return Nothing
        Return m_dSet.Tables(0).Rows(iFila - 1)
    End Function

    ''' <summary>The id chosen in a combo or written in a box; -1 when none (or not a number).</summary>
    Private Shared Function Id(ByVal oValor As Object) As Integer
        If oValor Is Nothing OrElse IsDBNull(oValor) OrElse Not IsNumeric(oValor) Then Return -1
        Return CInt(oValor)
    End Function

    Private Shared Function Texto(ByVal oValor As Object) As String
        Return If(IsDBNull(oValor), "", CStr(oValor))
    End Function

End Class
