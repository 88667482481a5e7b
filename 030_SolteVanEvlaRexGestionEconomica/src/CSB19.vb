' Builds a fixed-width bank remittance text file from a DataSet and returns the path where it was
' saved. GenerarArchivoCSB writes two header records from the "EntidadNombreNif" table, one 5680
' record per row of "Domiciliaciones", and then two total records. All of these go into one
' StringBuilder, which is written to a temporary file beside the calling assembly. That file is
' copied to the folder named by the PATHFicheroCSB setting, under a name built by
' sNombreFicheroCSB, and the user is asked before an existing file is replaced. Every field is cut
' or padded to its width by srellenahasta, and vnull turns a missing control digit into an empty
' string.
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log.Client
Imports Generic.Log
Imports Generic.ServiceComponents
Imports System.IO
Imports System.Configuration
Imports System.Text
Imports System.Windows.Forms
Public Class CSB19
    ''' <summary>
    ''' Identifier written into every record after the first; the first record takes the Nif from
    ''' the dataset instead.
    ''' </summary>
    Const sNIFEmpresa As String = "Q0000000A"
    ''' <summary>
    ''' Each record ends with CR LF.
    ''' </summary>
    Const SaltoLinea As String = Chr(13) + Chr(10)

    Public Function GenerarArchivoCSB(ByVal dsetDatosCSB As DataSet, ByVal dtFecha As Date, ByVal sEntidad As String, ByVal sOficina As String, ByVal sDC As String, ByVal sCuenta As String, _
                                      ByVal iContadorAnualCSb As Integer) As String
        Dim sCadSalida As String, iCont As Integer, dImporteTotal As Double, rCobrador As DataRow, iNumeroRegistros As Integer, _
            i As Integer, sNombreFicheroCsbTemp As String, sDirectorioAppFile As String, sfileCSB As String
        Dim oCallingAssembly As CallingAssembly, fileCSB As StreamWriter, sPathFichero As String
        Dim sCabecera As System.Text.StringBuilder

        Try
            ' The string "-1" is returned when the user refuses to overwrite an existing file, so
            ' it starts as the "not saved" result.
            sPathFichero = -1
            sfileCSB = "TmpCSB19.txt"
            oCallingAssembly = New CallingAssembly()
            sDirectorioAppFile = oCallingAssembly.Directory + "\" + sfileCSB
            ' False means a leftover temporary file from an earlier run is overwritten rather than
            ' appended to.
            fileCSB = New StreamWriter(sDirectorioAppFile, False)
            sCabecera = New System.Text.StringBuilder

            '**************** Registro de presentación de acreedor ********************
            sCadSalida = "5180"

            ' The Nif is appended without padding, so this field's width follows the stored value.
            sCadSalida = sCadSalida & dsetDatosCSB.Tables("EntidadNombreNif").Rows(0)("Nif") & "100"

            ' The date is written as ddMMyy, followed by six blanks.
            sCadSalida = sCadSalida + srellenahasta(dtFecha.ToString("ddMMyy"), 6) + Space(6)

            ' Name cut or padded to 40 characters, then 20 blanks. Only row 0 of this table is
            ' read, so it must have at least one row.
            sCadSalida = sCadSalida + srellenahasta(dsetDatosCSB.Tables("EntidadNombreNif").Rows(0)("Nombre"), 40) + Space(20)
            ' Entity and office are trimmed before being fitted to four characters each.
            sCadSalida = sCadSalida + srellenahasta(Trim(sEntidad), 4) + srellenahasta(Trim(sOficina), 4)

            sCadSalida = sCadSalida + SaltoLinea

            sCabecera.Append(sCadSalida)
            '**************************************************************************

            sCadSalida = "5380"
            sCadSalida = sCadSalida + sNIFEmpresa + "100"
            ' The same ddMMyy date fills two consecutive six-character fields.
            sCadSalida = sCadSalida + srellenahasta(dtFecha.ToString("ddMMyy"), 6) + srellenahasta(dtFecha.ToString("ddMMyy"), 6)
            sCadSalida = sCadSalida + srellenahasta(dsetDatosCSB.Tables("EntidadNombreNif").Rows(0)("Nombre"), 40)
            ' Account block: entity 4, office 4, control digit 2, account 10, then eight blanks
            ' and the literal "01".
            sCadSalida = sCadSalida + srellenahasta(sEntidad, 4) + "" + srellenahasta(sOficina, 4) + "" + _
               srellenahasta(sDC, 2) + "" + srellenahasta(sCuenta, 10) + _
               Space(8) + "01"
            sCadSalida = sCadSalida + SaltoLinea
            sCabecera.Append(sCadSalida)
            ' ********************************************

            iNumeroRegistros = 1
            iCont = 0
            dImporteTotal = 0

            ' One detail record per row, in row order; an empty table yields only headers and
            ' totals with zero counts and amount.
            With dsetDatosCSB.Tables("Domiciliaciones")
                For i = 0 To .Rows.Count - 1
                    rCobrador = .Rows(i)
                    sCadSalida = "5680" + srellenahasta(sNIFEmpresa, 9) + "100"

                    sCadSalida = sCadSalida + srellenahasta(rCobrador("id_colegiado"), 12) + _
                        srellenahasta(Trim(rCobrador("Nombre")), 40)


                    ' The control digit goes through vnull, so a DBNull value becomes two blanks
                    ' instead of failing the conversion.
                    sCadSalida = sCadSalida + srellenahasta(Trim(rCobrador("codigo_banco")), 4) + "" + srellenahasta(Trim(rCobrador("codigo_Oficina")), 4) + "" + _
                        srellenahasta(Trim(vnull(rCobrador("digito_control"))), 2) + "" + srellenahasta(Trim(rCobrador("cuenta")), 10)

                    ' Amount in cents, zero-padded on the left to ten digits. For example, 12.5
                    ' becomes 1250 and then "0000001250".
                    sCadSalida = sCadSalida + srellenahasta(CStr(CLng(Utilities.Round(CDbl(rCobrador("Importe")), 2) * 100)), 10, "D", True)

                    ' Sequence number right-aligned in 16 characters, padded with spaces rather
                    ' than zeros.
                    sCadSalida = sCadSalida + srellenahasta(CStr(iNumeroRegistros), 16, "D")

                    ' Reference text "Exp:<code> Fac:<number>", trimmed and fitted to 40
                    ' characters.
                    sCadSalida = sCadSalida + srellenahasta(Trim("Exp:" + rCobrador("Documento_Codigo").ToString() + " Fac:" & rCobrador("Factura_Num")), 40)

                    sCadSalida = sCadSalida + SaltoLinea

                    ' Only uppercase Ñ and acute vowels are replaced, and only in detail records;
                    ' header and total records are written as they are.
                    sCadSalida = sCadSalida.Replace("Ñ", "N")
                    sCadSalida = sCadSalida.ToString.Replace("Á", "A")
                    sCadSalida = sCadSalida.ToString.Replace("É", "E")
                    sCadSalida = sCadSalida.ToString.Replace("Í", "I")
                    sCadSalida = sCadSalida.ToString.Replace("Ó", "O")
                    sCadSalida = sCadSalida.ToString.Replace("Ú", "U")
                    sCabecera.Append(sCadSalida)

                    iNumeroRegistros = iNumeroRegistros + 1
                    iCont = iCont + 1
                    ' The running total adds the same rounded values used in each detail record,
                    ' so the totals agree with the sum of the details.
                    dImporteTotal = dImporteTotal + Utilities.Round(CDbl(rCobrador("Importe")), 2)

                Next
            End With

            sCadSalida = "5880"
            sCadSalida = sCadSalida + sNIFEmpresa + "100"
            sCadSalida = sCadSalida + Space(72)
            ' The sum of all amounts in cents, written the same way as the per-row amount.
            sCadSalida = sCadSalida + srellenahasta(CStr(CLng(Utilities.Round(dImporteTotal, 2) * 100)), 10, "D", True)
            sCadSalida = sCadSalida + Space(6)  ' Fecha recibos
            ' The first number is the detail count and the second is that count plus two. With
            ' three rows, the fields read 0000000003 and 0000000005.
            sCadSalida = sCadSalida + srellenahasta(CStr((iNumeroRegistros - 1)), 10, "D", True) + _
                srellenahasta(CStr((iNumeroRegistros - 1) + 2), 10, "D", True)

            sCadSalida = sCadSalida + SaltoLinea
            sCabecera.Append(sCadSalida)

            ' Registro de orden
            sCadSalida = "5980"
            sCadSalida = sCadSalida + sNIFEmpresa + "100"
            sCadSalida = sCadSalida + Space(52)
            ' Literal 1 written as "0001".
            sCadSalida = sCadSalida + srellenahasta("1", 4, "D", True)
            sCadSalida = sCadSalida + Space(16)
            sCadSalida = sCadSalida + srellenahasta(CStr(CLng(Utilities.Round(dImporteTotal, 2) * 100)), 10, "D", True)
            sCadSalida = sCadSalida + Space(6)
            ' Same detail count, but the second number adds four. With three rows, the fields read
            ' 0000000003 and 0000000007.
            sCadSalida = sCadSalida + srellenahasta(CStr((iNumeroRegistros - 1)), 10, "D", True) + _
                srellenahasta(CStr((iNumeroRegistros - 1) + 4), 10, "D", True)

            sCadSalida = sCadSalida + SaltoLinea
            sCabecera.Append(sCadSalida)

            ' Generar fichero CSB19
            fileCSB.Write(sCabecera.ToString())
            fileCSB.Flush()
            fileCSB.Close()

            ' Final location is the configured folder plus a name built from the date and the
            ' yearly counter.
            sNombreFicheroCsbTemp = ConfigurationSettings.AppSettings("PATHFicheroCSB") + "\" + sNombreFicheroCSB(dtFecha, iContadorAnualCSb)

            If File.Exists(sNombreFicheroCsbTemp) Then
                ' When the user answers No, the existing file is left alone and "-1" is returned,
                ' though the temporary file is still deleted below.
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageExisteFicheroCSB"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                    File.Delete(sNombreFicheroCsbTemp)
                    File.Copy(sDirectorioAppFile, sNombreFicheroCsbTemp)
                    sPathFichero = sNombreFicheroCsbTemp
                Else
                    sPathFichero = -1
                End If
            Else
                File.Copy(sDirectorioAppFile, sNombreFicheroCsbTemp)
                sPathFichero = sNombreFicheroCsbTemp
            End If

            ' The temporary copy is removed on both successful paths, so only the configured file
            ' remains.
            File.Delete(sDirectorioAppFile)

            Return sPathFichero

        Catch ex As LogSavedException
            ' Already-logged errors pass through unchanged so they are not logged twice.
            Throw ex
        Catch ex As Exception
            ' Any other error is sent to the remote log and replaced by a LogSavedException, which
            ' callers receive in its place.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Closes the writer if an exception happened before it was closed in the Try block.
            If Not fileCSB Is Nothing Then fileCSB.Close()
            fileCSB = Nothing
            sCabecera = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The input is first cut to nlong, so the padding count is never negative. Zero padding
    ''' prepends only ten zeros, and the callers here zero-pad to widths of at most ten.
    ''' </summary>
    Public Function srellenahasta(ByVal scadena As String, ByVal nlong As Integer, ByVal stipoalign As Object, ByVal rellenarconceros As Boolean) As String
        '*****************************************************************************************************************************
        '   [Descripción]   Rellena una cadena hasta una longitud dada.El tipoalign nos dice si la cadena que se está rellenando se 
        '       desea justificada a la izquierda(I) o a la derecha(D).
        '   [Parámetros]    
        '   -scadena:   Cadena de caracteres a rellenar
        '   -nlong: Longitud a la que se rellena la cadena
        '   -stipoalign:    Cadena que especifica el tipo de relleno (si no se especifica se toma 'I').Los valores posibles son:
        '       'I' -> Justificar la cadena a la izquierda y rellenarla a derechas con espacios
        '       'D' -> Justificar la cadena a la derecha y rellenarla a la izquierda con espacios o con ceros
        '   -rellenarconceros:  Si es True, con 'D' el caracter de relleno será un cero
        '                       Si es False, el caracter de relleno será un espacio en blanco
        '   [Retorno]
        '       Cadena de caracteres rellena
        '*****************************************************************************************************************************

        Dim tmpstring As String, tiponormalizada As String
        ' A missing alignment defaults to "I", which means left-aligned and padded with spaces.
        If stipoalign Is Nothing Then
            tiponormalizada = "I"
        Else
            tiponormalizada = stipoalign
        End If

        scadena = Left(scadena, nlong)

        Select Case tiponormalizada
            'Si el tipo de alineamiento es 'D'
            Case "D"
                If Not rellenarconceros Then
                    'Si el usuario no quiere rellenarcon cero rellenaremos con espacios a la izquierda
                    tmpstring = Space(nlong - Len(scadena)) + scadena
                Else
                    'Si el usuario quiere que se rellene con cero rellenaremos con cero a la izquierda
                    tmpstring = Right("0000000000" + scadena, nlong)
                End If
                'Si el tipo de alineamiento es 'I' rellenaremos una cadena de espacios a la derecha
            Case "I"
                tmpstring = scadena + Space(nlong - Len(scadena))
            ' Any alignment other than "I" or "D" leaves tmpstring unset, so Nothing is returned.
            Case Else
                'No haremos nada de ningún tipo si se especifica que no queremos hacerlo.
        End Select

        Return tmpstring
    End Function

    Public Function srellenahasta(ByVal scadena As String, ByVal nlong As Integer, ByVal stipoalign As Object) As String
        Return (srellenahasta(scadena, nlong, stipoalign, False))
    End Function
    Public Function srellenahasta(ByVal scadena As String, ByVal nlong As Integer) As String
        Return (srellenahasta(scadena, nlong, Nothing, False))
    End Function

    ''' <summary>
    ''' Returns "" for Nothing or DBNull and returns any other value unchanged.
    ''' </summary>
    Public Function vnull(ByVal valor As Object) As Object
        If valor Is Nothing OrElse IsDBNull(valor) Then
            Return ""
        Else
            Return valor
        End If
    End Function

    Private Function sNombreFicheroCSB(ByVal dtFecha As Date, ByVal iContadorAnualCsb As Integer) As String
        Dim snumero As String, sCadenaNombreFichero As String
        Try
            ' Componer número de envío
            snumero = iContadorAnualCsb.ToString
            ' Left-pads the counter to at least three digits, so 7 becomes "007"; numbers of four
            ' or more digits are kept as they are.
            While snumero.Length < 3
                snumero = "0" + snumero
            End While
            ' Name pattern is yy_NNN_dd-MM followed by the extension from the ExtensionFicheroCSB
            ' setting.
            sCadenaNombreFichero = dtFecha.ToString("yy") + "_" + snumero.ToString() + "_" + _
                 dtFecha.ToString("dd-MM") + ConfigurationSettings.AppSettings("ExtensionFicheroCSB")

            Return sCadenaNombreFichero
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
End Class
