Imports System.Configuration
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Resources

''' <summary>
''' Code side of FormVisorNavHistorico, the history of the documents registered in Navision: it lists
''' those that pass the screen's filters (Navision.DameHistorico, within the user's delegation) and shows
''' or prints the PDF of the current one.
''' </summary>
Public Class FormVisorNavHistoricoCode

    ''' <summary>The columns of Navision.DameHistorico's table, in its order (grid column = value + 1).</summary>
    Private Enum iColumnsHistorico
        Documento = 0
        Colegiado = 1
        Cliente = 2
        Fecha = 3
        Importe = 4
        pdf = 5
    End Enum

    Private Const FORMATO_GRID_CELDA_MONETARIA As String = "#,##0.00 €"

    Private m_oForm As FormVisorNavHistorico
    Private m_dTableHistorico As DataTable
    Private m_iIdDelegacion As Integer
    Private m_bCargado As Boolean

    Public Sub New(ByVal frmForm As FormVisorNavHistorico)
        m_oForm = frmForm
    End Sub

    ''' <summary>Fills the document types (Navision.TiposDoc, none chosen) and lists the history up to today.</summary>
    Friend Sub Form_Load()
        Try
            Dim dTableTipos As New DataTable("Tipos")
            dTableTipos.Columns.Add("Id", GetType(Integer))
            dTableTipos.Columns.Add("Nombre", GetType(String))
            For Each iTipo As ComponentesDeServidor.GestionEconomica.Navision.TiposDoc In [Enum].GetValues(GetType(ComponentesDeServidor.GestionEconomica.Navision.TiposDoc))
                dTableTipos.Rows.Add(CInt(iTipo), iTipo.ToString())
            Next
            m_oForm.combotipo.DataSource = dTableTipos
            m_oForm.combotipo.DisplayMember = "Nombre"
            m_oForm.combotipo.ValueMember = "Id"
            m_oForm.combotipo.SelectedIndex = -1
            m_oForm.textboxregistros.ChangeDisplayMode(Gui.DisplayModes.View)
            ' The history opens up to today, from any date.
            m_oForm.dtFechaInicial.Checked = False
            m_oForm.dtFechaFinal.Value = Date.Today

            ValidarDelegacion()
            Refrescar()
            m_bCargado = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The user's delegation code, or 0 when it is the digital delegation (setting CodDelegacionDigital);
    ''' the search is made within it.
    ''' </summary>
    Friend Function ValidarDelegacion() As Integer
        Try
            m_iIdDelegacion = EstadoDeUsuario.CodigoDelegacion
            If EstadoDeUsuario.CodigoDelegacion.ToString() = ConfigurationManager.AppSettings.Get("CodDelegacionDigital") Then m_iIdDelegacion = 0
            Return m_iIdDelegacion
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>Lists the registered documents that pass the filters and shows how many there are.</summary>
    Friend Sub Refrescar()
        Try
            m_oForm.Cursor = Cursors.WaitCursor
            Dim sdtFechaInicial As String
            If m_oForm.dtFechaInicial.Checked Then sdtFechaInicial = m_oForm.dtFechaInicial.Value.ToShortDateString
            Dim sdtFechaFinal As String
            If m_oForm.dtFechaFinal.Checked Then sdtFechaFinal = m_oForm.dtFechaFinal.Value.ToShortDateString
            Dim iTipo As Integer = -1
            If Not m_oForm.combotipo.SelectedValue Is Nothing Then iTipo = CInt(m_oForm.combotipo.SelectedValue)

            m_dTableHistorico = New ComponentesDeServidor.GestionEconomica.Navision().DameHistorico(m_oForm.textboxNumLiquidacion.Text, m_oForm.textboxColegiado.Text, _
                                    sdtFechaInicial, sdtFechaFinal, m_oForm.textboxExpediente.Text, m_oForm.textboxDocumento.Text, iTipo, m_iIdDelegacion.ToString()).Tables("Historico")
            With m_oForm.gridHistorico
                .EnableAddNew = False
                .EnableEdit = False
                .EnableRemove = False
                .Bind(m_dTableHistorico)
                .ChangeDisplayMode(Gui.DisplayModes.View)
                .Binder.InternalColumns(iColumnsHistorico.Importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
                .SetColHidden(iColumnsHistorico.pdf + 1, iColumnsHistorico.pdf + 1, True)
            End With
            m_oForm.textboxregistros.Text = CStr(m_dTableHistorico.Rows.Count)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_oForm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>A chosen document type searches again (not while the screen loads).</summary>
    Friend Sub combotipo_SelectedValueChanged()
        If m_bCargado Then Refrescar()
    End Sub

    ''' <summary>
    ''' The PDF of the current document (the first one when none is current), from Navision's file
    ''' store into the temporary folder (setting CarpetaTemporales): printed (one copy, pdfp.exe) or shown.
    ''' </summary>
    Friend Sub Imprimir(ByVal bImpresora As Boolean)
        Try
            If m_dTableHistorico Is Nothing OrElse m_dTableHistorico.Rows.Count = 0 Then Return
            Dim iFila As Integer = m_oForm.gridHistorico.CurrentCell.RowIndex
            If iFila < 1 OrElse iFila > m_dTableHistorico.Rows.Count Then iFila = 1
            Dim sPdf As String = Convert.ToString(m_dTableHistorico.Rows(iFila - 1)(iColumnsHistorico.pdf))

            m_oForm.Cursor = Cursors.WaitCursor
            Dim arrayPDF() As Byte = New ComponentesDeServidor.GestionEconomica.Navision().DamePdfDeDocumento(sPdf)
            If arrayPDF Is Nothing Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextImprimirLiquidacionError") & "  " & sPdf)
                Return
            End If
            Dim sCarpeta As String = IO.Path.Combine(Application.StartupPath, ConfigurationManager.AppSettings.Get("CarpetaTemporales"))
            Dim sRutaFichero As String = IO.Path.Combine(sCarpeta, IO.Path.GetFileName(sPdf.Replace("\"c, "/"c)))
            If Not IO.Directory.Exists(sCarpeta) Then IO.Directory.CreateDirectory(sCarpeta)
            If IO.File.Exists(sRutaFichero) Then IO.File.Delete(sRutaFichero)
            Generic.ServiceComponents.IOUtils.CreateFile(arrayPDF, sRutaFichero)
            If bImpresora Then
                Generic.ServiceComponents.Utilities.ExecuteCommandLineApp("""" & Application.StartupPath & "\pdfp.exe"" -c 1 """ & sRutaFichero & """", False, False)
            Else
                Generic.ServiceComponents.IOUtils.StartFile(sRutaFichero)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_oForm.Cursor = Cursors.Default
        End Try
    End Sub

    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        m_oForm.Text = ResourcesPool.GetString("TextHistorico") & " " & ResourcesPool.GetString("TextNavision")
    End Sub

End Class
