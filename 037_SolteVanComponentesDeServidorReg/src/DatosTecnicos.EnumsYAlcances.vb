' Part of the DatosTecnicos class: it declares the column orders and numeric codes used for
' technical data, plus private checks on rows of a surfaces table whose scope flags (Edificacion,
' Mayor_Estructura, Mayor_Reforma_Interior, Instalaciones, Acabados, Mayor_Envolvente) hold "1" or
' "0". ComprobarEnFilaSuperficiesAlcancesCompatibles walks every surface row and collects rule
' breaches. It then adds one message per broken rule to the caller's message table and raises the
' caller's blocking flag. WebCeComprobacionesParametros checks in the same way that the inputs
' each calculation type needs are present. All routines follow one error pattern: unexpected
' exceptions are logged, then replaced by LogSavedException.
#Region "Imports"

Imports System.Data.SqlClient
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases

#End Region

''' <summary>
''' Inheriting MarshalByRefObject lets callers in another application domain use an instance through
''' a proxy rather than a copy.
''' </summary>
Public Class DatosTecnicos
    Inherits MarshalByRefObject

#Region "Enums"
    ''' <summary>
    ''' No values are given, so members number 0, 1, 2… in declaration order; reordering or
    ''' inserting a member shifts every later ordinal.
    ''' </summary>
    Private Enum ColumnasSuperficiesGrabadas
        Id_Superficie
        Id_Expediente
        Id_Documento
        Id_Fila_Transformacion
        Fecha_Eliminacion
        Nivel
        Id_Uso
        Uso
        Uso_Corto
        Numero_Plantas
        Id_Tipo_Planta
        Es_Reforma
        Es_Sup_No_Requiere_Rev_Normativa
        Superficie
    End Enum

    ''' <summary>
    ''' Also implicitly numbered from 0, and it differs from ColumnasSuperficiesGrabadas, so the
    ''' same name (for example Superficie) has a different ordinal in each enum.
    ''' </summary>
    Private Enum ColumnasSuperficiesGuiaGrabadas
        Id_Superficie
        Id_Expediente
        Id_Documento
        Id_Fila_Transformacion
        Nivel
        Id_Uso
        Numero_Plantas
        Id_Tipo_Planta
        Tipo_Planta
        Edificacion
        Estructura
        Envolvente
        ReformaInterior
        Instalaciones
        Acabados
        Superficie
    End Enum

    ''' <summary>
    ''' Documentos, Presupuestos and HonorariosEdificacion are numbered from 0 in declaration order,
    ''' so member order must match whatever column layout they are used against.
    ''' </summary>
    Private Enum Documentos
        id_Expediente
        id_Documento
        Mc_Positivo
        Mc_Negativo
        Mc_Anterior
        Fecha_Entrada
        Fecha_Visado
        Id_Tipo_Baremacion
        Id_Municipio
        id_tratamiento_formato
        id_Tipo_documento_Titulo
        id_Tipo_Trabajo
        enviocompleto
        Sin_Basico_Visado
    End Enum

    Private Enum Presupuestos
        id_Expediente
        id_Documento
        Pmb
        Pmb_Entrada
        Pmb_Aplicacion
        id_modulo
        Ca
        Ca_Anual
    End Enum

    Private Enum HonorariosEdificacion
        id_Expediente
        id_Documento
        Honorarios_Referencia
        Honorarios_Finales
        Honorarios_Reales
        id_motivo
    End Enum

    ''' <summary>
    ''' Implicitly numbered 0 to 7; the short member c still takes its place in the sequence.
    ''' </summary>
    Private Enum HonorariosFases
        id_Expediente
        id_Documento
        Id_Fase
        Id_Grupo
        Instalacion
        Porcentaje
        c
        honorarios

    End Enum

    ''' <summary>
    ''' Parameter codes here and in the next enum are fixed explicitly rather than sequential, so
    ''' reordering members does not change their values.
    ''' </summary>
    Enum ParametrosTrabajosDemolicion
        Volumen = 184

    End Enum

    Enum ParametrosTrabajosUrbanismoYPlaneamiento

        SuperficieBruta = 185
        Edificabilidad = 186
        Usocaracteristico = 187
    End Enum


    ''' <summary>
    ''' Values 6 to 10 do not overlap the 1 to 5 of TiposReformas, so the two sets of codes stay
    ''' distinct when held as plain integers.
    ''' </summary>
    Enum TiposReformasNuevoCalculo
        ConsolidacionEstructural = 6
        Envolvente = 7
        ReformaInterior = 8
        Instalaciones = 9
        CambioUso = 10
    End Enum

    Enum TiposReformas
        ReformaInterior = 1
        Estructura = 2
        Instalaciones = 3
        Fachada = 4
        Cubierta = 5
    End Enum

    ''' <summary>
    ''' Codes 1 to 17 run consecutively across the building, demolition and promotion groups;
    ''' MisionCompleta stands apart at 99.
    ''' </summary>
    Enum iTiposFasesEdificacion
        'Trabajos edificacion
        EstudiosPrevios = 1
        Anteproyecto = 2

        Basico = 3
        Ejecucion = 4
        BasicoEjecucion = 5

        EstudioAnalisisProyecto = 6
        EntregasCuentaCertificaciones = 7
        Direccion = 8
        Legalizacion = 9

        'trabajos de demolicion
        ProyectoDireccionDemolición = 10
        ProyectoDemolicion = 11
        DireccionDemolicion = 12
        Liquidacion = 13
        DireccionLiquidación = 14

        ' Direcion de promoción
        DireccionCuenta = 15

        DocumentacionFinal = 16
        LiquidacionRecepcionObra = 17

        MisionCompleta = 99

    End Enum

    ''' <summary>
    ''' Explicit values 1 to 11; they do not follow the order of the Superficie_Uso_* columns
    ''' checked below.
    ''' </summary>
    Public Enum TiposTrabajosUsos
        Envolvente_muro_cierre = 1
        Residencial_Vivienda_Colectiva = 2
        Aparcamiento = 3
        Publica_concurrencia = 4
        Sanitario = 5
        Administrativo = 6
        Comercial = 7
        Docente = 8
        Residencial_Publico = 9
        Industrial = 10
        Residencial_Vivienda_Unifamiliar = 11
    End Enum

    ''' <summary>
    ''' Implicitly numbered 0 to 3 in declaration order.
    ''' </summary>
    Public Enum iTipoSuperficies
        importadas
        nuevo
        reformado
        suprimido
    End Enum

