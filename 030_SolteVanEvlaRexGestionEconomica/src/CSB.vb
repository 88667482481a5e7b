Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log.Client
Imports Generic.Log
Imports Generic.ServiceComponents
Imports System.IO
Imports System.Configuration
Imports System.Text
Imports System.Windows.Forms
''' <summary>
''' Writes the bank file of transfer orders (CSB norm 34) for the payments selected in FormPago, as
''' CSB19 writes the direct debits' one: the ordering party's header records (001 to 004), two
''' records per payee (010 amount and account, 011 name) and the total record, 72 characters each.
''' Amounts go in cents, zero-padded to 12. Returns the file's path, or "-1" when the user declines
''' to overwrite an existing file.
''' </summary>
Public Class CSB
    Const SaltoLinea As String = Chr(13) + Chr(10)
    ' The padding and null helpers are the ones the direct debits' file uses.
    Private m_oFormato As New CSB19

    Public Function GenerarArchivoCSB(ByVal dsetDatosCSB As DataSet, ByVal dtFecha As Date, ByVal sEntidad As String, ByVal sOficina As String, ByVal sDC As String, ByVal sCuenta As String) As String
        Dim sCabecera As String, sCadSalida As String, rPago As DataRow, rOrdenante As DataRow
        Dim dImporteTotal As Double, iRegistros010 As Integer, iRegistros As Integer
        Dim sbFichero As New StringBuilder, sDirectorioAppFile As String, sNombreFicheroCsbTemp As String, sPathFichero As String
        Dim fileCSB As StreamWriter

        Try
            sPathFichero = -1
            sDirectorioAppFile = New CallingAssembly().Directory + "\" + "TmpCSB34.txt"
            rOrdenante = dsetDatosCSB.Tables("EntidadNombreNif").Rows(0)
            sCabecera = "0356" + m_oFormato.srellenahasta(Trim(rOrdenante("Nif")), 10) + Space(12)

            '**************** Registros del ordenante ********************
            sbFichero.Append(sCabecera + "001" + dtFecha.ToString("ddMMyy") + dtFecha.ToString("ddMMyy") + _
                m_oFormato.srellenahasta(Trim(sEntidad), 4) + m_oFormato.srellenahasta(Trim(sOficina), 4) + m_oFormato.srellenahasta(Trim(sCuenta), 10) + _
                "0" + Space(3) + m_oFormato.srellenahasta(Trim(sDC), 2) + Space(7) + SaltoLinea)
            sbFichero.Append(sCabecera + "002" + m_oFormato.srellenahasta(Trim(rOrdenante("Nombre")), 36) + Space(7) + SaltoLinea)
            iRegistros = 2
            ' The address records go only when the entity has an address.
            If Not dsetDatosCSB.Tables("EntidadDirecciones") Is Nothing AndAlso dsetDatosCSB.Tables("EntidadDirecciones").Rows.Count > 0 Then
                With dsetDatosCSB.Tables("EntidadDirecciones").Rows(0)
                    sbFichero.Append(sCabecera + "003" + m_oFormato.srellenahasta(Trim(m_oFormato.vnull(.Item("Calle"))), 36) + Space(7) + SaltoLinea)
                    sbFichero.Append(sCabecera + "004" + m_oFormato.srellenahasta(Trim(m_oFormato.vnull(.Item("Cp")) & " " & m_oFormato.vnull(.Item("Municipio"))), 36) + Space(7) + SaltoLinea)
                End With
                iRegistros = 4
            End If

            '**************** Registros de beneficiario ********************
            For Each rPago In dsetDatosCSB.Tables("Transferencias").Rows
                sCadSalida = "0656" + m_oFormato.srellenahasta(Trim(rOrdenante("Nif")), 10) + m_oFormato.srellenahasta(Trim(m_oFormato.vnull(rPago("Nif_Colegiado"))), 12)
                ' Amount in cents, e.g. 12.5 is written as 000000001250.
                sbFichero.Append(sCadSalida + "010" + CStr(CLng(Utilities.Round(CDbl(rPago("Importe")), 2) * 100)).PadLeft(12, "0"c) + _
                    m_oFormato.srellenahasta(Trim(rPago("Codigo_Banco")), 4) + m_oFormato.srellenahasta(Trim(rPago("Codigo_Oficina")), 4) + _
                    m_oFormato.srellenahasta(Trim(rPago("Cuenta")), 10) + "1" + "9" + Space(2) + _
                    m_oFormato.srellenahasta(Trim(m_oFormato.vnull(rPago("Digito_Control"))), 2) + Space(7) + SaltoLinea)
                sbFichero.Append(sCadSalida + "011" + m_oFormato.srellenahasta(Trim(rPago("Nombre")), 36) + Space(7) + SaltoLinea)
                iRegistros010 = iRegistros010 + 1
                iRegistros = iRegistros + 2
                dImporteTotal = dImporteTotal + Utilities.Round(CDbl(rPago("Importe")), 2)
            Next

            '**************** Registro de totales ********************
            ' The count of all records includes this one.
            sbFichero.Append("0856" + m_oFormato.srellenahasta(Trim(rOrdenante("Nif")), 10) + Space(15) + _
                CStr(CLng(Utilities.Round(dImporteTotal, 2) * 100)).PadLeft(12, "0"c) + _
                m_oFormato.srellenahasta(CStr(iRegistros010), 8, "D", True) + m_oFormato.srellenahasta(CStr(iRegistros + 1), 10, "D", True) + Space(13) + SaltoLinea)

            ' As on the debit lines, only uppercase Ñ and accented vowels are mapped.
            sCadSalida = sbFichero.ToString().Replace("Ñ", "N").Replace("Á", "A").Replace("É", "E").Replace("Í", "I").Replace("Ó", "O").Replace("Ú", "U")
            fileCSB = New StreamWriter(sDirectorioAppFile, False)
            fileCSB.Write(sCadSalida)
            fileCSB.Close()

            sNombreFicheroCsbTemp = ConfigurationSettings.AppSettings("PATHFicheroCSB") + "\" + "CSB34_" + dtFecha.ToString("yy_dd-MM") + ConfigurationSettings.AppSettings("ExtensionFicheroCSB")
            If File.Exists(sNombreFicheroCsbTemp) Then
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageExisteFicheroCSB"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                    File.Delete(sNombreFicheroCsbTemp)
                    File.Copy(sDirectorioAppFile, sNombreFicheroCsbTemp)
                    sPathFichero = sNombreFicheroCsbTemp
                End If
            Else
                File.Copy(sDirectorioAppFile, sNombreFicheroCsbTemp)
                sPathFichero = sNombreFicheroCsbTemp
            End If
            File.Delete(sDirectorioAppFile)

            Return sPathFichero

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
End Class
