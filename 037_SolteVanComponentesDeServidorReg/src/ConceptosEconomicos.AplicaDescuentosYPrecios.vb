' Builds automatic economic-concept rows (discounts and prices) for one document and keeps them in
' the in-memory table CONCEPTOS_ECONOMICOS_DOCUMENTO of m_dSetConceptosEconomicosDocumento. Each
' Aplica* method takes the concept date from the shared info dataset
' m_dSetConceptosEconomicosGeneracionInfo and fetches the concept type, sign, IVA percentage and
' description through dSetGetInfoDescuentoFromDb. It then computes a two-decimal amount and its
' IVA and hands them to AñadirConceptoCalculado, which appends the row. Every added row carries
' AUTOMATICO = "1", the flag EliminaConceptosEconomicosAutomaticosDataSet later uses to remove
' them. Errors are logged once and rethrown as LogSavedException.
Imports Generic
Imports Generic.Log
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Constantes
Imports System.Configuration


Partial Public Class ConceptosEconomicos
    Inherits MarshalByRefObject

#Region "Métodos Privados"

    ''' <summary>
    ''' Appends one automatic concept row to the document table from already computed figures,
    ''' filling the expediente and document ids from the m_iIdExpediente and m_iIdDocumento fields.
    ''' Every Aplica* method in this class ends here, so the row layout is defined in this one
    ''' place.
    ''' </summary>
    Private Sub AñadirConceptoCalculado(iIdentificador As Integer, iIdTipoConcepto As Integer, iIdEntidadEmisora As Integer, iIdentidadDestino As Integer, sEntidadEmisoraNombre As String, sEntidadDestinoNombre As String, sDescripcion As String, dImporte As Double, dImporteIRPF As Double, dIva As Double, sConceptoEstatus As String, iIdDelegacionTramite As Integer, iIdDelegacionEconomica As Integer, iTipoEntidad As Integer, dtFechaConcepto As Date)
        Dim drConceptosEstados As DataRow
        Try

            ' A zero amount adds no row, so a discount that rounds to 0.00 leaves no trace in the
            ' dataset.
            If dImporte <> 0 Then

                ' Añadimos el concepto
                drConceptosEstados = m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).NewRow()

                ' New rows get ID_CONCEPTO -1 rather than a real key.
                drConceptosEstados.Item(ID_CONCEPTO) = -1
                drConceptosEstados.Item(IDENTIFICADOR) = iIdentificador
                drConceptosEstados.Item(ID_TIPO_CONCEPTO) = iIdTipoConcepto

                drConceptosEstados.Item(ID_EXPEDIENTE) = m_iIdExpediente
                drConceptosEstados.Item(ID_DOCUMENTO) = m_iIdDocumento

                drConceptosEstados.Item(ID_ENTIDAD_EMISORA) = iIdEntidadEmisora
                drConceptosEstados.Item(ID_ENTIDAD_DESTINO) = iIdentidadDestino

                drConceptosEstados.Item(ID_ENTIDAD_EMISORA_NOMBRE) = sEntidadEmisoraNombre
                drConceptosEstados.Item(ID_ENTIDAD_DESTINO_NOMBRE) = sEntidadDestinoNombre
                drConceptosEstados.Item(IMPORTE) = dImporte
                drConceptosEstados.Item("Irpf") = dImporteIRPF
                drConceptosEstados.Item(IVA) = dIva
                ' The total is the amount minus IRPF plus IVA; for example, an amount of -10.00
                ' with IRPF 0 and IVA -2.10 gives -12.10.
                drConceptosEstados.Item(IMPORTETOTAL) = dImporte - dImporteIRPF + dIva
                drConceptosEstados.Item(ESTATUS_CONCEPTO) = sConceptoEstatus
                ' The document code is appended after a space to whatever description the caller
                ' passed, so callers pass the bare concept text.
                drConceptosEstados.Item(DESCRIPCION) = sDescripcion & " " & m_sCodigoDocumento
                drConceptosEstados.Item(FECHA) = dtFechaConcepto
                ' This "1" is what EliminaConceptosEconomicosAutomaticosDataSet checks with CBool
                ' to find the rows it must delete.
                drConceptosEstados.Item(AUTOMATICO) = "1"  ' Es automatico
                drConceptosEstados.Item(ID_DELEGACION_CONCEPTO) = iIdDelegacionTramite ' Delegación del trámite
                ' -1 is the sentinel for no economic delegation and is stored as DBNull; 0 is a
                ' real value and is stored as 0.
                If iIdDelegacionEconomica <> -1 Then
                    drConceptosEstados.Item(ID_DELEGACION_ECONOMICA) = iIdDelegacionEconomica  ' Del colegiado
                Else
                    drConceptosEstados.Item(ID_DELEGACION_ECONOMICA) = DBNull.Value  ' Del colegiado
                End If

                ' The entity-type column is not assumed to exist in the loaded table, so it is
                ' added as Int32 on the first call. Later calls see it and skip this step.
                If Not m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Columns.Contains(TIPO_ENTIDAD_PARA_NAVISION) Then

                    m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Columns.Add(TIPO_ENTIDAD_PARA_NAVISION, Type.GetType("System.Int32"))

                End If
                drConceptosEstados.Item(TIPO_ENTIDAD_PARA_NAVISION) = iTipoEntidad

                ' Lo metemos en el dataset

                m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows.Add(drConceptosEstados)
            End If


        Catch excepGAE As LogSavedException
            ' LogSavedException is rethrown untouched because it has already been logged. Any
            ' other exception is written to the log file once and replaced by LogSavedException,
            ' so callers up the chain never log it again.
            Throw excepGAE
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            drConceptosEstados = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Shorter overload for callers with no economic delegation or entity type: it forwards -1
    ''' (stored as DBNull) and entity type 1.
    ''' </summary>
    Private Sub AñadirConceptoCalculado(iIdentificador As Integer, iIdTipoConcepto As Integer, iIdEntidadEmisora As Integer, iIdentidadDestino As Integer, sEntidadEmisoraNombre As String, sEntidadDestinoNombre As String, sDescripcion As String, dImporte As Double, dImporteIRPF As Double, dIva As Double, sConceptoEstatus As String, iIdDelegacionTramite As Integer, dtFechaConcepto As Date)
        Try
            ' Generar conceptos económicos. 1 = Entidad
            AñadirConceptoCalculado(iIdentificador, iIdTipoConcepto, iIdEntidadEmisora, iIdentidadDestino, sEntidadEmisoraNombre, sEntidadDestinoNombre, sDescripcion, dImporte, dImporteIRPF, dIva, sConceptoEstatus, iIdDelegacionTramite, -1, 1, dtFechaConcepto)


        Catch excepGAE As LogSavedException
            Throw excepGAE
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Adds one discount row for each row of the colegiados info table, with the colegiado as
    ''' destination. The amount is scaled both by that colegiado's own Porcentaje and by the concept
    ''' percentage from the database.
    ''' </summary>
    Private Sub AplicaDescuento(Identificador As Integer, dBaseCalculo As Double, iIdDelegacionTramite As Integer, dtFecha As Date, iIdTratamientoFormato As Integer)
        Dim i As Integer
        Dim iIdentidadDestino As Integer
        Dim dImporte As Double
        Dim dImporteIRPF As Double
        Dim dIva As Double
        Dim dsDatos As DataSet
        Dim sEntidadDestinoNombre As String
        Dim sEntidadEmisoraAccion As String
        Dim iYear As Integer
        Dim iSigno As Integer
        Dim iIdDelegacionEconomica As Integer
        Dim dPorcentaje As Double
        Dim dPorcentajeIVA As Double
        Dim sDescripcion As String
        Dim iIdTipoConcepto As Integer
        Dim dtFechaConcepto As Date
        Dim bilici As Boolean

        Try

            iYear = dtFecha.Year
            ' The concept date is fecha_inicial of the first ESTADO_TRAMITE row; with no rows it
            ' falls back to the current moment. The same fallback appears in the other Aplica*
            ' methods.
            If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows.Count > 0 Then
                dtFechaConcepto = CDate(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows(0).Item("fecha_inicial"))
            Else
                dtFechaConcepto = DateAndTime.Now
            End If


            ' An empty colegiados table adds nothing.
            For i = 0 To m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows.Count - 1

                '====================================================================================================
                '1. Obtener los datos
                iIdDelegacionEconomica = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS_DEL_ECO).Rows(i).Item(ID_DELEGACION_ECONOMICA)
                ' The delegation is read from the COLEGIADOS_DEL_ECO table at the same index i, so
                ' that table must hold at least as many rows as the colegiados table and match it
                ' position by position. Each lookup is keyed by year, delegation and tratamiento
                ' formato.
                dsDatos = dSetGetInfoDescuentoFromDb(Identificador, iYear, iIdDelegacionEconomica, iIdTratamientoFormato)

                ' When the lookup returns no concept type, this colegiado is skipped without
                ' error.
                If dsDatos.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0 Then

                    ' Sign, IVA percentage, description, type and percentage are all taken from
                    ' the first row of the first returned table.
                    iSigno = dsDatos.Tables(0).Rows(0).Item(SIGNO)
                    dPorcentajeIVA = dsDatos.Tables(0).Rows(0).Item(PORCENTAJEIVA)
                    If bilici = True Then
                        dPorcentajeIVA = CDbl(18)
                    End If

                    sDescripcion = dsDatos.Tables(0).Rows(0).Item(DESCRIPCIONMOV)
                    iIdTipoConcepto = dsDatos.Tables(0).Rows(0).Item(ID_TIPO_CONCEPTO)
                    dPorcentaje = dsDatos.Tables(0).Rows(0).Item("Porcentaje")

                    iIdentidadDestino = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(i).Item(ID_ENTIDAD)
                    sEntidadDestinoNombre = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(i).Item("Nombre")

                    ' The amount is colegiado % × base × sign × concept % / 100 / 100, rounded to
                    ' two decimals, and IVA is rounded separately on the rounded amount. For
                    ' example, 50 × 200 × -1 × 10 / 10000 gives -10.00, and 21% IVA on that gives
                    ' -2.10.
                    sEntidadEmisoraAccion = "TORTAFEN"

                    '===================================================================
                    '2. Calcular el importe del descuento

                    'Aplicar descuento
                    dImporte = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(i).Item("Porcentaje") * dBaseCalculo * iSigno * dPorcentaje / 100 / 100
                    'Redondeamos a 2 decimales
                    dImporte = Utilities.Round(dImporte, 2)
                    'Calculos referentes al IVA
                    dIva = Utilities.Round(dImporte * dPorcentajeIVA / 100, 2)
                    'Siempre 0
                    dImporteIRPF = 0

                    ' For Identificador 1 or 3 the economic delegation becomes 0, so the row
                    ' stores 0 rather than the colegiado's delegation. Because 0 is not the -1
                    ' sentinel, it is not turned into DBNull.
                    If Identificador = 1 Or Identificador = 3 Then
                        iIdDelegacionEconomica = 0
                    End If

                    ' The emitting entity id is 0, the status is "A" and the entity type is 1 for
                    ' every row added here.
                    AñadirConceptoCalculado(Identificador, iIdTipoConcepto, 0, iIdentidadDestino, sEntidadEmisoraAccion, sEntidadDestinoNombre, sDescripcion, dImporte, dImporteIRPF, dIva, "A", iIdDelegacionTramite, iIdDelegacionEconomica, 1, dtFechaConcepto)

                End If
            Next


        Catch excepGAE As LogSavedException
            Throw excepGAE
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    'Esta función retorna true, si la fecha del tramite y fecha de presentación es mayor a la empezada la aplicación del impuesto IVA 21, por lo tanto hay que ocoger el Iva 21 y cuando corresponda el Iva 18
    'y si del tramite es anterior 
    Private Function bComprobarSiHayExcepcionIva_21(dtFechaTramite As Date, dtFechaEntradaDoc As Date) As Boolean
        ' Returns True only when all three conditions hold: the trámite date is on or after the
        ' configured FechaInicialIva21, the document entry date is before it, and today is on or
        ' before FechaLimiteIva18. In every other case the result is False.
        Dim dtFechaInicio As Date
        Dim dtFechaLimite As Date
        Dim bIva As Boolean

        Try

            ' Both dates come from appSettings and are parsed with CDate. A missing or unparsable
            ' value makes CDate throw, which ends in the generic catch and becomes
            ' LogSavedException.
            dtFechaInicio = CDate(ConfigurationSettings.AppSettings("FechaInicialIva21"))
            dtFechaLimite = CDate(ConfigurationSettings.AppSettings("FechaLimiteIva18"))

            ' For example, with start 1 Sept and limit 31 Dec, a trámite on 5 Sept with a document
            ' entered on 20 Aug gives True when checked on 1 Oct and False when checked on 2 Jan.
            If dtFechaTramite >= dtFechaInicio Then
                'Si la fecha de creación del tramite es mayor o igual a la que entra en vigor el iva 21 
                If dtFechaEntradaDoc < dtFechaInicio Then
                    'Pero ha entrado el documento antes de que se aplicará el iva 21
                    If CDate(Now.ToShortDateString) <= dtFechaLimite Then
                        'Hay que ponerle el iva del 18
                        bIva = True
                    End If
                End If

            End If


            ' bIva starts as False, so any branch that fails leaves False.
            Return bIva

        Catch excepGAE As LogSavedException
            Throw excepGAE
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Adds a single discount row for one colegiado whose destination, name and participation
    ''' percentage come from the caller. The caller's delegation is used for the database lookup.
    ''' </summary>
    Private Sub AplicaDescuentoColegiado(Identificador As Integer, dBaseCalculo As Double, iIdDelegacionEconomica As Integer, iIdDelegacionTramite As Integer, dtFecha As Date, iIdTratamientoFormato As Integer,
                                         iIdEntidadDestinoColegiado As Integer, dPorcentajeParticipapcion As Double, sEntidadDestinoNombreColegiado As String)

        Dim dImporte As Double
        Dim dImporteIRPF As Double
        Dim dIva As Double
        Dim dsDatos As DataSet
        Dim sEntidadEmisoraAccion As String
        Dim iYear As Integer
        Dim iSigno As Integer
        Dim dPorcentaje As Double
        Dim dPorcentajeIVA As Double
        Dim sDescripcion As String
        Dim iIdTipoConcepto As Integer
        Dim dtFechaConcepto As Date
        Dim bilici As Boolean

        Try

            iYear = dtFecha.Year
            If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows.Count > 0 Then
                dtFechaConcepto = CDate(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows(0).Item("fecha_inicial"))
            Else
                dtFechaConcepto = DateAndTime.Now
            End If

            ' Primero obtenemos los descuentos de los tipos y que no tengan descuento global
            dsDatos = dSetGetInfoDescuentoFromDb(Identificador, iYear, iIdDelegacionEconomica, iIdTratamientoFormato)
            ' No concept type for this year, delegation and tratamiento formato means no row is
            ' added.
            If dsDatos.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0 Then

                iSigno = dsDatos.Tables(0).Rows(0).Item(SIGNO)
                dPorcentajeIVA = dsDatos.Tables(0).Rows(0).Item(PORCENTAJEIVA)

                If bilici = True Then
                    dPorcentajeIVA = CDbl(18)
                End If
                sDescripcion = dsDatos.Tables(0).Rows(0).Item(DESCRIPCIONMOV)
                iIdTipoConcepto = dsDatos.Tables(0).Rows(0).Item(ID_TIPO_CONCEPTO)
                dPorcentaje = dsDatos.Tables(0).Rows(0).Item("Porcentaje")

                sEntidadEmisoraAccion = "TORTAFEN"

                '===================================================================
                '2. Calcular el importe del descuento

                'Aplicar descuento
                dImporte = dPorcentajeParticipapcion * dBaseCalculo * iSigno * dPorcentaje / 100 / 100
                'Redondeamos a 2 decimales
                dImporte = Utilities.Round(dImporte, 2)
                'Calculos referentes al IVA
                dIva = Utilities.Round(dImporte * dPorcentajeIVA / 100, 2)
                'Siempre 0
                dImporteIRPF = 0
                ' The 0 override for Identificador 1 or 3 is applied after the lookup, so the
                ' lookup still uses the caller's delegation. Only the stored row gets 0.
                If Identificador = 1 Or Identificador = 3 Then
                    iIdDelegacionEconomica = 0
                End If

                ' Apart from the amount, the row is the same as in AplicaDescuento: emitting
                ' entity 0, status "A" and entity type 1.
                AñadirConceptoCalculado(Identificador, iIdTipoConcepto, 0, iIdEntidadDestinoColegiado, sEntidadEmisoraAccion, sEntidadDestinoNombreColegiado, sDescripcion, dImporte, dImporteIRPF, dIva, "A", iIdDelegacionTramite, iIdDelegacionEconomica, 1, dtFechaConcepto)

            End If

        Catch excepGAE As LogSavedException
            Throw excepGAE
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Adds a price row rather than a discount row. The sign is forced to 1 and the database
    ''' percentage is not applied, so the amount is only the participation share of dPrecioFinal.
    ''' The date given by the caller is used as the concept date and for the lookup year.
    ''' </summary>
    Private Sub AplicaPrecioColegiado(Identificador As Integer, dPrecioFinal As Double, iIdDelegacionEconomica As Integer, iIdDelegacionTramite As Integer, dtFechaConcepto As Date, iIdTratamientoFormato As Integer,
        iIdEntidadDestinoColegiado As Integer, dPorcentajeParticipacion As Double, sEntidadDestinoNombreColegiado As String)

        Try

            Dim dImporte As Double
            Dim dImporteIRPF As Double
            Dim dIva As Double
            Dim sEntidadEmisoraAccion As String
            Dim iYear As Integer = dtFechaConcepto.Year
            Dim iSigno As Integer
            Dim dPorcentajeIVA As Double
            Dim sDescripcion As String
            Dim iIdTipoConcepto As Integer
            Dim dPorcentaje As Double


            Dim dsDatos As DataSet = dSetGetInfoDescuentoFromDb(Identificador, iYear, iIdDelegacionEconomica, iIdTratamientoFormato)
            If dsDatos.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0 Then

                ' For example, a participation of 40 with a final price of 150 gives 40 × 150 /
                ' 100 = 60.00, and 21% IVA gives 12.60.
                iSigno = 1
                dPorcentajeIVA = dsDatos.Tables(0).Rows(0).Item(PORCENTAJEIVA)
                sDescripcion = dsDatos.Tables(0).Rows(0).Item(DESCRIPCIONMOV)
                iIdTipoConcepto = dsDatos.Tables(0).Rows(0).Item(ID_TIPO_CONCEPTO)
                dPorcentaje = 100D

                sEntidadEmisoraAccion = "TORTAFEN"

                '===================================================================
                '2. Calcular el importe del descuento

                'Aplicar descuento
                dImporte = dPorcentajeParticipacion * dPrecioFinal * iSigno / 100
                'Redondeamos a 2 decimales
                dImporte = Utilities.Round(dImporte, 2)
                'Calculos referentes al IVA
                dIva = Utilities.Round(dImporte * dPorcentajeIVA / 100, 2)
                'Siempre 0
                dImporteIRPF = 0

                ' Unlike the discount methods, the delegation is not replaced by 0 for
                ' Identificador 1 or 3; the caller's value is stored unchanged.
                AñadirConceptoCalculado(Identificador, iIdTipoConcepto, 0, iIdEntidadDestinoColegiado, sEntidadEmisoraAccion, sEntidadDestinoNombreColegiado, sDescripcion, dImporte, dImporteIRPF, dIva, "A", iIdDelegacionTramite, iIdDelegacionEconomica, 1, dtFechaConcepto)
            End If

        Catch excepGAE As LogSavedException
            Throw excepGAE
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Same discount calculation as AplicaDescuentoColegiado. The caller also chooses the entity
    ''' type stored in the row, and the Dilixencia type changes the description.
    ''' </summary>
    Private Sub AplicaDescuentoAEntidad(iTipoEntidadParaNavision As TiposEntidadesParaNavision, Identificador As Integer, dBaseCalculo As Double, iIdDelegacionEconomica As Integer, iIdDelegacionTramite As Integer, dtFecha As Date, iIdTratamientoFormato As Integer, iIdEntidadDestinoColegiado As Integer, dPorcentajeParticipacion As Double, sEntidadDestinoNombreColegiado As String)

        Dim dImporte As Double
        Dim dImporteIRPF As Double
        Dim dIva As Double
        Dim sEntidadEmisoraAccion As String
        Dim iYear As Integer
        Dim iSigno As Integer
        Dim dPorcentaje As Double
        Dim dPorcentajeIVA As Double
        Dim sDescripcion As String
        Dim iIdTipoConcepto As Integer
        Dim dtFechaConcepto As Date
        Dim codigo As String
        Dim dsDatos As DataSet
        Dim bilici As Boolean
        Try

            iYear = dtFecha.Year
            codigo = ""
            ' The code is read from the codigo_bellarex column of the first CFO_TRAMITE row. With
            ' no rows or a null value it stays empty, and the Dilixencia description becomes
            ' "Dilixencia " followed by nothing.
            If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows.Count > 0 Then
                If (Not m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows(0).Item("codigo_bellarex") Is DBNull.Value) Then
                    codigo = CStr(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows(0).Item("codigo_bellarex"))
                End If

            End If

            If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows.Count > 0 Then
                dtFechaConcepto = CDate(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows(0).Item("fecha_inicial"))
            Else
                dtFechaConcepto = DateAndTime.Now

            End If

            ' Primero obtenemos los descuentos de los tipos y que no tengan descuento global
            dsDatos = dSetGetInfoDescuentoFromDb(Identificador, iYear, iIdDelegacionEconomica, iIdTratamientoFormato)

            If dsDatos.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0 Then

                iSigno = dsDatos.Tables(0).Rows(0).Item(SIGNO)
                dPorcentajeIVA = dsDatos.Tables(0).Rows(0).Item(PORCENTAJEIVA)
                If bilici = True Then
                    dPorcentajeIVA = CDbl(18)
                End If

                ' For Dilixencia the database description is replaced by "Dilixencia " and the
                ' trámite code. AñadirConceptoCalculado then appends the document code as well.
                If iTipoEntidadParaNavision <> TiposEntidadesParaNavision.Dilixencia Then
                    sDescripcion = dsDatos.Tables(0).Rows(0).Item(DESCRIPCIONMOV)

                Else
                    sDescripcion = "Dilixencia " & codigo

                End If
                iIdTipoConcepto = dsDatos.Tables(0).Rows(0).Item(ID_TIPO_CONCEPTO)
                dPorcentaje = dsDatos.Tables(0).Rows(0).Item("Porcentaje")

                sEntidadEmisoraAccion = "TORTAFEN"

                '===================================================================
                '2. Calcular el importe del descuento

                'Aplicar descuento
                dImporte = dPorcentajeParticipacion * dBaseCalculo * iSigno * dPorcentaje / 100 / 100
                'Redondeamos a 2 decimales
                dImporte = Utilities.Round(dImporte, 2)
                'Calculos referentes al IVA
                dIva = Utilities.Round(dImporte * dPorcentajeIVA / 100, 2)
                'Siempre 0
                dImporteIRPF = 0
                If Identificador = 1 Or Identificador = 3 Then
                    iIdDelegacionEconomica = 0
                End If

                ' The caller's entity type is passed through here, where the other discount
                ' methods pass 1.
                AñadirConceptoCalculado(Identificador, iIdTipoConcepto, 0, iIdEntidadDestinoColegiado, sEntidadEmisoraAccion, sEntidadDestinoNombreColegiado, sDescripcion, dImporte, dImporteIRPF, dIva, "A", iIdDelegacionTramite, iIdDelegacionEconomica, iTipoEntidadParaNavision, dtFechaConcepto)

            End If


        Catch excepGAE As LogSavedException
            Throw excepGAE
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Price counterpart of AplicaDescuentoAEntidad: the sign is forced to 1, the percentage to 100
    ''' and the description follows the same Dilixencia rule.
    ''' </summary>
    Private Sub AplicaPrecioAEntidad(iTipoEntidadParaNavision As TiposEntidadesParaNavision, Identificador As Integer, dPrecioFinal As Double, iIdDelegacionEconomica As Integer, iIdDelegacionTramite As Integer, dtFecha As Date, iIdTratamientoFormato As Integer, iIdEntidadDestinoColegiado As Integer, dPorcentajeParticipacion As Double, sEntidadDestinoNombreColegiado As String)

        Try


            Dim dImporte As Double
            Dim dImporteIRPF As Double
            Dim dIva As Double
            Dim sEntidadEmisoraAccion As String
            Dim iYear As Integer = dtFecha.Year
            Dim iSigno As Integer
            Dim dPorcentajeIVA As Double
            Dim sDescripcion As String
            Dim iIdTipoConcepto As Integer
            Dim dPorcentaje As Double
            Dim dtFechaConcepto As Date
            Dim codigo As String
            Dim dsDatos As DataSet

            If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows.Count > 0 Then
                dtFechaConcepto = CDate(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows(0).Item("fecha_inicial"))
            Else
                dtFechaConcepto = DateAndTime.Now

            End If
            codigo = ""
            If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows.Count > 0 Then
                If (Not m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows(0).Item("codigo_bellarex") Is DBNull.Value) Then
                    codigo = CStr(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows(0).Item("codigo_bellarex"))
                End If
            End If

            ' The lookup uses delegation 9 whatever the caller passed, while the row still stores
            ' the caller's iIdDelegacionEconomica.
            dsDatos = dSetGetInfoDescuentoFromDb(Identificador, iYear, 9, iIdTratamientoFormato)

            If dsDatos.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0 Then


                ' With the percentage fixed at 100, the formula reduces to participation × price /
                ' 100. For example, 25 × 80 gives 20.00.
                iSigno = 1
                dPorcentajeIVA = dsDatos.Tables(0).Rows(0).Item(PORCENTAJEIVA)
                sDescripcion = dsDatos.Tables(0).Rows(0).Item(DESCRIPCIONMOV)
                iIdTipoConcepto = dsDatos.Tables(0).Rows(0).Item(ID_TIPO_CONCEPTO)
                dPorcentaje = 100D

                If iTipoEntidadParaNavision <> TiposEntidadesParaNavision.Dilixencia Then
                    sDescripcion = dsDatos.Tables(0).Rows(0).Item(DESCRIPCIONMOV)

                Else
                    sDescripcion = "Dilixencia " & codigo

                End If

                iIdTipoConcepto = dsDatos.Tables(0).Rows(0).Item(ID_TIPO_CONCEPTO)
                sEntidadEmisoraAccion = "TORTAFEN"

                '===================================================================
                '2. Calcular el importe del descuento

                'Aplicar descuento
                dImporte = dPorcentajeParticipacion * dPrecioFinal * iSigno * dPorcentaje / 100 / 100
                'Redondeamos a 2 decimales
                dImporte = Utilities.Round(dImporte, 2)
                'Calculos referentes al IVA
                dIva = Utilities.Round(dImporte * dPorcentajeIVA / 100, 2)
                'Siempre 0
                dImporteIRPF = 0

                ' No 0 override for Identificador 1 or 3 is applied here, and the concept date
                ' comes from ESTADO_TRAMITE rather than from dtFecha.
                AñadirConceptoCalculado(Identificador, iIdTipoConcepto, 0, iIdEntidadDestinoColegiado, sEntidadEmisoraAccion, sEntidadDestinoNombreColegiado, sDescripcion, dImporte, dImporteIRPF, dIva, "A", iIdDelegacionTramite, iIdDelegacionEconomica, iTipoEntidadParaNavision, dtFechaConcepto)

            End If


        Catch excepGAE As LogSavedException
            Throw excepGAE
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ' 1.1 Calcular importes de la entidad origen
    Private Sub AplicaDescuento(Identificador As Integer, dBaseCalculo As Double, iIdDelegacionTramite As Integer, dtFecha As Date, dtFechaConcepto As Boolean)
        ' Forwards to the main AplicaDescuento with iIdTratamientoFormato -1, so the database
        ' lookup is made with -1 as the tratamiento formato.
        Try

            AplicaDescuento(Identificador, dBaseCalculo, iIdDelegacionTramite, dtFecha, -1)


        Catch excepGAE As LogSavedException
            Throw excepGAE
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ' 1.1 Calcular importes de la entidad origen
    ''' <summary>
    ''' Añade el calculo para los descuentos personales
    ''' </summary>
    ''' <param name="iIdentificador">Identificador</param>
    ''' <param name="iIdTipoConcepto">Tipo de concepto</param>
    ''' <param name="iIdEntidadEmisora">Id entidad emisora</param>
    ''' <param name="iIdEntidadDestino">Id entidad destino</param>
    ''' <param name="sEntidadEmisoraNombre">Nombre de la entidad emisora</param>
    ''' <param name="sEntidadDestinoNombre">Nombre de la entidad destino</param>
    ''' <param name="dPorcentajeColegiado">porcentaje del Colegiado</param>
    ''' <param name="dDescuento">Descuento a aplicar</param>
    ''' <param name="dBaseCalculo">Base para el cáculo</param>
    ''' <param name="iSigno">Signo de la cantidad</param>
    ''' <param name="dPorcentajeIVA">Porcentaje IVA</param>
    ''' <param name="sConcepto">Concepto</param>
    ''' <param name="iIdDelegacionTramite">Identificador de la delegación del trámite</param>
    ''' <param name="dtFechaConcepto">Fecha del concepto</param>
    Private Sub AplicaDescuentoPersonal(iIdentificador As Integer, iIdTipoConcepto As Integer, iIdEntidadEmisora As Integer, iIdEntidadDestino As Integer, sEntidadEmisoraNombre As String,
                                       sEntidadDestinoNombre As String, dPorcentajeColegiado As Double, dDescuento As Double, dBaseCalculo As Double, iSigno As Integer,
                                       dPorcentajeIVA As Double, sConcepto As String, iIdDelegacionTramite As Integer, dtFechaConcepto As Date)


        ' Unlike the other discount methods, nothing is looked up here: the sign, IVA percentage,
        ' discount and concept text all come from the caller, and the emitting entity is the one
        ' the caller gives.
        Try

            Dim dImporte As Double
            Dim dImporteIRPF As Double
            Dim dIva As Double

            'Aplicar descuento
            dImporte = dPorcentajeColegiado * dBaseCalculo * iSigno * dDescuento / 100 / 100
            'Redondeamos a 2 decimales
            dImporte = Utilities.Round(dImporte, 2)
            'Calculos referentes al IVA
            dIva = Utilities.Round(dImporte * dPorcentajeIVA / 100, 2)
            'Siempre 0
            dImporteIRPF = 0

            ' The trámite delegation is passed for both the trámite and the economic delegation,
            ' and the entity type is 1.
            AñadirConceptoCalculado(iIdentificador, iIdTipoConcepto, iIdEntidadEmisora, iIdEntidadDestino, sEntidadEmisoraNombre,
                                   sEntidadDestinoNombre, sConcepto, dImporte, dImporteIRPF, dIva, "A",
                                   iIdDelegacionTramite, iIdDelegacionTramite, 1, dtFechaConcepto)

        Catch excepGAE As LogSavedException
            Throw excepGAE
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Calculo del descuento
    ''' </summary>
    ''' <param name="iIdSociedad">Identificador de la sociedad</param>
    ''' <param name="dtFechaEntradaDoc">Fecha de la entrada del documento</param>
    ''' <param name="iIdentificador">Identificador</param>
    ''' <param name="dDescuento">Descuento a aplicar. Puede ser cero y se le pasará el descuento final</param>
    ''' <returns>array de objetos. </returns>
    Private Function ReCalcularSociedadDescuento(iIdSociedad As Integer, dtFechaEntradaDoc As Date, iIdentificador As Integer, ByRef dDescuento As Double) As Object()

        ' Loads the colegiados of a sociedad for the given entry date and identificador, and
        ' scales dDescuento by the share of those colegiados that have a personal discount. It
        ' returns an Object array holding the scaled discount (Double) and a comma-separated list
        ' of those colegiados' ids (String). dDescuento is ByRef but is not changed.
        Dim dbiCmdSelect As IDbCommand
        Dim i As Integer
        Dim iNumColDesc As Integer
        Dim iIdColegiado As Integer
        Dim dtDatosRC As DataTable
        Dim sDescripcionRC As String
        Dim dDescuentoFinal As Double
        Dim iNumeroDesc As Integer

        Try

            dbiCmdSelect = dbCmdSelectConceptosEconomicosInfoSociedadesColegiadosDescuentos(iIdSociedad, dtFechaEntradaDoc, iIdentificador)

            ' The query result lands in the shared info dataset under
            ' SOCIEDADES_COLEGIADOS_INFO_DESCUENTOS, so the loaded rows stay there after this
            ' call.
            Database.Item("DBCentral").GetDataSetFromQuery(dbiCmdSelect, m_dSetConceptosEconomicosGeneracionInfo, CONCEPTOS_ECONOMICOS_INFO_SOCIEDADES_COLEGIADOS_INFO_DESCUENTOS)

            dtDatosRC = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_SOCIEDADES_COLEGIADOS_INFO_DESCUENTOS)
            sDescripcionRC = ""
            iNumColDesc = dtDatosRC.Rows.Count
            iNumeroDesc = 0
            ' Calculamos el porcentaje de descuento en función del porcentaje de colegiados que hay en la SRL
            If iNumColDesc > 0 Then
                For i = 0 To iNumColDesc - 1

                    ' Only rows whose personal discount percentage is not null are counted and
                    ' listed; the value itself is not used in the calculation.
                    If Not IsDBNull(dtDatosRC.Rows(i).Item(PORCENTAJE_DESCUENTO_PERSONAL)) Then
                        iNumeroDesc = iNumeroDesc + 1
                        sDescripcionRC = sDescripcionRC & dtDatosRC.Rows(i).Item(ID_COLEGIADO) & ", "
                    End If
                Next


                ' Quitamos los 2 últimos carácteres para quedarnos solo con los códigos de los colegiados
                If sDescripcionRC.Length > 0 Then
                    ' This removes the trailing ", " left by the loop. When no row qualifies, the
                    ' string stays empty and Substring is not called.
                    sDescripcionRC = sDescripcionRC.Substring(0, sDescripcionRC.Length - 2)
                End If

                ' For example, a discount of 20 with 3 of 4 colegiados qualifying gives 20 × 3 / 4
                ' = 15. With no rows at all this line is skipped and the result is 0, so there is
                ' no division by zero.
                dDescuentoFinal = dDescuento * iNumeroDesc / iNumColDesc


            End If

            dtDatosRC = Nothing

            Return {dDescuentoFinal, sDescripcionRC}

        Catch excepGAE As LogSavedException
            Throw excepGAE
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dbiCmdSelect = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Removes from the document table every row whose AUTOMATICO value is true, which includes the
    ''' rows AñadirConceptoCalculado added. Manual rows are kept.
    ''' </summary>
    Private Sub EliminaConceptosEconomicosAutomaticosDataSet()

        ' Vaciar los datos de la tabla en memoria
        'como es un dataset, con la columna automatico le ponemos a 1 para saber cuales son los automaticos que tenemos que borrar

        Dim i As Integer

        Try
            With m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO)
                ' The loop runs backwards because Delete removes newly added rows from the
                ' collection at once. Going forwards would shift the indexes and skip rows.
                For i = .Rows.Count - 1 To 0 Step -1
                    ' CBool turns the stored "1" into True. A null AUTOMATICO value would make the
                    ' conversion throw, which ends as LogSavedException.
                    If CBool(.Rows(i)(AUTOMATICO)) = True Then
                        m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(i).Delete()
                    End If
                Next
            End With

            ' AcceptChanges drops the rows marked as deleted and also commits every other pending
            ' change in the whole dataset. After it, no row in the dataset is still Added or
            ' Modified.
            m_dSetConceptosEconomicosDocumento.AcceptChanges()

        Catch excepGAE As LogSavedException
            Throw excepGAE
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub
#End Region

End Class
