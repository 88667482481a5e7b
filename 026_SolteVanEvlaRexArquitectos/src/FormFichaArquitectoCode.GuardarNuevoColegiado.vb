' Builds a new colegiado record from the fields of the architect form and saves it through the
' server components, and also loads contact data and checks the required fields.
' GuardarNuevoColegiado fills the shared m_dSetColegiado with an entity table, a colegiado table
' and either a person or an organismo table. It then calls Arquitecto.InsertColegiado, choosing
' the overload by whether Entidad.ExisteNIF finds the NIF and whether an entity id is already
' known. The returned id is written back to the dataset and to the form. The contact helpers reuse
' the same dataset and the IdColegiado the save sets. Every member logs unexpected errors remotely
' and rethrows them as LogSavedException.
#Region "Option/Imports"
Option Explicit On

Imports System.Text
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.DataManager
Imports Generic.Resources
Imports Generic.Log
Imports SolteVan.EvlaRex

#End Region

Partial Public Class FormFichaArquitectoCode

#Region "Contructor"

#End Region

#Region " Variables "
#End Region

#Region "Metodos Públicos"




    ''' <summary>
    ''' Returns True once one of the InsertColegiado paths has run. It returns False only when the
    ''' NIF already exists and the user answers No; in that case nothing is inserted and the dataset
    ''' is left built but not accepted.
    ''' </summary>
    Public Function GuardarNuevoColegiado() As Boolean

        Try

            Dim bRes As Boolean = False

            ' Each call replaces the shared dataset, so any Domicilios, Telefonos or Mails tables
            ' loaded into the earlier instance are discarded.
            m_dSetColegiado = New DataSet()

            Dim dtEntidades As New DataTable(TABLA_ENTIDADES)
            ' Rows.Add(Object()) assigns values by position, so the order of Columns.Add calls
            ' must match the array indexes: 0 id, 1 entity type, 2 NIF, 3 observations. Slot 0
            ' starts at 0 and is overwritten after the insert with the id the server returns.
            dtEntidades.Columns.Add(CAMPO_ID_ENTIDAD, GetType(System.Int64))
            Dim aColumnsEntidades(3) As Object
            aColumnsEntidades(0) = 0
            dtEntidades.Columns.Add(CAMPO_ID_TIPO_ENTIDAD, GetType(System.Int64))

            ' Both branches add the same CAMPO_NIF column in the same position, so the table
            ' schema is identical for persons and organismos. Only the source control and the
            ' entity type differ.
            If m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos Then
                'Si es una persona fisica guardamos el NIF de la persona en nif de entidad
                aColumnsEntidades(1) = ComponentesDeServidor.Constantes.TiposEntidades.Personas
                dtEntidades.Columns.Add(CAMPO_NIF, Type.GetType("System.String"))
                Dim sNif As String = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNIF.Text.Trim()
                aColumnsEntidades(2) = sNif
            Else
                'Si es un organismo guardamos el NIF del organismo en el nif de entidad
                aColumnsEntidades(1) = ComponentesDeServidor.Constantes.TiposEntidades.Organismo
                dtEntidades.Columns.Add(CAMPO_NIF, Type.GetType("System.String"))
                Dim sNif As String = m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNIF.Text.Trim()
                aColumnsEntidades(2) = sNif
            End If

            ' The observations come from the same user control as the NIF, chosen by the same
            ' colegiado-type test.
            dtEntidades.Columns.Add(CAMPO_OBSERVACIONES, Type.GetType("System.String"))
            If m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos Then
                aColumnsEntidades(3) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxObservaciones.Text.Trim()
            Else
                aColumnsEntidades(3) = m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxObservaciones.Text.Trim()
            End If
            dtEntidades.Rows.Add(aColumnsEntidades)

            m_dSetColegiado.Tables.Add(dtEntidades)

            Dim dtColegiados As New DataTable(TABLA_COLEGIADOS)
            dtColegiados.Columns.Add(CAMPO_ID_COLEGIADO, GetType(System.Int64))

            ' Thirteen slots, indexes 0 to 12, one for each column added below in the same order.
            Dim aColumnsColegiados(12) As Object

            ' CLng throws on non-numeric text such as "12A", because the required-field check only
            ' tests for an empty value. Such an error reaches the generic Catch and leaves the
            ' method as LogSavedException.
            aColumnsColegiados(0) = CLng((Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text))

            dtColegiados.Columns.Add(CAMPO_ID_TIPO_COLEGIADO, GetType(Int64))
            aColumnsColegiados(1) = Me.m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue

            dtColegiados.Columns.Add(CAMPO_ID_RESIDENCIA, GetType(Int64))
            aColumnsColegiados(2) = Me.m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue

            dtColegiados.Columns.Add(CAMPO_FECHA_PRIMERA_ALTA, GetType(DateTime))
            ' When the picker is unchecked, slot 3 stays Nothing. A null in the row array gives
            ' the column its default value, which is DBNull because no default is set.
            If (Me.m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Checked) Then
                aColumnsColegiados(3) = Me.m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Value
            End If

            dtColegiados.Columns.Add(CAMPO_NUMCONSEJOSUP, GetType(String))
            aColumnsColegiados(4) = m_frmMeFormFichaArquitecto.WinTextBoxNumConSup.Text.Trim()

            dtColegiados.Columns.Add(CAMPO_ID_COLEGIO_ORIGEN, GetType(Int64))
            aColumnsColegiados(5) = Me.m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.SelectedValue

            dtColegiados.Columns.Add(CAMPO_CODIGO_ORIGEN, GetType(String))
            aColumnsColegiados(6) = Me.m_frmMeFormFichaArquitecto.WinTextBoxCodOrigen.Text.Trim()

            dtColegiados.Columns.Add(CAMPO_GESTIO_COBRO, GetType(Long))
            aColumnsColegiados(7) = Me.m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue

            ' Check boxes are stored as bytes, 1 when checked and 0 when not.
            dtColegiados.Columns.Add(CAMPO_EXTRANJERO, GetType(Byte))
            If Me.m_frmMeFormFichaArquitecto.WinCheckBoxExtranjero.Checked Then
                aColumnsColegiados(8) = 1
            Else
                aColumnsColegiados(8) = 0
            End If

            ' Unlike the other flags, habilitado is stored as 2 when checked and 1 when not.
            dtColegiados.Columns.Add(CAMPO_HABILITADO, GetType(Byte))
            If Me.m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked Then
                aColumnsColegiados(9) = 2
            Else
                aColumnsColegiados(9) = 1
            End If

            dtColegiados.Columns.Add(CAMPO_ID_ESTATUS_LABORAL, GetType(Int64))
            aColumnsColegiados(10) = m_frmMeFormFichaArquitecto.WinComboBoxSituacion.SelectedValue

            dtColegiados.Columns.Add(CAMPO_ID_ESTATUS_COLEGIAL, GetType(Int64))
            aColumnsColegiados(11) = Me.m_frmMeFormFichaArquitecto.WinComboBoxEstado.SelectedValue

            dtColegiados.Columns.Add(CAMPO_ID_TIPO_CAMBIO, GetType(Int64))
            aColumnsColegiados(12) = Me.m_frmMeFormFichaArquitecto.WinComboBoxBajas.SelectedValue

            ' Only one row is ever added, so later code can address it as Rows(0).
            dtColegiados.Rows.Add(aColumnsColegiados)

            m_dSetColegiado.Tables.Add(dtColegiados)

            ' The third table depends on the colegiado type: a person table with eight columns for
            ' architects, or a two-column organismo table for any other type.
            If Me.m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos Then
                'Si es tipo 1 significa que es una persona
                Dim dtPersonas As New DataTable(TABLA_PERSONAS)

                dtPersonas.Columns.Add(CAMPO_NOMBRE, GetType(String))
                Dim aColumnsPersonas(7) As Object
                aColumnsPersonas(0) = Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNombre.Text.Trim()

                dtPersonas.Columns.Add(CAMPO_APELLIDO1, GetType(String))
                aColumnsPersonas(1) = Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxPApellido.Text.Trim()

                dtPersonas.Columns.Add(CAMPO_APELLIDO2, GetType(String))
                aColumnsPersonas(2) = Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxSApellido.Text.Trim()

                dtPersonas.Columns.Add(CAMPO_NACIMIENTO, GetType(DateTime))
                If Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Checked Then
                    aColumnsPersonas(3) = Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Value
                End If

                ' If neither radio button is checked, slot 4 stays Nothing and the column receives
                ' DBNull.
                dtPersonas.Columns.Add(CAMPO_SEXO, GetType(String))
                If Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonHombre.Checked Then
                    aColumnsPersonas(4) = "H"
                ElseIf Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonMujer.Checked Then
                    aColumnsPersonas(4) = "M"
                End If

                dtPersonas.Columns.Add(CAMPO_EMPLEADO, GetType(Byte))
                If Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Checked Then
                    aColumnsPersonas(5) = 1
                Else
                    aColumnsPersonas(5) = 0
                End If

                dtPersonas.Columns.Add(CAMPO_ARQUITECTO, GetType(Byte))
                If Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Checked Then
                    aColumnsPersonas(6) = 1
                Else
                    aColumnsPersonas(6) = 0
                End If

                dtPersonas.Columns.Add(CAMPO_ENCARGANTE, GetType(Byte))
                If Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Checked Then
                    aColumnsPersonas(7) = 1
                Else
                    aColumnsPersonas(7) = 0
                End If

                dtPersonas.Rows.Add(aColumnsPersonas)

                m_dSetColegiado.Tables.Add(dtPersonas)

            Else

                'Si no es tipo 1 significa que es un organismo
                Dim dtOrganismos As New DataTable(TABLA_ORAGANISMOS)
                dtOrganismos.Columns.Add(CAMPO_NOMBRE, GetType(String))
                Dim aColumnsOrganismos(1) As Object
                aColumnsOrganismos(0) = Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNombre.Text.Trim()
                ' The organismo-type column is declared as String, so the DataTable converts the
                ' selected value on Rows.Add; for example, a value of 3 is stored as "3".
                dtOrganismos.Columns.Add(CAMPO_ID_TIPO_ORGANISMO, GetType(String))
                aColumnsOrganismos(1) = Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinComboBoxTipos.SelectedValue

                dtOrganismos.Rows.Add(aColumnsOrganismos)

                m_dSetColegiado.Tables.Add(dtOrganismos)

            End If

            'Esto solo lo hacemos pq el nombre se usa para crear el directorio del colegiado
            Dim iTipoColegiado As Integer
            ' These locals feed InsertColegiado. oFechaIntroducida keeps the DateTime default of
            ' 1/1/0001 when the birth-date picker is unchecked, and always for organismos. sSexo
            ' stays Nothing when no radio button is checked.
            Dim sNifIntrooducido As String
            Dim sNombreIntroducido As String
            Dim oFechaIntroducida As DateTime
            Dim sObservacionesIntroducido As String
            Dim sSexo As String

            If Me.m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos Then
                iTipoColegiado = ComponentesDeServidor.Constantes.TiposEntidades.Personas
                sNifIntrooducido = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNIF.Text.Trim()
                ' Unlike the NIF and the name, the observations copied here are not trimmed, so
                ' leading or trailing spaces reach InsertColegiado.
                sObservacionesIntroducido = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxObservaciones.Text()
                sNombreIntroducido = Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNombre.Text.Trim()
                If m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Checked = True Then
                    oFechaIntroducida = CDate(Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Value)
                End If

            Else
                iTipoColegiado = ComponentesDeServidor.Constantes.TiposEntidades.Organismo
                sNifIntrooducido = m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNIF.Text.Trim()
                sObservacionesIntroducido = m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxObservaciones.Text()
                sNombreIntroducido = Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNombre.Text.Trim()

            End If

            ' The sex is read from the person control whatever the colegiado type, so an organismo
            ' save passes whatever that control currently shows.
            If Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonHombre.Checked = True Then
                sSexo = "H"
            ElseIf Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonMujer.Checked = True Then
                sSexo = "M"
            End If

            ' Entidad is used only for the NIF lookup, and Arquitecto performs every insert.
            Dim oEntidad As New Entidad
            Dim oArquitectos As New Arquitecto

            Dim iId As Integer

            ' There are four paths. New NIF with m_iIdEntidad 0 uses the overload without an
            ' entity id. New NIF with a non-zero m_iIdEntidad passes that id first. An existing
            ' NIF with user consent does the same split on IdEntidad, and passes True as the
            ' third-from-last argument instead of False.
            If Not (oEntidad.ExisteNIF(sNifIntrooducido)) Then
                'NO Existe el NIF

                If Me.m_frmMeFormFichaArquitecto.m_iIdEntidad = 0 Then
                    'Si viene de fuera significa que viene de SociedadProfesional
                    iId = oArquitectos.InsertColegiado(CInt(CLng(Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text)),
                    iTipoColegiado,
                    sNifIntrooducido, sObservacionesIntroducido,
                    CInt(Me.m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue),
                    CInt(Me.m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue),
                    Me.m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Value,
                    m_frmMeFormFichaArquitecto.WinTextBoxNumConSup.Text.Trim(),
                    New Number(Me.m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.SelectedValue),
                    Me.m_frmMeFormFichaArquitecto.WinTextBoxCodOrigen.Text.Trim,
                    CInt(Me.m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue),
                    Me.m_frmMeFormFichaArquitecto.WinCheckBoxExtranjero.Checked,
                    Me.m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked,
                    sNombreIntroducido, m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxPApellido.Text.Trim(),
                    m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxSApellido.Text.Trim(),
                    oFechaIntroducida, sSexo,
                    m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Checked,
                    Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Checked,
                    m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Checked,
                    CInt(Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinComboBoxTipos.SelectedValue),
                    EstadoDeUsuario.UsuarioConectado, False, False, -1)
                    ' The server id replaces the 0 placeholder in the entity row and becomes the
                    ' form's IdEntidad. Afterwards m_iIdEntidad also holds it, so a later save on
                    ' this form takes the entity-id overload.
                    m_dSetColegiado.Tables(TABLA_ENTIDADES).Rows(0).Item(CAMPO_ID_ENTIDAD) = iId
                    m_frmMeFormFichaArquitecto.IdEntidad = iId

                    ' IdColegiado is taken from the number typed by the user, not from iId. The
                    ' contact loaders below read this value.
                    m_frmMeFormFichaArquitecto.IdColegiado = CInt(CLng(Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text))
                    ' AcceptChanges marks every row as Unchanged, so the freshly saved dataset
                    ' reports no pending changes.
                    m_dSetColegiado.AcceptChanges()
                    bRes = True
                    'Entidad Origen Dupicada 
                    m_frmMeFormFichaArquitecto.m_iIdEntidad = iId

                Else

                    ' This overload passes the stored m_iIdEntidad as its first argument, ahead of
                    ' the colegiado number.
                    iId = oArquitectos.InsertColegiado(Me.m_frmMeFormFichaArquitecto.m_iIdEntidad, CInt(CLng(Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text)), iTipoColegiado,
                   sNifIntrooducido, sObservacionesIntroducido,
                   CInt(Me.m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue),
                   CInt(Me.m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue),
                   Me.m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Value,
                   m_frmMeFormFichaArquitecto.WinTextBoxNumConSup.Text.Trim(),
                    New Number(Me.m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.SelectedValue),
                   Me.m_frmMeFormFichaArquitecto.WinTextBoxCodOrigen.Text.Trim,
                   CInt(Me.m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue), Me.m_frmMeFormFichaArquitecto.WinCheckBoxExtranjero.Checked,
                   Me.m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked,
                   sNombreIntroducido, m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxPApellido.Text,
                   m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxSApellido.Text,
                   oFechaIntroducida, sSexo,
                   m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Checked,
                   Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Checked,
                   m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Checked,
                   CInt(Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinComboBoxTipos.SelectedValue),
                   EstadoDeUsuario.UsuarioConectado, False, False, -1)
                    m_dSetColegiado.Tables(TABLA_ENTIDADES).Rows(0).Item(CAMPO_ID_ENTIDAD) = iId
                    m_frmMeFormFichaArquitecto.IdEntidad = iId

                    m_frmMeFormFichaArquitecto.IdColegiado = CInt(CLng(Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text))
                    m_dSetColegiado.AcceptChanges()
                    bRes = True

                End If
            Else

                'El nif ya existe entre las denas, Aunque no nos vale para guardar un colegiado posemos preguntar si desea continuar
                Dim iRet As Integer
                ' The answer is compared with vbYes. Any other answer skips every insert, and the
                ' method returns False.
                iRet = Gui.Forms.WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextPreguntaNIFExistente"), MessageBoxButtons.YesNo)
                If iRet = vbYes Then

                    ' This branch tests the IdEntidad property, while the new-NIF branch tests the
                    ' m_iIdEntidad field.
                    If Me.m_frmMeFormFichaArquitecto.IdEntidad = 0 Then
                        'Si el idEntidad no existe continuamos el proceso pero almacenando los datos con el idEntidad = 0, para crear nueva entidad 
                        iId = oArquitectos.InsertColegiado(CInt(CLng(Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text)),
                        iTipoColegiado,
                        sNifIntrooducido, sObservacionesIntroducido,
                        CInt(Me.m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue),
                        CInt(Me.m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue),
                        Me.m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Value,
                        m_frmMeFormFichaArquitecto.WinTextBoxNumConSup.Text.Trim(),
                    New Number(Me.m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.SelectedValue),
                        Me.m_frmMeFormFichaArquitecto.WinTextBoxCodOrigen.Text.Trim,
                        CInt(Me.m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue),
                        Me.m_frmMeFormFichaArquitecto.WinCheckBoxExtranjero.Checked,
                        Me.m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked,
                        sNombreIntroducido, m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxPApellido.Text,
                        m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxSApellido.Text,
                        oFechaIntroducida, sSexo,
                        m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Checked,
                        Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Checked,
                        m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Checked,
                        CInt(Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinComboBoxTipos.SelectedValue),
                        EstadoDeUsuario.UsuarioConectado, True, False, -1)
                    Else
                        'Si el identidad existe enviamos el nif ya existente
                        iId = oArquitectos.InsertColegiado(Me.m_frmMeFormFichaArquitecto.IdEntidad, CInt(CLng(Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text)), iTipoColegiado,
                   sNifIntrooducido, sObservacionesIntroducido,
                   CInt(Me.m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue),
                   CInt(Me.m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue),
                   Me.m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Value,
                   m_frmMeFormFichaArquitecto.WinTextBoxNumConSup.Text.Trim(),
                    New Number(Me.m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.SelectedValue),
                   Me.m_frmMeFormFichaArquitecto.WinTextBoxCodOrigen.Text.Trim,
                   CInt(Me.m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue), Me.m_frmMeFormFichaArquitecto.WinCheckBoxExtranjero.Checked,
                   Me.m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked,
                   sNombreIntroducido, m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxPApellido.Text,
                   m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxSApellido.Text,
                   oFechaIntroducida, sSexo,
                   m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Checked,
                   Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Checked,
                   m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Checked,
                   CInt(Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinComboBoxTipos.SelectedValue),
                   EstadoDeUsuario.UsuarioConectado, True, False, -1)

                    End If

                    ' The write-back is shared by both consent paths and mirrors the steps after
                    ' the new-NIF inserts.
                    m_dSetColegiado.Tables(TABLA_ENTIDADES).Rows(0).Item(CAMPO_ID_ENTIDAD) = iId
                    m_frmMeFormFichaArquitecto.IdEntidad = iId

                    m_frmMeFormFichaArquitecto.IdColegiado = CInt(CLng(Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text))
                    m_dSetColegiado.AcceptChanges()
                    bRes = True
                    'Entidad Origen Dupicada 
                    m_frmMeFormFichaArquitecto.m_iIdEntidad = iId

                End If

            End If

            Return bRes
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' Any other error is logged remotely and then replaced by a new LogSavedException that
            ' carries no inner exception, so callers only learn that a logged failure occurred.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Carga los dominicos, telefonos y mail que contiene la tabla de entidades en un dataset auxiliar
    ''' </summary>
    Private Sub CargarTablasDomTelMails()
        ' Declared outside the Try so the Finally block can reach it.
        Dim oArquitectos As Arquitecto = Nothing
        Try
            ' Only Domicilios is tested, but all three tables are removed.
            ' DataTableCollection.Remove(String) throws ArgumentException for a missing name, so
            ' the three tables are expected to be present together.
            If m_dSetColegiado.Tables("Domicilios") Is Nothing = False Then
                m_dSetColegiado.Tables.Remove("Domicilios")
                m_dSetColegiado.Tables.Remove("Telefonos")
                m_dSetColegiado.Tables.Remove("Mails")
            End If
            oArquitectos = New Arquitecto(
            )

            ' The lookup uses the form's IdColegiado, which GuardarNuevoColegiado sets to the
            ' colegiado number, together with the current resource language converted to an
            ' integer.
            oArquitectos.GetDomTelMails(Me.m_frmMeFormFichaArquitecto.IdColegiado, Me.m_dSetColegiado, CInt(ResourcesPool.ActualLanguage))
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Only the local reference is cleared; no method is called on the component.
            If Not oArquitectos Is Nothing Then
                oArquitectos = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Carga los controles usercontrols de tipo Dirección,Telefono y Mail
    ''' </summary>
    Private Sub CargarDataSetDomTelMailEnControles()
        Try

            ' The three tables are read by the names CargarTablasDomTelMails manages. A missing
            ' table makes Tables(name) return Nothing, and that Nothing is passed straight to the
            ' user control.
            Me.m_frmMeFormFichaArquitecto.UcDirecciones1.CargarListaDirecciones(m_dSetColegiado.Tables("Domicilios"))
            Me.m_frmMeFormFichaArquitecto.UcDirecciones1.CargarListaTelefonos(m_dSetColegiado.Tables("Telefonos"))
            Me.m_frmMeFormFichaArquitecto.UcDirecciones1.CargarListaMails(m_dSetColegiado.Tables("Mails"))
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Comprueba si se han rellenado todos los datos obligatorios
    ''' </summary>
    Protected Friend Function ComprobarCamposObligatorios() As Boolean

        ' Returns True when every required field has a value, stores the result on the form, and
        ' shows at most one message box.
        Try

            ' Starts as valid, and each failed check only sets it to False, so the order of the
            ' checks affects which check fails first, not the result.
            Dim bResultado As Boolean = True

            ' Set when the sociedad message has already been shown, so the generic missing-data
            ' error is suppressed.
            Dim bCamposColegio As Boolean

            ' Architects need a NIF, a first name and a first surname. Any other type needs only
            ' the NIF and the organismo name. Whitespace-only text counts as empty.
            If Me.m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos Then
                If Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNIF.Text.Trim = "" Then
                    bResultado = False
                ElseIf Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNombre.Text.Trim = "" Then
                    bResultado = False
                ElseIf Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxPApellido.Text.Trim = "" Then
                    bResultado = False
                End If
            Else
                If Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNIF.Text.Trim = "" Then
                    bResultado = False
                ElseIf Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNombre.Text.Trim = "" Then
                    bResultado = False
                End If
            End If

            ' These checks apply to both types: the colegiado number must be non-empty, and the
            ' delegation, payment-management and colegiado-type combos must each have a selected
            ' value.
            If Me.m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text.Trim = "" Then
                bResultado = False
            ElseIf Me.m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue Is Nothing Then
                bResultado = False
            ElseIf Me.m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue Is Nothing Then
                bResultado = False
            ElseIf Me.m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue Is Nothing Then
                bResultado = False
            End If

            ' In Edit mode, a Sociedades colegiado with IdColegiado 0 fails with its own message.
            ' For example, a missing NIF in that state shows only this message, because
            ' bCamposColegio then blocks the generic error.
            If Me.m_frmMeFormFichaArquitecto.DisplayMode = Gui.DisplayModes.Edit And Me.m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = ComponentesDeServidor.Constantes.TiposColegiados.Sociedades AndAlso Me.m_frmMeFormFichaArquitecto.IdColegiado = 0 Then
                Gui.Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageIndicarSociedadProfesionalOMultidisciplinar"))
                bResultado = False
                bCamposColegio = True
            End If

            ' The generic error appears only when validation failed for a reason other than the
            ' sociedad case.
            If bResultado = False And bCamposColegio = False Then
                Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
            End If

            ' The outcome is also stored on the form, so code there can read it after this call
            ' without repeating the checks.
            Me.m_frmMeFormFichaArquitecto.m_bCamposObligatoriosRellenos = bResultado

            Return bResultado


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function
#End Region

End Class
