Imports Serv = Generic.ServiceComponents
Imports System.Web
Imports System.Xml
Imports xmlFunc = Generic.ServiceComponents.Xml.XmlServerFunctions
Imports Bd = Generic.Databases
Imports Log = Generic.Log
Imports Gestion = SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.ParametrosCalculoPrecioTrabajos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.ParametrosGISD
Imports System.Web.HttpContext
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Enumerados
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.EsquemasXml
Imports System.Web.HttpServerUtility
Imports Generic.Xml.XmlDocuments
Partial Public Class DatosTecnicos
    Inherits MarshalByRefObject

#Region "Constantes"




#End Region

#Region "Métodos Privados"

    Private Sub WebCeActualizaParametrosCalculoPrecio(dbtrans As IDbTransaction, iIdExpediente As Integer, iIdDocumento As Integer,
                                                               iTipoCalculo As Byte, bPresentaProyectoParcialInstalacionesVisado As Boolean,
                                                              bPresentaMejorasEnvolvente As Boolean, bPresentaAcondicionamientosOElementos As Boolean,
                                                              dEdificabilidad As Double, dSuperficieBruta As Double, iTipoUsoCaracteristico As Byte, dVolumenDemolicion As Double,
                                                              sUsuario As String)


        Dim cmdInser As IDbCommand
        Dim cmdUpd As IDbCommand
        Dim cmdDel As IDbCommand

        Dim dtFechaEntrada As DateTime

        Dim doc As New Documento

        Try

            'tenemos que dar de alta los parametros del calculo de los elementos singulares
            'en EADMIN, FECHA_ENTRADA de Documentos_Titulos está incluida en los XML cliente
            dtFechaEntrada = doc.DameValorCampoEnDocumento(dbtrans, iIdExpediente, iIdDocumento, FECHA_ENTRADA)
            'por si al Ptcia llega null el valor
            If dtFechaEntrada.Equals(DateTime.MinValue) Then dtFechaEntrada = Now

            If iTipoCalculo = 1 Then
                ' Each flag is saved as 1 or 0 with an update first, and an insert only when the
                ' update touched no row. The document then keeps one row per key, whether it is
                ' saved for the first time or again.
                cmdUpd = dbCmdUpdateDocumentosDocumentacionParcial(iIdExpediente, iIdDocumento, 8, IIf(bPresentaProyectoParcialInstalacionesVisado, 1, 0), New Object() {sUsuario})
                ' Every command is attached to the caller's transaction, so all these writes
                ' commit or roll back together with the rest of the caller's work.
                cmdUpd.Transaction = dbtrans
                If Bd.Database.Item("DBCentral").ExecuteQuery(cmdUpd) = 0 Then
                    cmdInser = dbCmdInsertarDocumentosDocumentacionParcial(iIdExpediente, iIdDocumento, 8, IIf(bPresentaProyectoParcialInstalacionesVisado, 1, 0), New Object() {sUsuario})
                    cmdInser.Transaction = dbtrans
                    Bd.Database.Item("DBCentral").ExecuteQuery(cmdInser)
                End If

                'Caracterizamos por formulario web los trabajos como de entrada de guia de 2019
                'Este valor se mete a fecha de entrada en la discriminación, por WFM, XML del cliente
                'Sino se informa de Discriminación por WFM/XML al Ptcia., metemos ahora FECHA_ENTRADA a la fecha actual
                'En ambos casos el doc. ya lleva FECHA_ENTRADA informado en PtciaTitulos

                If dtFechaEntrada.Year >= AN0_ENTRADA_GUIA_2019 Then


                    'Esta documentación parcial(opcional) se guarda como elemento sigular
                    'idElementoSingular	strDescripcionElementoSingular
                    '14	mejora significativa en las condiciones energéticas de la envolvente del edificio aplicables
                    cmdUpd = dbCmdUpdateDocumentosElementosSingulares(iIdExpediente, iIdDocumento, ID_ELEMENTO_SINGULAR_QUE_PERMITE_NO_INCLUIR_SUPERFICIES_1, IIf(bPresentaMejorasEnvolvente, 1, 0), New Object() {sUsuario})
                    cmdUpd.Transaction = dbtrans
                    If Bd.Database.Item("DBCentral").ExecuteQuery(cmdUpd) = 0 Then
                        cmdInser = dbCmdInsertarDocumentosElementosSingulares(iIdExpediente, iIdDocumento, ID_ELEMENTO_SINGULAR_QUE_PERMITE_NO_INCLUIR_SUPERFICIES_1, IIf(bPresentaMejorasEnvolvente, 1, 0), New Object() {sUsuario})
                        cmdInser.Transaction = dbtrans
                        Bd.Database.Item("DBCentral").ExecuteQuery(cmdInser)
                    End If

                    'Esta documentación parcial(opcional) se guarda como elemento sigular
                    'idElementoSingular	strDescripcionElementoSingular
                    '15	acondicionamiento o reforma significativa de las instalaciones
                    cmdUpd = dbCmdUpdateDocumentosElementosSingulares(iIdExpediente, iIdDocumento, ID_ELEMENTO_SINGULAR_QUE_PERMITE_NO_INCLUIR_SUPERFICIES_2, IIf(bPresentaAcondicionamientosOElementos, 1, 0), New Object() {sUsuario})
                    cmdUpd.Transaction = dbtrans
                    If Bd.Database.Item("DBCentral").ExecuteQuery(cmdUpd) = 0 Then
                        cmdInser = dbCmdInsertarDocumentosElementosSingulares(iIdExpediente, iIdDocumento, ID_ELEMENTO_SINGULAR_QUE_PERMITE_NO_INCLUIR_SUPERFICIES_2, IIf(bPresentaAcondicionamientosOElementos, 1, 0), New Object() {sUsuario})
                        cmdInser.Transaction = dbtrans
                        Bd.Database.Item("DBCentral").ExecuteQuery(cmdInser)
                    End If

                End If
            Else

                Dim iTipoTrabajo As Byte

                ' Calculation type 2 maps to work 52, and types 3 and 4 map to work 53. Both fit
                ' in the Byte used for iTipoTrabajo.
                If iTipoCalculo = 2 Then
                    iTipoTrabajo = ID_OTROSTRABAJOS_DEMOLICIONES
                ElseIf iTipoCalculo = 3 Or iTipoCalculo = 4 Then
                    iTipoTrabajo = ID_OTROSTRABAJOS_PLANEAMIENTO_URBANISMO
                End If

                'tenemos que dar de alta o modificar el tipo de trabajo "otros trabajos con demolición"
                cmdUpd = dbCmdUpdateDocumentoOtrosTrabajos(iIdExpediente, iIdDocumento, iTipoTrabajo, sUsuario)
                cmdUpd.Transaction = dbtrans
                If Bd.Database.Item("DBCentral").ExecuteQuery(cmdUpd) = 0 Then
                    cmdInser = dbCmdInsertDocumentoOtrosTrabajos(iIdExpediente, iIdDocumento, iTipoTrabajo, sUsuario)
                    cmdInser.Transaction = dbtrans
                    Bd.Database.Item("DBCentral").ExecuteQuery(cmdInser)
                End If

                'borramos de la tabla documentos_otros_trabajos_parametros todos los que ha tenido (por si se cambia la estructura de otro tipo a demolicion)
                cmdDel = dbCmdDeleteDocumentoOtrosTrabajosParametros(iIdExpediente, iIdDocumento)
                cmdDel.Transaction = dbtrans
                Bd.Database.Item("DBCentral").ExecuteQuery(cmdDel)


                ' Type 2 stores only dVolumenDemolicion. Types 3 and 4 store dSuperficieBruta,
                ' dEdificabilidad and iTipoUsoCaracteristico, each under its own parameter key.
                If iTipoCalculo = 2 Then
                    'damos de alta el volumen de la demolición
                    cmdInser = dbCmdInsertDocumentoOtrosTrabajosParametro(iIdExpediente, iIdDocumento, 184, dVolumenDemolicion, sUsuario)
                    cmdInser.Transaction = dbtrans
                    Bd.Database.Item("DBCentral").ExecuteQuery(cmdInser)
                Else
                    'damos de alta los parametros descomprimidos que trajo el xml exportado al formulario web
                    cmdInser = dbCmdInsertDocumentoOtrosTrabajosParametro(iIdExpediente, iIdDocumento, 185, dSuperficieBruta, sUsuario)
                    cmdInser.Transaction = dbtrans
                    Bd.Database.Item("DBCentral").ExecuteQuery(cmdInser)

                    cmdInser = dbCmdInsertDocumentoOtrosTrabajosParametro(iIdExpediente, iIdDocumento, 186, dEdificabilidad, sUsuario)
                    cmdInser.Transaction = dbtrans
                    Bd.Database.Item("DBCentral").ExecuteQuery(cmdInser)

                    cmdInser = dbCmdInsertDocumentoOtrosTrabajosParametro(iIdExpediente, iIdDocumento, 187, iTipoUsoCaracteristico, sUsuario)
                    cmdInser.Transaction = dbtrans
                    Bd.Database.Item("DBCentral").ExecuteQuery(cmdInser)
                End If
            End If


        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    '''      Le pasamos la tabla de superficies desde la aplicación cliente en cada documento del trámite y el número de planta
    '''         Construye una tabla de superficies con las superficies agrupadas por tipo y en cada tipo las superficies agrupadas por numero de planta consecutivo
    '''           Estructura de la tabla devuelta 
    '''                columns:
    '''                (int) "Id_Tipo_Planta"
    '''                (string) "Nivel"
    '''                (int) "Numero_Plantas"
    '''                (int) "Edificacion"
    '''                (int) "Mayor_Estructura"
    '''                (int) "Mayor_Envolvente"
    '''                (int) "Mayor_Reforma_Interior"
    '''                (int) "Instalaciones"
    '''                (int) "Acabados"
    '''                (int) "Id_Uso"
    '''                (double) "Superficie"
    '''                (int) Id_Fila_Transformacion
    ''' </summary>
    ''' <param name="dtSuperficiesIntroducidas">
    '''      table con la estructura:
    '''                columns:
    '''                   "Id_Tipo_Planta"
    '''                   "Nivel"
    '''                   "Numero_Plantas"
    '''                   "Edificacion"
    '''                   "Mayor_Estructura"
    '''                   "Mayor_Envolvente"
    '''                   "Mayor_Reforma_Interior"
    '''                   "Instalaciones"
    '''                   "Acabados"
    '''                   "Superficie_Uso_Vivienda_Unifamiliar"
    '''                   "Superficie_Uso_Vivienda_Colectiva"
    '''                   "Superficie_Uso_Aparcamiento"
    '''                   "Superficie_Uso_Publica_Concurrencia"
    '''                   "Superficie_Uso_Sanitario"
    '''                   "Superficie_Uso_Administrativo"
    '''                   "Superficie_Uso_Comercial"
    '''                   "Superficie_Uso_Residencial_Publico"
    '''                   "Superficie_Uso_Industrial_No_Asimilable"
    ''' </param>
    Private Function dtPreparaSuperficiesClienteParaCalcular(dtSuperficiesIntroducidas As DataTable) As DataTable

        Dim dtroActual As DataRow
        Dim dtSuperficiesAdaptada As New DataTable
        Dim dSuperficie As Double
        Dim iIdFilaTransformacion As Integer = 0

        Try
            ' A new, empty table is built on every call, so nothing carries over between calls.
            dtSuperficiesAdaptada = InicializardtSuperficiesIntroducidas()

            ' A Nothing input gives an empty table with the calculation columns instead of an
            ' error.
            If dtSuperficiesIntroducidas IsNot Nothing Then

                For Each dtroActual In dtSuperficiesIntroducidas.Rows

                    ' Numbers the client rows from 1 in input order. All use rows split from one
                    ' client row share the number, so dtPreparaSuperficiesParaCliente can join
                    ' them back into one row.
                    iIdFilaTransformacion = iIdFilaTransformacion + 1

                    'tenemos que haber introducido un registro por cada uso
                    dSuperficie = IsNull(dtroActual("Superficie_Uso_Vivienda_Unifamiliar"), 0)
                    If dSuperficie > 0 Then
                        ' The array values are placed by position, so their order must match the
                        ' columns built in InicializardtSuperficiesIntroducidas. Lower-case names
                        ' such as "id_tipo_planta" still resolve, because DataRow column lookup
                        ' falls back to a case-insensitive match.
                        dtSuperficiesAdaptada.Rows.Add({dtroActual("id_tipo_planta"), dtroActual("nivel"), dtroActual("Numero_Plantas"),
                                                        dtroActual("edificacion"), dtroActual("Mayor_Estructura"), dtroActual("Mayor_Envolvente"), dtroActual("Mayor_Reforma_Interior"),
                                                        dtroActual("Instalaciones"), dtroActual("Acabados"), TiposTrabajosUsos.Residencial_Vivienda_Unifamiliar, dSuperficie, iIdFilaTransformacion})

                    End If

                    dSuperficie = IsNull(dtroActual("Superficie_Uso_Vivienda_Colectiva"), 0)
                    If dSuperficie > 0 Then
                        dtSuperficiesAdaptada.Rows.Add({dtroActual("id_tipo_planta"), dtroActual("nivel"), dtroActual("Numero_Plantas"),
                                                       dtroActual("edificacion"), dtroActual("Mayor_Estructura"), dtroActual("Mayor_Envolvente"), dtroActual("Mayor_Reforma_Interior"),
                                                       dtroActual("Instalaciones"), dtroActual("Acabados"), TiposTrabajosUsos.Residencial_Vivienda_Colectiva, dSuperficie, iIdFilaTransformacion})

                    End If

                    dSuperficie = IsNull(dtroActual("Superficie_Uso_Aparcamiento"), 0)
                    If dSuperficie > 0 Then
                        dtSuperficiesAdaptada.Rows.Add({dtroActual("id_tipo_planta"), dtroActual("nivel"), dtroActual("Numero_Plantas"),
                                                       dtroActual("edificacion"), dtroActual("Mayor_Estructura"), dtroActual("Mayor_envolvente"), dtroActual("Mayor_Reforma_Interior"),
                                                       dtroActual("Instalaciones"), dtroActual("Acabados"), TiposTrabajosUsos.Aparcamiento, dSuperficie, iIdFilaTransformacion})

                    End If

                    dSuperficie = IsNull(dtroActual("Superficie_Uso_Publica_Concurrencia"), 0)
                    If dSuperficie > 0 Then
                        dtSuperficiesAdaptada.Rows.Add({dtroActual("id_tipo_planta"), dtroActual("nivel"), dtroActual("Numero_Plantas"),
                                                       dtroActual("edificacion"), dtroActual("Mayor_Estructura"), dtroActual("Mayor_Envolvente"), dtroActual("Mayor_Reforma_Interior"),
                                                       dtroActual("Instalaciones"), dtroActual("Acabados"), TiposTrabajosUsos.Publica_concurrencia, dSuperficie, iIdFilaTransformacion})

                    End If

                    dSuperficie = IsNull(dtroActual("Superficie_Uso_Sanitario"), 0)
                    If dSuperficie > 0 Then
                        dtSuperficiesAdaptada.Rows.Add({dtroActual("id_tipo_planta"), dtroActual("nivel"), dtroActual("Numero_Plantas"),
                                                       dtroActual("edificacion"), dtroActual("Mayor_Estructura"), dtroActual("Mayor_Envolvente"), dtroActual("Mayor_Reforma_Interior"),
                                                       dtroActual("Instalaciones"), dtroActual("Acabados"), TiposTrabajosUsos.Sanitario, dSuperficie, iIdFilaTransformacion})

                    End If

                    dSuperficie = IsNull(dtroActual("Superficie_Uso_Administrativo"), 0)
                    If dSuperficie > 0 Then
                        dtSuperficiesAdaptada.Rows.Add({dtroActual("id_tipo_planta"), dtroActual("nivel"), dtroActual("Numero_Plantas"),
                                                       dtroActual("edificacion"), dtroActual("Mayor_Estructura"), dtroActual("Mayor_Envolvente"), dtroActual("Mayor_Reforma_Interior"),
                                                       dtroActual("Instalaciones"), dtroActual("Acabados"), TiposTrabajosUsos.Administrativo, dSuperficie, iIdFilaTransformacion})

                    End If

                    dSuperficie = IsNull(dtroActual("Superficie_Uso_Comercial"), 0)
                    If dSuperficie > 0 Then
                        dtSuperficiesAdaptada.Rows.Add({dtroActual("id_tipo_planta"), dtroActual("nivel"), dtroActual("Numero_Plantas"),
                                                       dtroActual("edificacion"), dtroActual("Mayor_Estructura"), dtroActual("Mayor_Envolvente"), dtroActual("Mayor_Reforma_Interior"),
                                                       dtroActual("Instalaciones"), dtroActual("Acabados"), TiposTrabajosUsos.Comercial, dSuperficie, iIdFilaTransformacion})
                    End If

                    ' The envelope-walls column is optional in the client table. The other use
                    ' columns, including Superficie_Uso_Docente, are read without a check, so they
                    ' must be present.
                    If dtSuperficiesIntroducidas.Columns.Contains("superficie_uso_envolvente_muros") Then
                        dSuperficie = IsNull(dtroActual("superficie_uso_envolvente_muros"), 0)
                        If dSuperficie > 0 Then
                            dtSuperficiesAdaptada.Rows.Add({dtroActual("id_tipo_planta"), dtroActual("nivel"), dtroActual("Numero_Plantas"),
                                                       dtroActual("edificacion"), dtroActual("Mayor_Estructura"), dtroActual("Mayor_Envolvente"), dtroActual("Mayor_Reforma_Interior"),
                                                       dtroActual("Instalaciones"), dtroActual("Acabados"), TiposTrabajosUsos.Envolvente_muro_cierre, dSuperficie, iIdFilaTransformacion})

                        End If
                    End If

                    dSuperficie = IsNull(dtroActual("Superficie_Uso_Residencial_Publico"), 0)
                    If dSuperficie > 0 Then
                        dtSuperficiesAdaptada.Rows.Add({dtroActual("id_tipo_planta"), dtroActual("nivel"), dtroActual("Numero_Plantas"),
                                                       dtroActual("edificacion"), dtroActual("Mayor_Estructura"), dtroActual("Mayor_Envolvente"), dtroActual("Mayor_Reforma_Interior"),
                                                       dtroActual("Instalaciones"), dtroActual("Acabados"), TiposTrabajosUsos.Residencial_Publico, dSuperficie, iIdFilaTransformacion})
                    End If

                    dSuperficie = IsNull(dtroActual("Superficie_Uso_Industrial_No_Asimilable"), 0)
                    If dSuperficie > 0 Then
                        dtSuperficiesAdaptada.Rows.Add({dtroActual("id_tipo_planta"), dtroActual("nivel"), dtroActual("Numero_Plantas"),
                                                       dtroActual("edificacion"), dtroActual("Mayor_Estructura"), dtroActual("Mayor_envolvente"), dtroActual("Mayor_Reforma_Interior"),
                                                       dtroActual("Instalaciones"), dtroActual("Acabados"), TiposTrabajosUsos.Industrial, dSuperficie, iIdFilaTransformacion})
                    End If

                    dSuperficie = IsNull(dtroActual("Superficie_Uso_Docente"), 0)
                    If dSuperficie > 0 Then
                        dtSuperficiesAdaptada.Rows.Add({dtroActual("id_tipo_planta"), dtroActual("nivel"), dtroActual("Numero_Plantas"),
                                                       dtroActual("edificacion"), dtroActual("Mayor_Estructura"), dtroActual("Mayor_envolvente"), dtroActual("Mayor_Reforma_Interior"),
                                                       dtroActual("Instalaciones"), dtroActual("Acabados"), TiposTrabajosUsos.Docente, dSuperficie, iIdFilaTransformacion})

                    End If

                Next

            End If

            Return dtSuperficiesAdaptada

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    '''                 Estructura de la tabla devuelta
    '''                columns:
    '''                "Id_Tipo_Planta"
    '''                "Nivel"
    '''                "Numero_Plantas"
    '''                "Edificacion"
    '''                "Mayor_Estructura"
    '''                "Mayor_Envolvente"
    '''                "Mayor_Reforma_Interior"
    '''                "Instalaciones"
    '''                "Acabados"
    '''                "Id_Uso"
    '''                "Superficie"
    '''                "Id_Fila_Transformacion"
    ''' </summary>
    Private Function InicializardtSuperficiesIntroducidas() As DataTable

        Try
            ' The column order here is the positional contract for the Rows.Add arrays in
            ' dtPreparaSuperficiesClienteParaCalcular. Adding, removing or moving a column means
            ' changing every one of those arrays.
            Dim dtSuperficies As New DataTable("Superficies")

            Dim dcaCamposdtSuperficies As DataColumn
            'Identificador del tipo de planta
            dcaCamposdtSuperficies = New DataColumn("Id_Tipo_Planta", GetType(Integer))
            'Nombre de la planta
            Dim dcaCamponivel As New DataColumn("Nivel", GetType(String))
            'Numero de Plantas 
            Dim dcaCampoNumeroPlantas As New DataColumn("Numero_Plantas", GetType(Integer))
            'Numero de la edificación que se ha seleccionado 
            Dim dcaCampoedificacion As New DataColumn("Edificacion", GetType(Integer))
            'Estructura
            Dim dcaCampoestructura As New DataColumn("Mayor_Estructura", GetType(Integer))
            'Envolvente
            Dim dcaCampoenvolvente As New DataColumn("Mayor_Envolvente", GetType(Integer))
            'Reforma Interior
            Dim dcaCampointerior As New DataColumn("Mayor_Reforma_Interior", GetType(Integer))
            'Instalaciones
            Dim dcaCampoInstalaciones As New DataColumn("Instalaciones", GetType(Integer))
            'Acabados 
            Dim dcaCampoAcabados As New DataColumn("Acabados", GetType(Integer))
            'Identificador de uso que contiene la superficie 
            Dim dcaCampoIdUso As New DataColumn("Id_Uso", GetType(Integer))
            'Superficie a calcular 
            Dim dcaCampoSuperficie As New DataColumn(SUPERFICIE, GetType(Double))
            'Identificador de la Fila de la tabla de Interface de pantalla
            Dim dcaCampoIdFilaTransformacion As New DataColumn("Id_Fila_Transformacion", GetType(Integer))

            dtSuperficies.Columns.Add(dcaCamposdtSuperficies)
            dtSuperficies.Columns.Add(dcaCamponivel)
            dtSuperficies.Columns.Add(dcaCampoNumeroPlantas)
            dtSuperficies.Columns.Add(dcaCampoedificacion)
            dtSuperficies.Columns.Add(dcaCampoestructura)
            dtSuperficies.Columns.Add(dcaCampoenvolvente)
            dtSuperficies.Columns.Add(dcaCampointerior)
            dtSuperficies.Columns.Add(dcaCampoInstalaciones)
            dtSuperficies.Columns.Add(dcaCampoAcabados)
            dtSuperficies.Columns.Add(dcaCampoIdUso)
            dtSuperficies.Columns.Add(dcaCampoSuperficie)
            dtSuperficies.Columns.Add(dcaCampoIdFilaTransformacion)

            Return dtSuperficies
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Suma las superficies brutas introducidas por el técnico por planta
    ''' </summary>
    ''' <param name="dtSuperficies">tabla de superficies brutas introducidas por planta</param>
    ''' <returns>total de Superficie bruta</returns>
    ''' <remarks>Aspectos relacionados en GE-415</remarks>
    Private Function dSumaSuperficies(dtSuperficies As DataTable) As Serv.Number

        Dim dtroTabla As DataRow
        Dim dtSuperficieTotal As DataTable = New DataTable
        Dim dSuperficieBruta As Double

        Try

            ' Gross area counts each row's area once per floor it stands for. For example, 100 m²
            ' on 3 floors plus 50 m² on 1 floor gives 350.
            For Each dtroTabla In dtSuperficies.Rows
                dSuperficieBruta += dtroTabla("superficie") * dtroTabla("numero_plantas")
            Next

            ' An empty table gives a Number built from Nothing rather than from the summed total.
            If dtSuperficies.Rows.Count > 0 Then
                Return New Serv.Number(dSuperficieBruta)
            Else
                Return New Serv.Number(Nothing)
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    ''' datatable que se creará cuando se quede desbloqueada la clave del técnico
    ''' Estructura de la tabla:
    '''                columns:
    '''                "Id_Tipo_Planta"
    '''                "Nivel"
    '''                "Planta"
    '''                "Numero_Plantas"
    '''                "Edificacion"
    '''                "Mayor_Estructura"
    '''                "Mayor_Envolvente"
    '''                "Mayor_Reforma_Interior"
    '''                "Instalaciones"
    '''                "Acabados"
    '''                "Superficie"
    '''                "Fila_Transformacion"
    ''' </summary>
    Private Function InicializardtSuperficies() As DataTable

        Try
            ' Unlike the table from InicializardtSuperficiesIntroducidas, this one has a Planta
            ' column, names the row column Fila_Transformacion, and has no Id_Uso.
            Dim dtSuperficies As New DataTable("Superficies")

            Dim dcaCamposdtSuperficies As DataColumn
            'Identificador del tipo de planta
            dcaCamposdtSuperficies = New DataColumn("Id_Tipo_Planta", GetType(Integer))
            'Nombre de la planta
            Dim dcaCampoplanta As New DataColumn("Nivel", GetType(String))
            'Planta
            Dim dcaCampoNivel As New DataColumn("Planta", GetType(String))
            'Numero de Plantas 
            Dim dcaCampoNumeroPlantas As New DataColumn("Numero_Plantas", GetType(Integer))
            'Numero de la edificación que se ha seleccionado 
            Dim dcaCampoedificacion As New DataColumn("Edificacion", GetType(Integer))
            'Estructura
            Dim dcaCampoestructura As New DataColumn("Mayor_Estructura", GetType(Integer))
            'Envolvente
            Dim dcaCampoenvolvente As New DataColumn("Mayor_Envolvente", GetType(Integer))
            'Reforma Interior
            Dim dcaCampointerior As New DataColumn("Mayor_Reforma_Interior", GetType(Integer))
            'Instalaciones
            Dim dcaCampoInstalaciones As New DataColumn("Instalaciones", GetType(Integer))
            'Acabados 
            Dim dcaCampoAcabados As New DataColumn("Acabados", GetType(Integer))
            'Superficie a calcular 
            Dim dcaCampoSuperficie As New DataColumn(SUPERFICIE, GetType(Double))
            'Identificador de la Fila de la tabla de Interface de pantalla
            Dim dcaCampoIdFilaTransformacion As New DataColumn("Fila_Transformacion", GetType(Integer))


            dtSuperficies.Columns.Add(dcaCamposdtSuperficies)
            dtSuperficies.Columns.Add(dcaCampoplanta)
            dtSuperficies.Columns.Add(dcaCampoNivel)
            dtSuperficies.Columns.Add(dcaCampoNumeroPlantas)
            dtSuperficies.Columns.Add(dcaCampoedificacion)
            dtSuperficies.Columns.Add(dcaCampoestructura)
            dtSuperficies.Columns.Add(dcaCampoenvolvente)
            dtSuperficies.Columns.Add(dcaCampointerior)
            dtSuperficies.Columns.Add(dcaCampoInstalaciones)
            dtSuperficies.Columns.Add(dcaCampoAcabados)
            dtSuperficies.Columns.Add(dcaCampoSuperficie)
            dtSuperficies.Columns.Add(dcaCampoIdFilaTransformacion)


            Return dtSuperficies

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try


    End Function

    ''' <summary>
    ''' Devuelve la tabla con los datos de superficie desde GESPT leidos del XML Cliente
    ''' </summary>
    ''' <param name="dTableSuperficiesGrabadas">tabla con los datos de superficie desde GESPT leidos del XML Cliente</param>
    ''' <returns>tabla con las superficies por planta por uso, en columnas de uso</returns>
    Private Function dtPreparaSuperficiesParaCliente(dTableSuperficiesGrabadas As DataTable, dtFechaEntrada As DateTime) As DataTable

        Dim dtrowEducida As DataRow
        Dim dtroNuevaLineaImpar As DataRow
        Dim dtPreciosyTiemposSuperficies As DataTable = New DataTable
        Dim dvTempSuperficiesOrdenado As DataView
        Dim iFilaTransformacionActual As Integer = -1
        Dim iFilaTransformación As Integer

        Try

            ' Clone copies the columns, constraints and key of the saved table without its rows.
            dtPreciosyTiemposSuperficies = dTableSuperficiesGrabadas.Clone

            'tenemos que diferenciar en las filas a grabar o sobreescribir cuál tiene el a ser transformado y cuáles son de completo
            'que no tienen ningun uso de los definidos a ser transformados
            ''COLUMNE EN ESTE CASO ES PARA EL PRIMER GRUPO DE DATOS AÑADIDOS PARA NO PERDER LOS TIPOS DE OBRA EN CADA CASO
            'columns
            '"Id_Tipo_Planta" Identificador del tipo de planta
            '"Numero_Plantas"	 Numero de Plantas 
            dtPreciosyTiemposSuperficies.Columns("Id_Tipo_Planta").AllowDBNull = False
            dtPreciosyTiemposSuperficies.Columns("Numero_Plantas").AllowDBNull = False

            ' The envelope-walls column exists only for entry years before 2019. A row whose use
            ' is Envolvente_muro_cierre can only be placed when the entry date is earlier.
            If dtFechaEntrada.Year < AN0_ENTRADA_GUIA_2019 Then _
                dtPreciosyTiemposSuperficies.Columns.Add("Superficie_Uso_Envolvente_Muros", Type.GetType("System.Double"))
            dtPreciosyTiemposSuperficies.Columns.Add("Superficie_Uso_Vivienda_Colectiva", Type.GetType("System.Double"))
            dtPreciosyTiemposSuperficies.Columns.Add("Superficie_Uso_Aparcamiento", Type.GetType("System.Double"))
            dtPreciosyTiemposSuperficies.Columns.Add("Superficie_Uso_Publica_Concurrencia", Type.GetType("System.Double"))
            dtPreciosyTiemposSuperficies.Columns.Add("Superficie_Uso_Sanitario", Type.GetType("System.Double"))
            dtPreciosyTiemposSuperficies.Columns.Add("Superficie_Uso_Administrativo", Type.GetType("System.Double"))
            dtPreciosyTiemposSuperficies.Columns.Add("Superficie_Uso_Comercial", Type.GetType("System.Double"))
            dtPreciosyTiemposSuperficies.Columns.Add("Superficie_Uso_Docente", Type.GetType("System.Double"))
            dtPreciosyTiemposSuperficies.Columns.Add("Superficie_Uso_Residencial_Publico", Type.GetType("System.Double"))
            dtPreciosyTiemposSuperficies.Columns.Add("Superficie_Uso_Industrial_No_Asimilable", Type.GetType("System.Double"))
            dtPreciosyTiemposSuperficies.Columns.Add("Superficie_Uso_Vivienda_Unifamiliar", Type.GetType("System.Double"))

            iFilaTransformacionActual = -1

            ' Rows are grouped by runs of equal Id_Fila_Transformacion, so the input must keep
            ' each group's rows together. Two rows with the same value separated by another group
            ' come out as two client rows. For example, (1, colectiva 100), (1, aparcamiento 40),
            ' (2, comercial 55) gives two rows: the first with 100 and 40 in their use columns,
            ' the second with 55.
            For Each dtrowEducida In dTableSuperficiesGrabadas.Rows

                ' Every saved row needs a numeric Id_Fila_Transformacion, or the conversion
                ' throws.
                iFilaTransformación = CInt(dtrowEducida("Id_Fila_Transformacion"))

                ' Only the first row of a group creates the client row and copies the shared floor
                ' data. Later rows in the group only fill their use column.
                If Not (iFilaTransformación = iFilaTransformacionActual) Then

                    'cuando cambia el nivel llojeto de la load tabla o de Dtableinsert que es un patrón de datos
                    If iFilaTransformacionActual <> -1 Then

                        dtPreciosyTiemposSuperficies.Rows.Add(dtroNuevaLineaImpar)

                    End If

                    iFilaTransformacionActual = iFilaTransformación

                    'creamos una nueva lineafantasma
                    dtroNuevaLineaImpar = dtPreciosyTiemposSuperficies.NewRow

                    ' Copies the first 14 columns by position into the new row. Positions match
                    ' because the target is a clone of the source, and the per-use columns are
                    ' added after the cloned ones. The saved table must have at least 14 columns.
                    For iCampo = 0 To 13
                        dtroNuevaLineaImpar(iCampo) = dtrowEducida(iCampo)
                    Next

                    'comprobamos según el uso los metros cuadrados de las superficies
                    SeleccionaUsoenDrowParaTransformacion(dtrowEducida("id_uso"), Serv.Utilities.Round(dtrowEducida("superficie"), 2), dtroNuevaLineaImpar)

                Else

                    SeleccionaUsoenDrowParaTransformacion(dtrowEducida("id_uso"), Serv.Utilities.Round(dtrowEducida("superficie"), 2), dtroNuevaLineaImpar)

                End If

            Next

            'añadimos la ultima fila
            If dtroNuevaLineaImpar IsNot Nothing Then
                dtPreciosyTiemposSuperficies.Rows.Add(dtroNuevaLineaImpar)
                iFilaTransformación = dtrowEducida("Id_Fila_Transformacion")
            End If

            ' Marks every built row as Unchanged before columns are removed and the view is
            ' sorted.
            dtPreciosyTiemposSuperficies.AcceptChanges()

            dtPreciosyTiemposSuperficies.Columns.Remove("id_uso")
            dtPreciosyTiemposSuperficies.Columns.Remove(SUPERFICIE)

            ' Clone copies the primary key of the saved table, and a column that belongs to a
            ' primary key cannot be removed, so the key must be cleared before Id_Superficie is
            ' dropped. The saved table must also have id_uso, Superficie and Id_Superficie
            ' columns, or these Remove calls throw.
            dtPreciosyTiemposSuperficies.PrimaryKey = Nothing
            dtPreciosyTiemposSuperficies.Columns.Remove("Id_Superficie")


            'ordenamos por tipo de planta
            dvTempSuperficiesOrdenado = dtPreciosyTiemposSuperficies.DefaultView
            ' ToTable returns a new table in Id_Tipo_Planta order. Rows with equal Id_Tipo_Planta
            ' keep no guaranteed order.
            dvTempSuperficiesOrdenado.Sort = "Id_Tipo_Planta"

            Return dvTempSuperficiesOrdenado.ToTable

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' transforma en una fila por tipo de obra los datos para enviar al cliente
    ''' NOME SE LE ENGADE UNA SUPERFICIE A UNHA FILA, E O ESPECIFICADO POLO USUARIO
    ''' </summary>
    Private Sub SeleccionaUsoenDrowParaTransformacion(iIdUso As TiposTrabajosUsos,
                                                      dValorSuperficie As Double,
                                                      ByRef drowAdaptado As DataRow)

        Try

            ' Each use writes only its own column. A second row with the same use in the same
            ' group replaces the earlier value instead of adding to it, and a use not listed here
            ' leaves the row unchanged.
            If iIdUso = TiposTrabajosUsos.Envolvente_muro_cierre Then
                drowAdaptado("Superficie_Uso_Envolvente_Muros") = dValorSuperficie
            End If

            If iIdUso = TiposTrabajosUsos.Residencial_Vivienda_Unifamiliar Then
                drowAdaptado("Superficie_Uso_Vivienda_Unifamiliar") = dValorSuperficie
            End If

            If iIdUso = TiposTrabajosUsos.Residencial_Vivienda_Colectiva Then
                drowAdaptado("Superficie_Uso_Vivienda_Colectiva") = dValorSuperficie
            End If

            If iIdUso = TiposTrabajosUsos.Aparcamiento Then
                drowAdaptado("Superficie_Uso_Aparcamiento") = dValorSuperficie

            End If

            If iIdUso = TiposTrabajosUsos.Publica_concurrencia Then
                drowAdaptado("Superficie_Uso_Publica_Concurrencia") = dValorSuperficie

            End If

            If iIdUso = TiposTrabajosUsos.Sanitario Then
                drowAdaptado("Superficie_Uso_Sanitario") = dValorSuperficie

            End If

            If iIdUso = TiposTrabajosUsos.Administrativo Then
                drowAdaptado("Superficie_Uso_Administrativo") = dValorSuperficie
            End If

            If iIdUso = TiposTrabajosUsos.Docente Then
                drowAdaptado("Superficie_Uso_Docente") = dValorSuperficie
            End If

            If iIdUso = TiposTrabajosUsos.Residencial_Publico Then
                drowAdaptado("Superficie_Uso_Residencial_Publico") = dValorSuperficie
            End If

            If iIdUso = TiposTrabajosUsos.Industrial Then
                drowAdaptado("Superficie_Uso_Industrial_No_Asimilable") = dValorSuperficie
            End If

            If iIdUso = TiposTrabajosUsos.Comercial Then
                drowAdaptado("Superficie_Uso_Comercial") = dValorSuperficie
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Comprueba si el tipo de documento título requiere superficies
    ''' </summary>
    '''<param name="iIdTipoDocumentoTitulo">identificador de la actividad</param>
    ''' <remarks>no llamada desde Gespt, no frontera PTCIA</remarks>
    Friend Function bCompruebaTrabajoRequiereSuperficies(iIdTipoDocumentoTitulo As Integer) As Boolean
        Dim tiposTrabajo As New TablasTipos
        Try
            ' The filter is built from an Integer, so only a number goes into it.
            Dim sRequiereSuperficies As String = tiposTrabajo.DameValorEnTablaDeTipos("Tipos_Documentos_Titulos", "Requiere_Superficies", "Id_Tipo_documento_titulo=" + iIdTipoDocumentoTitulo.ToString)
            ' Only the exact text "1" counts as requiring surfaces. No value, or any other value,
            ' gives False.
            Return IIf(sRequiereSuperficies Is Nothing, False, IIf(sRequiereSuperficies = "1", True, False))
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally

        End Try
    End Function
#End Region

End Class
