#Region "Imports"
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Gui.Utilities
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.Utilities
Imports SolteVan.EvlaRex.Utilidades
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Text
Imports Generic.Log
Imports Generic.UtilityForms
Imports System.Web.Services.Protocols
Imports System.Runtime.InteropServices
Imports System.Web.Services
Imports Generic.DataManager
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.GestionEconomica

#End Region

Partial Public Class FormDatosTecnicosEdificacionCode
#Region "Constantes "

    'Tablas

    'Las columnas comunes

    'Mensajes

    'Constantes del dataset de datos técnicos

#End Region

    Delegate Sub FormShowEventHandler(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

#Region "Variables de clase"

    'Identificador del expediente

    'Identificador del documento

    ' Formulario

    'Tipos de las cajas de opciones

    'Datos técnicos de los expedientes

    'Idioma que está activo

    'Control para los idiomas

    'Indica si hay presupuestos
    'Indica si hay baremación de Fases

    'Indica si hay honorarios

    'Indica si hay documentos

    'Indica que el documento baremación está confirmado

    'Indica que estamos editando los honorarios Iniciales

    'Fila del módulo

    'Itocs

    'Variables de cálculos

    'Tabla con los resultados de los cálculos 

    'Indica si se realizan los cálculos

#End Region

#Region "Constantes"

    'Constantes grids de fases
    Private Enum iColumnasFases
        ''' <summary>
        ''' These members are used as column ordinals in both Baremacion_Fases and the
        ''' calculation result table, so their order must match the column order of both tables.
        ''' For example, instalacion is 4, porcentaje 5, c 6 and honorarios_referencia 7.
        ''' </summary>
        id_expediente
        id_documento
        id_fase
        id_grupo
        instalacion
        porcentaje
        c
        honorarios_referencia
    End Enum

    Private Enum iColumnasFasesWidth
        ''' <summary>
        ''' These values are widths, not positions, so they cannot index columns the way
        ''' iColumnasFases does.
        ''' </summary>
        id_fase = 180
        porcentaje = 50
        Grupo = 50
        Instalacion = 30
        Honorarios_Referencia = 85
    End Enum

    'Enum para saber a que columna corresponde cada dato 
    'tiene q ser el mismo id que en la consulta
    Public Enum iColumnasSuperficies
        Id_Superficie
        Id_Expediente
        Id_Documento
        Planta
        Id_Tipo_Planta
        Id_Tipo_Superficie
        Id_Coeficiente_Uso_Ct
        Ct
        Id_Coeficiente_Uso_Cu
        Cu
        Numero_Plantas
        Superficie
        Fecha_Eliminacion
    End Enum
    Public Enum iColumnasSuperficiesPlanta
        Fila
        Planta
        Id_Tipo_Planta
        Id_Tipo_Superficie
        Id_Coeficiente_Uso_Ct
        Ct
        Numero_Plantas
    End Enum
    Public Enum iColumnasSuperficiesWidth
        Planta = 28
        Id_Tipo_Planta = 100
        Id_Tipo_Superficie = 40
        Id_Coeficiente_Uso_Ct = 177
        Ct = 30
        Id_Coeficiente_Uso_Cu = 180
        Cu = 30
        Numero_Plantas = 40
        Superficie = 60
        SuperficieTransformada = 60
    End Enum

 
    Private Enum iTitulosDocumentos
        ''' <summary>
        ''' The values are explicit, so reordering or adding members leaves the existing numbers
        ''' unchanged.
        ''' </summary>
        ProyectoBasicoReajuste = 56
        ProyectoBasicoModificado = 57
        ProyectoBasicoEjecucionBasicoReajuste = 58
        ProyectoBasicoEjecucionBasicoModificado = 59
        ProyectoBasicoEjecucionReajuste = 60
        ProyectoBasicoEjecucionModificado = 61
    End Enum
#End Region

#Region "Funciones"
    '*****************************************************************************
    'Rellena el dataset de DatosTecnicos con los datos que le llegan
    '*****************************************************************************
    Private Sub CalculoToDataSet()
        Try
            With m_dSetDatosTecnicos

                'Ahora les damos valor
                .Tables("Baremacion_Documentos").Rows(0)("Mc_Positivo") = m_dMcPositivo
                .Tables("Baremacion_Documentos").Rows(0)("Mc_Negativo") = m_dMcNegativo
                .Tables("Baremacion_Documentos").Rows(0)("Mc_Anterior") = m_dMcAnterior
                .Tables("Baremacion_Documentos").Rows(0)(ID_TIPO_BAREMACION) = m_iTipoBaremacion

                Dim dRowNew As DataRow

                ' When m_bHayPresupuestos is set, row 0 already exists and is overwritten.
                ' Otherwise a single row keyed by expediente and documento is appended. In
                ' both branches m_dRowModulo must be set, or reading Id_Modulo throws.
                If m_bHayPresupuestos Then

                    .Tables("BAREMACION_PRESUPUESTOS").Rows(0)("PMb") = m_dPMbActual
                    .Tables("BAREMACION_PRESUPUESTOS").Rows(0)("PMb_Entrada") = m_dPMbEntrada
                    .Tables("BAREMACION_PRESUPUESTOS").Rows(0)("PMb_Aplicacion") = m_dPMbAplicacion
                    .Tables("BAREMACION_PRESUPUESTOS").Rows(0)("Ca") = m_dCa
                    .Tables("BAREMACION_PRESUPUESTOS").Rows(0)("Ca_Anual") = m_dCaAnual

                    .Tables("BAREMACION_PRESUPUESTOS").Rows(0)(ID_MODULO) = m_dRowModulo.Item(ID_MODULO)

                Else

                    'Creamos una nueva fila
                    dRowNew = .Tables("BAREMACION_PRESUPUESTOS").NewRow()

                    dRowNew(CAMPO_ID_EXPEDIENTE) = m_iIdExpediente
                    dRowNew(CAMPO_ID_DOCUMENTO) = m_iIdDocumento

                    dRowNew("PMb") = m_dPMbActual
                    dRowNew("PMb_Entrada") = m_dPMbEntrada
                    dRowNew("PMb_Aplicacion") = m_dPMbAplicacion
                    dRowNew("Ca") = m_dCa
                    dRowNew("Ca_Anual") = m_dCaAnual
                    dRowNew(ID_MODULO) = m_dRowModulo.Item(ID_MODULO)


                    .Tables("BAREMACION_PRESUPUESTOS").Rows.Add(dRowNew)
                End If


                'HONORARIOS
                If m_bHayHonorarios Then

                    'Si no estamos editando los honorarios iniciales 
                    If Not m_bEditandoHonorarios Then
                        .Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Referencia") = m_dHonorariosReferencia
                    End If

                Else
                    'Creamos una nueva fila
                    dRowNew = .Tables("Baremacion_Honorarios").NewRow()

                    dRowNew(CAMPO_ID_EXPEDIENTE) = m_iIdExpediente
                    dRowNew(CAMPO_ID_DOCUMENTO) = m_iIdDocumento
                    dRowNew("Honorarios_Referencia") = m_dHonorariosReferencia

                    .Tables("Baremacion_Honorarios").Rows.Add(dRowNew)

                End If

                'HONORARIOS PASO A PASO
                If m_bHayFases Then
                    For iRow As Integer = 0 To .Tables("Baremacion_Fases").Rows.Count - 1
                        ' Rows are paired by index, so m_dTableResultadoFases must have at
                        ' least as many rows as Baremacion_Fases, in the same phase order. A
                        ' shorter result table throws here, and the error is logged and
                        ' rethrown as LogSavedException.
                        .Tables("Baremacion_Fases").Rows(iRow).Item(iColumnasFases.instalacion) = m_dTableResultadoFases.Rows(iRow).Item(iColumnasFases.instalacion)
                        .Tables("Baremacion_Fases").Rows(iRow).Item(iColumnasFases.porcentaje) = m_dTableResultadoFases.Rows(iRow).Item(iColumnasFases.porcentaje)
                        .Tables("Baremacion_Fases").Rows(iRow).Item(iColumnasFases.c) = m_dTableResultadoFases.Rows(iRow).Item(iColumnasFases.c)
                        .Tables("Baremacion_Fases").Rows(iRow).Item(iColumnasFases.honorarios_referencia) = m_dTableResultadoFases.Rows(iRow).Item(iColumnasFases.honorarios_referencia)
                    Next
                End If


            End With

        Catch ex As LogSavedException
            ' RejectChanges undoes every pending change in m_dSetDatosTecnicos, not only the
            ' assignments made above. This includes edits made before this method was called.
            m_dSetDatosTecnicos.RejectChanges()
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' The original exception is logged here and replaced, so callers only ever receive
            ' LogSavedException. The same pattern runs through every method below.
            Throw New LogSavedException
        End Try
    End Sub


    '*****************************************************************************
    'Baremación default
    '*****************************************************************************
    Private Function BaremacionDefault(ByVal dMcPositivo As Double, ByVal dMcNegativo As Double) As Boolean

        Try

            ' The flag is reset first, so without documents it stays False.
            ' ComprobarSiPodemosGuardarBaremacionInicial then disables Guardar.
            m_bDatosCalculoIniciales = False

            If m_bHayDocumentos Then
                ' IsNull takes its fallback as String, so when a column is DBNull the values
                ' 0, -1 and Now reach DameDatosPreCalculo as text.
                m_bDatosCalculoIniciales = DameDatosPreCalculo(dMcPositivo, dMcNegativo, IsNull(m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows(0)("Mc_Anterior"), 0), IsNull(m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows(0)("Id_Municipio"), -1), IsNull(m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows(0)("Fecha_Entrada"), Now))
            End If

            ' For a modified-type document the normal calculation is skipped and the function
            ' ends without Return. It therefore yields False, and m_iTipoBaremacion keeps its
            ' previous value.
            If Not m_bDocumentoDeModificado Then
                BaremacionCalculoNormal()
                m_iTipoBaremacion = Utilidades.TipoBaremacion.Normal
                Return True
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    '*****************************************************************************
    'Descripcion: Comprueba si podemos guardar en base de datos la baremación inicial.
    '*****************************************************************************
    Private Sub ComprobarSiPodemosGuardarBaremacionInicial()

        Try

            'Si es un documento Inicial
            If m_bDatosCalculoIniciales = False Then


                'Si hay documentos avisamos al usuario
                If m_bHayDocumentos Then
                    ' The warning appears only when there are documents. Without them the save
                    ' button is disabled without a message.
                    WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_MODULO_MUNICIPIO_EMPTY))
                    m_oFrm.Focus()
                    m_oFrm.comboModulos.Focus()
                    m_oFrm.Show()
                End If

                'Deshabilitamos la opción de poder guardar
                m_oFrm.buttonGuardar.Enabled = False
            Else
                m_oFrm.buttonGuardar.Enabled = True

            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    '**********************************************************************************
    'Descripcion: Rellena el dataset con los datos rellenados por el usuario
    '**********************************************************************************
    Private Sub ControlesEditablesToDataSet()

        Try

            With m_dSetDatosTecnicos

                'Salvo sin básico 
                If .Tables("Baremacion_Documentos").Rows.Count > 0 Then
                    ' A hidden checkbox stores DBNull rather than its Checked state, so a
                    ' value from an earlier visible state is not kept.
                    If m_oFrm.CheckBoxBasico.Visible Then
                        .Tables("Baremacion_Documentos").Rows(0)("Sin_Basico_Visado") = m_oFrm.CheckBoxBasico.Checked
                    Else
                        .Tables("Baremacion_Documentos").Rows(0)("Sin_Basico_Visado") = DBNull.Value
                    End If
                End If


                'Honorarios
                If .Tables("Baremacion_Honorarios").Rows.Count > 0 Then

                    'Actualizamos los honorarios
                    If m_oFrm.textboxHonorariosFinales.Text.Trim <> "" Then

                        'Solo actualizamos si el valor ha cambiado o si era nulo
                        If .Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Finales") IsNot DBNull.Value Then

                            ' Assigning only on a difference keeps an unchanged row out of
                            ' GetChanges(Modified), which bCompruebaCambiosEnTabla counts as a
                            ' change.
                            If .Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Finales") <> m_oFrm.textboxHonorariosFinales.DecimalNumber Then
                                .Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Finales") = m_oFrm.textboxHonorariosFinales.DecimalNumber
                            End If

                        Else
                            .Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Finales") = m_oFrm.textboxHonorariosFinales.DecimalNumber
                        End If

                    End If


                    'Si hay valor en el textbox de honorarios reales con el que guardarlos 
                    If m_oFrm.textboxHonorariosReales.Text.Trim <> "" Then

                        If .Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Reales") IsNot DBNull.Value Then

                            If .Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Reales") <> m_oFrm.textboxHonorariosReales.DecimalNumber Then
                                .Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Reales") = m_oFrm.textboxHonorariosReales.DecimalNumber
                            End If

                        Else
                            .Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Reales") = m_oFrm.textboxHonorariosReales.DecimalNumber
                        End If
                    End If

                    'Los Motivos
                    If m_oFrm.comboMotivo.SelectedValue IsNot Nothing Then

                        'Solo actualizamos si el motivo ha cambiado o si era nulo
                        If Not .Tables("Baremacion_Honorarios").Rows(0)("Id_Motivo") Is DBNull.Value Then
                            If .Tables("Baremacion_Honorarios").Rows(0)("Id_Motivo") <> m_oFrm.comboMotivo.SelectedValue Then
                                .Tables("Baremacion_Honorarios").Rows(0)("Id_Motivo") = m_oFrm.comboMotivo.SelectedValue
                            End If
                        Else
                            .Tables("Baremacion_Honorarios").Rows(0)("Id_Motivo") = m_oFrm.comboMotivo.SelectedValue
                        End If

                    Else

                        'Si no hay motivo seleccionado lo dejamos nulo
                        If .Tables("Baremacion_Honorarios").Rows(0)("Id_Motivo") IsNot DBNull.Value Then
                            .Tables("Baremacion_Honorarios").Rows(0)("Id_Motivo") = DBNull.Value
                        End If
                    End If

                End If

            End With

        Catch ex As LogSavedException
            m_dSetDatosTecnicos.RejectChanges()
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub


    '*****************************************************************************
    'Cambio de idioma
    '*****************************************************************************
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Dim iIndice As Integer


        Try
            ' Si el lenguaje actual no es el mismo que el presentado últimamente
            ' en el combo y además no es la primera vez que se carga, recargamos
            ' el combo

            If m_iCurrentLanguage <> ResourcesPool.ActualLanguage OrElse Not m_bLenguajeCargado Then
                'Generamos los tipos en el idioma adecuado
                Dim oCache As CacheBDCliente = New CacheBDCliente()

                ' A new DataSet replaces the previous lookup tables, so every combo bound to
                ' them is rebound below.
                m_dSetTipos = New DataSet()

                oCache.DameTablaEnIdioma(m_dSetTipos, TIPOS_BAREMACION, ID_TIPO_BAREMACION, ResourcesPool.ActualLanguage)
                oCache.DameTablaEnIdioma(m_dSetTipos, TIPOS_FASES, ID_FASE, ResourcesPool.ActualLanguage)
                oCache.DameTablaEnIdioma(m_dSetTipos, TIPOS_MOTIVOS_HONORARIOS_MANUALES, "Id_Motivo", ResourcesPool.ActualLanguage)

                oCache.DameTablaSelect(m_dSetTipos, TIPOS_SUPERFICIES, sQuerySelectTiposSuperficies(ResourcesPool.ActualLanguage))

                'Cargamos los motivos de honorarios manuales
                If m_bFormLoad Then
                    ' The current motive is captured before rebinding so that the selection
                    ' survives the reload. Before the form has loaded, or with nothing
                    ' selected, iIndice is 0 and "0" is passed as the selection.
                    iIndice = m_oFrm.comboMotivo.SelectedValue
                End If
                CargarCombo(TIPOS_MOTIVOS_HONORARIOS_MANUALES, NOMBRE, "Tipos_Baremacion_Motivos_Honorarios_Manuales.Id_Motivo", m_oFrm.comboMotivo, m_dSetTipos, CStr(iIndice))

                'Cargamos los tipos de baremación 
                CargarCombo(TIPOS_BAREMACION, NOMBRE, "Tipos_Baremacion.Id_Tipo_Baremacion", m_oFrm.comboTipoBaremacion, m_dSetTipos, m_iTipoBaremacion)

                ' Before the form has loaded, the phases grid is not refilled here.
                If m_bFormLoad Then
                    'Actualizamos el grid de las Fases
                    RellenarGridFases(m_dSetDatosTecnicos.Tables("Baremacion_Fases"))
                End If

                CargarTiposSuperficies()

                ' The flags are set only after every load has succeeded. If a step fails
                ' part-way, the next call tries the full reload again.
                m_bLenguajeCargado = True

                m_iCurrentLanguage = ResourcesPool.ActualLanguage
            End If

            'Cargamos el nombre de la ventana en el idioma
            m_oFrm.Text = ResourcesPool.GetString("TextDocDatosTecnicos") & " " & Me.m_oFrm.ExpedienteCodigo

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    '*****************************************************************************
    'Descripcion: Retorna la Querry para saber los distintos tipos de Ct 
    'q hay en la base de datos para un idioma diferente 
    '*****************************************************************************
    Private Function sQuerySelectCt(ByVal iIdiomaActual As Integer) As String
        Try

            Dim sQuerySb As New StringBuilder(377)

            'Sentencia del Select  
            sQuerySb.Append("SELECT T.Id_Tipo_Coeficiente_Uso,T.id_coeficiente_uso, I.Nombre, T.Valor ")
            sQuerySb.Append(" FROM Tipos_Baremacion_Coeficientes_Uso_Valores T,Tipos_Baremacion_Coeficientes_Uso_Valores_Idiomas I")
            'Sentencia del where 
            sQuerySb.Append(" WHERE ")
            sQuerySb.Append(" T.Id_Tipo_Coeficiente_Uso =  I.Id_Tipo_Coeficiente_Uso ")
            sQuerySb.Append(" AND T.Id_Coeficiente_Uso =  I.Id_Coeficiente_Uso ")
            ' Only this filter value and the extra selected columns distinguish this query
            ' from sQuerySelectCu.
            sQuerySb.Append(" AND T.Id_Tipo_Coeficiente_Uso = 1")
            ' The language id is an Integer, so its text holds only digits and an optional
            ' minus sign.
            sQuerySb.Append(" AND Id_Idioma = " & iIdiomaActual.ToString)
            ' Rows with an end date are excluded, leaving only the current values.
            sQuerySb.Append(" AND Fecha_Final Is Null ")
            sQuerySb.Append(" ORDER BY I.nombre ")

            Return sQuerySb.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    '*****************************************************************************
    'Descripcion: Retorna la Querry para saber los distintos tipos de Cu 
    'q hay en la base de datos para un idioma diferente 
    '*****************************************************************************
    Private Function sQuerySelectCu(ByVal iIdiomaActual As Integer) As String
        Try

            Dim sQuerySb As New StringBuilder(377)

            'Sentencia del Select  
            sQuerySb.Append("SELECT T.Id_Tipo_Coeficiente_Uso,T.Id_coeficiente_uso, I.Nombre  , T.Valor, I.Nombre_Corto,T.orden  ")
            sQuerySb.Append(" FROM Tipos_Baremacion_Coeficientes_Uso_Valores T,Tipos_Baremacion_Coeficientes_Uso_Valores_Idiomas I")
            'Sentencia del where 
            sQuerySb.Append(" WHERE ")
            sQuerySb.Append(" T.Id_Tipo_Coeficiente_Uso =  I.Id_Tipo_Coeficiente_Uso ")
            sQuerySb.Append(" AND T.Id_Coeficiente_Uso =  I.Id_Coeficiente_Uso ")
            sQuerySb.Append(" AND T.Id_Tipo_Coeficiente_Uso = 2")
            sQuerySb.Append(" AND Id_Idioma = " & iIdiomaActual.ToString)
            sQuerySb.Append(" AND Fecha_Final Is Null ")
            ' Rows are ordered by name, even though orden is selected.
            sQuerySb.Append(" ORDER BY I.nombre ")
            Return sQuerySb.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
    'Descripcion: Retorna la Querry para saber los distintos tipos de plantas 
    'q hay en la base de datos para un idioma diferente 
    '*****************************************************************************
    Private Function sQuerySelectPlantas(ByVal iIdiomaActual As Integer) As String

        Try
            Dim sQuerySb As New StringBuilder(168)

            'Sentencia del Select  
            sQuerySb.Append("SELECT T.id_Tipo_Planta, I.nombre    ")
            sQuerySb.Append(" FROM Tipos_Baremacion_Plantas T,Tipos_Baremacion_Plantas_Idiomas I")
            'Sentencia del where 
            sQuerySb.Append(" WHERE ")
            sQuerySb.Append(" T.Id_Tipo_Planta =  I.Id_Tipo_Planta")
            sQuerySb.Append(" AND Id_Idioma = " & iIdiomaActual.ToString)
            sQuerySb.Append(" ORDER BY I.nombre ")

            Return sQuerySb.ToString()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try


    End Function

    '**********************************************************************************
    'Descripcion: Devuelve los tres campos de tipologia segun la tipología
    '**********************************************************************************
    Private Function sQueryTiposDeTipologia(ByVal id_tipologia_expediente As Integer) As String
        Try


            Dim sQuerySb As New StringBuilder(168)

            'Sentencia del Select  
            sQuerySb.Append("SELECT T.Nivel1, T.Nivel2, T.Nivel3   ")
            sQuerySb.Append(" FROM Tipos_Expedientes_Tipologias T")
            'Sentencia del where 
            sQuerySb.Append(" WHERE ")
            sQuerySb.Append(" T.Id_Tipologia = " & id_tipologia_expediente.ToString)
            ' Only tipologías without an end date are returned, so a closed one yields no row.
            sQuerySb.Append(" AND T.Fecha_Final Is Null ")

            Return sQuerySb.ToString()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try


    End Function

    '**********************************************************************************
    'Descripcion: Retorna la Querry de los tipos de superficies en el idioma indicado
    '**********************************************************************************
    Public Function sQuerySelectTiposSuperficies(ByVal iIdiomaActual As Integer) As String
        Try

            Dim sQuerySb As New StringBuilder(255)

            'Sentencia Select
            sQuerySb.Append("SELECT t.id_tipo_superficie , nombre_corto_baremacion ")
            sQuerySb.Append("FROM tipos_expedientes_superficies t , tipos_expedientes_superficies_idiomas i ")

            'Sentencia Where
            sQuerySb.Append("WHERE i.id_tipo_superficie = t.id_tipo_superficie ")
            sQuerySb.Append(" AND id_Idioma = " & iIdiomaActual.ToString & "")
            ' The query has no ORDER BY, so the order of the surface types is left to the
            ' database.
            sQuerySb.Append(" AND Fecha_Final Is Null ")

            Return sQuerySb.ToString()
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    '*****************************************************************************
    'Descripción: Miraremos si en los tipos de documentos titulos existe un id determinado
    '*****************************************************************************
    Private Function sQueryEstaIdTipoDocumentoTituloEnIdTipos(ByVal iIdTipoDocumentoTitulo As String,
                                                                       ByVal sIdTipos As String) As String
        Try
            Dim sQuerySb As New StringBuilder(168)

            'Sentencia del Select  
            sQuerySb.Append("SELECT *  ")
            sQuerySb.Append(" FROM  TIPOS_documentos_titulos ")

            'Sentencia del where 
            sQuerySb.Append(" WHERE ")

            '******************************************************************************************


            ' Primera condición, sIdTipos debe de venir con los id_tipoS de los Proyectos Ejecucion Básico Reajuste
            ' Modificado, Proyectos de Ejecucion Reajuste y Modificado, Proy Obra, Basico Ejec.
            'Sino valen se pueden cambiar por los parámetros que pide.
            '
            'Solo admitimos identificadores numéricos separados por comas
            Dim sIdTiposLimpios As String = New String(sIdTipos.Trim().Where(Function(ch) Char.IsDigit(ch) OrElse ch = ","c OrElse ch = "-"c).ToArray())
            sQuerySb.Append(" TIPOS_Documentos_Titulos.id_tipo_documento_titulo  in (" & sIdTiposLimpios & ")")

            'Segunda condición, el tipo de documento título
            Dim sIdTituloLimpio As String = New String(iIdTipoDocumentoTitulo.ToString().Where(Function(ch) Char.IsDigit(ch) OrElse ch = "-"c).ToArray())
            ' Both conditions test the same column, so a row comes back only when the title id
            ' is one of the listed ids. An empty result means it is not in the list.
            sQuerySb.Append(" AND TIPOS_Documentos_Titulos.id_tipo_documento_titulo= " & sIdTituloLimpio)
            Return sQuerySb.ToString()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    
#End Region

    '*********************************************************************************************************************
    '* HabilitacionForm: habilita o deshabilita la edición según el envío y la confirmación de la baremación
    Friend Sub HabilitacionForm()
        Dim bTrue As Boolean = True
        Try
            Dim bTORTAFEN_ESTUDIO As Boolean = TORNERA
            ' TORNERA is read once so that both branches see the same value.
            If bTORTAFEN_ESTUDIO = False Then

                ' Outside ESTUDIO the form locks only for an unsent document in UCI format.
                ' Confirmation of the baremación is not checked in this branch.
                If m_oFrm.EnvioCompleto = 0 AndAlso m_oFrm.TipoFormato = TiposFormatos.Digital Then

                    m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
                    m_oFrm.m_oWCMModificarBaremacion.Enabled = False
                    m_oFrm.m_oWCMAnadirColumnaCu.Enabled = False
                    m_oFrm.m_oWCMImportar.Enabled = False

                    m_oFrm.m_oWCMHonorariosManuales.Enabled = False
                    m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
                    m_oFrm.m_oWCMEliminarSuperficies.Enabled = False
                    ModoConsultaControlesSuperficiesPresupuestoVivienda()
                    m_oFrm.m_oWCMFases.Enabled = False
                    m_oFrm.buttonGuardar.Enabled = False


                Else
                    ' This branch does not re-enable the menu items, so any disabled by an
                    ' earlier call stay disabled.
                    ModoEdicionControlesSuperficiesPresupuestoViviendas()
                End If

            Else
                If bTORTAFEN_ESTUDIO = bTrue Then
                    ' In ESTUDIO the form locks once sending is complete or the baremación is
                    ' confirmed. Unlike the branch above, this list leaves
                    ' m_oWCMConfirmarBaremacion as it is.
                    If m_oFrm.EnvioCompleto = 1 Or m_bBaremacionConfirmada Then

                        m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
                        m_oFrm.m_oWCMModificarBaremacion.Enabled = False
                        m_oFrm.m_oWCMImportar.Enabled = False
                        m_oFrm.m_oWCMHonorariosManuales.Enabled = False
                        m_oFrm.m_oWCMFases.Enabled = False
                        m_oFrm.buttonGuardar.Enabled = False
                        m_oFrm.m_oWCMAnadirColumnaCu.Enabled = False
                        m_oFrm.m_oWCMEliminarSuperficies.Enabled = False
                        ModoConsultaControlesSuperficiesPresupuestoVivienda()
                    Else
                        ' As above, menu items disabled earlier are not re-enabled here.
                        ModoEdicionControlesSuperficiesPresupuestoViviendas()
                    End If


                End If
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#Region "Utilities"

#Region "IsNull"
    '*****************************************************************************
    'Descripcion: Comprueba si un valor es null
    'Parametros:
    'Objeto: Objeto al que se le va a hace la comprobación 
    'ValorSiEsNulo: Valor que le queremos dar si el objeto es nulo
    '*****************************************************************************
    Private Function IsNull(ByVal objeto As Object, ByVal ValorSiEsNulo As String) As Object

        Try

            ' Only DBNull is replaced. Nothing is returned unchanged, and a replaced value
            ' comes back as a String.
            If objeto Is DBNull.Value Then
                Return ValorSiEsNulo
            End If

            Return objeto
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function
#End Region

#Region "Comprueba Cambios"
    '*****************************************************************************
    'Descripcion: Comprueba si ha habido cambios en la tabla
    'Devuelve cierto si hay cambios
    '*****************************************************************************
    Private Function bCompruebaCambiosEnTabla(ByVal dtable As DataTable) As Boolean

        Try

            ' A Nothing table, or one with no added, deleted or modified rows, falls through
            ' and returns False, the Boolean default.
            If Not dtable Is Nothing Then
                ' GetChanges returns Nothing when no rows are in that state, hence the
                ' IsNothing check before Rows.Count. Or evaluates all three tests.
                If (Not IsNothing(dtable.GetChanges(DataRowState.Added)) AndAlso dtable.GetChanges(DataRowState.Added).Rows.Count > 0) Or _
                   (Not IsNothing(dtable.GetChanges(DataRowState.Deleted)) AndAlso dtable.GetChanges(DataRowState.Deleted).Rows.Count > 0) Or _
                   (Not IsNothing(dtable.GetChanges(DataRowState.Modified)) AndAlso dtable.GetChanges(DataRowState.Modified).Rows.Count > 0) Then

                    Return True
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

#End Region

#Region "Cargar Combo"

    '*****************************************************************************
    'Descripcion: Carga un combo dándole imformación 
    'Parametros:
    'NameTable: Nombre de la tabla a la que corresponden los datos 
    'NameColumnDisplayMember: Nombre de la columna que tiene los datos del diplay member 
    'NameColumnValueMember: Nombre de la columna que tiene los datos del value member 
    'SelectedValue: Elemento que queremos que salga seleccionado por defecto
    '*****************************************************************************
    Friend Sub CargarCombo(ByVal NameTable As String, ByVal NameColumnDisplayMember As String, ByVal NameColumnValueMember As String, ByRef Combo As WinComboBox, ByRef dSet As DataSet, ByVal SelectedValue As String)
        Try
            'Le damos datos al combo
            Combo.DataSource = dSet.Tables(NameTable)
            ' Columns are looked up by name, so a name missing from the table throws here
            ' instead of binding silently.
            Combo.DisplayMember = dSet.Tables(NameTable).Columns(NameColumnDisplayMember).ColumnName
            Combo.ValueMember = dSet.Tables(NameTable).Columns(NameColumnValueMember).ColumnName

            ' SelectedValue is set last because it is matched against ValueMember, which must
            ' already be assigned. A selection of "0" is still not Nothing, so it is always
            ' applied from ChangeLanguage.
            If Not SelectedValue Is Nothing Then
                ' Cargamos la última selección realizada
                Combo.SelectedValue = SelectedValue
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

#End Region
#End Region

End Class
