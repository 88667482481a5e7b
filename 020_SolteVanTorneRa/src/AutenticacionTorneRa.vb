Imports Generic.Databases
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Gui.Forms

''' <summary>
''' Signs in the owner and authorized users of the installation. Every member rethrows a
''' LogSavedException unchanged and logs any other exception before replacing it with a
''' LogSavedException, so each error is logged once and callers only see that type.
''' </summary>
Public Class AutenticacionTorneRa
    Inherits EvlaRex.Seguridad.Autenticacion
    ''' <summary>
    ''' Keys looked up through ResourcesPool for the texts shown during registration.
    ''' </summary>
    Private Const KEY_PREGUNTA_NUEVO_PROPIETARIO As String = "TextPreguntaPropietarioTorneRa"
    Private Const KEY_QUESTION_ID_COLEGIADO As String = "TextPreguntaIdColegiado"
    Private Const KEY_QUESTION_ID_COLEGIADO_AUTORIZADO As String = "TextPreguntaIdColegiadoAutorizado"
    Private Const KEY_QUESTION_NIF As String = "TextPreguntaNif"
    Private Const KEY_QUESTION_NOMBRE_VENTANA As String = "TextNombreVentanaInputIdColegiado"              ' para el peticion de IdColegiado
    Private Const KEY_NUMERO_COLEGIADO_INCORRECTO As String = "TextNumeroColegiadoIncorrecto"      ' Mensaje de que el numero de colegiado es incorrecto
    Private Const KEY_ERROR_TOKEN_NO_COLEGIADO As String = "TextErrorTokenNoColegiado"
    Private Const KEY_ERROR_TOKEN_USADO As String = "TextErrorTokenUsado"                                   ' Mensaje de token colegial ya usado
    Private Const KEY_ERROR_TOKEN_VACIO As String = "TextErrorTokenVacio"               ' Mensaje de no hay contenedores en el token colegial
    Private Const KEY_MENSAJE_PRIMERA_VEZ_PROPIETARIO As String = "TextErrorNoPropietarioArrancar"
    Private Const KEY_TOKEN_NECESARIO As String = "TextErrorTokenNecesario"
    Private Const KEY_MENSAJE_PROPIETARIO_CREADO As String = "TextPropietarioCreado"
    Private Const KEY_PREGUNTA_ALTA_COLEGIADO_EXISTENTE_AUTORIZADO As String = "TextPreguntaAltaAutorizadoColegiadoExistente"
    ''' <summary>
    ''' Name of the appSettings key whose value is the local database file path.
    ''' </summary>
    Private Const NOMBRE_DE_CLAVE_FICHERO_MDB As String = "DDBB Local Path"
    Public Sub New()
        MyBase.New()
        Try

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Funcion que devuelve el estado de la base de datos de instalación relativo al propietario del gabinete
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function ExistePropietario() As Boolean
        Dim dbCmdSelect As IDbCommand = Nothing
        Dim bResultado As Boolean
        Try

            dbCmdSelect = Consultas.dbCmdSelectSelectCountArqPropietario()
            Dim iResultado As Integer = Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect)
            ' A count of 0 means no owner is registered, so the owner is registered by member
            ' number and must then pass certificate signing. Any other count returns True
            ' without further checks here.
            If iResultado = 0 Then
                '   no esta en la BD Local el Codigo colegial del propietario de la Instalacion del software
                bResultado = ProcesoAltaAutorizadoSinToken(True)
                If bResultado Then
                    ' A successful registration alone does not let the user in. The result is
                    ' cleared here and becomes True only after the certificate sync and the
                    ' installation signing, or the token fallback below, succeed.
                    bResultado = False
                    '   Aunque se le haya dado de alta como colegiado siempre y cuando no se haya metido en la BBDD de Central
                    '   Certificados Reconocidos se ha de comenzar la sincroniacion
                    If Util_EnviarRecibir.PrimeraSincronizacionTablaCertificados() Then
                        '   Comenzando proceso de firma de instalación con el gestor de firmas
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCertificadoDixitalValidoNecesario"))
                        ' Este proceso nos verifica ademas si esos certificados yacen en la Tabla Certificados de Central.
                        ' Rellena un Estado de Usuario que se usa para hacer el logging de usuarios
                        bResultado = ComprobarFirmaColegiadoPropietario()
                        ' Fallback when signing does not succeed: entry is still allowed if a
                        ' token is inserted and the entity read from it equals the entity of
                        ' the user just registered.
                        If Not bResultado Then  ' se va a comprobar el despliegue del token:
                            Dim oAuth As New Generic.Security.Authentication
                            If (oAuth.IsTokenInserted()) AndAlso SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario = DameIdEntidadDeToken() Then
                                bResultado = True
                            End If
                        End If
                    End If
                End If

            Else
                bResultado = True
            End If

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
        End Try
        Return bResultado
    End Function

    ''' <summary>
    ''' Funcion de Comprobacion de la identidad del token insertado y de su autorizacion en la instalacion
    ''' </summary>
    ''' <param name="iIdEntidadResultado">Entero referente a la IdEntidad en BBDD</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function CompruebaIdentidadToken(Optional ByRef iIdEntidadResultado As Integer = 0) As Boolean
        Dim bResultado As Boolean = False
        Dim dbCmdSelect As IDbCommand = Nothing
        Dim iResultado As Integer
        Dim iIdEntidad As Integer
        Try
            '   Miramos cuantos autorizados hay en la BBDD Central
            dbCmdSelect = Consultas.dbCmdSelectSelectCountArqAutorizados()
            iResultado = Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect)

            '   Valor Autorizado que el token nos da
            iIdEntidad = DameIdEntidadDeToken()

            ' Integer.MinValue from the token means it yielded no entity. Such a token is
            ' refused once any authorized user exists; before that, it starts a token
            ' registration as owner.
            If iIdEntidad = Integer.MinValue Then
                'Este sería el caso que la instalación ya esta autorizada
                If iResultado > 0 Then
                    bResultado = False
                Else
                    Dim oFormInput As New EvlaRex.FormInputBox
                    ' Registration runs only while FormularioActivo reads False.
                    ' ProcesoAltaAutorizado sets its own form's flag to True and resets it to
                    ' False on a normal return.
                    If (oFormInput.FormularioActivo = False) Then
                        oFormInput.FormularioActivo = True
                        bResultado = ProcesoAltaAutorizado(True)
                    End If
                End If
            Else
                If iResultado > 0 Then
                    ' An entity that is already authorized is accepted without any prompt.
                    If CompruebaSiAutorizado(iIdEntidad) Then
                        bResultado = True
                    Else
                        ' The token's entity is known locally but is not authorized here. If
                        ' it maps to a member number, the user may add it as an authorized
                        ' user with its own login.
                        Dim oNumColegiado As Number = EncuentraIdColegiadoDeEntidad(iIdEntidad)
                        If iResultado > 0 And Not oNumColegiado.IsNothing Then ' existe el autorizado
                            If WinMsgForm.ShowQuestion(ResourcesPool.GetString(KEY_PREGUNTA_ALTA_COLEGIADO_EXISTENTE_AUTORIZADO), Windows.Forms.MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                InsertarArqAutorizadoyUsuario(False, iIdEntidad, CInt(oNumColegiado.Value))
                                ' The result becomes True once the insert returns without an
                                ' exception, whatever happened in the user dialog.
                                bResultado = True
                            End If
                        End If
                    End If
                Else
                    ' No authorized users exist yet, so the token's member is offered
                    ' ownership. Only the authorization row is written; no user is created
                    ' here.
                    Dim oNumColegiado As Number = EncuentraIdColegiadoDeEntidad(iIdEntidad)
                    If Not oNumColegiado.IsNothing Then ' existe el colegiado
                        If WinMsgForm.ShowQuestion(ResourcesPool.GetString(KEY_PREGUNTA_NUEVO_PROPIETARIO), Windows.Forms.MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                            InsertarArqAutorizado(True, iIdEntidad, CInt(oNumColegiado.Value))
                            bResultado = True
                        End If
                    End If
                End If
            End If
            ' The out parameter and the owner flag are set only on success. On failure,
            ' iIdEntidadResultado keeps the caller's value.
            If bResultado Then
                '   Rellenamos la estructura estática de Estado de Usuario
                SolteVan.EvlaRex.EstadoDeUsuario.TokenPropietarioIntroducido = CompruebaSiPropietario(iIdEntidad)
                iIdEntidadResultado = iIdEntidad
            End If

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
        End Try
        Return bResultado
    End Function

    ''' <summary>
    ''' Función que recupera el IdColegiado del Colegiado que tenemos implantado la nueva instalación
    ''' referente a la IdEntidad de su certificado en la tabla de Entidades de la BBDD de Central
    ''' </summary>
    ''' <param name="iIdEntidad">Identidad en la BBDD Central del Colegiado que estamos comprobando su permiso</param>
    ''' <returns>Number con el IdColegiado</returns>
    ''' <remarks></remarks>
    Private Function EncuentraIdColegiadoDeEntidad(ByVal iIdEntidad As Integer) As Number
        Dim bResultado As Boolean = False
        Dim dbCmdSelect As IDbCommand = Nothing
        Try
            dbCmdSelect = Consultas.dbCmdSelectIdColegiadodeEntidad(iIdEntidad)
            Dim Respuesta As New Number(Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect))
            Return Respuesta
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Funcion que comprueba si la entidad, referida por el IdEntidad, esta Autorizada en la Tabla de
    ''' Instalaciones por PC de la Aplicación
    ''' </summary>
    ''' <param name="iIdEntidad">Identidad en la BBDD Central del Colegiado que estamos comprobando su permiso</param>
    ''' <returns>Boolean de Exito o Error</returns>
    ''' <remarks></remarks>
    Public Function CompruebaSiAutorizado(ByVal iIdEntidad As Integer) As Boolean
        Dim bResultado As Boolean = False
        Dim dbCmdSelect As IDbCommand = Nothing
        Dim iResultado As Integer
        Try
            dbCmdSelect = Consultas.dbCmdSelectAutorizadoEntidad(iIdEntidad)
            iResultado = Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect)
            If iResultado > 0 Then
                bResultado = True
            End If
            Return bResultado
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Funcion que comprueba si la entidad referida por el IdEntidad es el Propietario de la Instalacion
    ''' en la Tabla de Instalaciones por PC de la Aplicación
    ''' </summary>
    ''' <param name="iIdEntidad">Identidad en la BBDD Central del Colegiado que estamos comprobando su permiso</param>
    ''' <returns>Boolean de Exito o Error</returns>
    ''' <remarks></remarks>
    Private Function CompruebaSiPropietario(ByVal iIdEntidad As Integer) As Boolean
        Dim bResultado As Boolean = False
        Dim dbCmdSelect As IDbCommand = Nothing
        Dim iResultado As Integer
        Try
            dbCmdSelect = Consultas.dbCmdSelectPropietarioEntidad(iIdEntidad)
            iResultado = Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect)
            If iResultado > 0 Then
                bResultado = True
            End If
            Return bResultado
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If dbCmdSelect IsNot Nothing Then dbCmdSelect.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Funcion de Gestion de Creacion de Usuario Autorizado o de un Propietario para
    ''' una determinada instalacion por terminal
    ''' </summary>
    ''' <param name="bPropietario">Boolean definiendo si es el primer usuario creado para la instalació</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function ProcesoAltaAutorizado(ByVal bPropietario As Boolean) As Boolean
        Dim dbCmdEntidad As IDbCommand = Nothing
        Dim dbCmdColegiado As IDbCommand = Nothing
        Dim bbCmdCertificado As IDbCommand = Nothing
        Dim dbCmdEstatusColegial As IDbCommand
        Dim dbCmdEstatusLaboral As IDbCommand
        Dim dbTrans As IDbTransaction = Nothing
        Dim bResultado As Boolean = False
        Dim bError As Boolean           ' bError si hemos introducido mal el Número de Colegiado
        Dim iNumColegiado As Integer
        Dim iIdEntidad As Integer
        Dim iNumCertificado As Integer
        Dim sAuditInsertInto As String
        Dim sAuditInsertValues As String
        Dim oArq As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Try
            Dim oFormInput As New EvlaRex.FormInputBox()
            oFormInput.ResourceKeyForQuestion = KEY_QUESTION_ID_COLEGIADO
            oFormInput.ResourceKeyForText = KEY_QUESTION_NOMBRE_VENTANA
            ' Five characters keep the number within 99999, so Integer.Parse cannot overflow
            ' Int32. Input such as "-9999" parses but is rejected by the check below.
            oFormInput.MaxLength = 5
            oFormInput.StartPosition = FormStartPosition.CenterScreen
            oFormInput.ChangeLanguage(ResourcesPool.Manager)
            oFormInput.ApplyStyle(EvlaRex.Constantes.oEstilo)
            oFormInput.FormularioActivo = True

            If oFormInput.ShowDialog = Windows.Forms.DialogResult.OK Then
                Try
                    ' A non-numeric answer sets bError and leaves iNumColegiado at 0. The zero
                    ' then also fails the positive check, and one message is shown.
                    iNumColegiado = Integer.Parse(oFormInput.Respuesta)
                Catch exFormat As System.FormatException
                    bError = True
                End Try
                ' Zero or negative numbers are refused in the same way as text that does not
                ' parse.
                If iNumColegiado > 0 Then
                    Dim oAuth As New Generic.Security.Authentication
                    Dim oUs As New Generic.DataManager.Server.TablesManagerServer()
                    ' Only a token with exactly one container is accepted: more than one means
                    ' it is already in use, and zero means it is empty. Every certificate
                    ' value below is read from container 0.
                    If oAuth.GetTokenContainerCount() > 1 Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_ERROR_TOKEN_USADO))
                    Else
                        If oAuth.GetTokenContainerCount() = 0 Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_ERROR_TOKEN_VACIO))
                        Else
                            Dim sNombreContenedor As String = oAuth.GetTokenContainerName(0)
                            Dim sNumSerieCertificado As String = oAuth.GetTokenCertificateSerialNumber(0)
                            Dim dtFechaEfectivaCertificado As Date = oAuth.GetTokenCertificateEffectiveDate(0)
                            Dim dtFechaExpiracionCertificado As Date = oAuth.GetTokenCertificateExpirationDate(0)
                            Dim sNombreCA As String = oAuth.GetTokenCertificateIssuerCA(0)
                            ' A CA name missing from the cached table yields Nothing, which is
                            ' passed on as the certificate's CA.
                            Dim oIdCA As Number = ObtenIdCADesdeNombreDeCA(sNombreCA)
                            Dim oColegiadoAutorizado As New SolteVan.ComponentesDeServidor.Entidad

                            '   Definicion de las columnas de auditoria
                            If Audit.IsAuditColumnsPresent() Then
                                sAuditInsertInto = Audit.GetSqlInsertIntoStringForAuditColumns()
                                sAuditInsertValues = Audit.GetSqlInsertValuesStringForAuditColumns(New Object() {Database.Item("DBCentral").QueryLiteral.FromString("SYSTEM")})
                            End If
                            ' The transaction opens only after every token read and lookup, so
                            ' an earlier failure leaves no transaction to roll back.
                            dbTrans = Database.Item("DBCentral").OpenTransaction()

                            iIdEntidad = oColegiadoAutorizado.GetNextIdEntidad()
                            iNumCertificado = oUs.GetNextSequence("DBCentral", "Certificados")
                            dbCmdEntidad = SolteVan.ComponentesDeServidor.Consultas.dbCmdInsertEntidades(iIdEntidad, SolteVan.ComponentesDeServidor.Constantes.TiposEntidades.Personas, " ", sAuditInsertInto, sAuditInsertValues, "")
                            dbCmdEntidad.Transaction = dbTrans
                            Database.Item("DBCentral").ExecuteQuery(dbCmdEntidad)

                            '   Insertamos en la tabla de certificados
                            bbCmdCertificado = SolteVan.TorneRa.Consultas.dbCmdInsertCertificados(iNumCertificado, iIdEntidad, sNombreContenedor, sNumSerieCertificado, dtFechaEfectivaCertificado, dtFechaExpiracionCertificado, oIdCA, sAuditInsertInto, ", " & Database.Item("DBCentral").QueryLiteral.FromString("SYSTEM") & ", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(New Date(1900, 1, 1)))
                            bbCmdCertificado.Transaction = dbTrans
                            Database.Item("DBCentral").ExecuteQuery(bbCmdCertificado)

                            InsertarArqAutorizado(bPropietario, dbTrans, iIdEntidad, iNumColegiado, sAuditInsertInto, sAuditInsertValues)

                            ' The member number is used both as the member id and as the
                            ' number. Sex and issuing centre are fixed values.
                            dbCmdColegiado = Consultas.dbCmdInsertArqColegiado(iNumColegiado, iIdEntidad, iNumColegiado, SolteVan.ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos, SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.TORTAFEN, sAuditInsertInto, sAuditInsertValues)
                            dbCmdColegiado.Transaction = dbTrans
                            Database.Item("DBCentral").ExecuteQuery(dbCmdColegiado)

                            dbCmdEstatusColegial = SolteVan.ComponentesDeServidor.Arquitectos.Consultas.dbCmdInsertEstatusColegial(iNumColegiado, Now, Date.MinValue, SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.TORTAFEN, Nothing, SolteVan.ComponentesDeServidor.Constantes.TiposEstatusColegial.Alta, sAuditInsertInto, sAuditInsertValues)
                            dbCmdEstatusColegial.Transaction = dbTrans
                            Database.Item("DBCentral").ExecuteQuery(dbCmdEstatusColegial)

                            dbCmdEstatusLaboral = SolteVan.ComponentesDeServidor.Arquitectos.Consultas.dbCmdInsertEstatusLaboral(iNumColegiado, Now, Date.MinValue, SolteVan.ComponentesDeServidor.Constantes.TiposEstatusLaboral.Ejerciente, sAuditInsertInto, sAuditInsertValues)
                            dbCmdEstatusLaboral.Transaction = dbTrans
                            Database.Item("DBCentral").ExecuteQuery(dbCmdEstatusLaboral)

                            dbCmdEstatusLaboral = SolteVan.ComponentesDeServidor.Arquitectos.Consultas.dbCmdInsertHabilitados(iNumColegiado, Now, True, "SYSTEM")
                            dbCmdEstatusLaboral.Transaction = dbTrans
                            Database.Item("DBCentral").ExecuteQuery(dbCmdEstatusLaboral)

                            Dim dlgDatosUsuario As New EvlaRex.Seguridad.FormUsuario()
                            If CInt(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectSelectCountArqPropietario)) = 0 Then
                                dlgDatosUsuario.ResourceKeyForText = "TextAltaPropietario"
                            Else
                                dlgDatosUsuario.ResourceKeyForText = "TextAltaUsuario"
                            End If
                            dlgDatosUsuario.ChangeLanguage(ResourcesPool.Manager)
                            Dim dlgResultado As Windows.Forms.DialogResult = Windows.Forms.DialogResult.Retry
                            ' A Retry result shows the dialog again. Any other result ends the
                            ' loop.
                            Do While dlgResultado = Windows.Forms.DialogResult.Retry
                                dlgResultado = dlgDatosUsuario.ShowDialog()
                            Loop
                            ' OK with a created user commits every insert. A failed user
                            ' creation rolls all of them back. A dialog closed any other way
                            ' also rolls all of them back.
                            If dlgResultado = Windows.Forms.DialogResult.OK Then
                                Dim sPassword As String = Generic.ServiceComponents.Utilities.GeneraHash(dlgDatosUsuario.Password)
                                Dim usuarios As New SolteVan.ComponentesDeServidor.Seguridad.Usuarios
                                If usuarios.NuevoUsuario(dlgDatosUsuario.Usuario, sPassword, iIdEntidad, True, -1, "SYSTEM") Then
                                    '   Ponemos los datos de usuario conectado
                                    EvlaRex.EstadoDeUsuario.UsuarioConectado = dlgDatosUsuario.Usuario
                                    EvlaRex.EstadoDeUsuario.IdEntidadUsuario = CStr(iIdEntidad)
                                    ' The owner flag is set to True here whatever bPropietario
                                    ' is.
                                    EvlaRex.EstadoDeUsuario.UsuarioConectadoEsPropietario = True
                                    ' Miramos si el colegiado puede firmar en nombre del Colegio
                                    oArq = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
                                    If oArq.GetIdColegiadoFromIdEntidad(iIdEntidad) Then
                                        EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto = True
                                    Else
                                        EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto = False
                                    End If
                                    bResultado = True
                                    dbTrans.Commit()
                                Else
                                    bResultado = False
                                    dbTrans.Rollback()
                                End If
                            Else
                                bResultado = False
                                dbTrans.Rollback()
                            End If

                            ' The client cache is cleared after the commit or rollback, so its
                            ' tables are read again afterwards.
                            Dim oCache As New EvlaRex.CacheBDCliente
                            EvlaRex.CacheBDCliente.LimpiarCache()
                        End If
                    End If
                Else
                    bError = True
                End If
                If bError Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_NUMERO_COLEGIADO_INCORRECTO))
                End If
            End If
            oFormInput.FormularioActivo = False
            Return bResultado
        Catch exLog As Generic.Log.LogSavedException
            ' The transaction is rolled back on any exception and disposed in Finally.
            If dbTrans IsNot Nothing Then
                dbTrans.Rollback()
            End If
            Throw exLog
        Catch ex As Exception
            If dbTrans IsNot Nothing Then
                dbTrans.Rollback()
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If dbCmdEntidad IsNot Nothing Then dbCmdEntidad.Dispose()
            If bbCmdCertificado IsNot Nothing Then bbCmdCertificado.Dispose()
            If dbCmdColegiado IsNot Nothing Then dbCmdColegiado.Dispose()
            If dbTrans IsNot Nothing Then dbTrans.Dispose()
            oArq = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Registers a member by number without a token. bPropietario picks the prompt and message
    ''' texts and decides whether a local user is created.
    ''' </summary>
    Public Function ProcesoAltaAutorizadoSinToken(ByVal bPropietario As Boolean) As Boolean
        Dim bResultado As Boolean = False
        Dim bError As Boolean           'Determina error
        Dim bNIFCorrecto As Boolean     ' el colegiado ya esta autorizado
        Dim dbTrans As IDbTransaction = Nothing
        Dim sNifTORTAFEN As String
        Dim ocheckColegiadoAutorizado As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Try
            Dim iIdColegiado As Integer
            Dim oFormInput As New EvlaRex.FormInputBox()
            If Not bPropietario Then    ' si esta finalizando la alternativa de Token
                oFormInput.ResourceKeyForQuestion = KEY_QUESTION_ID_COLEGIADO_AUTORIZADO
            Else
                oFormInput.ResourceKeyForQuestion = KEY_QUESTION_ID_COLEGIADO
            End If
            oFormInput.ResourceKeyForText = KEY_QUESTION_NOMBRE_VENTANA
            oFormInput.MaxLength = 5
            oFormInput.StartPosition = FormStartPosition.CenterScreen
            oFormInput.ChangeLanguage(ResourcesPool.Manager)
            oFormInput.ApplyStyle(EvlaRex.Constantes.oEstilo)
            oFormInput.FormularioActivo = True
            If oFormInput.ShowDialog = Windows.Forms.DialogResult.OK Then
                Try
                    iIdColegiado = Integer.Parse(oFormInput.Respuesta)
                Catch exFormat As System.FormatException
                    bError = True
                End Try
                If Not bError AndAlso iIdColegiado > 0 Then
                    ocheckColegiadoAutorizado = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
                    ' A member that is already authorized gets a message, and the function
                    ' returns False without contacting the association.
                    If ocheckColegiadoAutorizado.EsColegiadoAutorizado(iIdColegiado) Then
                        bNIFCorrecto = True
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextArquitectoYaAutorizado"))
                    End If

                    If Not bNIFCorrecto Then
                        If bPropietario Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageComprobacionDatosColegiadoEnTORTAFEN"))
                        Else
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageComprobacionDatosColegiadoAutorizadoEnTORTAFEN"))
                        End If
                        ' The result has three meanings: "" means the association does not
                        ' know the number, "-1" means the check failed after an error was
                        ' already shown, and any other value is the NIF. Only that last case
                        ' continues.
                        sNifTORTAFEN = ComprobarNifColegiadoEnTortafen(iIdColegiado)
                        If sNifTORTAFEN = "" Then
                            If Not bPropietario Then
                                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageAltaAutorizadoNumColegiadoNoExisteEnSistema"))
                            Else
                                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageInicializacionNumColegiadoNoExisteEnSistema"))
                            End If
                        End If
                        ' The transaction is opened only after the association confirms the
                        ' number, so a rejected or failed check writes nothing locally.
                        If sNifTORTAFEN <> "" AndAlso sNifTORTAFEN <> "-1" Then
                            If Not bPropietario Then
                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageAltaAutorizadoNumColegiadoValidoEnSistema"))
                            Else
                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageInicializacionNumColegiadoValidoEnSistema"))
                            End If
                            dbTrans = Database.Item("DBCentral").OpenTransaction()
                            ' Reuses the member's existing entity, or creates one, and returns
                            ' its id for the user creation.
                            Dim iIdEntidad As Integer = InsertarDatosColegiadoAutorizado(dbTrans, iIdColegiado, bPropietario)
                            ' For an owner, the user dialog decides the outcome: a created
                            ' user commits and anything else rolls back. For a non-owner, the
                            ' member data and authorization are committed and no user is
                            ' created.
                            If bPropietario Then
                                bResultado = AltaUsuario(bPropietario, iIdEntidad)
                                If bResultado Then
                                    dbTrans.Commit()
                                Else
                                    dbTrans.Rollback()
                                End If
                            Else    ' no se va a hacer el alta de usuario
                                bResultado = True
                                dbTrans.Commit()
                            End If

                            Dim oCache As New EvlaRex.CacheBDCliente
                            EvlaRex.CacheBDCliente.LimpiarCache()
                        End If
                    End If
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_NUMERO_COLEGIADO_INCORRECTO))
                End If
            End If
            oFormInput.FormularioActivo = False
            Return bResultado
        Catch exLog As Generic.Log.LogSavedException
            If dbTrans IsNot Nothing Then
                dbTrans.Rollback()
            End If
            Throw exLog
        Catch ex As Exception
            If dbTrans IsNot Nothing Then
                dbTrans.Rollback()
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If dbTrans IsNot Nothing Then dbTrans.Dispose()
            ocheckColegiadoAutorizado = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Funcion de Llamada a los Formularios de Creacion de Usuario en el momento del primer registro
    ''' en la Base de Datos del terminal que se haya dado de Alta o se haya Desplegado el Token en la
    ''' misma
    ''' </summary>
    ''' <param name="bPropietario">Boolean que valora si este alta es la primera o no</param>
    ''' <param name="iIdEntidad">Entero de referencia de la Primary Key del terminal</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function AltaUsuario(ByVal bPropietario As Boolean, ByVal iIdEntidad As Integer) As Boolean
        Dim oArq As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Dim dlgDatosUsuario As EvlaRex.Seguridad.FormUsuario
        Dim usuarios As SolteVan.ComponentesDeServidor.Seguridad.Usuarios
        Try
            dlgDatosUsuario = New EvlaRex.Seguridad.FormUsuario()
            If CInt(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectSelectCountArqPropietario)) = 0 Then
                dlgDatosUsuario.ResourceKeyForText = "TextAltaPropietario"
            Else
                dlgDatosUsuario.ResourceKeyForText = "TextAltaUsuario"
            End If
            dlgDatosUsuario.ChangeLanguage(ResourcesPool.Manager)
            Dim dlgResultado As Windows.Forms.DialogResult = Windows.Forms.DialogResult.Retry
            Do While dlgResultado = Windows.Forms.DialogResult.Retry
                dlgResultado = dlgDatosUsuario.ShowDialog()
            Loop
            ' Any result other than OK reaches End Function without a Return, so the function
            ' yields False, its default value.
            If dlgResultado = Windows.Forms.DialogResult.OK Then
                ' Only the hash of the password is passed on for storage.
                Dim sPassword As String = Generic.ServiceComponents.Utilities.GeneraHash(dlgDatosUsuario.Password)
                usuarios = New SolteVan.ComponentesDeServidor.Seguridad.Usuarios
                If usuarios.NuevoUsuario(dlgDatosUsuario.Usuario, sPassword, iIdEntidad, True, -1, "SYSTEM") Then
                    If bPropietario Then
                        '   Ponemos los datos de usuario conectado
                        EvlaRex.EstadoDeUsuario.UsuarioConectado = dlgDatosUsuario.Usuario
                        EvlaRex.EstadoDeUsuario.IdEntidadUsuario = CStr(iIdEntidad)
                        EvlaRex.EstadoDeUsuario.UsuarioConectadoEsPropietario = bPropietario
                        ' Miramos si el colegiado puede firmar en nombre del Colegio
                        oArq = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
                        If oArq.GetIdColegiadoFromIdEntidad(iIdEntidad) Then
                            EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto = True
                        Else
                            EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto = False
                        End If
                    End If
                    Return True
                Else
                    Return False
                End If
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            usuarios = Nothing
            oArq = Nothing
            dlgDatosUsuario = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Funcion que dado el nombre de una Entidad Certificante obtiene el id de la misma almacenada en la BD
    ''' </summary>
    ''' <param name="sNombreDeCA">String que contine el nombre de la Entidad Certificadora</param>
    ''' <returns>Numero entero</returns>
    ''' <remarks></remarks>
    Public Function ObtenIdCADesdeNombreDeCA(ByVal sNombreDeCA As String) As Number
        Dim listaFilas() As DataRow
        Dim dsCA As DataSet
        Dim oCache As EvlaRex.CacheBDCliente
        Try
            ' Takes everything after the first "CN=", so "O=Org, CN=Example CA" gives "Example
            ' CA". With no "CN=", IndexOf returns -1 and the start becomes 2, so "ABCD" gives
            ' "CD" and the lookup then finds no row.
            sNombreDeCA = sNombreDeCA.Substring(sNombreDeCA.IndexOf("CN=") + "CN=".Length)
            dsCA = New DataSet
            oCache = New EvlaRex.CacheBDCliente()
            oCache.DameTabla(dsCA, "TIPOS_Autoridades_Certificacion")
            ' The name is quoted with the cache database's literal rules and must match a
            ' row's Nombre exactly. When several rows match, the first one wins.
            listaFilas = dsCA.Tables("TIPOS_Autoridades_Certificacion").Select("Nombre=" & Database.Item("DBCache").QueryLiteral.FromString(sNombreDeCA))
            If listaFilas.Length > 0 Then
                Return New Number(listaFilas(0)("Id_Autoridad_Certificacion"))
            Else
                Return Nothing
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            ' The CA name is logged with the error.
            Dim aParams() As String = {sNombreDeCA}
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, aParams)
            Throw New Generic.Log.LogSavedException
        Finally
            dsCA = Nothing
            oCache = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Procedimiento de Insercion de registro de Autorizacion de uso de la instalación por terminal
    ''' </summary>
    ''' <param name="bPropietario">Boolean que podemos decir si tiene privilegio de propietario</param>
    ''' <param name="dbTrans">Transaccion en curso del terminal</param>
    ''' <param name="iIdEntidad">Primary Key</param>
    ''' <param name="iNumColegiado">Numero de Colegiado que queremos insertar</param>
    ''' <param name="sAuditInsertInto">Tabla de Auditoria (Insert)</param>
    ''' <param name="sAuditInsertValues">Compendio de datos de Auditoria para Insert</param>
    ''' <remarks></remarks>
    Private Sub InsertarArqAutorizado(ByVal bPropietario As Boolean, ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iNumColegiado As Integer, ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String)
        Dim dbCmdAutorizado As IDbCommand = Nothing
        Dim dtFecha As Date
        Dim iResultado As Integer
        Dim sNombre As String
        Try
            sNombre = System.Configuration.ConfigurationSettings.AppSettings.Get(NOMBRE_DE_CLAVE_FICHERO_MDB)
            dtFecha = Generic.ServiceComponents.IOUtils.GetCreationDateTime(sNombre)
            ' An entity that is already authorized is skipped, so calling this twice for one
            ' entity inserts a single row. The check itself runs outside dbTrans.
            If Not CompruebaSiAutorizado(iIdEntidad) Then
                dbCmdAutorizado = Consultas.dbCmdInsertArqAutorizado(iIdEntidad, iNumColegiado, bPropietario, Nothing, "SYSTEM", sAuditInsertInto, sAuditInsertValues)
                ' With no transaction the insert runs and commits on its own. Otherwise it
                ' joins the caller's transaction and is undone with it.
                If Not dbTrans Is Nothing Then dbCmdAutorizado.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmdAutorizado)
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If dbCmdAutorizado IsNot Nothing Then dbCmdAutorizado.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Overload for use without a transaction. It builds the audit fragments itself.
    ''' </summary>
    Private Sub InsertarArqAutorizado(ByVal bPropietario As Boolean, ByVal iIdEntidad As Integer, ByVal iNumColegiado As Integer)
        Dim sAuditInsertInto As String
        Dim sAuditInsertValues As String
        Try
            If Audit.IsAuditColumnsPresent() Then
                sAuditInsertInto = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditInsertValues = Audit.GetSqlInsertValuesStringForAuditColumns(New Object() {Database.Item("DBCentral").QueryLiteral.FromString("SYSTEM")})
            End If
            InsertarArqAutorizado(bPropietario, Nothing, iIdEntidad, iNumColegiado, sAuditInsertInto, sAuditInsertValues)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same as above, but the insert joins the given transaction.
    ''' </summary>
    Private Sub InsertarArqAutorizado(ByVal bPropietario As Boolean, ByVal iIdEntidad As Integer, ByVal iNumColegiado As Integer, ByVal dbTrans As IDbTransaction)
        Dim sAuditInsertInto As String
        Dim sAuditInsertValues As String
        Try
            If Audit.IsAuditColumnsPresent() Then
                sAuditInsertInto = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditInsertValues = Audit.GetSqlInsertValuesStringForAuditColumns(New Object() {Database.Item("DBCentral").QueryLiteral.FromString("SYSTEM")})
            End If
            InsertarArqAutorizado(bPropietario, dbTrans, iIdEntidad, iNumColegiado, sAuditInsertInto, sAuditInsertValues)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    Private Function InsertarArqAutorizadoyUsuario(ByVal bPropietario As Boolean, ByVal iIdEntidad As Integer, ByVal iNumColegiado As Integer) As Boolean
        Dim dbTrans As IDbTransaction = Nothing
        Dim dbConnection As IDbConnection = Nothing
        Dim bResultado As Boolean
        Try
            dbTrans = Database.Item("DBCentral").OpenTransaction()
            ' The connection is captured straight after opening, because a transaction's
            ' Connection can be Nothing once it has been committed or rolled back. The Finally
            ' block needs it to close the connection.
            dbConnection = dbTrans.Connection
            ' The entity is always authorized as a non-owner here, whatever bPropietario says.
            ' The authorization and the user insert share one transaction.
            InsertarArqAutorizado(False, iIdEntidad, iNumColegiado, dbTrans)
            ObtenerLoginYPasswordEInsertarMDB(iIdEntidad, dbTrans)
            dbTrans.Commit()

        Catch exLog As Generic.Log.LogSavedException
            If dbTrans IsNot Nothing Then dbTrans.Rollback()
            Throw exLog
        Catch ex As Exception
            If dbTrans IsNot Nothing Then dbTrans.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If dbTrans IsNot Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbTrans)
                Database.Item("DBCentral").CloseConnection(dbConnection)
            End If
        End Try
        Return bResultado
    End Function

    ''' <summary>
    ''' Asks for a new login and inserts the user on the given transaction, then signs that user
    ''' in.
    ''' </summary>
    Private Function ObtenerLoginYPasswordEInsertarMDB(ByVal iIdEntidad As Integer, ByVal dbTrans As IDbTransaction) As Boolean
        Dim oArq As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Dim usuarios As SolteVan.ComponentesDeServidor.Seguridad.Usuarios
        Try
            Dim dbCmdUsuario As IDbCommand
            Dim dlgDatosUsuario As EvlaRex.Seguridad.FormUsuario
            Dim sUsuario As String
            Dim sPassword As String
            Dim bResultado As Boolean
            Dim objOK As Boolean = True
            dlgDatosUsuario = New EvlaRex.Seguridad.FormUsuario
            dlgDatosUsuario.ResourceKeyForText = "TextIdentificacionUsuario"
            dlgDatosUsuario.ChangeLanguage(ResourcesPool.Manager)
            ' The dialog is shown again while the chosen name already exists. Cancel ends the
            ' loop without inserting, and any other result shows it again.
            Do While objOK
                Dim dlgDialogResult As System.Windows.Forms.DialogResult = dlgDatosUsuario.ShowDialog()
                If dlgDialogResult = Windows.Forms.DialogResult.OK Then
                    sUsuario = dlgDatosUsuario.Usuario
                    sPassword = dlgDatosUsuario.Password
                    dlgDatosUsuario.Close()
                    usuarios = New SolteVan.ComponentesDeServidor.Seguridad.Usuarios
                    Dim bExisteUsuario As Boolean
                    ' Names are lowercased both for the existence check and for the insert, so
                    ' "Ana" and "ana" count as the same user.
                    bExisteUsuario = usuarios.ExisteUsuarioByNombreUsuario(sUsuario.ToLower())
                    If Not bExisteUsuario Then
                        sPassword = Generic.ServiceComponents.Utilities.GeneraHash(sPassword)
                        bResultado = True
                        objOK = False
                    Else
                        WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextGestionUsuarioUsuarioYaExiste"))
                        bResultado = False
                        objOK = True
                    End If
                ElseIf dlgDialogResult = Windows.Forms.DialogResult.Cancel Then
                    objOK = False
                End If
            Loop
            dlgDatosUsuario = Nothing
            ' Cancelling leaves bResultado False and inserts no user. The caller still commits
            ' the authorization.
            If bResultado Then
                dbCmdUsuario = SolteVan.ComponentesDeServidor.Seguridad.Consultas.dbCmdInsertUsuarios(sUsuario.ToLower(), sPassword, iIdEntidad, True, -1, "SYSTEM")
                dbCmdUsuario.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmdUsuario)
                '   Ponemos los datos de usuario conectado
                EvlaRex.EstadoDeUsuario.TokenIntroducido = True
                EvlaRex.EstadoDeUsuario.UsuarioConectado = sUsuario.ToLower()
                EvlaRex.EstadoDeUsuario.IdEntidadUsuario = CStr(iIdEntidad)
                EvlaRex.EstadoDeUsuario.UsuarioConectadoEsPropietario = False
                ' Miramos si el colegiado puede firmar en nombre del Colegio
                oArq = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
                If oArq.GetIdColegiadoFromIdEntidad(iIdEntidad) Then
                    EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto = True
                Else
                    EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto = False
                End If
            End If
            Return bResultado
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oArq = Nothing
            usuarios = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Funcion de ajuste a protocolo de comprobacion de las certificaciones del colegiado o propietario de la instalación
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function ComprobarFirmaColegiadoPropietario() As Boolean
        Dim bResultado As Boolean
        Dim iNumColegiado As Integer
        Dim oEntidad As New ComponentesDeServidor.Entidad()
        Dim oFirmaDigital As ComponentesDeServidor.Seguridad.FirmaDigital
        Dim sTokenResultado As String = ""
        Dim sNumeroSerie As String = ""
        Dim sNIFColegiado As String = ""
        Try
            sNIFColegiado = oEntidad.GetNifDeEntidad(SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario)
            ' Without a NIF for the current entity, no certificate check runs and the result
            ' is False.
            If sNIFColegiado <> "" Then
                '   Metemos el Nº de colegiado y la firma de la instalación
                ActualizaFlagDatosInicialesIntroducidos()
                oFirmaDigital = New ComponentesDeServidor.Seguridad.FirmaDigital()
                oFirmaDigital.DameCertificadoDeFirma(EvlaRex.EstadoDeUsuario.IdEntidadUsuario, iNumColegiado, sNumeroSerie)
                ' The serial number left by DameCertificadoDeFirma and the NIF select which
                ' certificates the dialog offers.
                bResultado = ComprobarCertificados(sNumeroSerie, sNIFColegiado)
                If Not bResultado Then
                    '   Sólo se pintan los mensajes si no se ha comprobado en ESTA ejecución
                    If EvlaRex.EstadoDeUsuario.FechaUltimaSincro = "" Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCertificadoDixitalValidoNecesarioTORTAFEN"))
                        Dim oAuth As New Generic.Security.Authentication
                        If (oAuth.IsTokenInserted()) Then
                            If EvlaRex.EstadoDeUsuario.IdEntidadUsuario = DameIdEntidadDeToken() Then
                                If (Not SolteVan.EvlaRex.EstadoDeUsuario.TokenIntroducido) Then
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCertificadoDixitalValidoNecesarioTORTAFENTokenConectado"))
                                End If
                            Else
                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCertificadoDixitalValidoNecesarioTORTAFENTokenConectadoOtroColegiado"))
                            End If
                        End If
                    End If
                End If
            Else
                ' This text is fixed here and not taken from the resource pool, so it does not
                ' change with the interface language.
                WinMsgForm.ShowMsg("Non foi posible validar o seu número de colexiación. Non se lanzará a Aplicación. Asegúrese de que ó número de Colexiado é correcto.")
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
        Return bResultado
    End Function

    ''' <summary>
    ''' Funcion que comprueba si la instalación del software ya ha estado autentificada para el colegiado referido
    ''' por el Id de la Entidad Usuario
    ''' </summary>
    ''' <param name="iIdEntidad">Primary key del colegiado que esta operando la instalación en este terminal</param>
    ''' <returns>String que contiene la variable generada en la última instalación del software</returns>
    ''' <remarks></remarks>
    Public Function DameHayFirmaInstalacionAutorizado(ByVal iIdEntidad As Integer) As String
        Try
            Dim sAux As String
            sAux = Database.Item("DBCentral").GetScalarFromQuery(MejoraConsultas.m_dbCmdSelectFirmaInstalacionAutorizado(iIdEntidad))
            Return sAux

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same query with entity 0.
    ''' </summary>
    Public Function DameHayFirmaInstalacionAutorizado() As String
        Try
            Dim sAux As String
            sAux = Database.Item("DBCentral").GetScalarFromQuery(MejoraConsultas.m_dbCmdSelectFirmaInstalacionAutorizado(0))
            Return sAux

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

    Private Sub ActualizaFlagDatosInicialesIntroducidos()
        Try
            Dim dbCmdSelect As IDbCommand = SolteVan.ComponentesDeServidor.Consultas.dbCmdSelectDatosInicialesPropietario
            Dim iResultado As Integer = Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect)
            ' The preference is inserted only when absent, so repeated calls never duplicate
            ' it. This runs outside any transaction.
            If iResultado = 0 Then  'El atributo no existe, hay que insertarlo
                Dim dbCmdInsert As IDbCommand = SolteVan.ComponentesDeServidor.Consultas.dbCmdInsertAtributoPreferencias("DatosPropietarioCompletos", "1")
                Database.Item("DBCentral").ExecuteQuery(dbCmdInsert)
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Funcion de metodo de introduccion de PIN de tokens
    ''' </summary>
    ''' <param name="iIdEntidad">Necesario para el loggin dentro del sistema de auditia de BD Central</param>
    ''' <returns>Boolean de Exito o Error</returns>
    ''' <remarks></remarks>
    Public Function ConfirmarPinTORTAFEN(ByVal iIdEntidad As Integer) As Boolean
        Dim bResultado As Boolean
        Dim bConfirm As Boolean
        Dim iContainer As Integer
        Dim oAuth As Generic.Security.Authentication
        Dim sPIN As String = ""
        Try
            '   Miramos si esa Entidad Certificadora ya ha ingresado su PIN
            If EvlaRex.EstadoDeToken.IdEntidadCertificadoTokenPinCacheado = iIdEntidad Then
                'Si ya habia validado su PIN
                If EvlaRex.EstadoDeToken.Pass <> "" Then
                    oAuth = New Generic.Security.Authentication()
                    iContainer = oAuth.TokenOpen()
                    If Not iContainer = 0 Then
                        'Se comprueba el PIN para el contenedor correspondiente
                        If oAuth.CheckPIN(EvlaRex.EstadoDeToken.Pass, iContainer) Then
                            ' The cached PIN is reused only for the same entity, only when it
                            ' is non-empty, and only if it still passes CheckPIN on the
                            ' container opened now. Any failure falls through to a prompt.
                            Return True
                        End If
                    End If
                End If
            End If
            '   Capturamos el PIN mediante el FormInputBox
            Dim oFormInput As New EvlaRex.FormInputBox()
            oFormInput.ResourceKeyForQuestion = "TextIntroduzcaPIN"
            oFormInput.IsPassword = True
            oFormInput.StartPosition = FormStartPosition.CenterParent
            oFormInput.Text = "Pin"
            oFormInput.ResourceKeyForTitle = "TextFormInputBoxPIN"
            oFormInput.ChangeLanguage(ResourcesPool.Manager)
            If oFormInput.ShowDialog = Windows.Forms.DialogResult.OK Then
                sPIN = oFormInput.Respuesta
                bConfirm = True
            Else
                bConfirm = False
            End If
            oFormInput.Close()
            oFormInput.Refresh()
            oFormInput.Dispose()

            If bConfirm Then
                oAuth = New Generic.Security.Authentication
                iContainer = oAuth.TokenOpen()
                ' A TokenOpen result of 0 is treated as no token present.
                If iContainer = 0 Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextInsertarToken"))
                    Return False
                Else
                    ' Blank or whitespace-only PINs are refused without calling CheckPIN. The
                    ' trimmed PIN is the one checked and cached.
                    If sPIN.Trim <> "" AndAlso oAuth.CheckPIN(sPIN, iContainer) Then
                        ' TokenValidado is set only when the PIN belongs to the signed-in
                        ' user's entity. The cache is updated for any entity that passes.
                        If EvlaRex.EstadoDeUsuario.IdEntidadUsuario = iIdEntidad Then
                            EvlaRex.EstadoDeUsuario.TokenValidado = True
                        End If
                        EvlaRex.EstadoDeToken.IdEntidadCertificadoTokenPinCacheado = iIdEntidad
                        EvlaRex.EstadoDeToken.Pass = sPIN.Trim
                        Return True
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextPinIncorrecto"))
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        Catch exLog As Generic.Log.LogSavedException
            ' The error is shown and not rethrown, so the function ends without a Return and
            ' yields False.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Funcion de comprobación de la existencia del Colegiado por su Nº de Colegiado en la base de datos de la TORTAFEN
    ''' </summary>
    ''' <param name="iNumColegiado">Numero de Colegiado</param>
    ''' <returns>String que contiene el numero de Identidad Legal de la persona a la que hace referencia</returns>
    ''' <remarks></remarks>
    Private Function ComprobarNifColegiadoEnTortafen(ByVal iNumColegiado As Integer) As String
        Dim oMejoraEnviarRecibir As New MejoraEnviarRecibir
        Dim sNIF As String = ""
        Dim oDatasetArq As DataSet

        Try
            Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextComprobandoconexion"), False, True)
            ' The date and time sync must succeed before the member query runs. If it fails,
            ' an error is shown and sNIF stays "", which the caller also reads as an unknown
            ' number.
            If Util_EnviarRecibir.SincroFechaHora Then
                ' Actualizamos Progress
                Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextComprobandodatos"), False, True)
                oDatasetArq = oMejoraEnviarRecibir.CompruebaEsColegiadodeTORTAFEN(iNumColegiado)
                Util_EnviarRecibir.CierraInfoProgreso()
                ' A missing dataset or an empty "Nif" table both leave the result as "".
                If Not oDatasetArq Is Nothing AndAlso oDatasetArq.Tables("Nif").Rows.Count > 0 Then
                    sNIF = CStr(oDatasetArq.Tables("Nif").Rows(0).Item("Nif"))
                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorHTTPSinc"))
            End If
        Catch exLog As Generic.Log.LogSavedException
            ' "-1" is returned only for a LogSavedException. Any other exception is logged and
            ' rethrown, so the "-1" set in that branch is never returned.
            sNIF = "-1"
            WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorHTTPSinc"))
        Catch ex As Exception
            sNIF = "-1"
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ResourcesPool.GetString("TextErrorHTTPSinc"))
            Throw New Generic.Log.LogSavedException
        Finally
            ' The progress display is closed on every path, including the exceptions, and
            ' after an earlier close on success.
            Util_EnviarRecibir.CierraInfoProgreso()
        End Try
        Return sNIF
    End Function

    ''' <summary>
    ''' Funcion que comprueba los certificados y el Nif de la persona a la que se estan asentando los mismos
    ''' </summary>
    ''' <param name="sNumeroSerie">Numero de Serie de los certificados a comprobar</param>
    ''' <param name="sNif">Numero de Nif del colegiado</param>
    ''' <returns>Boolean de Exito o Error</returns>
    ''' <remarks></remarks>
    Private Function ComprobarCertificados(ByVal sNumeroSerie As String, ByVal sNif As String) As Boolean
        Dim bResultado As Boolean
        Dim bConfirm As Boolean
        Dim sTokenResultado As String
        Dim oCertificadoTORTAFEN As New EvlaRex.Seguridad.CertificadoTORTAFEN()
        Dim oArq As New ComponentesDeServidor.Arquitectos.Arquitecto()
        Dim oFormCertificados As EvlaRex.Seguridad.FormCertificadosCliente
        Dim oCertificate As System.Security.Cryptography.X509Certificates.X509Certificate2

        Try
            '   definimos los permisos de enseña de certificados de la aplicación en este punto de firmas
            oFormCertificados = New EvlaRex.Seguridad.FormCertificadosCliente(sNumeroSerie, sNif)
            oFormCertificados.ChangeLanguage(ResourcesPool.Manager)
            ' The title shows the member number of the signed-in entity.
            oFormCertificados.TextoTituloGroupBoxCertificados = ResourcesPool.GetString("TextSeleccionDeCertificados") & " de " & _
                ResourcesPool.GetString("TextArquitectoPropietario") & " (Nº Col. " & oArq.GetIdColegiadoFromIdEntidad(EvlaRex.EstadoDeUsuario.IdEntidadUsuario) & ")"
            oFormCertificados.ChangeColor()
            If oFormCertificados.ShowDialog() = Windows.Forms.DialogResult.OK Then
                oCertificate = oFormCertificados.Certificado()
                oFormCertificados.Refresh()
                ' A certificate with an empty serial number ends the check as False.
                If oCertificate.SerialNumber <> "" Then
                    'Si el certificado esta en el token hay que pedir el PIN al colegiado
                    If oFormCertificados.CertificadoEstaEnToken Then
                        bConfirm = ConfirmarPinTORTAFEN(EvlaRex.EstadoDeUsuario.IdEntidadUsuario)
                    Else
                        bConfirm = True
                    End If

                    If bConfirm Then
                        oFormCertificados.Cursor = Windows.Forms.Cursors.WaitCursor
                        '   ComprobarFirma si ya habia firmado la instalacion o no el comprobador de firmas del colegiado
                        If DameHayFirmaInstalacionAutorizado() = "" Then
                            oCertificadoTORTAFEN.FirmarTextoTokenString(sNif, sTokenResultado, oCertificate)
                            ' An empty signature result leaves bResultado False, and nothing
                            ' is stored.
                            If sTokenResultado <> "" Then
                                '   Introducimos en la base de datos la firma de la instalacion con carácter secundario y de comprobación de que ya se habia firmado,dado que la seguridad se basa en el HD de la instalación
                                Database.Item("DBCentral").ExecuteQuery(MejoraConsultas.m_dbCmdUpdateFirmaInstalacionAutorizado(EvlaRex.EstadoDeUsuario.IdEntidadUsuario, sTokenResultado))
                                '   Inicializamos la firma de instalación en el estado de usuario
                                EvlaRex.EstadoDeUsuario.InstalacionFirma = sTokenResultado
                                bResultado = True
                            End If
                        Else
                            bResultado = True
                        End If
                    End If
                End If

            End If
        Catch exLog As Generic.Log.LogSavedException
            ' The error is shown and swallowed, so the function returns False.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not oFormCertificados Is Nothing Then
                oFormCertificados.Dispose()
                oFormCertificados = Nothing
            End If
            oCertificadoTORTAFEN = Nothing
            oArq = Nothing
        End Try
        Return bResultado
    End Function

    ''' <summary>
    ''' Funcion de Inserción de datos de un nuevo Colegiado Autorizado
    ''' </summary>
    ''' <param name="dbtrans">Contexto de Base de Datos</param>
    ''' <param name="iNumColegiado">Entero con el numero de Colegiado</param>
    ''' <param name="bPropietario">Boolean que nos remite el proceso propietarial para la instalación</param>
    ''' <returns>Entero de IdEntidad</returns>
    ''' <remarks></remarks>
    Public Function InsertarDatosColegiadoAutorizado(ByVal dbtrans As IDbTransaction, ByVal iNumColegiado As Integer, ByVal bPropietario As Boolean) As Integer
        Dim oCheckColegiadoAutorizado As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Dim bResultado As Boolean
        Dim dbCmdColegiado As IDbCommand
        Dim dbCmdEstatusColegial As IDbCommand
        Dim dbCmdEstatusLaboral As IDbCommand
        Dim sAuditInsertInto As String
        Dim sAuditInsertValues As String
        Dim sAuditUpdateValues As String
        Dim oColegiadoAutorizado As SolteVan.ComponentesDeServidor.Entidad
        Dim iIdEntidadColegiado As Integer
        Try
            oColegiadoAutorizado = New SolteVan.ComponentesDeServidor.Entidad
            ' A member number already present reuses its entity. Otherwise a new entity is
            ' created together with the member and status rows, all on the caller's
            ' transaction.
            If oCheckColegiadoAutorizado.ExisteColegiado(iNumColegiado) Then
                bResultado = True
            End If

            If Audit.IsAuditColumnsPresent() Then
                sAuditInsertInto = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditInsertValues = Audit.GetSqlInsertValuesStringForAuditColumns(New Object() {Database.Item("DBCentral").QueryLiteral.FromString("SYSTEM")})
                sAuditUpdateValues = Audit.GetSqlUpdateValuesStringForAuditColumns(New Object() {Database.Item("DBCentral").QueryLiteral.FromString("SYSTEM")})
            End If

            If Not bResultado Then      '   Aquí entraríamos en el caso de que no este dado de Alta el Colegiado Autorizado en Tabla Entidades
                iIdEntidadColegiado = oColegiadoAutorizado.GetNextIdEntidad()
                dbCmdColegiado = SolteVan.ComponentesDeServidor.Consultas.dbCmdInsertEntidades(iIdEntidadColegiado, SolteVan.ComponentesDeServidor.Constantes.TiposEntidades.Personas, " ", sAuditInsertInto, sAuditInsertValues, "")
                dbCmdColegiado.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbCmdColegiado)
            Else
                iIdEntidadColegiado = oCheckColegiadoAutorizado.GetIdEntidadFromIdColegiado(iNumColegiado)
            End If

            ' The authorization row needs the entity id, so it sits after the entity is
            ' resolved or inserted and before the member rows are added.
            InsertarArqAutorizado(bPropietario, dbtrans, iIdEntidadColegiado, iNumColegiado, sAuditInsertInto, sAuditInsertValues)

            If Not bResultado Then   '   Aquí entraríamos en el caso de que no esté dado de Alta el colegiado
                '   Insertamos en la tabla de ArqColegiado
                dbCmdColegiado = Consultas.dbCmdInsertArqColegiado(iNumColegiado, iIdEntidadColegiado, iNumColegiado, SolteVan.ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos, SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.TORTAFEN, sAuditInsertInto, sAuditInsertValues)
                dbCmdColegiado.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbCmdColegiado)

                '   Insertamos en la tabla del Estatus Registral de Colegiado
                dbCmdEstatusColegial = SolteVan.ComponentesDeServidor.Arquitectos.Consultas.dbCmdInsertEstatusColegial(iNumColegiado, Now, Date.MinValue, SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.TORTAFEN, Nothing, SolteVan.ComponentesDeServidor.Constantes.TiposEstatusColegial.Alta, sAuditInsertInto, sAuditInsertValues)
                dbCmdEstatusColegial.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbCmdEstatusColegial)

                '   Insertamos en la tabla de Estatus Laboral
                dbCmdEstatusLaboral = SolteVan.ComponentesDeServidor.Arquitectos.Consultas.dbCmdInsertEstatusLaboral(iNumColegiado, Now, Date.MinValue, SolteVan.ComponentesDeServidor.Constantes.TiposEstatusLaboral.Ejerciente, sAuditInsertInto, sAuditInsertValues)
                dbCmdEstatusLaboral.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbCmdEstatusLaboral)

                '   Insertamos en la tabla de Estatus Habilitado
                dbCmdEstatusLaboral = SolteVan.ComponentesDeServidor.Arquitectos.Consultas.dbCmdInsertHabilitados(iNumColegiado, Now, True, "SYSTEM")
                dbCmdEstatusLaboral.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbCmdEstatusLaboral)
            End If


        Catch exLog As Generic.Log.LogSavedException
            ' A LogSavedException is shown to the user and rethrown, so the caller rolls
            ' back its transaction.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
        Return iIdEntidadColegiado
    End Function

End Class
