' Runs the manual-notices form through a reference it keeps to that form. The constructor stores
' the form, and every later step reads and changes the form's controls and properties through it.
' On load, the code decides which receptor radios, entity and series combos, labels and history
' checkbox are shown. It bases this on the form's document, receptor type, notice series, format
' treatment and document-title values, then fills the entity combos and refreshes. CargarAvisos
' picks an array of series types for the current receptor, asks GestorAvisos for a pending dataset
' and a history dataset, and binds copies of their first tables to the grid and the list view.
' Each method writes unexpected exceptions to the remote log and rethrows them as
' LogSavedException; one that is already logged passes through unchanged.
Imports Generic
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client.LogClient
Imports Gui
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos
Imports System.Xml.Serialization
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.InformesEImpresion
Imports Generic.Databases

Partial Public Class FormAvisosManualesCode

#Region "Declaraciones e Inicializaciones"
    ''' <summary>
    ''' Assigned once in the constructor; no other member works until it is set, because all control
    ''' access goes through this field.
    ''' </summary>
    Private m_frmMeFormAvisosManuales As FormAvisosManuales
    'Declaración de datasets

    Private m_dSetAvisosPendientes As DataSet
    Private m_dSetAvisosHistorico As DataSet


    ' Variables nuevas
    ' Cod. BUG [6911] GRAPHITI DOCUMENTOS DE RENUNCIA
    Private iEntidad As Integer
    'Indica si estamos en modo de consulta o el colegio está en periodo de delegación
    Private m_bModoConsultaDelegacion As Boolean

    Private iEntidadSeleccionada As Integer


    'Constantes de nombres de tablas 
    Const TIPOS_SERIES As String = "Tipos_Series"
    Const TIPOS_SERIES_IDIOMAS As String = "Tipos_Series_Idiomas"
    Const TIPOS_CANALES_IDIOMAS As String = "Tipos_Canales_Idiomas"
    Const TIPOS_CANALES As String = "Tipos_Canales"


    Const ID_TIPO_CANAL As String = "Id_Tipo_Canal"
    Const EN_ESPERA As String = "En_Espera"
    Private KEY_TIPOS_DOCUMENTOS_RENUNCIA As String = "TiposDocumentosRenuncia"
    Public Event FormShow As FormShowEventHandler 'MOSTRAR FORMULARIO
    ''' <remarks>0.0.9</remarks>
    Public Sub New(ByRef frmFormAvisosManuales As FormAvisosManuales)
        ' The form reference is stored first so that EstablecerPropiedadesFormulario, and every
        ' member after it, can reach the form's controls through the field.
        Try
            'Indicamos cual es el form
            m_frmMeFormAvisosManuales = frmFormAvisosManuales

            EstablecerPropiedadesFormulario()

        Catch errlog As LogSavedException
            ' An exception that has already been logged is passed up without being logged a second
            ' time.
            Throw errlog
        Catch ex As Exception
            ' Any other exception is written to the remote log and replaced by a new
            ' LogSavedException, so callers only ever see the logged type; the new exception
            ' carries no reference to the original.
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Load"
    ''' <summary>
    '''  Evento Load del formulario de avisos manuales
    ''' </summary>
    Friend Sub FormAvisosManuales_Load()
        Try
            ' For a renuncia document, the Otros radio and the history checkbox are hidden
            ' whatever the later branches decide, unless a later step shows them again.
            If m_frmMeFormAvisosManuales.m_bDocumentodeRenuncia = True Then
                m_frmMeFormAvisosManuales.winradioOtros.Visible = False
                m_frmMeFormAvisosManuales.WinCheckBoxHistorico.Visible = False
            End If
            ' Id_Documento 0 means there is no document, so there is no history to offer.
            If m_frmMeFormAvisosManuales.Id_Documento = 0 Then
                m_frmMeFormAvisosManuales.WinCheckBoxHistorico.Visible = False
            End If

            ' The series combos are filled before the branches below assign SelectedValue, so that
            ' the value has an item to match.
            CargaCombosTiposSerie() 'BUG 8450
            ' A receptor type of -1 means none has been chosen. With a document, the form is fixed
            ' to Otros and the receptor, entity and series controls are hidden. Without one, the
            ' colegiado and encargante radios and the entity and series controls are shown, and
            ' history is unchecked and hidden.
            If m_frmMeFormAvisosManuales.ETipoReceptor = -1 Then
                If m_frmMeFormAvisosManuales.Id_Documento > 0 Then
                    m_frmMeFormAvisosManuales.winradioOtros.Checked = True
                    m_frmMeFormAvisosManuales.winradioOtros.Visible = False
                    m_frmMeFormAvisosManuales.WinRadioCol.Visible = False
                    m_frmMeFormAvisosManuales.WinRadioEnc.Visible = False
                    m_frmMeFormAvisosManuales.Labelveraviso.Visible = False
                    m_frmMeFormAvisosManuales.labelEntidad.Visible = False
                    m_frmMeFormAvisosManuales.LabelSerie.Visible = False
                    m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.Visible = False
                Else
                    m_frmMeFormAvisosManuales.winradioOtros.Checked = False
                    m_frmMeFormAvisosManuales.winradioOtros.Visible = False
                    m_frmMeFormAvisosManuales.WinRadioCol.Visible = True
                    m_frmMeFormAvisosManuales.WinRadioEnc.Visible = True
                    m_frmMeFormAvisosManuales.WinCheckBoxHistorico.Checked = False
                    m_frmMeFormAvisosManuales.WinCheckBoxHistorico.Visible = False
                    m_frmMeFormAvisosManuales.Labelveraviso.Visible = False
                    m_frmMeFormAvisosManuales.labelEntidad.Visible = True
                    m_frmMeFormAvisosManuales.LabelSerie.Visible = True
                    m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.Visible = True
                End If
            End If
            ' An invoice series hides all three receptor radios and preselects the form's series
            ' in the colegiado series combo. ListadoPeticDocTrib only swaps in that combo and
            ' leaves the radios as the branch above set them.
            If m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.SerieFactura Then
                m_frmMeFormAvisosManuales.WinRadioCol.Visible = False
                m_frmMeFormAvisosManuales.WinRadioEnc.Visible = False
                m_frmMeFormAvisosManuales.winradioOtros.Visible = False
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.Visible = True
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesEnc.Visible = False
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.SelectedValue = m_frmMeFormAvisosManuales.EnumSerieAviso
            ElseIf m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.ListadoPeticDocTrib Then
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.Visible = True
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesEnc.Visible = False
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.SelectedValue = m_frmMeFormAvisosManuales.EnumSerieAviso
            End If

            ' Colegiado entities are always loaded. Encargante entities are loaded only if the Enc
            ' radio is still visible after the steps above, so for example an invoice series or a
            ' document with receptor -1 skips them.
            CargarComboEntidadesColegiados(m_frmMeFormAvisosManuales.Id_Expediente, m_frmMeFormAvisosManuales.Id_Documento)
            If m_frmMeFormAvisosManuales.WinRadioEnc.Visible = True Then
                CargarComboEntidadesEncargantes(m_frmMeFormAvisosManuales.Id_Expediente, m_frmMeFormAvisosManuales.Id_Documento)
            End If

            ' This check runs after the receptor branches, so for this format treatment value
            ' history stays hidden and unchecked even where an earlier branch showed it.
            If m_frmMeFormAvisosManuales.m_IdTratamientoFormato = 2 Then
                m_frmMeFormAvisosManuales.WinCheckBoxHistorico.Checked = False
                m_frmMeFormAvisosManuales.WinCheckBoxHistorico.Visible = False
            End If

            'BUG 4788 SE HA LLAMADO A ESTA FUNCION CON UN IF COMO HABIA UNA REPETICION SE QUITA 12/11/2008 y  se refresca al final TAREA 7910
            Refrescar()
            'FIN BUG 4788

            If m_frmMeFormAvisosManuales.m_iIdTipoDocumentoTitulo = 95 Then
                'Cambiar el texto al de colegios ya que no es necesario
                m_frmMeFormAvisosManuales.WinRadioCol.ResourceKeyForText = "TextColegios"
                ' This runs after Refrescar, so the refresh saw the controls as they were before
                ' this block. The colegiado combo gets SerieFactura selected and is then hidden.
                ' CargarAvisos still reads SelectedValue from the hidden combo, so the invoice
                ' series set is the one queried for colegiados.
                m_frmMeFormAvisosManuales.WinRadioCol.Text = ResourcesPool.GetString("TextColegios")
                m_frmMeFormAvisosManuales.WinRadioCol.Visible = False
                m_frmMeFormAvisosManuales.WinRadioEnc.Visible = False
                m_frmMeFormAvisosManuales.winradioOtros.Visible = False
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.Visible = True
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesEnc.Visible = False
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.SelectedValue = ComponentesDeServidor.Constantes.ETipoSerie.SerieFactura
                m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.Visible = False
                m_frmMeFormAvisosManuales.WinCheckBoxHistorico.Visible = False
                m_frmMeFormAvisosManuales.LabelSerie.Visible = False
            End If

            ' Set only after every step above succeeds; an exception anywhere leaves the flag as
            ' it was.
            m_frmMeFormAvisosManuales.m_bLoad = True
        Catch errlog As LogSavedException
            Throw errlog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Botones"
