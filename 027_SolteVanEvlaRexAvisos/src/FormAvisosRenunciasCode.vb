' Fills and reads a dialog for recording renunciations on one document of an expediente, using the
' form's m_iIdExpediente and m_iIdDocumento. On load it builds a list of series types and binds
' the check list and three combos from server datasets. On accept it collects the checked series
' and selected ids, with -1 standing for no selection, asks GestorAvisos to generate the
' renunciation notices, and closes with OK. Every method logs unexpected errors remotely and
' rethrows them as LogSavedException, while an exception that is already a LogSavedException
' passes up unchanged so it is not logged twice.
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.Seguridad
Imports System.Text
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor
Imports Generic.Log
Imports Generic.Log.LogSavedException
Imports Generic.Log.Client.LogClient
Imports Generic.Resources.ResourcesPool
Imports Generic.Databases
Imports Gui.Forms


Public Class FormAvisosRenunciasCode


    ''' <summary>
    ''' Form whose controls this class binds and reads; it is set only in the constructor, so every
    ''' other method expects it to be non-null.
    ''' </summary>
    Dim m_frm As FormAvisosRenuncias
    Dim m_dSetAvisosPendientes As DataSet
    Dim m_dSetAvisosHistorico As DataSet

    Dim iEntidad As Integer


    ''' <summary>
    ''' Holds the series types for the check list; it stays Nothing until CargarTablaDeTipos runs,
    ''' so CargarListView depends on that call coming first.
    ''' </summary>
    Dim m_dsetTipos As DataSet

    Sub New(ByRef frmFormAvisosRenuncias As FormAvisosRenuncias)

        Try

            m_frm = frmFormAvisosRenuncias

        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub FormAvisosRenuncias_Load()

        Dim dSetInfo As System.Data.DataSet
        Dim oDocumento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

        Try

            ' The returned dataset must contain the tables ColegiosAparejadores,
            ' DocumentosPosteriores and SituacionExpediente; a missing table makes the lookups
            ' below fail, and that failure is logged and rethrown.
            dSetInfo = oDocumento.dSetInfoParaRenuncias(m_frm.m_iIdExpediente, m_frm.m_iIdDocumento)

            ' M'interesan Colegios Aparejadores, Documentos Posteriores y Situación Expediente
            CargarTablaDeTipos()
            ' Must run after CargarTablaDeTipos, because it binds to m_dsetTipos.
            CargarListView()
            CargarComboAparejadores(dSetInfo.Tables("ColegiosAparejadores"))
            CargarComboAsume(dSetInfo.Tables("DocumentosPosteriores"))

            ' The municipality combo is bound only when the expedient has a location row;
            ' otherwise it is left as it was.
            If dSetInfo.Tables("SituacionExpediente").Rows.Count > 0 Then
                m_frm.ComboBoxAyuntamiento.DataSource = dSetInfo.Tables("SituacionExpediente")
                m_frm.ComboBoxAyuntamiento.DisplayMember = dSetInfo.Tables("SituacionExpediente").Columns("municipio").ColumnName
                m_frm.ComboBoxAyuntamiento.ValueMember = dSetInfo.Tables("SituacionExpediente").Columns("Id_entidad").ColumnName
                If dSetInfo.Tables("SituacionExpediente").Rows.Count > 0 Then
                    m_frm.ComboBoxAyuntamiento.SelectedIndex = 0
                End If
            End If

        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub CargarListView()

        Try

            ' Column 0 is id_tipo_serie and column 1 is nombre, in the order
            ' dbCmdSelectTiposSeriesIn selects them, so the list shows names and keeps ids as
            ' values.
            m_frm.checkedListRenuncias.DataSource = m_dsetTipos.Tables(0)
            m_frm.checkedListRenuncias.DisplayMember = m_dsetTipos.Tables(0).Columns(1).ColumnName
            m_frm.checkedListRenuncias.ValueMember = m_dsetTipos.Tables(0).Columns(0).ColumnName

            ' If the query returned no rows, selecting index 0 throws, and the load fails through
            ' the logging path.
            m_frm.checkedListRenuncias.SelectedIndex = 0

        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Binds the combo of later documents that can take over, showing Titulo and keeping
    ''' Id_objeto_unico_avisable as the value; the first row is selected only when one exists.
    ''' </summary>
    Private Sub CargarComboAsume(ByVal dTableDocs As System.Data.DataTable)

        Try

            With m_frm.comboboxDocAsume
                .DataSource = dTableDocs
                .DisplayMember = dTableDocs.Columns("Titulo").ColumnName
                .ValueMember = dTableDocs.Columns("Id_objeto_unico_avisable").ColumnName

                If dTableDocs.Rows.Count > 0 Then
                    .SelectedIndex = 0
                End If
            End With


        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Binds the combo of surveyors' colleges, showing Nombre and keeping Id_entidad; the first row
    ''' is selected only when the table has rows.
    ''' </summary>
    Private Sub CargarComboAparejadores(ByVal dTableCols As System.Data.DataTable)

        Try

            With m_frm.comboboxAparejadores
                .DataSource = dTableCols
                .DisplayMember = dTableCols.Columns("Nombre").ColumnName
                .ValueMember = dTableCols.Columns("Id_entidad").ColumnName

                If dTableCols.Rows.Count > 0 Then
                    .SelectedIndex = 0
                End If
            End With


        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    Friend Sub buttonAceptar_Click()

        Dim alListaRenuncias As New ArrayList
        Dim iIdEntidadParaComboAyuntamiento As Integer = -1
        Dim iIdColegioApare As Integer = -1
        Dim iIdDocumentoAcreditativoAsume As Integer = -1
        Dim oGestorAvisos As GestorAvisos
        Dim iIndex As Integer
        Dim contDocs As Integer
        Dim documento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim aRuta() As DataRow
        Dim Entidad As New SolteVan.ComponentesDeServidor.Entidad
        Dim sAnexosAcred As String = ""
        Dim dSetArchs As DataSet

        Try

            oGestorAvisos = New SolteVan.ComponentesDeServidor.Avisos.GestorAvisos

            ' -1 is passed when no document is selected, as with the college and municipality ids
            ' below.
            contDocs = -1
            If Not m_frm.comboboxDocAsume.SelectedValue Is Nothing Then
                contDocs = m_frm.comboboxDocAsume.SelectedValue
            End If

            'Recorro los items y veo los seleccionados
            For iIndex = 0 To m_frm.checkedListRenuncias.CheckedItems.Count - 1 Step 1
                ' Each checked item is a row view of the bound series table, so item(0) is its
                ' id_tipo_serie, which is cast to the series enum.
                alListaRenuncias.Add(CType(m_frm.checkedListRenuncias.CheckedItems(iIndex).item(0), SolteVan.ComponentesDeServidor.Constantes.ETipoSerie))
            Next

            If Not m_frm.comboboxAparejadores.SelectedValue Is Nothing Then
                iIdColegioApare = m_frm.comboboxAparejadores.SelectedValue
            End If

            If Not m_frm.ComboBoxAyuntamiento.SelectedValue Is Nothing Then
                iIdEntidadParaComboAyuntamiento = m_frm.ComboBoxAyuntamiento.SelectedValue
            End If

            dSetArchs = documento.GetArchivosCategoria(Nothing, m_frm.m_iIdExpediente, m_frm.m_iIdDocumento, SolteVan.ComponentesDeServidor.Constantes.TiposCategoriasArchivos.Anexos, "", 0)
            'buscamos todos los anexos de carácter acreditativo
            aRuta = dSetArchs.Tables(0).Select("id_tipo_archivo=" & SolteVan.ComponentesDeServidor.Constantes.ETipoArchivo.AnexoAcreditativo)
            ' Only the first accredited annex found is taken, if there is any.
            If aRuta.GetLength(0) > 0 Then
                sAnexosAcred = sAnexosAcred & Entidad.GetPathConfig("DocumentacionDocumentos") & "\" & aRuta(0).Item("ruta") & " | "
            End If

            ' The wait cursor is restored in the Finally block, so it also comes back when the
            ' notice generation throws.
            Me.m_frm.Cursor = Cursors.WaitCursor

            'LLamamos a crear los avisos de Colegio/Asume/Ayto
            If alListaRenuncias.Count > 0 Then
                oGestorAvisos = New SolteVan.ComponentesDeServidor.Avisos.GestorAvisos
                oGestorAvisos.GenerarAvisosRenunciaDocumento(m_frm.m_iIdExpediente, m_frm.m_iIdDocumento, alListaRenuncias, iIdEntidadParaComboAyuntamiento, iIdColegioApare, contDocs, "", EstadoDeUsuario.UsuarioConectado)
            End If
            m_frm.DialogResult = Windows.Forms.DialogResult.OK
            m_frm.Close()

        Catch ex As BusinessException

            ' Business errors go up unchanged and without remote logging, so the caller receives
            ' the original exception.
            Throw ex
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            documento = Nothing
            oGestorAvisos = Nothing
            Entidad = Nothing

            Me.m_frm.Cursor = Cursors.Default
            alListaRenuncias = Nothing
        End Try

    End Sub
    Friend Sub buttonCancelar_Click()

        Try

            'Cancelamos y salimos
            m_frm.DialogResult = Windows.Forms.DialogResult.Cancel
            ' The form closes with Cancel and nothing is sent to the server.
            m_frm.Close()

        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Function CargarTablaDeTipos() As DataSet

        Dim documento As CacheBDCliente


        Try

            m_dsetTipos = New DataSet
            documento = New CacheBDCliente
            ' m_dsetTipos is a fresh DataSet, so the Series table filled here becomes its
            ' Tables(0), which is the table CargarListView reads.
            documento.DameTablaSelect(m_dsetTipos, "Series", dbCmdSelectTiposSeriesIn(ActualLanguage, {ComponentesDeServidor.Constantes.ETipoSerie.APM, ComponentesDeServidor.Constantes.ETipoSerie.APM, ComponentesDeServidor.Constantes.ETipoSerie.Urbanismo, ComponentesDeServidor.Constantes.ETipoSerie.Primera_Ocupacion, ComponentesDeServidor.Constantes.ETipoSerie.Ambiental}))

            Return m_dsetTipos

        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception

            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If documento IsNot Nothing Then
                documento = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' Returns SQL text rather than a command. For series a and b and language 1 it yields a query
    ''' with WHERE ( tipos_series_idiomas.id_tipo_serie = a OR tipos_series_idiomas.id_tipo_serie =
    ''' b ) And Id_idioma = 1. Enum values are concatenated as their numbers, and the array needs at
    ''' least one element for the parentheses to hold a condition.
    ''' </summary>
    Public Function dbCmdSelectTiposSeriesIn(ByVal iIdIdioma As Integer, ByVal iIdTipoSeriesAviso() As SolteVan.ComponentesDeServidor.Constantes.ETipoSerie) As String

        Dim cmdSelect As IDbCommand
        Dim i As Integer
        Dim sCmdText As StringBuilder


        Try

            sCmdText = New StringBuilder(845)

            ' Devuelve el registro a partir del Id pasado como parámetro
            sCmdText.Append("SELECT id_tipo_serie,nombre ")
            sCmdText.Append("FROM tipos_series_idiomas ")
            sCmdText.Append("WHERE   ")

            sCmdText.Append("  (")

            For i = 0 To iIdTipoSeriesAviso.Length - 1

                ' OR is added only between terms, so the first condition has no leading operator.
                If i <> 0 Then
                    sCmdText.Append(" OR ")
                End If
                sCmdText.Append(" tipos_series_idiomas.id_tipo_serie = " & iIdTipoSeriesAviso(i) & "  ")

            Next

            sCmdText.Append(" )")
            sCmdText.Append(" And Id_idioma = " & iIdIdioma.ToString)

            Return sCmdText.ToString


        Catch ex As Exception

            If Not (cmdSelect Is Nothing) Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally

            sCmdText = Nothing

        End Try

    End Function

End Class
