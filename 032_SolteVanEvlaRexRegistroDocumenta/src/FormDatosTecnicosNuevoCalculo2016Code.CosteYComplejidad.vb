' Computes a document's complexity, price and cost for the technical-data form. CalculaComplejidad
' loads the surface rows from GetDataTableSuperficiesParaCalculo and the values of the form's
' controls into the calculator object m_oCalculoComplejidad, then runs Calcula. It returns the
' complexity and price in a dictionary and, as a side effect, refreshes the form's surface box.
' CalculaCoste turns a complexity value into a cost, using either the fixed price or the
' complexity multiplier, scaled by the format's relative price. Both methods log unexpected errors
' remotely and rethrow them as LogSavedException, letting already-logged ones pass through.
Option Explicit On

Imports System.Collections.Generic

Imports Generic.DataManager
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Security.Permissions
Imports Gui.Forms

Imports Comp = SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Gui


Partial Public Class FormDatosTecnicosNuevoCalculo2016Code

#Region "CONSTANTES"
#End Region

    ''' <summary>
    ''' Handler signature that receives a form together with a flag saying whether it has child
    ''' forms.
    ''' </summary>
    Public Delegate Sub FormShowEventHandler(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

#Region "ENUMS"
    Private Enum EstadoFilaSuperficie As Integer
        Normal
        Nueva
        Modificada
        Eliminada
    End Enum

    Private Enum TiposCalculoCu As Integer
        ObraNueva
        Reforma
        ObraNueva_A
        Reforma_A
        Completo
    End Enum

    ''' <summary>
    ''' Members take values from 0 in the order declared, so Id_Superficie is 0 and Superficie is
    ''' 17; inserting or reordering a member shifts every later value.
    ''' </summary>
    Friend Enum ColumnasSuperficies As Integer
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
        Edificacion
        Estructura
        Envolvente
        ReformaInterior
        Instalaciones
        Acabados
        Superficie
    End Enum

#End Region

#Region "FUNCIONES PUBLICAS"

    ''' <summary>
    ''' The complexity argument only matters when the price is not fixed. For example, a fixed price
    ''' of 100 with a format coefficient of 1.5 gives 150, while a multiplier of 2, a format
    ''' coefficient of 1.5 and a complexity of 10 give 30.
    ''' </summary>
    Public Function CalculaCoste(ByVal dComplejidad As Double) As Double
        Dim dCoste As Double = 0
        Dim dPrecioBase As Double = 0
        Dim dCoeficienteComplejidad As Double = 0
        Dim dCoeficientePrecio As Double = 0
        Dim dCoeficienteFormato As Double = 0

        Try
            dCoeficientePrecio = CDbl(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Coeficiente_Precio"))
            ' The format coefficient comes from the type row whose Id_Formato equals
            ' m_iFormatoDocumento; if no row matches, indexing (0) throws, and the error is logged
            ' and rethrown.
            dCoeficienteFormato = CDbl(m_dSetTipos.Tables(TABLA_TIPOS_FORMATOS).Select("TIPOS_Formatos.Id_Formato = " & CInt(m_iFormatoDocumento))(0)("Precio_Relativo_Formato"))

            dCoeficientePrecio = 1
            dCoeficienteComplejidad = 1
            ' m_bPrecioFijo chooses between the document title's flat Precio and the
            ' multiplier-times-complexity formula.
            If m_bPrecioFijo Then
                dPrecioBase = CDbl(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Precio"))
                dCoste = dPrecioBase * dCoeficientePrecio * dCoeficienteFormato
            Else
                dCoeficienteComplejidad = CDbl(m_dSetDatosTecnicos.Tables("DocumentosTitulosMultiplicadorComplejidad").Rows(0)("Multiplicador_Complejidad"))
                dCoste = dCoeficienteComplejidad * dCoeficientePrecio * dCoeficienteFormato * dComplejidad
            End If

            Return dCoste
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Function CalculaComplejidad() As Dictionary(Of String, Double)
        Dim dTablaSuperficies As DataTable
        Dim dFilaSuperficie As DataRow
        Dim dResultadosComplejidad As New Dictionary(Of String, Double)
        Dim dComplejidad As Double
        Dim dPrecio As Double

        Try
            ' Both connection keys point the calculator at the same "DBCache" configuration entry.
            m_oCalculoComplejidad.DDBBTiposClaveConfigConexion = "DBCache"
            m_oCalculoComplejidad.DDBBTiposClaveConfigConexionSqlServer = "DBCache"
            ' The reset has to come before any parameter is assigned, so that values from an
            ' earlier calculation do not carry over.
            m_oCalculoComplejidad.Reinicia_Parametros_Calculo()
            m_oCalculoComplejidad.Identificador_Documento = m_iIdTipoDocumentoTitulo
            dTablaSuperficies = CType(GetDataTableSuperficiesParaCalculo(), DataTable)

            ' Clearing first keeps repeated calls from piling surface rows from earlier runs on
            ' top of the new ones.
            m_oCalculoComplejidad.dSetDatosCalcular.Tables("Superficies").Clear()

            If Not dTablaSuperficies Is Nothing AndAlso Not dTablaSuperficies Is Nothing Then
                For Each dFilaSuperficie In dTablaSuperficies.Rows
                    ' Rows.Add with an object array fills the columns by position, so this order
                    ' must match the column order of the calculator's Superficies table.
                    m_oCalculoComplejidad.dSetDatosCalcular.Tables("Superficies").Rows.Add(New Object() {dFilaSuperficie.Item("Id_Tipo_Planta"), dFilaSuperficie.Item("Nivel"), _
                                                                                           dFilaSuperficie.Item("Numero_Plantas"), dFilaSuperficie.Item("edificacion"), _
                                                                                           dFilaSuperficie.Item("Mayor_Estructura"), dFilaSuperficie.Item("Mayor_Envolvente"),
                                                                                           dFilaSuperficie.Item("Mayor_reforma_interior"), dFilaSuperficie.Item("Instalaciones"),
                                                                                           dFilaSuperficie.Item("Acabados"), dFilaSuperficie.Item("Id_Uso"),
                                                                                           dFilaSuperficie.Item("Superficie")})

                Next
            End If
            ' The entry date is read from the first row of the document table; an empty table
            ' throws here.
            m_oCalculoComplejidad.FechaEntradaTraballo = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0)("Fecha_Entrada")
            m_oCalculoComplejidad.Identificador_Documento = m_iIdTipoDocumentoTitulo
            m_oCalculoComplejidad.Tipo_Documento_Titulo = m_iIdTipoDocumentoTitulo
            m_oCalculoComplejidad.Tipo_Calculo_Grupo_Tematico = m_iTipoCalculo
            ' SelectedValue is passed through as an Object, so an empty combo selection reaches
            ' the calculator as Nothing.
            m_oCalculoComplejidad.Tipo_Tramitacion_Municipal = m_oFrm.comboTipoTramiteMunicipal.SelectedValue
            m_oCalculoComplejidad.Tipo_Grupo_Obra = m_oFrm.comboboxTipoGrupoObra.SelectedValue
            m_oCalculoComplejidad.Tipo_Modificacion_Traballo_Novo = CType(m_oFrm.CheckBoxNuevoDocumento, CheckBox).Checked
            m_oCalculoComplejidad.Tipo_Modificacion_Correccion_Basica = CType(m_oFrm.rbtModificacionesBasicas, RadioButton).Checked
            m_oCalculoComplejidad.Tipo_Modificacion_Modificacion_Substancial = CType(m_oFrm.rbtModificacionesSustanciales, RadioButton).Checked
            m_oCalculoComplejidad.Tipo_Fase = m_oFrm.ComboFaseDocumentacion.SelectedValue
            m_oCalculoComplejidad.Tipo_Tramitacion = m_oFrm.comboTipoTramite.SelectedValue
            m_oCalculoComplejidad.Tiene_Proyecto_Parcial_Instalaciones_Previamente_Visado = CType(m_oFrm.checkboxDocumentacionParcialVisada, CheckBox).Checked
            m_oCalculoComplejidad.Tipo_Modificacion_Modificacion_PorRequerimiento_Administracion = CType(m_oFrm.CheckBoxRequerimientoMunicipal, CheckBox).Checked

            ' Only the inputs for the current calculation type are set: demolition volume for
            ' variable building, or buildability, gross area and characteristic use for
            ' urbanisation and planning. Other types set none of these.
            If m_iTipoCalculo = Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable Then
                m_oCalculoComplejidad.Derrubo_Volume_Edificacion_Demoler_Baleirar = m_oFrm.textboxVolumenDemolicion.DecimalNumber
            ElseIf m_iTipoCalculo = Tipo_Calculo_Grupos_Tematicos.Urbanizacion Or _
                   m_iTipoCalculo = Tipo_Calculo_Grupos_Tematicos.Planeamento Then
                m_oCalculoComplejidad.Urbanizacion_Planeamento_Edificabilidade = m_oFrm.TextBoxEdificabilidad.DecimalNumber
                m_oCalculoComplejidad.Urbanizacion_Planeamento_Superficie_bruta_ambito = m_oFrm.TextboxSuperficiebruta.DecimalNumber
                m_oCalculoComplejidad.Urbanizacion_Planeamento_Tipo_De_Edificabilidade = m_oFrm.ComboBoxUsocaracteristico.SelectedValue
            End If

            ' Calcula has to run after every input above is assigned; Complejidad_Variable and
            ' Prezo are read only after it returns.
            m_oCalculoComplejidad.Calcula()

            dComplejidad = CDbl(m_oCalculoComplejidad.Complejidad_Variable)
            dPrecio = CDbl(m_oCalculoComplejidad.Prezo)

            ' Callers read the results by these exact keys. Because a new dictionary is built on
            ' every call, Add never meets a duplicate key.
            dResultadosComplejidad.Add("Complejidad", dComplejidad)
            dResultadosComplejidad.Add("Precio", dPrecio)

            ' Refreshing txtSuperficie here keeps the displayed surface in step with the rows that
            ' were just sent to the calculator.
            m_oFrm.txtSuperficie.DecimalNumber = CalculaSuperficie()

            Return dResultadosComplejidad
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

#End Region

End Class