#Region "CargarAvisos"
    ''' <summary>
    ''' Loads pending and historical manual notices for the form's expediente and document and binds
    ''' them to the queue grid and the history list.
    ''' </summary>
    Friend Sub CargarAvisos()
        ' Starts as Nothing so that the Finally block can tell whether the manager was ever
        ' created.
        Dim oGestorAvisos As GestorAvisos = Nothing
        Try
            ' The query runs if either entity combo has non-blank text, or the document is a
            ' renuncia, or there is no document. For example, with Id_Documento 5, both combos
            ' empty and no renuncia, nothing is queried and the datasets keep their previous
            ' contents.
            If m_frmMeFormAvisosManuales.comboEntidad.Text.Trim <> "" Or m_frmMeFormAvisosManuales.ComboEntidadEncargante.Text.Trim <> "" Or m_frmMeFormAvisosManuales.m_bDocumentodeRenuncia = True Or m_frmMeFormAvisosManuales.Id_Documento = 0 Then
                ' The wait cursor is put back to default in Finally even when the query or binding
                ' fails.
                m_frmMeFormAvisosManuales.Cursor = Cursors.WaitCursor
                'Instanciamos el gestor de avisos
                oGestorAvisos = New GestorAvisos()

                'TAREA 3274
                m_dSetAvisosPendientes = New DataSet
                ' Both datasets are reset before querying, then replaced by what GestorAvisos
                ' returns.
                m_dSetAvisosHistorico = New DataSet

                ' Every receptor branch below assigns this array, so it is never Nothing when it
                ' reaches the queries.
                Dim aTipoSerie() As ComponentesDeServidor.Constantes.ETipoSerie = Nothing
                Dim sNombreEntidad As String

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' llamada al sp para obtener los avisos que son de tipo manual
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


                '12/06/2009 TAREA 5485
                If m_frmMeFormAvisosManuales.ETipoReceptor = ComponentesDeServidor.Constantes.EReceptoresAvisosManuales.Colegiados Then
                    ' SelectedValue is converted late-bound to Integer; an empty selection
                    ' (Nothing) becomes 0.
                    iEntidad = m_frmMeFormAvisosManuales.comboEntidad.SelectedValue
                    sNombreEntidad = m_frmMeFormAvisosManuales.comboEntidad.Text.Trim

                    ' For colegiados, the series set depends on the value selected in the
                    ' colegiado series combo, compared late-bound with each enum value.
                    If m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.SelectedValue = ComponentesDeServidor.Constantes.ETipoSerie.ListadoPeticDocTrib Then
                        ' ListadoPeticDocTrib expands to twelve series types: the complaint,
                        ' proposal and protocol series plus the last four types shared with the
                        ' invoice set.
                        aTipoSerie = New ComponentesDeServidor.Constantes.ETipoSerie() {ComponentesDeServidor.Constantes.ETipoSerie.AvisoPeq, _
                                                    ComponentesDeServidor.Constantes.ETipoSerie.QuejaPeticInfoPend, _
                                                    ComponentesDeServidor.Constantes.ETipoSerie.QuejaPeticInfoCerr, _
                                                    ComponentesDeServidor.Constantes.ETipoSerie.ListadoPeticDocTrib, _
                                                    ComponentesDeServidor.Constantes.ETipoSerie.PropuestaResol, _
                                                    ComponentesDeServidor.Constantes.ETipoSerie.PropuestaResolNO_SDS, _
                                                    ComponentesDeServidor.Constantes.ETipoSerie.ElevProtocol, _
                                                    ComponentesDeServidor.Constantes.ETipoSerie.ElevProtocolNO_SDS, _
                                                    ComponentesDeServidor.Constantes.ETipoSerie.TraslInoperante, _
                                                    ComponentesDeServidor.Constantes.ETipoSerie.InfoInteresados, _
                                                    ComponentesDeServidor.Constantes.ETipoSerie.RevocNoResponsable, _
                                                    ComponentesDeServidor.Constantes.ETipoSerie.FacturacionP}
                    ElseIf m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.SelectedValue = ComponentesDeServidor.Constantes.ETipoSerie.SerieFactura Then
                        ' The invoice selection queries six types: SerieFactura, NPSerieA and the
                        ' same four trailing types used by the listado set.
                        aTipoSerie = New ComponentesDeServidor.Constantes.ETipoSerie() {ComponentesDeServidor.Constantes.ETipoSerie.SerieFactura, _
                                                    ComponentesDeServidor.Constantes.ETipoSerie.NPSerieA, _
                                                    ComponentesDeServidor.Constantes.ETipoSerie.TraslInoperante, _
                                                    ComponentesDeServidor.Constantes.ETipoSerie.InfoInteresados, _
                                                    ComponentesDeServidor.Constantes.ETipoSerie.RevocNoResponsable, _
                                                    ComponentesDeServidor.Constantes.ETipoSerie.FacturacionP}
                    ElseIf m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.SelectedValue = ComponentesDeServidor.Constantes.ETipoSerie.ConsultaRegistroPII Then
                        ' This selection queries only its own series type.
                        aTipoSerie = New ComponentesDeServidor.Constantes.ETipoSerie() {ComponentesDeServidor.Constantes.ETipoSerie.ConsultaRegistroPII}
                    Else
                        ' Any other selection depends on the document. With a document, fifteen
                        ' types are queried. Without one, twenty are queried, adding
                        ' ELECRegistroPII, TraslInoperante, InfoInteresados, RevocNoResponsable
                        ' and FacturacionP to the document list.
                        If m_frmMeFormAvisosManuales.Id_Documento > 0 Then
                            aTipoSerie = New ComponentesDeServidor.Constantes.ETipoSerie() {ComponentesDeServidor.Constantes.ETipoSerie.AvisoPeq, _
                                                        ComponentesDeServidor.Constantes.ETipoSerie.QuejaPeticInfoPend, _
                                                        ComponentesDeServidor.Constantes.ETipoSerie.QuejaPeticInfoCerr, _
                                                        ComponentesDeServidor.Constantes.ETipoSerie.ListadoPeticDocTrib, _
                                                        ComponentesDeServidor.Constantes.ETipoSerie.PropuestaResol, _
                                                        ComponentesDeServidor.Constantes.ETipoSerie.SerieFactura, _
                                                        ComponentesDeServidor.Constantes.ETipoSerie.NPSerieA, _
                                                        ComponentesDeServidor.Constantes.ETipoSerie.PropuestaResolNO_SDS, _
                                                        ComponentesDeServidor.Constantes.ETipoSerie.ElevProtocol, _
                                                        ComponentesDeServidor.Constantes.ETipoSerie.ConsultaRegistroPII, _
                                                        ComponentesDeServidor.Constantes.ETipoSerie.ElevProtocolNO_SDS, _
                                                        ComponentesDeServidor.Constantes.ETipoSerie.NoAValidReFirWeb, _
                                                        ComponentesDeServidor.Constantes.ETipoSerie.CertificadoNConVFirmaWeb, _
                                                        ComponentesDeServidor.Constantes.ETipoSerie.DocAperConOP, _
                                                        ComponentesDeServidor.Constantes.ETipoSerie.AperConOP}
                        Else
                            aTipoSerie = New ComponentesDeServidor.Constantes.ETipoSerie() {ComponentesDeServidor.Constantes.ETipoSerie.AvisoPeq, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.QuejaPeticInfoPend, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.QuejaPeticInfoCerr, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.ListadoPeticDocTrib, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.PropuestaResol, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.SerieFactura, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.NPSerieA, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.PropuestaResolNO_SDS, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.ElevProtocol, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.ConsultaRegistroPII, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.ELECRegistroPII, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.ElevProtocolNO_SDS, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.TraslInoperante, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.InfoInteresados, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.RevocNoResponsable, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.FacturacionP, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.NoAValidReFirWeb, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.CertificadoNConVFirmaWeb, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.DocAperConOP, _
                                                            ComponentesDeServidor.Constantes.ETipoSerie.AperConOP}
                        End If

                    End If

                ElseIf m_frmMeFormAvisosManuales.ETipoReceptor = ComponentesDeServidor.Constantes.EReceptoresAvisosManuales.Encargantes Then

                    ' Cod. BUG [6911] GRAPHITI DOCUMENTOS DE RENUNCIA
                    iEntidad = m_frmMeFormAvisosManuales.ComboEntidadEncargante.SelectedValue
                    ' Encargantes use the entity from their own combo and query only the four
                    ' audit series types, whatever series combo is selected.
                    aTipoSerie = New ComponentesDeServidor.Constantes.ETipoSerie() {ComponentesDeServidor.Constantes.ETipoSerie.ConsultaAdhQualifiedAudit, _
                                                              ComponentesDeServidor.Constantes.ETipoSerie.VisConsultaADHAudited, _
                                                              ComponentesDeServidor.Constantes.ETipoSerie.AvisoResponsabilidadAudit, _
                                                              ComponentesDeServidor.Constantes.ETipoSerie.PreguntasAudited}
                Else  'Caso de las renuncias
                    ' Reached for any receptor value other than the two above, including -1 when
                    ' no receptor has been chosen.
                    iEntidad = -1 ' Para que se obtengan las series de todos los colegios
                    ' Thirteen types: the audit question, authorisation, renuncia and withdrawal
                    ' series, plus NPSerieA and the shared trailing types.
                    aTipoSerie = New ComponentesDeServidor.Constantes.ETipoSerie() {ComponentesDeServidor.Constantes.ETipoSerie.PreguntasAudited, _
                                                              ComponentesDeServidor.Constantes.ETipoSerie.AutorizaDocumento, _
                                                              ComponentesDeServidor.Constantes.ETipoSerie.NoAutorizaDocumento, _
                                                              ComponentesDeServidor.Constantes.ETipoSerie.RenunRetir, _
                                                              ComponentesDeServidor.Constantes.ETipoSerie.SerieRenuncia, _
                                                              ComponentesDeServidor.Constantes.ETipoSerie.NPSerieA, _
                                                              ComponentesDeServidor.Constantes.ETipoSerie.TraslInoperante, _
                                                              ComponentesDeServidor.Constantes.ETipoSerie.InfoInteresados, _
                                                              ComponentesDeServidor.Constantes.ETipoSerie.RevocNoResponsable, _
                                                              ComponentesDeServidor.Constantes.ETipoSerie.FacturacionP, _
                                                              ComponentesDeServidor.Constantes.ETipoSerie.CertificadoNConVFirmaWeb, _
                                                              ComponentesDeServidor.Constantes.ETipoSerie.DocAperConOP, _
                                                              ComponentesDeServidor.Constantes.ETipoSerie.AperConOP}
                End If


                ' Se obtienen los datasets que se van a mostrar en la pantalla

                m_dSetAvisosPendientes = oGestorAvisos.ObtenerAvisosManualesParaCola(m_frmMeFormAvisosManuales.Id_Expediente, _
                                                                                    m_frmMeFormAvisosManuales.Id_Documento, _
                                                                                     ResourcesPool.ActualLanguage, iEntidad, _
                                                                                     aTipoSerie)

                ' The history query takes exactly the same expediente, document, current UI
                ' language, entity and series array as the pending query, so both views always
                ' show the same filter.
                m_dSetAvisosHistorico = oGestorAvisos.ObtenerAvisosManualesParaHistorico(m_frmMeFormAvisosManuales.Id_Expediente, _
                                                                                        m_frmMeFormAvisosManuales.Id_Documento, _
                                                                                         ResourcesPool.ActualLanguage, iEntidad, _
                                                                                         aTipoSerie)

                ' Layout is suspended while both controls are rebound and their columns
                ' configured, so the form lays out once at ResumeLayout.
                m_frmMeFormAvisosManuales.SuspendLayout()
                ' Only the first table of each dataset is bound, and as a copy, so the stored
                ' datasets stay separate from the controls. A returned dataset with no tables
                ' throws here, and the exception is logged by the handler below.
                m_frmMeFormAvisosManuales.GridColaAvisos.Bind(m_dSetAvisosPendientes.Tables(0).Copy())
                m_frmMeFormAvisosManuales.ListViewHistorico.Bind(m_dSetAvisosHistorico.Tables(0).Copy())


                '24/05/2010 OCULTA LA COLUMNA ID_DOCUMENTO DEL LISTVIEW
                ConfiguracionListViewHistorico()
                '22/03/2010 CONFIGURACIÓN DEL LISTVIEW DE LA COLA DE AVISOS
                ConfiguracionGridCola()

                m_frmMeFormAvisosManuales.ResumeLayout(True)
            End If
            ' The cursor is also reset when the guard skips the load.
            m_frmMeFormAvisosManuales.Cursor = Cursors.Default

        Catch errlog As LogSavedException
            Throw errlog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on success, on skipped loads and on exceptions, so the wait cursor is never
            ' left showing.
            m_frmMeFormAvisosManuales.Cursor = Cursors.Default
            ' Only the local reference is dropped; GestorAvisos gets no other cleanup call here.
            If oGestorAvisos IsNot Nothing Then oGestorAvisos = Nothing
        End Try
    End Sub


#End Region

#End Region

End Class
