' Decides which technical data fields of an official-works contribution are required and puts the
' screen into consultation mode. It works through the shared form reference m_oFrm and class
' fields such as m_iIdTituloDocumento and m_bObligatorioEspecificarViviendas. The mandatory checks
' read rules from application settings and test them against rows fetched through CacheBDCliente,
' using SQL text built by the two sQuery helpers. ChangeLanguage reloads localized lookup tables
' into m_dSetTipos only when the language changed or nothing was loaded yet, then refreshes the
' motivo combo and the phases grid. Every method passes already-logged LogSavedException errors
' through untouched, and logs any other exception remotely before rethrowing it as
' LogSavedException.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text

Imports Generic
Imports Generic.Resources
Imports Generic.DataManager
Imports Generic.Log.Client
Imports Generic.Log

Imports Gui
Imports Gui.Forms

Imports SolteVan.EvlaRex.Entidades

Imports Wheel = Gui.Forms.WinFormWheel

Partial Public Class FormObraOficialAportacionesCode

#Region "Objetos y Variables"

    '20090707

#End Region

#Region "Métodos De Registro"

#Region "Métodos Privados"

    ''' <summary>
    ''' Switches the screen to read-only. The baremación commands are disabled before the display
    ''' mode changes to View. VisibilidadTextboxsLabelsChecksParaCalculoSegunTipoBaremacion then
    ''' decides which calculation fields show for the current baremación type.
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacionBaremacion()
        Try

            'Miramos en funcion del estado del expediente en que modo cargaremos lo datos tecnicos.
            If Not Me.m_oFrm.m_oWCMConfirmarBaremacion Is Nothing Then Me.m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
            ' Only the confirm command is checked for Nothing; the delete, manual-fees and modify
            ' commands are used directly.
            Me.m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
            Me.m_oFrm.m_oWCMHonorariosManuales.Enabled = False
            Me.m_oFrm.m_oWCMModificarBaremacion.Enabled = False

            Me.m_oFrm.ChangeDisplayMode(DisplayModes.View)

            'Tal y como estan pensados los estados posibles del expediente y las acciones a realizar, miraremos 
            'cuando cargar el tipo de baremacion en modo consulta o edicion.  
            VisibilidadTextboxsLabelsChecksParaCalculoSegunTipoBaremacion()

            Me.m_oFrm.m_oWCMFases.Enabled = False

            ' Visar stays enabled only when TORNERA is true.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then Me.m_oFrm.m_oWCMVisar.Enabled = False


        Catch exLog As LogSavedException
            ' Rethrowing the already-logged exception as is writes the error to the remote log
            ' only once. Any other exception is logged here and replaced by a LogSavedException,
            ' which the form shows to the user.
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sets the edit mode of the PEM and dwelling-count textboxes from two flags. The PEM flag is
    ''' recomputed here from the chosen title document, while m_bObligatorioEspecificarViviendas is
    ''' used with whatever value it currently holds. A true flag gives EditionModes.NotMandatory and
    ''' a false flag gives EditionModes.None.
    ''' </summary>
    Private Sub CompruebaObligatoriedadDatosTecnicos()
        Try
            'Miro si en funcion del titulo que he elegido, es obligatorio el PEM.
            m_bObligatorioEspecificarPEM = bCompruebaEsObligatorioPEMSegunTitulo(m_iIdTituloDocumento)

            If m_bObligatorioEspecificarPEM Then
                m_oFrm.TextBoxPem.CurrentEditionMode = EditionModes.NotMandatory
            Else
                m_oFrm.TextBoxPem.CurrentEditionMode = EditionModes.None
            End If

            If m_bObligatorioEspecificarViviendas Then
                m_oFrm.textboxNumeroViviendas.CurrentEditionMode = EditionModes.NotMandatory
            Else
                m_oFrm.textboxNumeroViviendas.CurrentEditionMode = EditionModes.None
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the active tipología's Nivel1, Nivel2 and Nivel3 values, concatenated with
    ''' nulls read as empty, start with the string configured under
    ''' KEY_TIPOLOGIAS_OBLIGATORIO_VIVIENDAS. For example, Nivel1 "A", Nivel2 "B" and Nivel3 null
    ''' give "AB", which matches a setting of "A" but not "AC". With no row or no setting the result
    ''' stays False.
    ''' </summary>
    Private Function bCompruebaEsObligatorioNumViviendasSegunTipologia(ByVal id_tipologia As Integer) As Boolean
        Dim dSet As DataSet
        Dim oCacheBD As CacheBDCliente
        Dim cadena As String
        Dim cadenaConfig As String
        Dim bResultado As Boolean
        Try
            dSet = New DataSet
            oCacheBD = New CacheBDCliente
            oCacheBD.DameTablaSelect(dSet, TIPOS_EXPEDIENTES_TIPOLOGIAS, sQueryTiposDeTipologia(id_tipologia))
            If Not dSet Is Nothing AndAlso dSet.Tables(0).Rows.Count > 0 Then
                cadena = IsNull(dSet.Tables(0).Rows(0)(0), "").ToString + IsNull(dSet.Tables(0).Rows(0)(1), "").ToString + IsNull(dSet.Tables(0).Rows(0)(2), "").ToString
                cadenaConfig = System.Configuration.ConfigurationSettings.AppSettings(KEY_TIPOLOGIAS_OBLIGATORIO_VIVIENDAS)
                If Not cadenaConfig Is Nothing Then
                    ' The length test keeps Substring from throwing when the concatenated levels
                    ' are shorter than the setting.
                    If cadena.Length >= cadenaConfig.Length AndAlso cadena.Substring(0, cadenaConfig.Length) = cadenaConfig Then
                        bResultado = True
                    End If
                End If
            End If

            Return bResultado

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oCacheBD = Nothing
        End Try

    End Function

    '20090714
    Private Function bCompruebaEsObligatorioPEMSegunTitulo(ByVal idTipoDocumentoTitulo As Integer) As Boolean
        Dim dSet As DataSet
        Dim oCacheBD As CacheBDCliente
        Try

            ' PEM is required by default. The result turns False only when the setting lists the
            ' title id and the lookup therefore returns a row.
            Dim bResultado As Boolean = True
            dSet = New DataSet
            oCacheBD = New CacheBDCliente
            Dim sValorConfig As String = ""

            'Obtengo del Web Config la relación de documentos de título que no tienen obligatoriedad
            sValorConfig = System.Configuration.ConfigurationSettings.AppSettings(KEY_TIPOS_DOCUMENTOS_PEM_NO_OBLIGATORIO)

            ' A missing setting comes back as Nothing, which Visual Basic compares equal to "", so
            ' no query is run and the result stays True.
            If sValorConfig <> "" Then

                oCacheBD.DameTablaSelect(dSet, "TIPOS_Documentos_Titulos", sQueryEstaIdTipoDocumentoTituloEnIdTipos(CStr(idTipoDocumentoTitulo), sValorConfig))

                If Not dSet Is Nothing AndAlso dSet.Tables(0).Rows.Count > 0 Then
                    bResultado = False
                End If
            End If

            Return bResultado

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oCacheBD = Nothing
        End Try

    End Function
    '20090714
    Private Function sQueryEstaIdTipoDocumentoTituloEnIdTipos(ByVal iIdTipoDocumentoTitulo As String, ByVal sIdTipos As String) As String
        Try
            ' Builds a query that returns the title row only if its id is in the configured list.
            ' Each comma-separated entry is trimmed and kept only if it parses as an integer, and
            ' a title id that does not parse becomes NULL. For example, the list " 3, 7,x" with
            ' title "7" gives "in (3,7)" and "= 7", so one row comes back.
            Dim sbQuery As New StringBuilder(168)
            Dim sbIds As New StringBuilder
            Dim iId As Integer
            Dim sIdTitulo As String = "NULL"

            For Each sId As String In sIdTipos.Split(","c)
                If Integer.TryParse(sId.Trim, iId) Then
                    If sbIds.Length > 0 Then sbIds.Append(",")
                    sbIds.Append(iId.ToString)
                End If
            Next
            If Integer.TryParse(iIdTipoDocumentoTitulo, iId) Then sIdTitulo = iId.ToString

            sbQuery.Append("SELECT *  ")
            sbQuery.Append(" FROM  TIPOS_documentos_titulos ")
            sbQuery.Append(" WHERE ")
            sbQuery.Append(" TIPOS_Documentos_Titulos.id_tipo_documento_titulo  in (" + sbIds.ToString + ")")
            sbQuery.Append(" AND TIPOS_Documentos_Titulos.id_tipo_documento_titulo= " + sIdTitulo)

            Return sbQuery.ToString

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Selects the three hierarchy levels of the given tipología, only from rows with no
    ''' Fecha_Final; the caller reads only the first row returned.
    ''' </summary>
    Private Function sQueryTiposDeTipologia(ByVal id_tipologia_expediente As Integer) As String
        Try
            Dim sbQuery As New StringBuilder(168)

            sbQuery.Append("SELECT T.Nivel1, T.Nivel2, T.Nivel3   ")
            sbQuery.Append(" FROM Tipos_Expedientes_Tipologias T")
            sbQuery.Append(" WHERE ")
            sbQuery.Append(" T.Id_Tipologia = " + id_tipologia_expediente.ToString)
            sbQuery.Append(" AND T.Fecha_Final Is Null ")

            Return sbQuery.ToString

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#End Region

#Region "Métodos Generales"

    ''' <summary>
    ''' Always retitles the form with the expediente code. The localized baremación, phase and
    ''' manual-fee motivo tables are reloaded into a new m_dSetTipos only when the active language
    ''' differs from m_iCurrentLanguage or nothing has been loaded yet.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try
            Me.m_oFrm.Text = Resources.ResourcesPool.GetString("TextDatosTecnicosObraOficial") + " (" + Me.m_oFrm.ExpedienteCodigo + ")"

            If Me.m_iCurrentLanguage <> ResourcesPool.ActualLanguage OrElse Not Me.m_bLenguajeCargado Then
                Dim oChacheBD As New CacheBDCliente
                Dim iCausanteSelected As Int32

                Me.m_dSetTipos = New DataSet
                oChacheBD.DameTablaEnIdioma(Me.m_dSetTipos, TIPOS_BAREMACION, ID_TIPO_BAREMACION, ResourcesPool.ActualLanguage)
                oChacheBD.DameTablaEnIdioma(Me.m_dSetTipos, TIPOS_FASES, ID_FASE, ResourcesPool.ActualLanguage)
                oChacheBD.DameTablaEnIdioma(Me.m_dSetTipos, TIPOS_MOTIVOS_HONORARIOS_MANUALES, "Id_Motivo", ResourcesPool.ActualLanguage)

                ' Once the form has loaded, the current motivo is captured so the rebuilt combo
                ' can reselect it; before load iCausanteSelected stays 0.
                If Me.m_oFrm.m_bFormLoad Then
                    iCausanteSelected = CInt(Me.m_oFrm.comboMotivo.SelectedValue)
                End If
                CargarCombo(TIPOS_MOTIVOS_HONORARIOS_MANUALES, NOMBRE, "Tipos_Baremacion_Motivos_Honorarios_Manuales.Id_Motivo", Me.m_oFrm.comboMotivo, Me.m_dSetTipos, CStr(iCausanteSelected))

                If Me.m_oFrm.m_bFormLoad Then
                    ' The phases grid is refilled from Baremacion_Fases only after load, so its
                    ' texts follow the newly loaded tables.
                    Me.RellenarGridFases(Me.m_dSetDatosTecnicos.Tables("Baremacion_Fases"))
                End If

                ' These flags are recorded last, so a failure during the reload leaves them
                ' unchanged and the next call tries again.
                Me.m_bLenguajeCargado = True
                Me.m_iCurrentLanguage = ResourcesPool.ActualLanguage
            End If

            ' Label texts depend on the baremación type and are refreshed on every call, even when
            ' no tables were reloaded.
            Me.ConfigurarTextoLabelsSegunBaremacion()

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Delegados y Eventos"

    Public Delegate Sub FormShowEventHandler(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

#End Region

#Region "Enumerados"

    ''' <summary>
    ''' Zero-based column positions for the phase row fields.
    ''' </summary>
    Private Enum iColumnasFases As Integer
        id_expediente = 0
        id_documento = 1
        id_fase = 2
        id_grupo = 3
        instalacion = 4
        porcentaje = 5
        coeficiente = 6
        honorarios_referencia = 7
    End Enum

    ''' <summary>
    ''' Display widths for the phases grid; only five of the eight phase columns have a width here.
    ''' </summary>
    Private Enum iColumnasFasesWidth As Integer
        id_fase = 180
        porcentaje = 50
        Grupo = 50
        Instalacion = 30
        Honorarios_Referencia = 85
    End Enum

    Private Enum iTiposBaremacion As Byte
        Hr = 1
        Pc = 2
        PcHr = 3
    End Enum

#End Region

End Class
