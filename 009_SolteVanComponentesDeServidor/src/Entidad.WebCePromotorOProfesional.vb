' Creates, updates and reads the identity, contact data and role of a person or organisation
' acting as a promoter or professional, using the IDbTransaction the caller passes in. The public
' WebCe methods first choose Persona or Organismo handling from the entity type. They then pass
' the first row of a contact DataTable to private helpers that update, insert or logically delete
' mail, phone and address records, and finally make sure an Encargante or Profesional record
' exists. WebCeGetEntidadDatos reads the same data back and flattens it into one row whose column
' names the update methods can read. Every method logs an unexpected exception once and rethrows
' it as LogSavedException, while an exception that is already a LogSavedException passes through
' unchanged.
Imports Generic
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports SolteVan.Constantes

Partial Public Class Entidad
    Inherits MarshalByRefObject

#Region "WebCe"

#Region "Entidades"

    ''' <summary>
    ''' Updates an existing entity in four steps: its identity, its mail and phone, its address
    ''' (promoters only) and finally its role record. All contact data comes from row 0 of
    ''' dTableInfoContacto, and any further rows are ignored. If the contact table is Nothing or
    ''' empty, identity and role are still updated but contact data is left as it is.
    ''' </summary>
    Public Sub WebCeActualizaEntidadPromotorOProfesional(ByVal dbtrans As IDbTransaction, ByVal bEsPromotor As Boolean,
                                                         ByVal iIdEntidad As Integer, ByVal iIdTipoEntidad As Integer,
                                                         ByVal sNombre As String, ByVal sApellido1 As String,
                                                         ByVal sApellido2 As String, ByVal iIdTipoOrganismo As Integer,
                                                         ByVal sObservaciones As String, ByVal dTableInfoContacto As DataTable,
                                                         ByVal iTipoProfesional As Constantes.TiposProfesionales,
                                                         ByVal sNumColegiadoProfesional As String, ByVal iIdEntidadPropietario As Integer,
                                                         ByVal sUsuario As String)
        Dim ClEntidad As New Entidad
        Dim dSetDomicilio As New DataSet
        Dim rwInfoContacto As DataRow
        Dim iIdDomicilioEntidadUsuario As Integer
        Try
            ' Only the Personas and Organismo types are handled. Any other type value skips the
            ' identity update, but contact and role handling still run.
            Select Case iIdTipoEntidad
                Case Constantes.TiposEntidades.Personas
                    ' This call differs from the one in WebCeActualizaEntidadProfesional only in
                    ' the third boolean argument, which is True here and False there.
                    UpdatePersona(dbtrans, iIdEntidad, "", sNombre, sApellido1, sApellido2, Nothing, Nothing, False, False, True,
                                  sObservaciones, sUsuario)
                Case Constantes.TiposEntidades.Organismo
                    'Paso la actividad principal del organismo ( id = 15 )
                    UpdateOrganismo(dbtrans, iIdEntidad, 15, sNombre, sObservaciones, sUsuario)
            End Select
            If Not dTableInfoContacto Is Nothing AndAlso dTableInfoContacto.Rows.Count > 0 Then
                rwInfoContacto = dTableInfoContacto.Rows(0)
                ' A DBNull Mail skips the helper entirely, so the stored mail stays untouched. An
                ' empty or blank string does reach the helper, and the helper then logically
                ' deletes the current mail. The same rule applies to Telefono below.
                If Not rwInfoContacto("Mail") Is DBNull.Value Then ActualizaMailEntidadDePromotorUOtroAgente(dbtrans, iIdEntidad,
                                                                                                             CStr(rwInfoContacto("Mail")),
                                                                                                             sUsuario)
                If Not rwInfoContacto("Telefono") Is DBNull.Value Then ActualizaTelefonoEntidadDePromotorUOtroAgente(dbtrans,
                                                                                                                     iIdEntidad,
                                                                                                                     CStr(rwInfoContacto("Telefono")),
                                                                                                                     sUsuario)
                ' Addresses are only updated for promoters, never inserted here. If GetDomicilios
                ' (called with 2 as its last argument) returns no rows, the address columns of the
                ' contact row are silently ignored.
                If bEsPromotor Then
                    ClEntidad.GetDomicilios(dbtrans, iIdEntidad, dSetDomicilio, 2)
                    If dSetDomicilio.Tables("Domicilios").Rows.Count > 0 Then
                        ' Only the first returned address is updated. Its id is taken from the
                        ' id_domicilio column.
                        iIdDomicilioEntidadUsuario = CInt(dSetDomicilio.Tables("Domicilios").Rows(0) _
                            ("id_domicilio"))
                        ' IsNullValue turns DBNull into Nothing. CStr(Nothing) then gives Nothing
                        ' and CInt(Nothing) gives 0, so a missing Id_concello is passed on as 0
                        ' instead of failing the cast.
                        ActualizarDomicilioEntidad(dbtrans, iIdEntidad, iIdDomicilioEntidadUsuario,
                                                   Constantes.TiposDomicilios.Particular, True, _
                                                   CStr(IsNullValue(rwInfoContacto("Calle"))), CStr(IsNullValue(rwInfoContacto("Numero"))), _
                                                   CStr(IsNullValue(rwInfoContacto("Piso"))), CStr(IsNullValue(rwInfoContacto("Codigo_postal"))), _
                                                   CInt(IsNullValue(rwInfoContacto("Id_concello"))), 50000, _
                                                   sUsuario
                                                   )
                    End If
                End If
            End If
            ' Runs whether or not contact data was supplied. A promoter's Encargante record is
            ' only created when missing and is never modified, while a professional's record is
            ' inserted or overwritten with the given type and membership number.
            If bEsPromotor Then
                If Not ExisteEncargante(dbtrans, iIdEntidad) Then
                    InsertEncargante(dbtrans, iIdEntidad, Constantes.TiposEncargantes.representantelegal, sUsuario)
                End If
            Else
                If Not ExisteProfesional(dbtrans, iIdEntidad) Then
                    InsertProfesional(dbtrans, iIdEntidad, CInt(iTipoProfesional), sNumColegiadoProfesional, sUsuario)
                Else
                    UpdateProfesional(dbtrans, iIdEntidad, CInt(iTipoProfesional), sNumColegiadoProfesional, sUsuario)
                End If
            End If
        Catch Ex As LogSavedException
            ' Exceptions that are already logged are passed on as they are, so each failure is
            ' written to the log file only once.
            Throw Ex
        Catch Ex As Exception
            ' Any other exception is logged here and replaced by a LogSavedException, so callers
            ' see only that type and must read the log for the cause.
            SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' A reduced update for professionals that touches only identity and mail. It takes the mail as
    ''' a plain string instead of a contact table, and it never changes phone, address or the
    ''' Profesional record.
    ''' </summary>
    Public Sub WebCeActualizaEntidadProfesional(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer,
                                                ByVal iIdTipoEntidad As Integer,
                                                ByVal sNombre As String, ByVal sApellido1 As String, ByVal sApellido2 As String,
                                                ByVal iIdTipoOrganismo As Integer, ByVal sObservaciones As String,
                                                ByVal sMail As String, ByVal iTipoProfesional As Constantes.TiposProfesionales,
                                                ByVal sNumColegiado As String, ByVal sUsuario As String)
        Dim ClEntidad As New Entidad

        Try
            Select Case iIdTipoEntidad
                Case Constantes.TiposEntidades.Personas
                    UpdatePersona(dbtrans, iIdEntidad, "", sNombre, sApellido1, sApellido2, Nothing, Nothing, False, False, False,
                                  sObservaciones, sUsuario)
                Case Constantes.TiposEntidades.Organismo
                    'Paso la actividad principal del organismo ( id = 15 )
                    UpdateOrganismo(dbtrans, iIdEntidad, 15, sNombre, sObservaciones, sUsuario)
            End Select
            ' In VB both "" and Nothing compare equal to "", so an empty mail leaves the stored
            ' mail unchanged. This differs from the contact-table path above, where an empty
            ' string deletes the mail.
            If sMail <> "" Then ActualizaMailEntidadDePromotorUOtroAgente(dbtrans, iIdEntidad, sMail, sUsuario)
        Catch Ex As LogSavedException
            Throw Ex
        Catch Ex As Exception
            SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new entity and returns its generated id. It requires dTableInfoContacto to be
    ''' non-Nothing, because its Rows are read without a check for both promoters and professionals.
    ''' Each contact row becomes an address (promoters only), row 0 supplies the mail and phone, and
    ''' the new role record is linked to iIdEntidadPropietario.
    ''' </summary>
    Public Function WebCeInsertaEntidadPromotorOProfesional(ByVal dbtrans As IDbTransaction, ByVal bEsPromotor As Boolean,
                                                            ByVal sNif As String, ByVal iTipoEntidad As Integer,
                                                            ByVal sNombre As String, ByVal sApellido1 As String,
                                                            ByVal sApellido2 As String, ByVal iTipoOrganismo As Integer,
                                                            ByVal sObservaciones As String,
                                                            ByVal dTableInfoContacto As DataTable,
                                                            ByVal iTipoProfesional As Constantes.TiposProfesionales,
                                                            ByVal sNumColegiadoProfesional As String,
                                                            ByVal iIdEntidadPropietario As Integer,
                                                            ByVal sUsuario As String) _
        As Integer

        Dim iIdEntidad As Integer
        Dim rwInfoContacto As DataRow
        Try
            ' Any type other than Personas is created as an Organismo, which differs from the
            ' update path, where unknown types are skipped.
            If iTipoEntidad = Constantes.TiposEntidades.Personas Then
                iIdEntidad = InsertPersona(dbtrans, sNif, sNombre, sApellido1, sApellido2, Nothing, Nothing, False, False, True,
                                           sObservaciones, sUsuario)
            Else
                iIdEntidad = InsertOrganismo(dbtrans, sNif, sNombre, iTipoOrganismo, sObservaciones, sUsuario)
            End If
            If bEsPromotor Then
                ' Every row is written as a Particular address. A row whose id_domicilio is DBNull
                ' or not positive is inserted; otherwise the existing address with that id is
                ' updated and reassigned to the new entity.
                For Each rwInfoContacto In dTableInfoContacto.Rows
                    ' OrElse short-circuits, so the numeric comparison is never evaluated on a
                    ' DBNull id.
                    If rwInfoContacto("id_domicilio") Is DBNull.Value OrElse rwInfoContacto("id_domicilio") <= 0 Then
                        ' In the insert branch, numero, piso and codigo_postal may be DBNull and
                        ' become "". Calle and id_concello are cast directly, so a DBNull in
                        ' either of them makes the cast throw and the whole call fail.
                        InsertDomicilioConRefCatastral(iIdEntidad, Constantes.TiposDomicilios.Particular, False,
                                                       Now, CStr(rwInfoContacto("Calle")),
                                                       CStr(IIf(rwInfoContacto("numero") Is DBNull.Value, "",
                                                                rwInfoContacto("numero"))),
                                                       CStr(IIf(rwInfoContacto("piso") Is DBNull.Value, "",
                                                                rwInfoContacto("piso"))),
                                                       CStr(IIf(rwInfoContacto("codigo_postal") Is DBNull.Value, "",
                                                                rwInfoContacto("codigo_postal"))),
                                                       CInt(rwInfoContacto("id_concello")), New Number(50000),
                                                       New Object() {sUsuario}, "")
                    Else
                        ' Unlike the insert branch, the update branch casts numero, piso and
                        ' Codigo_postal without a DBNull check, so a row with an existing
                        ' id_domicilio must have all address columns filled.
                        UpdateDomicilioConRefCatastral(CInt(rwInfoContacto("id_domicilio")), iIdEntidad,
                                                       Constantes.TiposDomicilios.Particular, CStr(rwInfoContacto("Calle")),
                                                       CStr(rwInfoContacto("numero")),
                                                       CStr(rwInfoContacto("piso")),
                                                       CStr(rwInfoContacto("Codigo_postal")), CInt(rwInfoContacto("id_concello")), 50000,
                                                       False, New Object() {sUsuario}, "")
                    End If
                Next
            End If
            ' Mail and phone are taken only from row 0 and are only inserted, never looked up
            ' first. A DBNull value skips that record.
            If dTableInfoContacto.Rows.Count > 0 Then
                rwInfoContacto = dTableInfoContacto.Rows(0)
                ' New mails are stored as VisadosTortafen for promoters and professionals alike.
                If Not rwInfoContacto("Mail") Is DBNull.Value Then InsertMail(dbtrans, iIdEntidad, Constantes.TiposMail.VisadosTortafen, CStr(rwInfoContacto("Mail")),
                                                                              True, New Object() {sUsuario})
                ' New phones are stored as Contacto, which is the type
                ' ActualizaTelefonoEntidadDePromotorUOtroAgente later looks for and the first type
                ' WebCeGetEntidadDatos reads.
                If Not rwInfoContacto("telefono") Is DBNull.Value Then InsertTelefono(dbtrans, iIdEntidad,
                                                                                      Constantes.TiposTelefonos.Contacto,
                                                                                      CStr(rwInfoContacto("telefono")), True,
                                                                                      New Object() {sUsuario})
            End If
            ' The owner link is written only in the same branch that creates the role record. The
            ' text passed to WebCeInsertEntidadesPropietario names the new id and NIF, for example
            ' " Inserta Entidad Encargante 42 con nif X".
            If bEsPromotor Then
                If Not ExisteEncargante(dbtrans, iIdEntidad) Then
                    InsertEncargante(dbtrans, iIdEntidad, Constantes.TiposEncargantes.representantelegal, sUsuario)
                    WebCeInsertEntidadesPropietario(dbtrans, iIdEntidad, iIdEntidadPropietario, iIdEntidad, sUsuario, "",
                                                    " Inserta Entidad Encargante " & iIdEntidad.ToString & " con nif " &
                                                    sNif)
                End If
            Else
                If Not ExisteProfesional(dbtrans, iIdEntidad) Then
                    InsertProfesional(dbtrans, iIdEntidad, CInt(iTipoProfesional), sNumColegiadoProfesional, sUsuario)
                    WebCeInsertEntidadesPropietario(dbtrans, iIdEntidad, iIdEntidadPropietario, iIdEntidad, sUsuario, "",
                                                    " Inserta Entidad Profesional " & iIdEntidad.ToString & " con nif " & sNif
                                                   )
                End If
            End If
            ' Reached only when every insert succeeded. On any failure the LogSavedException
            ' propagates and no id is returned.
            Return iIdEntidad
        Catch Ex As LogSavedException
            Throw Ex
        Catch Ex As Exception
            SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Applies one set of edits to an entity and to its copies held by other owners. If any owner
    ''' row already lists iIdEntidad as its id_entidad_actual, nothing at all is updated. Example:
    ''' iIdEntidad 12, iIdEntidadPropietario 7, rows (owner 7, current 30) and (owner 9, current
    ''' 31). No row has current 12, so entity 12 is updated, the owner 7 row is skipped, and entity
    ''' 31 is updated with the same data.
    ''' </summary>
    Public Sub WebCeActualizaEntidadYEntidadesActualesDeOtrosPropietarios(ByVal dbtrans As IDbTransaction,
                                                                          ByVal bEsPromotor As Boolean,
                                                                          ByVal iIdEntidad As Integer,
                                                                          ByVal iIdTipoEntidad As Integer,
                                                                          ByVal sNombre As String, ByVal sApellido1 As String,
                                                                          ByVal sApellido2 As String,
                                                                          ByVal iIdTipoOrganismo As Integer,
                                                                          ByVal sObservaciones As String,
                                                                          ByVal dTableInfoContacto As DataTable,
                                                                          ByVal iTipoProfesional As Constantes.TiposProfesionales,
                                                                          ByVal sNumColegiadoProfesional As String,
                                                                          ByVal iIdEntidadPropietario As Integer,
                                                                          ByVal sUsuario As String)
        Dim dSetEntidadesPropietarias As New DataSet
        Dim dTableEntidadesPropietarias As DataTable
        Dim ClEntidad As New Entidad
        Dim rwEntidadesPropietarias As DataRow
        Dim bEntidadActualEnDTable As Boolean
        Try
            ' Fetches the owner rows of the entity, passing -1 and True as the remaining
            ' arguments. The columns id_entidad_actual and id_entidad_propietario of the returned
            ' table drive the rest of the method.
            dTableEntidadesPropietarias = ClEntidad.WebCeGetInfoEntidadesPropietariosDeEntidad(dbtrans, iIdEntidad, -1,
                                                                                               True)
            For Each rwEntidadesPropietarias In dTableEntidadesPropietarias.Rows
                ' The flag is only ever set to True and never reset, so a single matching row is
                ' enough to block every update below.
                If rwEntidadesPropietarias("id_entidad_actual") = iIdEntidad Then
                    bEntidadActualEnDTable = True
                End If
            Next
            If Not bEntidadActualEnDTable Then
                ' The entity itself is updated first. The loop then copies the same name, contact
                ' data and role onto each entity held by another owner.
                ClEntidad.WebCeActualizaEntidadPromotorOProfesional(dbtrans, bEsPromotor, iIdEntidad,
                                                                    iIdTipoEntidad, sNombre,
                                                                    sApellido1, sApellido2, iIdTipoOrganismo,
                                                                    sObservaciones, dTableInfoContacto, iTipoProfesional,
                                                                    sNumColegiadoProfesional,
                                                                    iIdEntidadPropietario, sUsuario)
                For Each rwEntidadesPropietarias In dTableEntidadesPropietarias.Rows
                    ' Rows owned by iIdEntidadPropietario are skipped. The caller's own entity for
                    ' that owner was already updated above through iIdEntidad.
                    If rwEntidadesPropietarias("id_entidad_propietario") <> _
                        iIdEntidadPropietario Then _
                        ClEntidad.WebCeActualizaEntidadPromotorOProfesional(dbtrans, bEsPromotor,
                                                                            CInt(rwEntidadesPropietarias(
                                                                                "id_entidad_Actual")),
                                                                            iIdTipoEntidad, sNombre,
                                                                            sApellido1, sApellido2, iIdTipoOrganismo,
                                                                            sObservaciones,
                                                                            dTableInfoContacto, iTipoProfesional,
                                                                            sNumColegiadoProfesional,
                                                                            iIdEntidadPropietario, sUsuario)
                Next
            End If

        Catch Ex As LogSavedException
            Throw Ex
        Catch Ex As Exception
            SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