#End Region

#Region "Validaciones con Alcances"

    ''' <summary>
    ''' válida si en la fila hay al menos una superficie de ua diferente y en ese caso deuvel true
    ''' </summary>
    Private Function ComprobarEnFilaSuperficiesSiHayOtrosAlcancesConSuperficiesSoloEnvolvente(ByVal drowAdaptado As DataRow) As Boolean
        ' Starts False and is set only in the single passing case, so any row that fails the
        ' checks returns False.
        Dim bHayAlcanceConSuperficie As Boolean
        Dim bSoloExisteAlcanceEnvolvente As Boolean = True
        Try
            ' If any use column other than envelope walls is positive, the row is not
            ' envelope-only. IsNull maps a null to 0 first, and OrElse stops at the first positive
            ' value.
            If _
                (IsNull(drowAdaptado("Superficie_Uso_Vivienda_Unifamiliar"), 0) > 0 OrElse _
                     IsNull(drowAdaptado("Superficie_Uso_Vivienda_Colectiva"), 0) > 0 OrElse _
                     IsNull(drowAdaptado("Superficie_Uso_Aparcamiento"), 0) > 0 OrElse _
                     IsNull(drowAdaptado("Superficie_Uso_Publica_Concurrencia"), 0) > 0 OrElse _
                     IsNull(drowAdaptado("Superficie_Uso_Sanitario"), 0) > 0 OrElse _
                     IsNull(drowAdaptado("Superficie_Uso_Administrativo"), 0) > 0 OrElse _
                     IsNull(drowAdaptado("Superficie_Uso_Docente"), 0) > 0 OrElse _
                     IsNull(drowAdaptado("Superficie_Uso_Residencial_Publico"), 0) > 0 OrElse _
                    IsNull(drowAdaptado("Superficie_Uso_Industrial_No_Asimilable"), 0) > 0) OrElse IsNull(drowAdaptado("Superficie_Uso_Comercial"), 0) > 0 Then
                bSoloExisteAlcanceEnvolvente = False
            End If
            ' True is returned only when no other use has surface and three things hold: at least
            ' one of Edificacion, Mayor_Estructura, Mayor_Reforma_Interior or Instalaciones is
            ' "1"; Acabados is "1"; and Superficie_Uso_Envolvente_Muros is above 0.
            If bSoloExisteAlcanceEnvolvente Then
                ' Or and And evaluate every operand here, unlike OrElse, so each column is read
                ' even after the outcome is settled.
                If (drowAdaptado("Edificacion") = "1" Or drowAdaptado("Mayor_Estructura") = "1" Or _
                   drowAdaptado("Mayor_Reforma_Interior") = "1" Or drowAdaptado("Instalaciones") = "1") And (drowAdaptado("Acabados") = "1" And IsNull(drowAdaptado("Superficie_Uso_Envolvente_Muros"), 0) > 0) Then
                    bHayAlcanceConSuperficie = True
                End If
            End If

            Return bHayAlcanceConSuperficie
        Catch exLog As LogSavedException
            ' An exception that was already logged passes up unchanged, so each error is written
            ' to the log once.
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' comprueba si en una fila no hay alcances ninguna superficie
    ''' </summary>
    Private Function ComprobarEnFilaSuperficiesSiNohayAlcance(ByVal dRowAdaptado As DataRow) As Boolean
        ' Starts True and becomes False as soon as any of the five scope flags is "1", so the
        ' function returns True only when none of them is "1".
        Dim bExistenAlcances As Boolean = True
        Try

            If (dRowAdaptado("Edificacion") = "1" Or _
                dRowAdaptado("Mayor_Estructura") = "1" Or _
                dRowAdaptado("Mayor_Reforma_Interior") = "1" Or _
                dRowAdaptado("Instalaciones") = "1" Or _
                   dRowAdaptado("Acabados") = "1") Then
                bExistenAlcances = False
            End If

            Return bExistenAlcances
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' válida si los alcances de cada fila de superficies son compatibles y devuelve si hay incompatibilidades
    ''' </summary>
    Private Function ComprobarEnFilaSuperficiesAlcancesCompatibles(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal iIdioma As Integer, ByVal dtableSuperficies As DataTable) As Boolean
        ' The four flags gather results over all rows, so each message below is added at most once
        ' however many rows break the same rule.
        Dim strMensajeLinea As String = ""
        Dim bSuperficiesSinAlcances As Boolean
        Dim bAlcanceEdificacionIncompatible As Boolean
        Dim bAlcacesReformaInterior_bInstalaciones_SinAlcanceAcabados As Boolean
        Dim bAlcanceAcabadossinReformaInteriorNiInstalaciones As Boolean

        Try
            ' bHayIncidenciasQueImpidenOperacion is only ever set to True here, never reset, so a
            ' True passed in by the caller stays True.
            For Each dRowSuperficie As DataRow In dtableSuperficies.Rows
                ' A null Acabados picks the second branch, whose rules leave Acabados out; a
                ' non-null value, even "0", applies the rules that include it.
                If Not dRowSuperficie("Acabados") Is DBNull.Value Then
                    'Si acabados, hay alcances compatibles?
                    If Not (dRowSuperficie("Edificacion") = "1" Or
                       dRowSuperficie("Mayor_Estructura") = "1" Or
                       dRowSuperficie("Mayor_Reforma_Interior") = "1" Or
                       dRowSuperficie("Instalaciones") = "1" Or
                       dRowSuperficie("Acabados") = "1") Then
                        'en la fila no existen alcances
                        bHayIncidenciasQueImpidenOperacion = True
                        bSuperficiesSinAlcances = True
                    End If

                    'Alcance Edificación incompatible con resto de alcances
                    If (dRowSuperficie("Edificacion") = "1" And
                            (dRowSuperficie("Acabados") = "1" Or
                             dRowSuperficie("Mayor_Estructura") = "1" Or
                             dRowSuperficie("Mayor_Reforma_Interior") = "1" Or
                             dRowSuperficie("Instalaciones") = "1" Or
                             dRowSuperficie("Mayor_Envolvente") = "1")) Then
                        'en la fila existe edficación y además algún incompatible
                        bHayIncidenciasQueImpidenOperacion = True
                        bAlcanceEdificacionIncompatible = True
                    End If

                    'Con alcances  Reforma_Interior| Instalaciones, alcance Acabados debe ser seleccionado
                    If (dRowSuperficie("Mayor_Reforma_Interior") = "1" Or dRowSuperficie("Instalaciones") = "1") And dRowSuperficie("Acabados") = "0" Then
                        bHayIncidenciasQueImpidenOperacion = True
                        bAlcacesReformaInterior_bInstalaciones_SinAlcanceAcabados = True
                    End If

                    'Alcance Acabados compatible con Estructura solo si  Reforma_Interior| Instalaciones está seleccionado
                    If dRowSuperficie("Mayor_Estructura") = "1" And dRowSuperficie("acabados") = "1" And (dRowSuperficie("Mayor_Reforma_Interior") = "0" And dRowSuperficie("Instalaciones") = "0") Then
                        bHayIncidenciasQueImpidenOperacion = True
                        bAlcanceAcabadossinReformaInteriorNiInstalaciones = True
                    End If
                Else
                    'Si NO acabados, hay alcances compatibles?
                    If Not (dRowSuperficie("Edificacion") = "1" Or
                       dRowSuperficie("Mayor_Estructura") = "1" Or
                       dRowSuperficie("Mayor_Reforma_Interior") = "1" Or
                       dRowSuperficie("Instalaciones") = "1") Then
                        'en la fila no existen alcances
                        bHayIncidenciasQueImpidenOperacion = True
                        bSuperficiesSinAlcances = True
                    End If

                    'Alcance Edificación incompatible con resto de alcances
                    If (dRowSuperficie("Edificacion") = "1" And
                            (dRowSuperficie("Mayor_Estructura") = "1" Or
                             dRowSuperficie("Mayor_Reforma_Interior") = "1" Or
                             dRowSuperficie("Instalaciones") = "1" Or
                             dRowSuperficie("Mayor_Envolvente") = "1")) Then
                        'en la fila existe edficación y además algún incompatible
                        bHayIncidenciasQueImpidenOperacion = True
                        bAlcanceEdificacionIncompatible = True
                    End If


                    'Alcance Estructura solo si  Reforma_Interior| Instalaciones está seleccionado
                    If dRowSuperficie("Mayor_Estructura") = "1" And (dRowSuperficie("Mayor_Reforma_Interior") = "0" And dRowSuperficie("Instalaciones") = "0") Then
                        bHayIncidenciasQueImpidenOperacion = True
                        bAlcanceAcabadossinReformaInteriorNiInstalaciones = True
                    End If
                End If
            Next

            ' Every message is added with type Información, even though the same conditions have
            ' already marked the operation as blocked.
            If bSuperficiesSinAlcances Then
                Call Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Información, ResourcesPool.GetStringServidor("TextMensajeLineaSuperficiesSinAlcances", iIdioma))
            End If
            If bAlcanceEdificacionIncompatible Then
                Call Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Información, "Alcance Edificación incompatible con resto de alcances")
            End If
            If bAlcacesReformaInterior_bInstalaciones_SinAlcanceAcabados Then
                Call Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Información, "COn alcances  Reforma_Interior | Instalaciones, alcance Acabados debe ser seleccionado")
            End If
            If bAlcanceAcabadossinReformaInteriorNiInstalaciones Then
                Call Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Información, "Alcance Acabados compatible con Estructura solo si  Reforma_Interior | Instalaciones está seleccionado")
            End If

            ' Returns True when at least one rule failed in any row. An empty table leaves all
            ' four flags False, so no messages are added and the result is False.
            ComprobarEnFilaSuperficiesAlcancesCompatibles =
                bSuperficiesSinAlcances Or bAlcanceEdificacionIncompatible Or
                bAlcacesReformaInterior_bInstalaciones_SinAlcanceAcabados Or
                bAlcanceAcabadossinReformaInteriorNiInstalaciones


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region


    ''' <summary>
    ''' ejecuta validaciones de parámetros necesarios para el cálculo
    ''' </summary>
    Friend Sub WebCeComprobacionesParametros(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, ByVal iIdioma As Integer, ByVal iIdTipoCalculo As Integer, _
                                             dVolumenDemolicion As Double, dSuperficieBruta As Double, dEdificabilidad As Double, ByVal iUsoCaracteristico As Byte)
        Try
            ' A zero is taken as a value not provided. Type 2 needs a demolition volume; types 3
            ' and 4 are checked below.
            If iIdTipoCalculo = 2 AndAlso dVolumenDemolicion = 0 Then
                Call Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Información, "Debe indicar Volumen (m3) Then ")
                bHayIncidenciasQueImpidenOperacion = True
            End If
            ' Types 3 and 4 check gross surface, buildability and characteristic use separately,
            ' so each missing value adds its own message. For example, type 3 with all three at 0
            ' adds three messages and sets the blocking flag.
            If (iIdTipoCalculo = 3 Or iIdTipoCalculo = 4) AndAlso dSuperficieBruta = 0 Then
                Call Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Información, "Debe indicar Superficie bruta en ambito (Ha)")
                bHayIncidenciasQueImpidenOperacion = True
            End If
            If (iIdTipoCalculo = 3 Or iIdTipoCalculo = 4) AndAlso dEdificabilidad = 0 Then
                Call Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Información, "Debe indicar Edificabilidad (m2/m2)")
                bHayIncidenciasQueImpidenOperacion = True
            End If
            If (iIdTipoCalculo = 3 Or iIdTipoCalculo = 4) AndAlso iUsoCaracteristico = 0 Then
                Call Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Información, "Debe indicar uso característico")
                bHayIncidenciasQueImpidenOperacion = True
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' Unlike the private checks, this routine also records the error text in the caller's
            ' message table before logging and rethrowing.
            Call Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub


End Class
