Imports System.Data.SqlClient
Imports System.Web
Imports System.Collections.Generic
Imports Generic.Log
Imports Generic.Log.Server

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.ResourcesPool
Imports Generic.Databases
Imports System.Data
Imports SolteVan.ComponentesDeServidor.TiposTramite
Imports SolteVan.ComponentesDeServidor.Proveedores

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Llamadas Web WebCe"
    ''' <summary>
    '''  Método para recuperar un colegiado dado de alta en un documento y comensaje de error si el colegiado no existe o no esta dados de alta en el documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdTrabajo">Identificador del documento</param>
    ''' <param name="iIdColegiado">Identificador del colegiado</param>
    ''' <param name="iIdEntidadPropietario">Identificador de la entidad propietaria del documento</param>
    ''' <param name="IdIdioma">Identificador del idioma en el que se devolveran los textos de los errores</param>
    ''' <param name="bIgnorarObservaciones">Indica si se ignoran las observaciones en la validacion del documento</param>
    ''' <param name="sUsuario">Identificador del usuario que realiza la operación.</param>
    ''' <returns>
    ''' Dataset obtenido con los colegiados dados de alta en el documento
    ''' </returns>
    ''' <remarks>
    ''' Ruta de la Web en la que se implementa este servicio: http://[máquina]/SolteVan/registro/DocInternet.asmx?op=WebCeGetDatosColegiadoParaTrabajo
    ''' </remarks>
    Public Function WebCeGetDatosColegiadoParaTrabajo(ByVal iIdExpediente As Int32, ByVal iIdTrabajo As Int32, ByVal iIdColegiado As Int32, ByVal iIdEntidadPropietario As Int32, ByVal IdIdioma As Byte, ByVal bIgnorarObservaciones As Boolean, ByVal sUsuario As String) As DataSet
        Dim dTableMensajes As New DataTable
        Dim bHuboError As Boolean
        Dim dsDocumento As New DataSet
        Dim dsCargaDocumento As New DataSet
        Dim strNombre As String
        Dim sNombreCompleto As String
        Dim sApellido1 As String = ""
        Dim sApellido2 As String = ""
        Dim oArquitecto As New Arquitecto
        Dim dTableColegiadosSociedad As DataTable
        Dim drterColegiado As DataRow

        Try
            Call Utilidades.CargarRecursosEnIdioma(IdIdioma)
            ' If loading resources throws before this line, Finally still adds the empty table
            ' created in the declaration, so the response always has a messages table.
            dTableMensajes = Utilidades.WebCeMensajesProcesadoGenerarTabla
            'Comprobamos que el colegiado existe en la aplicación, si no existe se añade un mensaje de error
            If oArquitecto.ExisteColegiado(iIdColegiado) Then

                dsDocumento = Me.DameColegiadoEnDocumento(iIdColegiado, iIdExpediente, iIdTrabajo)
                ' These checks run only when the colegiado exists. They may set bHuboError,
                ' which also prevents the rows below from being built.
                Me.WebCeComprobacionesAltaColegiadoEnTrabajo(dTableMensajes, bHuboError, bIgnorarObservaciones, IdIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, dsDocumento)

            Else
                Call Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajes, TiposProcesadoMensajes.ERROR, Generic.Resources.ResourcesPool.GetStringServidor("TextNo", CType(CInt(IdIdioma), Generic.Resources.LanguagesClass.Languages)) & " existe " & Generic.Resources.ResourcesPool.GetStringServidor("TextColegiado", CType(CInt(IdIdioma), Generic.Resources.LanguagesClass.Languages)) & " con número " & iIdColegiado.ToString)
                ' Setting bHuboError skips building the Colegiados table, so the response
                ' carries only this message.
                bHuboError = True
            End If
            'Si hubo erroles, salimos
            If Not bHuboError Then
                ' This is the shape of the returned Colegiados table. Rows are added
                ' positionally further down, so adding, removing or reordering a column here
                ' must be matched in both Rows.Add calls.
                dsCargaDocumento.Tables.Add("Colegiados")
                dsCargaDocumento.Tables("Colegiados").Columns.Add("Id_Colegiado", Type.GetType("System.Int16"))
                dsCargaDocumento.Tables("Colegiados").Columns.Add("Id_Tipo_Colegiado", Type.GetType("System.Int16"))
                dsCargaDocumento.Tables("Colegiados").Columns.Add("Id_Sociedad", Type.GetType("System.Int16"))
                dsCargaDocumento.Tables("Colegiados").Columns.Add("Nif", Type.GetType("System.String"))
                dsCargaDocumento.Tables("Colegiados").Columns.Add("Nombre", Type.GetType("System.String"))
                dsCargaDocumento.Tables("Colegiados").Columns.Add("Apellido1", Type.GetType("System.String"))
                dsCargaDocumento.Tables("Colegiados").Columns.Add("Apellido2", Type.GetType("System.String"))
                dsCargaDocumento.Tables("Colegiados").Columns.Add("Nombre_Completo", Type.GetType("System.String"))
                dsCargaDocumento.Tables("Colegiados").Columns.Add("Porcentaje", Type.GetType("System.Double"))
                dsCargaDocumento.Tables("Colegiados").Columns.Add("Firma", Type.GetType("System.Byte"))
                dsCargaDocumento.Tables("Colegiados").Columns.Add("Ids_Funciones", Type.GetType("System.String"))
                dsCargaDocumento.Tables("Colegiados").Columns.Add("PorcentajesEquitativos", Type.GetType("System.Byte"))
                strNombre = ""
                sNombreCompleto = ""
                ' Personas gives the display form "Apellido1 Apellido2, nombre". For example,
                ' Apellido1 X, Apellido2 Y and nombre Z give "X Y, Z". Rows(0) requires at
                ' least one row whenever the table exists.
                If Not dsDocumento.Tables("Personas") Is Nothing Then
                    strNombre = dsDocumento.Tables("Personas").Rows(0).Item("nombre")
                    sNombreCompleto = dsDocumento.Tables("Personas").Rows(0).Item("Apellido1") & " " & dsDocumento.Tables("Personas").Rows(0).Item("Apellido2") & ", " & dsDocumento.Tables("Personas").Rows(0).Item("nombre")
                    sApellido1 = dsDocumento.Tables("Personas").Rows(0).Item("Apellido1")
                    sApellido2 = dsDocumento.Tables("Personas").Rows(0).Item("Apellido2")
                End If
                ' When organismos is present, its name replaces both strNombre and
                ' sNombreCompleto, but any surnames already taken from Personas are kept. With
                ' neither table, both names stay empty.
                If Not dsDocumento.Tables("organismos") Is Nothing Then
                    sNombreCompleto = dsDocumento.Tables("organismos").Rows(0).Item("nombre")
                    strNombre = dsDocumento.Tables("organismos").Rows(0).Item("nombre")
                End If
                ' Values are positional and must follow the column order defined above. The
                ' main row gets Id_Sociedad 0, an empty Nif, Porcentaje 100 and
                ' PorcentajesEquitativos 1. Firma "1" and Ids_Funciones "" apply only to an
                ' individual; for any other type both are DBNull. Rows(0) requires
                ' DameColegiadoEnDocumento to have returned at least one colegiado row.
                dsCargaDocumento.Tables("Colegiados").Rows.Add(dsDocumento.Tables("Colegiados").Rows(0).Item("id_colegiado"), dsDocumento.Tables("Colegiados").Rows(0).Item("id_tipo_colegiado"), 0, "", strNombre, sApellido1, sApellido2, sNombreCompleto, 100, IIf(dsDocumento.Tables("Colegiados").Rows(0).Item("id_tipo_colegiado") = TiposColegiados.Individual, "1", DBNull.Value), IIf(dsDocumento.Tables("Colegiados").Rows(0).Item("id_tipo_colegiado") = TiposColegiados.Individual, "", DBNull.Value), 1)
                ' Any colegiado type greater than Individual is treated as a society, and its
                ' members are appended after the society's own row.
                If dsDocumento.Tables("Colegiados").Rows(0).Item("id_tipo_colegiado") > TiposColegiados.Individual Then
                    dTableColegiadosSociedad = oArquitecto.GetColegiadosDeSociedad(iIdColegiado)
                    ' One status query is made per member. A society with no member rows
                    ' returns only its own row.
                    For Each drterColegiado In dTableColegiadosSociedad.Rows
                        ' Si el Colegiado no esta inhabilitado
                        If Not oArquitecto.DameEstatusColegial(drterColegiado.Item("id_colegiado")).Tables(0).Rows(0).Item("id_estatus_colegial") = 2 Then
                            ' Member rows are always Individual and point to the society
                            ' through Id_Sociedad = iIdColegiado. They carry Firma 1, an empty
                            ' Ids_Funciones, and DBNull for Porcentaje and
                            ' PorcentajesEquitativos.
                            sNombreCompleto = drterColegiado.Item("Apellido1") & " " & drterColegiado.Item("Apellido2") & ", " & drterColegiado.Item("nombre")
                            dsCargaDocumento.Tables("Colegiados").Rows.Add(drterColegiado.Item("id_colegiado"), TiposColegiados.Individual, iIdColegiado, "", drterColegiado.Item("nombre"), drterColegiado.Item("Apellido1"), drterColegiado.Item("Apellido2"), sNombreCompleto, DBNull.Value, 1, "", DBNull.Value)
                        End If
                    Next
                End If

            End If
        Catch ex As LogSavedException
            ' This exception has already been logged, so only its text is added as a
            ' processing message.
            Call Utilidades.WebCeMensajesProcesadoError(dTableMensajes, ex.Message)
        Catch ex As Exception
            ' Exceptions other than LogSavedException are logged but add no message row, so
            ' the caller gets no error text for them.
            Call LogServer.SaveErrorInLogFile(ex)
        Finally
            oArquitecto = Nothing
            ' Runs in Finally, so the messages table is returned on success and after every
            ' caught error. A copy is added because a DataTable can belong to only one
            ' DataSet. If the checks failed, Colegiados was never created and the result holds
            ' only messages.
            dsCargaDocumento.Tables.Add(dTableMensajes.Copy)
        End Try
        Return dsCargaDocumento
    End Function
    ''' <summary>
    ''' Método para insertar un colegiado en un encomenda o solicitud y devolver un mensaje de error si algo falla
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdTrabajo">Identificador de la solicitud o encomenda</param>
    ''' <param name="dTableColegiados">Informacíon que se va ha guardar</param>
    ''' <param name="iIdEntidadPropietario">Identificador de la entidad que contiene el trabajo</param>
    ''' <param name="iIdioma">Identificador del idioma en el que se devolveran los errores</param>
    ''' <param name="bIgnorarObservaciones">Indica si se ignoran las observaciones en la validación del documento antes de guardar</param>
    ''' <param name="sUsuario">Identificador del usuario que realiza la operación.</param>
    ''' <returns>
    ''' Dataset obtenido con los colegiados insertados en la encomenda
    ''' </returns>
    ''' <remarks>
    ''' Ruta de la Web en la que se implementa este servicio: http://[máquina]/soltevan/registro/DocInternet.asmx?op=WebCeInsertarTrabajoColegiado
    ''' </remarks>
    Public Function WebCeInsertarTrabajoColegiado(ByVal iIdExpediente As Int32, ByVal iIdTrabajo As Int32, ByVal dTableColegiados As DataTable, ByVal bIgnorarObservaciones As Boolean, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Int32, ByVal sUsuario As String) As DataSet

        Dim dTableMensajes As New DataTable
        Dim bHuboError As Boolean
        Dim dsCargaDocumento As New DataSet


        Try
            ' Carga los recursos en el idioma solicitado en el metodo
            Call Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableMensajes = Utilidades.WebCeMensajesProcesadoGenerarTabla
            ' Comprobaciones sobre el tramite
            Call Me.WebCeComprobacionesSelectTrabajo(dTableMensajes, bHuboError, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            ' Comprobaciones sobre el trabajo
            Call Me.WebCeComprobacionesActualizarTrabajo(dTableMensajes, bHuboError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            ' Comprobaciones si existen algunos datos sobre el trabajo
            Call Me.WebCeComprobacionesInsertDeleteTrabajoColegiadosPromotoresSoloEncomenda(dTableMensajes, bHuboError, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            ' Comprobaciones sobre si se puede dar de alta el colegiado sobre el trabajo
            If Not bHuboError Then Call Me.WebCeComprobacionesInsertaTrabajoColegiados(dTableMensajes, bHuboError, False, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, Now, dTableColegiados)
            ' Alta de los colegiados sobre el trabajo
            If Not bHuboError Then
                ' Reached only when no check has set bHuboError. The three checks before the
                ' insert check are not gated on bHuboError here, so all of their messages are
                ' collected before the decision.
                Call Me.WebCeDarDeAltaColegiadosEnDocumento(Nothing, iIdExpediente, iIdTrabajo, dTableColegiados, iIdEntidadPropietario, New Object() {sUsuario})
                ' Rellenamos los datos del trabajo
                Call Me.WebCeDatosTrabajosAgentes(iIdExpediente, iIdTrabajo, iIdioma, iIdEntidadPropietario, dsCargaDocumento)
                ' WebCeDatosTrabajosAgentes fills Colegiados, Promotores and OtrosAgentes. The
                ' last two are removed so this response carries only colegiados and messages.
                ' Remove by name throws if a table is missing, and that exception is only
                ' logged after the colegiados have already been saved.
                dsCargaDocumento.Tables.Remove("Promotores")
                dsCargaDocumento.Tables.Remove("OtrosAgentes")
            End If
        Catch ex As LogSavedException
            Call Utilidades.WebCeMensajesProcesadoError(dTableMensajes, ex.Message)
        Catch ex As Exception
            Call LogServer.SaveErrorInLogFile(ex)
        Finally
            ' Runs in Finally, so the copied messages table is always the last table in the
            ' result, including after a caught error.
            dsCargaDocumento.Tables.Add(dTableMensajes.Copy)
        End Try
        Return dsCargaDocumento
    End Function
    ''' <summary>
    ''' Método para insertar un serie de promotores en un trabajo (Solicitud/Encomienda)
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdTrabajo">Identificador del trabajo</param>
    ''' <param name="dTablePromotores">Datos del colegiados que se van ha insertar</param>
    ''' <param name="iIdEntidadPropietario">Identificador de la entidad</param>
    ''' <param name="iIdioma">Identificador del idioma en el que se devolveran los erroes</param>
    ''' <param name="bIgnorarObservaciones">Indica si se ignoran las observaciones en la validación del documento antes de guardar</param>
    ''' <param name="sUsuario">Identificador del usuario que realiza la operación.</param>
    ''' <returns>
    ''' Dataset obtenido con los promotores dados de alta en el documento
    ''' </returns>
    ''' <remarks>
    ''' Ruta de la Web en la que se implementa este servicio: http://[máquina]/soltevan/registro/DocInternet.asmx?op=WebCeInsertarTrabajoPromotor
    ''' </remarks>
    Public Function WebCeInsertarTrabajoPromotor(ByVal iIdExpediente As Int32, ByVal iIdTrabajo As Int32, ByVal dTablePromotores As DataTable, ByVal bIgnorarObservaciones As Boolean, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Int32, ByVal sUsuario As String) As DataSet
        Dim dTableMensajes As New DataTable
        Dim bHuboError As Boolean
        Dim dsCargaDocumento As New DataSet

        ' Each check runs only while bHuboError is False, so once a check reports an error,
        ' the checks after it add no messages.
        Try
            'Cargamos los idiomas
            Call Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableMensajes = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            'Realizamos las comporbaciones sobre el trabajo
            Call WebCeComprobacionesSelectTrabajo(dTableMensajes, bHuboError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            'Realizamos comprobaciones sobre la entidad
            If Not bHuboError Then Call Me.WebCeComprobacionesSelectEntidad(dTableMensajes, bHuboError, True, iIdioma, iIdEntidadPropietario, dTablePromotores)
            'Comprobaciones si se puede actualizar el trabajo
            If Not bHuboError Then Call Me.WebCeComprobacionesActualizarTrabajo(dTableMensajes, bHuboError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            'comprobaciones si existen algunos datos
            If Not bHuboError Then Call Me.WebCeComprobacionesInsertDeleteTrabajoColegiadosPromotoresSoloEncomenda(dTableMensajes, bHuboError, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            'Comprobaciones si existe el promotor
            If Not bHuboError Then Call Me.WebCeComprobacionesExistePromotor(dTableMensajes, bHuboError, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, dTablePromotores)
            'Comprobaciones si se puede añadir el promotor
            If Not bHuboError Then
                Dim bHuboAviso As Boolean = False
                Call Me.WebCeComprobacionesInsertaTrabajoPromotores(dTableMensajes, bHuboError, bHuboAviso, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, dTablePromotores)
            End If
            'Si no se han encontrado hasta el ultimo momento no se ha encontado ningun error, proseguimos
            If Not bHuboError Then
                'Damos de alta el o los encarcgantes en el documento
                Call Me.WebCeDarDeAltaPromotoresEnDocumento(Nothing, iIdExpediente, iIdTrabajo, dTablePromotores, Nothing, iIdEntidadPropietario, New Object() {sUsuario})
                ' Rellenamos los datos del trabajo
                Call Me.WebCeDatosTrabajosAgentes(iIdExpediente, iIdTrabajo, iIdioma, iIdEntidadPropietario, dsCargaDocumento)
                ' Same trimming as in the colegiado insert, leaving only Promotores. A missing
                ' table here also throws after the promotores are saved.
                dsCargaDocumento.Tables.Remove("Colegiados")
                dsCargaDocumento.Tables.Remove("OtrosAgentes")
            End If
        Catch ex As LogSavedException
            Call Utilidades.WebCeMensajesProcesadoError(dTableMensajes, ex.Message)
        Catch ex As Exception
            Call LogServer.SaveErrorInLogFile(ex)
        Finally
            'Añadimos los mensajes al dataset
            dsCargaDocumento.Tables.Add(dTableMensajes.Copy)
        End Try
        Return dsCargaDocumento
    End Function
    ''' <summary>
    ''' Método que sirve para actualizar un trabajo de una encomenda
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdTrabajo">Identificador de la solicitud</param>
    ''' <param name="dTablePromotores">Datos del promotor que se va ha actualizar</param>
    ''' <param name="iIdEntidadPropietario">Identificador de la entidad que contiene a la solicitud</param>
    ''' <param name="iIdioma">Identificador del idioma en el que se devolveran los mensajes</param>
    ''' <param name="bIgnorarObservaciones">Indica si se ignoran o no las observaciones</param>
    ''' <param name="sUsuario">Identificador del usuario que esta realizando la modificación.</param>
    ''' <returns>
    ''' DataSet obtenido
    ''' </returns>
    ''' <remarks>
    ''' Ruta de la Web en la que se implementa este servicio: http://[máquina]/soltevan/registro/DocInternet.asmx?op=WebCeActualizarTrabajoPromotor
    ''' </remarks>
    Public Function WebCeActualizarTrabajoPromotor(ByVal iIdExpediente As Int32, ByVal iIdTrabajo As Int32, ByVal dTablePromotores As DataTable, ByVal bIgnorarObservaciones As Boolean, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Int32, ByVal sUsuario As String) As DataSet

        Dim dTableMensajes As New DataTable
        Dim bHuboError As Boolean
        Dim dsCargaDocumento As New DataSet

        ' Each check runs only while bHuboError is False, so the checks after the first
        ' failing one are skipped.
        Try
            'Cargamos los idiomas
            Call Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableMensajes = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            'Realizamos las comporbaciones sobre el trabajo
            Call WebCeComprobacionesSelectTrabajo(dTableMensajes, bHuboError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            'Realizamos comprobaciones sobre la entidad
            If Not bHuboError Then Call Me.WebCeComprobacionesSelectEntidad(dTableMensajes, bHuboError, True, iIdioma, iIdEntidadPropietario, dTablePromotores)
            'Comprobaciones si se puede actualizar el trabajo
            If Not bHuboError Then Call Me.WebCeComprobacionesActualizarTrabajo(dTableMensajes, bHuboError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            'Comprobaciones sobre la actualización de colegiados
            If Not bHuboError Then Call Me.WebCeComprobacionesActualizaTrabajoPromotores(dTableMensajes, bHuboError, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, Now, dTablePromotores)
            'Si no se han encontrado hasta el ultimo momento no se ha encontado ningun error, proseguimos
            If Not bHuboError Then
                'Actualizamos el promotor en la en el documento
                Call Me.ActualizarEncarganteDeDocumento(Nothing, iIdExpediente, iIdTrabajo, dTablePromotores, sUsuario)
                ' Rellenamos los datos del trabajo
                Call Me.WebCeDatosTrabajosAgentes(iIdExpediente, iIdTrabajo, iIdioma, iIdEntidadPropietario, dsCargaDocumento)
                ' Same trimming, leaving only Promotores. A missing table throws after the
                ' update has been applied.
                dsCargaDocumento.Tables.Remove("Colegiados")
                dsCargaDocumento.Tables.Remove("OtrosAgentes")
            End If
        Catch ex As LogSavedException
            Call Utilidades.WebCeMensajesProcesadoError(dTableMensajes, ex.Message)
        Catch ex As Exception
            Call LogServer.SaveErrorInLogFile(ex)
        Finally
            'Añadimos los mensajes al dataset
            dsCargaDocumento.Tables.Add(dTableMensajes.Copy)
        End Try
        Return dsCargaDocumento
    End Function
    ''' <summary>
    ''' Método para dar de alta a los lso profesionales en un trabajo
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdTrabajo">Identificador de la solicitud</param>
    ''' <param name="dTableOtrosAgentes">Datos de los otros agentes que se van ha insertar</param>
    ''' <param name="iIdEntidadPropietario">Identificador de la entidad que años contiene</param>
    ''' <param name="iIdioma">Identificador del idioma en el que se devolveran los mensajes</param>
    ''' <param name="bIgnorarObservaciones">Indica  si se ignoran las observaciones</param>
    ''' <param name="sUsuario">Identificador del usuario que realiza la creación</param>
    ''' <returns>
    ''' Dataset con los campos añadidos correctamente
    ''' </returns>
    ''' <remarks>
    ''' Ruta de la Web en la que se implementa este servicio: http://[máquina]/soltevan/registro/DocInternet.asmx?op=WebCePostTrabajoProfesionales
    ''' </remarks>
    Public Function WebCePostTrabajoProfesionales(ByVal iIdExpediente As Int32, ByVal iIdTrabajo As Int32, ByVal dTableOtrosAgentes As DataTable, ByVal bIgnorarObservaciones As Boolean, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Int32, ByVal sUsuario As String) As DataSet
        Dim dTableMensajes As New DataTable
        Dim bHuboError As Boolean
        Dim dsCargaDocumento As New DataSet

        Try
            ' Carga los recursos en el idioma solicitado en el metodo
            Call Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableMensajes = Utilidades.WebCeMensajesProcesadoGenerarTabla
            ' Comprobaciones sobre el tramite
            Call Me.WebCeComprobacionesSelectTrabajo(dTableMensajes, bHuboError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not bHuboError Then Call Me.WebCeComprobacionesActualizarTrabajo(dTableMensajes, bHuboError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            'Conprobaciones sobre si se pueden insertar los profesionales
            If Not bHuboError Then Call Me.WebCeComprobacionesInsertarTrabajoProfesionales(dTableMensajes, bHuboError, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, Now, dTableOtrosAgentes)
            ' Unlike the colegiado and promotor endpoints, nothing is removed from the filled
            ' dataset, so every table produced by WebCeDatosTrabajosAgentesProfesionales is
            ' returned.
            If Not bHuboError Then
                'Insertamos los profesionales en el trabajo
                Call Me.WebCeDarDeAltaProfesionalesEnTrabajo(iIdExpediente, iIdTrabajo, dTableOtrosAgentes, iIdEntidadPropietario, sUsuario)
                ' Rellenamos los datos del trabajo
                Call Me.WebCeDatosTrabajosAgentesProfesionales(iIdExpediente, iIdTrabajo, iIdioma, iIdEntidadPropietario, dsCargaDocumento)
            End If
        Catch ex As LogSavedException
            Call Utilidades.WebCeMensajesProcesadoError(dTableMensajes, ex.Message)
        Catch ex As Exception
            Call LogServer.SaveErrorInLogFile(ex)
        Finally
            ' Runs in Finally. A copy is added because a DataTable can belong to only one
            ' DataSet.
            dsCargaDocumento.Tables.Add(dTableMensajes.Copy)
        End Try
        Return dsCargaDocumento
    End Function
    ''' <summary>
    ''' Método que sirve para actualizar la información de un profesional en un trabajo
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdTrabajo">Identificador de la solicitud</param>
    ''' <param name="dTableOtrosAgentes">Datos del agente que se va ha actualizar</param>
    ''' <param name="iIdEntidadPropietario">Identificador de la entidad que contiene a la solicitud</param>
    ''' <param name="iIdioma">Identificador del idioma en el que se devolveran los mensajes</param>
    ''' <param name="bIgnorarObservaciones">Indica si se ignoran o no las observaciones para guardar</param>
    ''' <param name="sUsuario">Identificador del usuario que esta realizando el actualización</param>
    ''' <returns>
    ''' DataSet
    ''' </returns>
    ''' <remarks>
    ''' Ruta de la Web en la que se implementa este servicio: http://[máquina]/soltevan/registro/DocInternet.asmx?op=WebCePutTrabajoProfesional
    ''' </remarks>
    Public Function WebCePutTrabajoProfesional(ByVal iIdExpediente As Int32, ByVal iIdTrabajo As Int32, ByVal dTableOtrosAgentes As DataTable, ByVal bIgnorarObservaciones As Boolean, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Int32, ByVal sUsuario As String) As DataSet
        Dim dTableMensajes As New DataTable
        Dim bHuboError As Boolean
        Dim dsCargaDocumento As New DataSet

        Try
            ' Carga los recursos en el idioma solicitado en el metodo
            Call Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableMensajes = Utilidades.WebCeMensajesProcesadoGenerarTabla
            ' Comprobaciones sobre el tramite
            Call Me.WebCeComprobacionesSelectTrabajo(dTableMensajes, bHuboError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not bHuboError Then Call Me.WebCeComprobacionesActualizarTrabajo(dTableMensajes, bHuboError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            'Conprobaciones sobre si se pueden actualizar los profesionales
            If Not bHuboError Then Call Me.WebCeComprobacionesActualizarTrabajoProfesionales(dTableMensajes, bHuboError, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, Now, dTableOtrosAgentes)
            ' All tables from WebCeDatosTrabajosAgentesProfesionales are returned as filled.
            If Not bHuboError Then
                'Actualizamos los profesionales en el trabajo
                Call Me.WebCeActualizarProfesionalEnTrabajo(iIdExpediente, iIdTrabajo, dTableOtrosAgentes, iIdEntidadPropietario, sUsuario)
                ' Rellenamos los datos del trabajo
                Call Me.WebCeDatosTrabajosAgentesProfesionales(iIdExpediente, iIdTrabajo, iIdioma, iIdEntidadPropietario, dsCargaDocumento)
            End If
        Catch ex As LogSavedException
            Call Utilidades.WebCeMensajesProcesadoError(dTableMensajes, ex.Message)
        Catch ex As Exception
            Call LogServer.SaveErrorInLogFile(ex)
        Finally
            dsCargaDocumento.Tables.Add(dTableMensajes.Copy)
        End Try
        Return dsCargaDocumento
    End Function

#End Region
#Region "Métodos genéricos"
    ''' <summary>
    ''' Rellena la cabecera de un trabajo con la información que faltará para rellenar posteriormente.
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdTipoTrabajo">Identificador Tipo de encomenda</param>
    ''' <param name="IdTipoGrupoObra">Identificador del grupo temático</param>
    ''' <param name="IdTipoTramiteMunicipal">Identificador del tipo de autorización municipal</param>
    ''' <param name="IdTipoTramite">Identificador del Tipo de Tramite</param>
    ''' <param name="EsNuevo">Indica si es una encomenda nueva</param>
    ''' <param name="IdTipoFase">Identificador del tipo de obra</param>
    Private Sub WebCePreCargaDatosDeTrabajo(ByVal iIdExpediente As Int32, _
                                                  ByVal iIdTipoTrabajo As Int32, _
                                                  ByRef IdTipoGrupoObra As tiposGrupostematicos, _
                                                  ByRef IdTipoTramiteMunicipal As tiposAutorizacionMunicipal, _
                                                  ByRef IdTipoTramite As tiposTramite, _
                                                  ByRef EsNuevo As Byte, _
                                                  ByRef IdTipoFase As Byte _
                                                  )
        Dim iIdTrabajoComunicacionEncomenda As Byte
        Dim oExpediente As Expediente
        Try
            ' Type 219 makes the job a new commission: procedure ENCOMIENDAS, EsNuevo 1, and a
            ' phase derived from IdTipoGrupoObra. That parameter is therefore read as input
            ' and must be set by the caller. IdTipoTramiteMunicipal is left as passed in.
            If iIdTipoTrabajo = 219 Then
                IdTipoTramite = tiposTramite.ENCOMIENDAS
                EsNuevo = 1
                'Apuntamos en nuestra tabla de fase al tipo de Ejecución
                IdTipoFase = Me.AsignarFaseAEncomendaSegunGrupoTematico(IdTipoGrupoObra)
            Else
                oExpediente = New Expediente
                'Controlamos si se ha comunicado la obra.
                iIdTrabajoComunicacionEncomenda = oExpediente.ComprobarExisteComunicacionEncomenda(iIdExpediente)
                ' A result of 0 leaves the group and the municipal authorisation type with the
                ' caller's values. On this branch IdTipoTramite, EsNuevo and IdTipoFase are
                ' never assigned.
                If iIdTrabajoComunicacionEncomenda > 0 Then
                    IdTipoGrupoObra = Me.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajoComunicacionEncomenda, "id_Tipo_grupo_obra")
                    IdTipoTramiteMunicipal = Me.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajoComunicacionEncomenda, "Id_Tipo_autorizacion_Municipal")
                End If
            End If
        Catch ex As LogSavedException
            ' This exception has already been logged, so it is passed up unchanged rather than
            ' logged a second time.
            Throw ex
        Catch ex As Exception
            Call Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            ' Other errors are logged here and replaced by LogSavedException. Callers that
            ' catch that type add its message to the processing messages instead of logging
            ' again.
            Throw New Generic.Log.LogSavedException
        Finally
            oExpediente = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Método para el borrado de encomendas que se han dado de alta con fecha de trabajo ocn posterioridad al que se esta dando de alta
    ''' </summary>
    ''' <param name="dbtrans">Variable de transación.</param>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdTrabajoEncomenda">Identificador de la encomenda del trabajo</param>
    ''' <param name="dTableTrabajosEnEncomenda">Datatable con todos los datos de las solicitudes encontradadas en la encomenda</param>
    ''' <param name="iIdEntidadPropietario">Identificador de la entidad propietaria</param>
    ''' <param name="iIdioma">Identificador del idioma en el que se devolveran los mensajes</param>
    ''' <param name="sUsuario">Identificador del usuario que realiza la operación de borrado.</param>
    ''' <returns>
    ''' Resultado del último borrado realizado (1 si se ha borrado el documento)
    ''' </returns>
    ''' <remarks>
    ''' Este método se utiliza en las llamadas al servidor, web y servicio WCF de:
    ''' <list type="bullet"> 
    '''     <item>    
    ''' Ruta de la Web en la que se implementa este servicio: http://[máquina]/SolteVan/registro/DocInternet.asmx?op=WebCeDeleteEncomenda
    '''    </item> 
    '''</list>
    ''' </remarks>
    Private Function WebCeDeleteTrabajosPosteriores(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdExpediente As Int32, ByVal iIdTrabajoEncomenda As Int32, ByVal dTableTrabajosEnEncomenda As DataTable, ByVal iIdEntidadPropietario As Int32, ByVal iIdioma As Byte, ByVal sUsuario As String) As Integer
        Dim drTrabajo As DataRow
        Dim iIdDeleteTrabajoPosterior As Integer
        Dim oEstructuraDocumental As New EstructuraDocumental
        Dim dsRutaDocumentos As DataSet
        Try
            For Each drTrabajo In dTableTrabajosEnEncomenda.Rows
                ' A row is deleted only when its id_trabajo is strictly greater than
                ' iIdTrabajoEncomenda and sepuede_eliminar is 1, so the commission itself is
                ' never deleted. Rows are handled in table order.
                If drTrabajo.Item("id_trabajo") > iIdTrabajoEncomenda And _
                   drTrabajo.Item("sepuede_eliminar") = 1 Then
                    'Obtengo las rutas de los documentos para borrar
                    dsRutaDocumentos = Me.ObtenerRutasFicherosFisicos(iIdExpediente, TiposdeDocumentos.Memoria, drTrabajo.Item("id_trabajo"))
                    ' Paths are read before BorrarDocumento because the file steps below need
                    ' them after the record is gone. The copy to the temporary store must come
                    ' before BorrarDocumentosYCarpetasFisicos, which removes those same files.
                    ' Neither file step receives dbtrans, so both run outside the caller's
                    ' transaction and happen only when the result is 1.
                    iIdDeleteTrabajoPosterior = Me.BorrarDocumento(iIdExpediente, drTrabajo.Item("id_Trabajo"), dbtrans, False)
                    'Si es uno, hemos borrado el documento
                    If iIdDeleteTrabajoPosterior = 1 Then
                        'Cargar Pdf borrado en el servicio temporal de documentos
                        Call oEstructuraDocumental.WebCeCopiarArchivosDeCarpetaAAlmacenTemporal(iIdExpediente, drTrabajo.Item("id_trabajo"), dsRutaDocumentos.Tables(0), sUsuario)
                        'Borrar los documentos y las carpetas fisicamente
                        Call Me.BorrarDocumentosYCarpetasFisicos(dsRutaDocumentos, CStr(iIdExpediente), TiposdeDocumentos.Memoria, drTrabajo.Item("id_trabajo"))
                    End If
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Other exceptions are logged and replaced by LogSavedException. The loop stops at
            ' the failing row, and nothing here rolls back dbtrans; the caller handles it.
            Call LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oEstructuraDocumental = Nothing
        End Try
        ' Only the result of the last qualifying deletion is returned, and 0 when no row
        ' qualifies. For example, if three later jobs return 1, 1 and 0, the method returns 0
        ' even though two documents were deleted.
        Return iIdDeleteTrabajoPosterior
    End Function
#End Region
End Class