#End Region

#Region "Entidades"

    ''' <summary>
    ''' This and the five wrappers below share one pattern: wrap sUsuario in a one-element parameter
    ''' array, forward the call to a fresh Entidad instance with the caller's transaction, and apply
    ''' the same log-once exception handling.
    ''' </summary>
    Private Function InsertarDomicilioEntidad(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer,
                                              ByVal iIdTipoDomicilio As Integer, ByVal bMandarFactura As Boolean,
                                              ByVal dtFechaInicial As DateTime, ByVal sCalle As String,
                                              ByVal sNumero As String, ByVal sPiso As String, ByVal sCp As String,
                                              ByVal iIdMunicipio As Integer, ByVal iIdLocalidad As Integer,
                                              ByVal sUsuario As String) As Integer
        Dim sParameters() As Object = {sUsuario}
        Dim ClEntidad As New Entidad()
        Try
            Return ClEntidad.InsertDomicilio(dbTrans, iIdEntidad, iIdTipoDomicilio, bMandarFactura, dtFechaInicial,
                                             sCalle, sNumero, sPiso, sCp, iIdMunicipio, iIdLocalidad, sParameters)
        Catch Ex As LogSavedException
            Throw Ex
        Catch Ex As Exception
            SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Always passes True and Nothing as the trailing options. The locality id is wrapped in a
    ''' Number, unlike the plain integer that InsertarDomicilioEntidad passes.
    ''' </summary>
    Private Sub ActualizarDomicilioEntidad(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer,
                                           ByVal iIdDomicilio As Integer, ByVal iIdTipoDomicilio As Integer,
                                           ByVal bMandarFactura As Boolean, ByVal sCalle As String,
                                           ByVal sNumero As String, ByVal sPiso As String, ByVal sCp As String,
                                           ByVal iIdMunicipio As Integer,
                                           ByVal iIdLocalidad As Integer, ByVal sUsuario As String)
        Dim sParameters() As Object = {sUsuario}
        Dim ClEntidad As New Entidad()
        Try
            ClEntidad.UpdateDomicilio(dbTrans, iIdDomicilio, iIdEntidad, iIdTipoDomicilio, sCalle, sNumero, sPiso, sCp,
                                      iIdMunicipio, New Number(iIdLocalidad), True, sParameters, Nothing)
        Catch Ex As LogSavedException
            Throw Ex
        Catch Ex As Exception
            SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns whatever InsertMail returns, unchanged.
    ''' </summary>
    Private Function InsertarMailEntidad(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer,
                                         ByVal iIdTipoMail As Integer,
                                         ByVal sMail As String, ByVal bMandarAvisoMail As Boolean, ByVal sUsuario As String) _
        As Integer
        Dim sParameters() As Object = {sUsuario}
        Dim ClEntidad As New Entidad()
        Try
            Return ClEntidad.InsertMail(dbTrans, iIdEntidad, iIdTipoMail, sMail, bMandarAvisoMail, sParameters)
        Catch Ex As LogSavedException
            Throw Ex
        Catch Ex As Exception
            SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Passes True as the flag before the parameter array on every update.
    ''' </summary>
    Private Sub ActualizarMailEntidad(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer,
                                      ByVal iIdMail As Integer, ByVal iIdTipoMail As Integer, ByVal sMail As String,
                                      ByVal sUsuario As String)
        Dim sParameters() As Object = {sUsuario}
        Dim ClEntidad As New Entidad()
        Try
            ClEntidad.UpdateMail(dbTrans, iIdMail, iIdEntidad, iIdTipoMail, sMail, True, sParameters)
        Catch Ex As LogSavedException
            Throw Ex
        Catch Ex As Exception
            SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns whatever InsertTelefono returns, unchanged.
    ''' </summary>
    Private Function InsertarTelefonoEntidad(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer,
                                             ByVal iIdTipoTelefono As Integer, ByVal sTelefono As String,
                                             ByVal bMandarAvisoTelefono As Boolean, ByVal sUsuario As String) As Integer
        Dim sParameters() As Object = {sUsuario}
        Dim ClEntidad As New Entidad()
        Try
            Return ClEntidad.InsertTelefono(dbTrans, iIdEntidad, iIdTipoTelefono, sTelefono, bMandarAvisoTelefono,
                                            sParameters)
        Catch Ex As LogSavedException
            Throw Ex
        Catch Ex As Exception
            SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Like ActualizarMailEntidad, this always passes True before the parameter array.
    ''' </summary>
    Private Sub ActualizarTelefonoEntidad(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer,
                                          ByVal iIdTelefono As Integer,
                                          ByVal iIdTipoTelefono As Integer, ByVal sTelefono As String, ByVal sUsuario As String)
        Dim sParameters() As Object = {sUsuario}
        Dim ClEntidad As New Entidad()
        Try
            ClEntidad.UpdateTelefono(dbTrans, iIdTelefono, iIdEntidad, iIdTipoTelefono, sTelefono, True, sParameters)
        Catch Ex As LogSavedException
            Throw Ex
        Catch Ex As Exception
            SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Makes the current mail of an entity match sMail. A non-empty value updates the existing
    ''' record or creates a new one, and an empty value logically deletes the existing record. sMail
    ''' must not be Nothing, because it is trimmed before any check.
    ''' </summary>
    Private Sub ActualizaMailEntidadDePromotorUOtroAgente(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer,
                                                          ByVal sMail As String, ByVal sUsuario As String)
        Dim ClEntidad As New Entidad
        Dim iIdMail As Integer
        Dim eTipoMail As Constantes.TiposMail
        Try
            ' Trimming first means a value made only of spaces counts as empty and deletes the
            ' current mail.
            sMail = sMail.Trim
            eTipoMail = Constantes.TiposMail.VisadosTortafen
            ' Zero means there is no current mail of that type, and VisadosTortafen wins when both
            ' types exist. eTipoMail follows the type actually found, so the update or delete
            ' below hits that same record.
            iIdMail = ClEntidad.GetIdMailVigente(dbTrans, iIdEntidad, Constantes.TiposMail.VisadosTortafen)
            If iIdMail = 0 Then
                iIdMail = ClEntidad.GetIdMailVigente(dbTrans, iIdEntidad, Constantes.TiposMail.Particular)
                eTipoMail = Constantes.TiposMail.Particular
            End If
            'Si está en la pantalla el mail
            If sMail <> "" Then
                If iIdMail > 0 Then
                    ActualizarMailEntidad(dbTrans, iIdEntidad, iIdMail, eTipoMail, CStr(IsNullValue(sMail)), sUsuario)
                Else
                    eTipoMail = Constantes.TiposMail.VisadosTortafen
                    ' With no current mail, professionals get a VisadosTortafen mail and everyone
                    ' else a Particular one. This matches the read order in WebCeGetEntidadDatos.
                    If Not ClEntidad.ExisteProfesional(dbTrans, iIdEntidad) Then eTipoMail = Constantes.TiposMail.Particular
                    InsertarMailEntidad(dbTrans, iIdEntidad, eTipoMail, CStr(IsNullValue(sMail)), True, sUsuario)
                End If
            Else
                ' The delete uses the type that was actually found, so the Particular mail is
                ' removed when no VisadosTortafen mail existed. With no current mail, nothing
                ' happens.
                If iIdMail > 0 Then ClEntidad.DeleteLogicoMail(dbTrans, iIdEntidad, iIdMail, eTipoMail, sUsuario)
            End If
        Catch Ex As LogSavedException
            Throw Ex
        Catch Ex As Exception
            SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The phone counterpart of the mail helper, but it handles only the Contacto type. A phone
    ''' stored only as ParticularFijo is never updated or deleted here. An edit inserts a new
    ''' Contacto phone instead, and WebCeGetEntidadDatos then shows that one first.
    ''' </summary>
    Private Sub ActualizaTelefonoEntidadDePromotorUOtroAgente(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer,
                                                              ByVal sTelefono As String, ByVal sUsuario As String)
        Dim ClEntidad As New Entidad
        Dim iIdTelefono As Integer
        Try
            ' As with mail, trimming turns a blank value into "", and "" leads to a logical delete
            ' of the Contacto phone.
            sTelefono = sTelefono.Trim
            iIdTelefono = ClEntidad.GetIdTelefonoVigente(dbTrans, iIdEntidad, Constantes.TiposTelefonos.Contacto)
            'Si está en la pantalla el telefono
            If Not IsNullValue(sTelefono) = "" Then
                If iIdTelefono > 0 Then
                    ActualizarTelefonoEntidad(dbTrans, iIdEntidad, iIdTelefono, Constantes.TiposTelefonos.Contacto, sTelefono,
                                              sUsuario)
                Else
                    InsertarTelefonoEntidad(dbTrans, iIdEntidad, CInt(Constantes.TiposTelefonos.Contacto), sTelefono,
                                            True, sUsuario)
                End If
            Else
                ' Passes -1 as the type argument instead of Contacto, even though the id was
                ' looked up by the Contacto type.
                If iIdTelefono > 0 Then ClEntidad.DeleteLogicoTelefono(dbTrans, iIdEntidad, iIdTelefono, -1, sUsuario)
            End If
        Catch Ex As LogSavedException
            Throw Ex
        Catch Ex As Exception
            SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing for DBNull and the value itself for anything else. The callers above rely on
    ''' CStr(Nothing) giving Nothing and CInt(Nothing) giving 0.
    ''' </summary>
    Private Function IsNullValue(ByVal Value As Object) As Object
        'retorna nothing si el valor pasado es un vbnull, util porque si se actualiza un campo que no permite
        'nulos con un vbnull, de Access por ejemplo, este da un error, pero si se actualiza con un null,da error
        'en los que se acepten valores null, y en los que no.
        Try
            Return IIf(Value Is DBNull.Value, Nothing, Value)
        Catch Ex As LogSavedException
            Throw Ex
        Catch Ex As Exception
            SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Returns the identity of an entity as a DataSet. If the entity is not flagged by
    ''' WebCeEsArquitecto, or contact data is requested, the identity and contact data are flattened
    ''' into a single table named Entidades. Otherwise the set holds only DatosIdentificativos. The
    ''' renamed columns Mail, Telefono, Codigo_Postal and Id_Concello are the names the update
    ''' methods read. DataRow column lookup ignores case, so they also match spellings such as
    ''' Codigo_postal.
    ''' </summary>
    Public Function WebCeGetEntidadDatos(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer, _
                                         ByVal iIdIdioma As Byte, _
                                         Optional ByVal bCompletarConDatosContacto As Boolean = False) As DataSet
        Dim dSetDatosPersonales As New DataSet
        Dim dSetDatos As New DataSet
        Dim iTipoEntidad As Constantes.TiposEntidades
        Dim sMail As String
        Dim sTelefono As String
        Dim dColumn As DataColumn
        Dim dTable As DataTable
        Try
            ' The stored type selects the reader and the table name to rename. Anything other than
            ' Personas is read as an organismo.
            iTipoEntidad = CInt(GetTipoEntidad(iIdEntidad, dbtrans))
            If iTipoEntidad = Constantes.TiposEntidades.Personas Then
                dSetDatos = GetPersona(dbtrans, iIdEntidad)
                dSetDatos.Tables("persona").TableName = "DatosIdentificativos"
                ' These four persona-only columns are dropped so the identity table offers only
                ' fields that the update methods accept.
                dSetDatos.Tables("DatosIdentificativos").Columns.Remove("sexo")
                dSetDatos.Tables("DatosIdentificativos").Columns.Remove("fecha_nacimiento")
                dSetDatos.Tables("DatosIdentificativos").Columns.Remove("esempleado")
                dSetDatos.Tables("DatosIdentificativos").Columns.Remove("esencargante")
            Else
                dSetDatos = GetOrganismo(dbtrans, iIdEntidad, False)
                dSetDatos.Tables("organismo").TableName = "DatosIdentificativos"
            End If
            'Si son unos datos completados por un empleado, se sacan tb los datos de contacto
            If WebCeEsArquitecto(dbtrans, iIdEntidad) = 0 Or bCompletarConDatosContacto = True Then
                GetDomiciliosCompleto(dbtrans, iIdEntidad, dSetDatosPersonales, iIdIdioma)
                dSetDatos.Tables.Add(dSetDatosPersonales.Tables("domicilios").Copy)
                dSetDatos.Tables("domicilios").TableName = "DatosContacto"
                dSetDatos.Tables("DatosContacto").Columns.Add("Mail")
                dSetDatos.Tables("DatosContacto").Columns.Add("Telefono")
                If ExisteProfesional(dbtrans, iIdEntidad) = True Then
                    ' sMail starts as Nothing, and in VB Nothing = "" is True. So a
                    ' non-professional, or a professional with no VisadosTortafen mail, falls
                    ' through to the Particular mail below. The phone falls back from Contacto to
                    ' ParticularFijo the same way.
                    sMail = GetMailVigente(dbtrans, iIdEntidad, Constantes.TiposMail.VisadosTortafen)
                End If
                If sMail = "" Then sMail = GetMailVigente(dbtrans, iIdEntidad, Constantes.TiposMail.Particular)
                ' A phone of type Contacto is preferred, and ParticularFijo is used only when the
                ' first lookup returns "" or Nothing.
                sTelefono = GetTelefonoVigente(dbtrans, iIdEntidad, Constantes.TiposTelefonos.Contacto)
                If sTelefono = "" Then sTelefono = GetTelefonoVigente(dbtrans, iIdEntidad, Constantes.TiposTelefonos.ParticularFijo)
                ' Mail and phone are written only into the first address row. With no address
                ' rows, they are read but dropped.
                If dSetDatos.Tables("DatosContacto").Rows.Count > 0 Then dSetDatos.Tables("DatosContacto").Rows(0)("Mail") = sMail
                If dSetDatos.Tables("DatosContacto").Rows.Count > 0 Then dSetDatos.Tables("DatosContacto").Rows(0)("Telefono") = sTelefono
                ' DataTable refuses to remove a column that belongs to its primary key, so the key
                ' is cleared before the id and type columns are dropped.
                dSetDatos.Tables("DatosContacto").PrimaryKey = Nothing
                dSetDatos.Tables("DatosContacto").Columns.Remove("mandarfactura")
                dSetDatos.Tables("DatosContacto").Columns.Remove("tipodomicilio")
                dSetDatos.Tables("DatosContacto").Columns.Remove("id_tipo_domicilio")
                dSetDatos.Tables("DatosContacto").Columns.Remove("id_domicilio")
                dSetDatos.Tables("DatosContacto").Columns.Remove("fecha_final")
                dSetDatos.Tables("DatosContacto").Columns.Remove("fecha_inicial")
                dSetDatos.Tables("DatosContacto").Columns.Remove("Id_Area_Municipio")
                ' These renames give the contact columns the names the update methods read, so the
                ' returned row can be sent back as dTableInfoContacto without changes.
                dSetDatos.Tables("DatosContacto").Columns("cp").ColumnName = "Codigo_Postal"
                dSetDatos.Tables("DatosContacto").Columns("Municipio").ColumnName = "Concello"
                dSetDatos.Tables("DatosContacto").Columns("Id_Municipio").ColumnName = "Id_Concello"
                dSetDatos.Tables("DatosContacto").Columns("Id_Area_Provincia").ColumnName = "Id_Provincia"
                dSetDatos.Tables("DatosContacto").Columns("Region").ColumnName = "Autonomia"
                dSetDatos.Tables("DatosContacto").Columns("Id_Area_Region").ColumnName = "Id_Autonomia"
                dSetDatos.Tables("DatosContacto").Columns("Id_Area_Pais").ColumnName = "Id_Pais"

                ' Every contact column is added to a copy of the identity table, and only row 0 of
                ' each table is merged. If the identity and contact tables shared a column name,
                ' Columns.Add would throw and the whole read would fail.
                dTable = dSetDatos.Tables("DatosIdentificativos").Copy
                dTable.TableName = "Entidades"
                For Each dColumn In dSetDatos.Tables("DatosContacto").Columns
                    dTable.Columns.Add(dColumn.ColumnName, dColumn.DataType)
                    If dTable.Rows.Count > 0 And dSetDatos.Tables("DatosContacto").Rows.Count > 0 Then
                        dTable.Rows(0)(dColumn.ColumnName) = dSetDatos.Tables("DatosContacto").Rows(0)(dColumn.ColumnName)
                    End If
                Next
                dSetDatos.Tables.Add(dTable)
                ' Both source tables are removed, so in this branch Entidades is the only table in
                ' the returned set.
                dSetDatos.Tables.Remove("DatosContacto")
                dSetDatos.Tables.Remove("DatosIdentificativos")
                ' Marks the merged values as unchanged, so the returned rows carry no pending
                ' Modified state.
                dSetDatos.AcceptChanges()
            End If

            Return dSetDatos
        Catch Ex As LogSavedException
            Throw Ex
        Catch Ex As Exception
            SaveErrorInLogFile(Ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

#End Region


#End Region

End Class
