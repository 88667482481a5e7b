' Helpers for the expedient form: they bind the attributes grid, fill the phase progress bar from
' cached phase tables, open detail forms by raising FormShow, set the window title, mark documents
' with colours and icons, flag debtors, enable menus for a saved expedient and load the
' encargante-type tree. All of them read and write the shared m_dSetExpediente dataset and the
' m_frmMeFormExpediente controls, and many branch on the TORNERA flag. Each method follows one
' error rule. An already logged LogSavedException passes up unchanged. Any other exception is
' logged remotely once and replaced by a new LogSavedException, so callers see a single exception
' type.
Imports System.ComponentModel
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.Security
Imports Generic.ServiceComponents
Imports Generic.UtilityForms
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.RegistroDocumental.Utilidades
Imports SolteVan.EvlaRex.Seguridad
Imports WinControls


Partial Public Class FormExpedienteCode

#Region " Variables "
#End Region

#Region " Eventos "
#End Region

#Region " Constantes "
#End Region

#Region " Formularios "
    ''' <summary>
    ''' Declared WithEvents so that Handles clauses in this class can react to the document form it
    ''' holds. MostrarDocumentoDeExpediente replaces the reference on each call, so only the most
    ''' recently opened document form is watched.
    ''' </summary>
    Private WithEvents frmDocumentos As FormDocumentos
#End Region

#Region " Configuración de grids "

    ''' <summary>
    ''' Binds the expedient's "Atributos" table to the attributes grid. Rows can be edited but not
    ''' added or removed. Column 2 becomes a combo box and column 1 is hidden. The suspend and
    ''' resume pair around the setup keeps the grid from redrawing between steps.
    ''' </summary>
    Private Sub ConfiguracionGridAtributos()
        Try

            With m_frmMeFormExpediente.gridAtributos
                .SuspendLayout()
                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False

                ' The column settings below address columns by index, so they come after binding
                ' has given the grid its columns.
                .Bind(m_dSetExpediente.Tables("Atributos"))

                .SetColumnCellType(0, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(1, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(2, WinDataGrid.CellTypes.ComboBox)
                ' Each width call passes the same column twice, so it sizes one column: column 2
                ' gets 80 and column 3 gets 40.
                .SetColWidth(2, 2, 80)
                .SetColWidth(3, 3, 40)

                .SetColHidden(1, 1, True)

                .AllowDragSelectedCols = False

                ' Localises the grid to the current resource language after the layout is set,
                ' then redraws it once.
                .ChangeLanguage(ResourcesPool.Manager)
                .Refresh()
                .ResumeLayout()
            End With

        Catch eEx As LogSavedException
            ' An exception that is already logged is rethrown as is, so it is not written to the
            ' remote log a second time.
            Throw eEx
        Catch ex As Exception
            ' Any other error is logged here and turned into LogSavedException, which tells upper
            ' layers the logging is already done.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub
#End Region

#Region "Barra Progreso Fases"
    ''' <summary>
    ''' Labels the progress bar with every phase in "FasesTodas", in the current language, without
    ''' marking any step as reached. Row i of the table becomes step i. A row whose nombre_corto is
    ''' null leaves that step's text as it was.
    ''' </summary>
    Private Sub MostrarFases()
        Dim dSetFases As DataSet

        Try
            dSetFases = New DataSet()
            Dim iCont As Integer

            Dim CACHEBD As New CacheBDCliente()
            CACHEBD.DameTablaEnIdioma(dSetFases, "FasesTodas", "id_fase", ResourcesPool.ActualLanguage)

            ' The step count is set before any labels, because TextAtStep is indexed from 0 up to
            ' this count minus one.
            m_frmMeFormExpediente.WinProgressBarFases.TotalNumberOfSteps = dSetFases.Tables("FasesTodas").Rows.Count
            m_frmMeFormExpediente.WinProgressBarFases.WorkingMode = WinProgressBar.ProgressWorkingMode.Sequential
            ' With no phase rows the bar is left with zero steps and is not refreshed.
            If dSetFases.Tables("FasesTodas").Rows.Count > 0 Then
                For iCont = 0 To dSetFases.Tables("FasesTodas").Rows.Count - 1
                    If Not TypeOf dSetFases.Tables("FasesTodas").Rows(iCont).Item("nombre_corto") Is DBNull Then
                        m_frmMeFormExpediente.WinProgressBarFases.TextAtStep(iCont) = CStr(dSetFases.Tables("FasesTodas").Rows(iCont).Item("nombre_corto"))
                    End If
                Next

                m_frmMeFormExpediente.WinProgressBarFases.Refresh()
            End If

        Catch eEx As LogSavedException
            Throw eEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Runs on both success and failure, so the temporary dataset is always disposed.
            If dSetFases IsNot Nothing Then
                dSetFases.Dispose()
                dSetFases = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the bar from the catalogue of real phases in order, then lights the ones this
    ''' expedient has. A step is lit when the expedient's "Fases" table holds a row with the same
    ''' Id_Fase, and its text is bold when that row's porcentaje is 100. Example: the catalogue has
    ''' A, B and C by orden, and the expedient has B at 100 and C at 40. Step 0 stays unlit, step 1
    ''' is lit and bold, and step 2 is lit but not bold.
    ''' </summary>
    Private Sub MostrarFasesDeExpediente()
        Dim dSetFases As DataSet
        Dim dTableFasesEx As DataTable
        Dim dTableFases As DataTable
        Dim iCont As Integer

        Dim CACHEBD As CacheBDCliente

        Try
            CACHEBD = New CacheBDCliente()
            dSetFases = New DataSet()
            ' The extra arguments keep only rows with es_fase = 1 and a non-null orden, sorted by
            ' orden, so step positions follow orden rather than id.
            CACHEBD.DameTablaEnIdioma(dSetFases, "tipos_fases_edificacion", "id_fase", ResourcesPool.ActualLanguage, "(tipos_fases_edificacion.es_fase = 1 ) And (tipos_fases_edificacion.orden Is Not null) ", "tipos_fases_edificacion.orden")

            dTableFases = dSetFases.Tables(0)

            ' When the expedient dataset or its "Fases" table is absent, the bar still gets its
            ' labels, but no step is lit.
            If m_dSetExpediente IsNot Nothing AndAlso m_dSetExpediente.Tables("Fases") IsNot Nothing Then
                dTableFasesEx = m_dSetExpediente.Tables("Fases")
            Else
                dTableFasesEx = Nothing
            End If

            m_frmMeFormExpediente.WinProgressBarFases.TotalNumberOfSteps = dSetFases.Tables(0).Rows.Count
            m_frmMeFormExpediente.WinProgressBarFases.WorkingMode = WinProgressBar.ProgressWorkingMode.Sequential

            If dSetFases.Tables(0).Rows.Count > 0 Then
                For iCont = 0 To dSetFases.Tables(0).Rows.Count - 1
                    If Not TypeOf dTableFases.Rows(iCont).Item("nombre_corto") Is DBNull Then
                        ' Leading blanks are trimmed from the short name here, unlike in
                        ' MostrarFases.
                        m_frmMeFormExpediente.WinProgressBarFases.TextAtStep(iCont) = dTableFases.Rows(iCont).Item("nombre_corto").ToString().TrimStart()
                    End If

                    If Not dTableFasesEx Is Nothing Then
                        ' A fresh view is made for each step and disposed at the end of the same
                        ' pass, so filters from earlier steps do not carry over.
                        Dim dViewFaseEx As New DataView(dTableFasesEx)
                        ' The filter is built by concatenating the catalogue id read from the
                        ' qualified column name. Example: id 3 gives "Id_Fase = 3".
                        dViewFaseEx.RowFilter = "Id_Fase = " & dTableFases.Rows(iCont).Item("tipos_fases_edificacion.Id_Fase")

                        If dViewFaseEx.Count > 0 Then
                            ' Any matching row lights the step whatever its percentage. Only the
                            ' first matching row decides whether the text is bold.
                            m_frmMeFormExpediente.WinProgressBarFases.LitStep(iCont) = True

                            If dViewFaseEx.Item(0).Item("porcentaje") = 100 Then
                                m_frmMeFormExpediente.WinProgressBarFases.BoldTextAtStep(iCont) = True
                            Else
                                m_frmMeFormExpediente.WinProgressBarFases.BoldTextAtStep(iCont) = False
                            End If
                        End If

                        dViewFaseEx.Dispose()
                    End If
                Next

                m_frmMeFormExpediente.WinProgressBarFases.Refresh()
            End If
        Catch eEx As LogSavedException
            Throw eEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            If dSetFases IsNot Nothing Then
                dSetFases.Dispose()
                dSetFases = Nothing
            End If

            If CACHEBD IsNot Nothing Then
                CACHEBD = Nothing
            End If
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Creates the architect record form for the given id and hands it to the FormShow handler,
    ''' which decides how to display it.
    ''' </summary>
    Private Sub MostrarColegiado(ByVal iIdColegiado As Integer)
        Dim frmFichaArquitecto As FormFichaArquitecto
        Try
            frmFichaArquitecto = New Arquitectos.FormFichaArquitecto(iIdColegiado)
            RaiseEvent FormShow(frmFichaArquitecto, True, -1)
        Catch eEx As LogSavedException
            Throw eEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Friend so other classes in the assembly can open a document of the expedient currently
    ''' loaded in the form. The new form is kept in frmDocumentos so its events reach this class.
    ''' </summary>
    Friend Sub MostrarDocumentoDeExpediente(ByVal iIdDocumento As Integer)

        Try
            frmDocumentos = New FormDocumentos(m_frmMeFormExpediente.IdExpediente, iIdDocumento)
            RaiseEvent FormShow(frmDocumentos, True, -1)
        Catch eEx As LogSavedException
            Throw eEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Picks the record form to open from the organisation type. Only the person form and the
    ''' general organisation form also receive the expedient code. Example: type 7 opens the bank
    ''' form when TORNERA is off and the organisation form when it is on.
    ''' </summary>
    Private Sub MostrarEncargante(ByVal iIdEntidad As Integer, ByVal iIdTipoOrganismo As Integer)
        Dim frmFichaOrganismo As FormFichaOrganismo
        Dim frmFichaPersona As FormFichaPersona
        Dim frmFichaColegio As FormFichaColegio
        Dim frmFichaDelegacion As FormFichaDelegacion
        Dim frmFichaBanco As FormFichaBanco
        Dim frmFichaOficinaBanco As FormFichaOficinaBanco
        Try
            Select Case iIdTipoOrganismo
                ' -1 opens a person record. Types 5 to 8 get their own record forms only when
                ' TORNERA is off; with it on, they use the same organisation form as any
                ' other type.
                Case -1
                    frmFichaPersona = New Entidades.FormFichaPersona(iIdEntidad, m_frmMeFormExpediente.CodigoExpediente)
                    RaiseEvent FormShow(frmFichaPersona, True, -1)
                Case 5
                    If Not TORNERA Then
                        frmFichaColegio = New Entidades.FormFichaColegio(iIdEntidad)
                        RaiseEvent FormShow(frmFichaColegio, True, -1)
                    Else
                        frmFichaOrganismo = New FormFichaOrganismo(iIdEntidad, m_frmMeFormExpediente.CodigoExpediente)
                        RaiseEvent FormShow(frmFichaOrganismo, True, -1)
                    End If
                Case 6
                    If Not TORNERA Then
                        frmFichaDelegacion = New Entidades.FormFichaDelegacion(iIdEntidad)
                        RaiseEvent FormShow(frmFichaDelegacion, True, -1)
                    Else
                        frmFichaOrganismo = New FormFichaOrganismo(iIdEntidad, m_frmMeFormExpediente.CodigoExpediente)
                        RaiseEvent FormShow(frmFichaOrganismo, True, -1)
                    End If
                Case 7
                    If Not TORNERA Then
                        frmFichaBanco = New Entidades.FormFichaBanco(iIdEntidad)
                        RaiseEvent FormShow(frmFichaBanco, True, -1)
                    Else
                        frmFichaOrganismo = New FormFichaOrganismo(iIdEntidad, m_frmMeFormExpediente.CodigoExpediente)
                        RaiseEvent FormShow(frmFichaOrganismo, True, -1)
                    End If
                Case 8
                    If Not TORNERA Then
                        frmFichaOficinaBanco = New Entidades.FormFichaOficinaBanco(iIdEntidad)
                        RaiseEvent FormShow(frmFichaOficinaBanco, True, -1)
                    Else
                        frmFichaOrganismo = New FormFichaOrganismo(iIdEntidad, m_frmMeFormExpediente.CodigoExpediente)
                        RaiseEvent FormShow(frmFichaOrganismo, True, -1)
                    End If
                Case Else
                    frmFichaOrganismo = New FormFichaOrganismo(iIdEntidad, m_frmMeFormExpediente.CodigoExpediente)
                    RaiseEvent FormShow(frmFichaOrganismo, True, -1)
            End Select
        Catch eEx As LogSavedException
            Throw eEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Sets the window title and caption for a new or an existing expedient. For "existente" the
    ''' text is the localised prefix plus the code box content, and FormId becomes "Exp" followed by
    ''' the id, for example "Exp152" for id 152. Any other value of sTipo leaves the form untouched.
    ''' </summary>
    Private Sub EstablecerPropiedadesFormulario(ByVal sTipo As String)
        Try
            Select Case sTipo
                Case "nuevo"
                    m_frmMeFormExpediente.EstablecerTitulo(ResourcesPool.GetString("TextNuevoExpediente"))
                    m_frmMeFormExpediente.Text = ResourcesPool.GetString("TextNuevoExpediente")
                Case "existente"
                    m_frmMeFormExpediente.EstablecerTitulo(ResourcesPool.GetString("TextExp") & " " & Me.m_frmMeFormExpediente.WinTextBoxCodigo.Text)
                    m_frmMeFormExpediente.Text = ResourcesPool.GetString("TextExp") & " " & Me.m_frmMeFormExpediente.WinTextBoxCodigo.Text
                    m_frmMeFormExpediente.FormId = "Exp" & m_frmMeFormExpediente.IdExpediente
            End Select
        Catch eEx As LogSavedException
            Throw eEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Walks the document list by index. It turns an item red when its incidence count is not "0",
    ''' then picks its icon from the Documentos row at the same index. The list items and the table
    ''' rows must therefore be in the same order and of at least the same number. Items are only
    ''' ever turned red here and never set back.
    ''' </summary>
    Private Sub ColoreaDocumentosConIncidencias()
        Dim iColorRojizo As Color = Color.FromArgb(255, 0, 0)
        Try
            'Si el dataset contiene datos de documentos
            If m_dSetExpediente.Tables("Documentos") IsNot Nothing Then
                'Coloreamos si tienen algun problema de incidencias
                Dim i As Integer
                For i = 0 To m_frmMeFormExpediente.WinListViewDocumentos.Items.Count - 1
                    If Not TORNERA Then
                        ' The incidence count sits in a different sub-item depending on
                        ' TORNERA, so the list's column layout must match that flag.
                        If m_frmMeFormExpediente.WinListViewDocumentos.Items.Item(i).SubItems(4).Text <> "0" Then m_frmMeFormExpediente.WinListViewDocumentos.Items.Item(i).ForeColor = iColorRojizo
                    Else
                        If m_frmMeFormExpediente.WinListViewDocumentos.Items.Item(i).SubItems(5).Text <> "0" Then m_frmMeFormExpediente.WinListViewDocumentos.Items.Item(i).ForeColor = iColorRojizo
                    End If
                    ' A failure for one item, such as a missing row, a null flag or a missing
                    ' column, is swallowed. That item keeps its previous icon and the loop moves
                    ' on to the next item.
                    Try
                        'Generales
                        If m_dSetExpediente.Tables("Documentos").Rows(i).Item("Fecha_Visado") Is System.DBNull.Value Then
                            ' Icon choice while Fecha_Visado is null: a retained physical document
                            ' gets 4 if enviocompleto is 1, otherwise 3; a retained non-physical
                            ' one gets 2. A document that is not retained gets 0 or 8 when
                            ' enviocompleto is 1, otherwise 1. Example: retenido true, physical
                            ' format, enviocompleto 0 gives icon 3.
                            If CBool(m_dSetExpediente.Tables("Documentos").Rows(i).Item("retenido")) Then
                                If m_dSetExpediente.Tables("Documentos").Rows(i).Item("id_tratamiento_formato") = ComponentesDeServidor.RegistroDocumental.Constantes.TratamientoFormatoDocumento.Fisico Then
                                    ' Compared with the number 1 rather than cast to Boolean, so
                                    ' any other value, for example 2, takes the icon 3 branch.
                                    If m_dSetExpediente.Tables("Documentos").Rows(i).Item("enviocompleto") = 1 Then
                                        m_frmMeFormExpediente.WinListViewDocumentos.Items.Item(i).ImageIndex = 4 'Puesto a disposición y se ha retenido el doc (DocAdminParaUsoInterno)
                                    Else
                                        m_frmMeFormExpediente.WinListViewDocumentos.Items.Item(i).ImageIndex = 3 'Puesto a disposición y se ha retenido el doc
                                    End If
                                Else 'Un documento con administrativos PARA EL COMITENTE va como los documentos de proyecto.
                                    m_frmMeFormExpediente.WinListViewDocumentos.Items.Item(i).ImageIndex = 2 'Puesto a disposición y se ha retenido el doc
                                End If
                            Else 'Puesto a disposición pero no se ha retenido
                                If m_dSetExpediente.Tables("Documentos").Rows(i).Item("enviocompleto") = 1 Then
                                    ' Outside study mode the pending approval flag is never read,
                                    ' so image 8 can only appear when TORNERA is on.
                                    If Not TORNERA OrElse Not m_dSetExpediente.Tables("Documentos").Rows(i).Item("pendienteaprobadotecnico") Then
                                        m_frmMeFormExpediente.WinListViewDocumentos.Items.Item(i).ImageIndex = 0 'PaDisposicion.bmp
                                    Else ' Nuevo icono para los documentos pendientes de aprobar en estudio
                                        m_frmMeFormExpediente.WinListViewDocumentos.Items.Item(i).ImageIndex = 8
                                    End If
                                Else
                                    m_frmMeFormExpediente.WinListViewDocumentos.Items.Item(i).ImageIndex = 1 'Preparado.bmp
                                End If
                            End If
                        Else 'El documento ya pertenece a un expediente visado, no se comprueban más casos

                            'Indistinto si es administrativo o dac
                            If CBool(m_dSetExpediente.Tables("Documentos").Rows(i).Item("retirado")) Then
                                ' Once visado, retirado is checked before preparado, so a
                                ' withdrawn document never shows the prepared icon. With TORNERA
                                ' on, withdrawn and prepared documents both get icon 6.
                                If Not TORNERA Then ' Retirado
                                    m_frmMeFormExpediente.WinListViewDocumentos.Items.Item(i).ImageIndex = 7 'Retirado
                                Else ' Nuevo icono
                                    m_frmMeFormExpediente.WinListViewDocumentos.Items.Item(i).ImageIndex = 6
                                End If
                            ElseIf CBool(m_dSetExpediente.Tables("Documentos").Rows(i).Item("preparado")) Then
                                m_frmMeFormExpediente.WinListViewDocumentos.Items.Item(i).ImageIndex = 6 'PaDespachoRevisar
                            Else 'Puesto a disposición y ya se ha despachado
                                m_frmMeFormExpediente.WinListViewDocumentos.Items.Item(i).ImageIndex = 5 'PaDesp
                            End If
                        End If

                    Catch
                        'Si se produce algun error no se aplica el icono deseado al documento
                    End Try
                Next
            End If

        Catch eEx As LogSavedException
            Throw eEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Marks each collegiate who has pending charges. A Deuda column is added if missing, then a
    ''' row gets 1 when its ID_ENTIDAD value appears as id_entidad_destino in "conceptospendientes".
    ''' Example: ID_ENTIDAD 42 produces the filter "id_entidad_destino =42", and one match sets
    ''' Deuda to 1. The lowercase "deuda" reaches the "Deuda" column because DataTable column lookup
    ''' falls back to a case-insensitive match.
    ''' </summary>
    Private Sub ComprobarColDeudas()
        Dim iCont As Integer
        Try
            If m_dSetExpediente.Tables("Colegiados") IsNot Nothing Then
                If m_dSetExpediente.Tables("conceptospendientes") IsNot Nothing Then
                    AñadirColumnaDeuda(m_dSetExpediente.Tables("Colegiados"))
                    ' The loop bound comes from the grid's record count, not the table's row
                    ' count, so the grid must show this table's rows in the same order. A row
                    ' already at 1 stays at 1, because only AñadirColumnaDeuda writes 0, and only
                    ' when it creates the column.
                    For iCont = 0 To m_frmMeFormExpediente.dataGridColegiados.Binder.RecordCount - 1
                        If m_dSetExpediente.Tables("conceptospendientes").Select("id_entidad_destino =" & m_dSetExpediente.Tables("Colegiados").Rows(iCont).Item(ID_ENTIDAD).ToString).GetLength(0) > 0 Then
                            m_dSetExpediente.Tables("Colegiados").Rows(iCont).Item("deuda") = 1
                        End If
                    Next iCont
                End If
            End If
        Catch eEx As LogSavedException
            Throw eEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Same debt marking as ComprobarColDeudas, applied to the encargantes table and bounded by the
    ''' encargantes grid's record count.
    ''' </summary>
    Private Sub ComprobarEncDeudas()
        Dim iCont As Integer
        Try
            If m_dSetExpediente.Tables("Encargantes") IsNot Nothing Then
                If m_dSetExpediente.Tables("conceptospendientes") IsNot Nothing Then
                    AñadirColumnaDeuda(m_dSetExpediente.Tables("Encargantes"))
                    For iCont = 0 To m_frmMeFormExpediente.dataGridEncargantes.Binder.RecordCount - 1
                        If m_dSetExpediente.Tables("conceptospendientes").Select("id_entidad_destino =" & m_dSetExpediente.Tables("Encargantes").Rows(iCont).Item(ID_ENTIDAD).ToString).GetLength(0) > 0 Then
                            m_dSetExpediente.Tables("Encargantes").Rows(iCont).Item("deuda") = 1
                        End If
                    Next iCont
                End If
            End If
        Catch eEx As LogSavedException
            Throw eEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Adds an Int16 Deuda column set to 0 for every row, only if the table lacks one. On a table
    ''' that already has the column nothing changes, so existing flags are kept.
    ''' </summary>
    Private Sub AñadirColumnaDeuda(ByVal m_dTable As DataTable)
        Dim iCont As Integer
        Try
            If Not m_dTable.Columns.Contains("Deuda") Then
                m_dTable.Columns.Add("Deuda", System.Type.GetType("System.Int16"))
                ' The default is set only after Add, so rows already in the table would hold
                ' DBNull. The loop below writes 0 into each of them, and the default covers rows
                ' added later.
                m_dTable.Columns("Deuda").DefaultValue = 0
                For iCont = 0 To m_dTable.Rows.Count - 1
                    m_dTable.Rows(iCont).Item("Deuda") = 0
                Next iCont
            End If
        Catch eEx As LogSavedException
            Throw eEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Switches the form to its saved-expedient state: the panel of creation fields is disabled and
    ''' the menus that need an existing record are enabled. Menus checked against Nothing may be
    ''' absent from the form, while the others are assumed present. Menus tied to TORNERA being off
    ''' stay untouched when it is on. This routine only sets Enabled to True and never turns a menu
    ''' off.
    ''' </summary>
    Private Sub ControlesExpedienteExistente()
        Try
            m_frmMeFormExpediente.WinRoundPanel1.Enabled = False
            If m_frmMeFormExpediente.WinMenuNuevoDocumento IsNot Nothing Then m_frmMeFormExpediente.WinMenuNuevoDocumento.Enabled = True
            If m_frmMeFormExpediente.WinMenuNuevaComunicacionEncargo IsNot Nothing Then m_frmMeFormExpediente.WinMenuNuevaComunicacionEncargo.Enabled = True
            m_frmMeFormExpediente.WinMenuExpedienteEliminar.Enabled = True
            m_frmMeFormExpediente.WinMenuEditarDirecciones.Enabled = True
            m_frmMeFormExpediente.WinMenuEstructuraDocumental.Enabled = True
            If m_frmMeFormExpediente.WinMenuHistorialColegiados IsNot Nothing Then m_frmMeFormExpediente.WinMenuHistorialColegiados.Enabled = True
            If m_frmMeFormExpediente.WinMenuHistorialEncargantes IsNot Nothing Then m_frmMeFormExpediente.WinMenuHistorialEncargantes.Enabled = True
            If Not TORNERA Then m_frmMeFormExpediente.WinMenuResumenDatosTecnicos.Enabled = True
            m_frmMeFormExpediente.WinMenuRefrescar.Enabled = True
            m_frmMeFormExpediente.WinMenuExpedienteAnterior.Enabled = True
            m_frmMeFormExpediente.WinMenuExpedienteSiguiente.Enabled = True
            If Not TORNERA Then
                m_frmMeFormExpediente.WinMenuEditarIncidencias.Enabled = True
                m_frmMeFormExpediente.WinMenuEditarOrdenes.Enabled = True
                m_frmMeFormExpediente.WinMenuExpedientesSuperficies.Enabled = True
                m_frmMeFormExpediente.WinMenuExpedientesRelacionados.Enabled = True
                m_frmMeFormExpediente.WinMenuIncidenciasAntiguas.Enabled = True
                m_frmMeFormExpediente.WinMenuExpedienteAnteriorEnArchivo.Enabled = True
                m_frmMeFormExpediente.WinMenuExpedienteSiguienteEnArchivo.Enabled = True
            End If

            m_frmMeFormExpediente.WinMenuEditarDatos.Enabled = True

        Catch eEx As LogSavedException
            Throw eEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when TORNERA is off. The related-expedients menu shows its picture in red when
    ''' m_HayExpedientesRelacionados is set. Otherwise it hides the picture and uses the user's
    ''' configured label colour, converted from its string form. The menu is enabled in both cases.
    ''' </summary>
    Private Sub ColoreaExpedientesRelacionados()
        Try
            If Not TORNERA Then
                If m_HayExpedientesRelacionados Then
                    m_frmMeFormExpediente.WinMenuExpedientesRelacionados.PictureVisible = True
                    m_frmMeFormExpediente.WinMenuExpedientesRelacionados.EnabledLinkColor = Color.FromArgb(255, 0, 0)
                    m_frmMeFormExpediente.WinMenuExpedientesRelacionados.Refresh()
                Else
                    m_frmMeFormExpediente.WinMenuExpedientesRelacionados.PictureVisible = False
                    Dim sColor As String = ColoresDeUsuario.ColorMenuContextualLabel
                    m_frmMeFormExpediente.WinMenuExpedientesRelacionados.EnabledLinkColor = Utilities.ColorStringToRGB(sColor)
                    Me.m_frmMeFormExpediente.WinMenuExpedientesRelacionados.Refresh()
                End If

                m_frmMeFormExpediente.WinMenuExpedientesRelacionados.Enabled = True
            End If
        Catch eEx As LogSavedException
            Throw eEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Fills the encargante-type tree from XML kept in EstadoDeUsuario. The type table is loaded
    ''' and the XML built only while no XML is stored, Nothing included. Once stored, later calls
    ''' reuse it without reloading, so changes to the types are not seen until the stored XML is
    ''' cleared.
    ''' </summary>
    Private Sub CargarWinTreeViewTiposEncargantes()
        Try
            If EstadoDeUsuario.XMLTiposEncargantes = "" Then
                Utilidades.CargaTablaTiposEncargantes(m_dSetTipos, TIPOS_ENCARGANTES)
                EstadoDeUsuario.XMLTiposEncargantes = Utilidades.GeneraXMLTiposEncargantes(m_dSetTipos, TIPOS_ENCARGANTES)
            End If
            AsignarXMLToTreeViewTipoEncargantes(EstadoDeUsuario.XMLTiposEncargantes)
        Catch eEx As LogSavedException
            Throw eEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

End Class
