' Builds the printable lines for two reports: a transfers list, and a direct-debit report made of
' a header, a count and a place-and-date line. Each step fills the shared line settings through
' ConfiguracionLinea and then appends a LineaPintableInformesImpresion to m_oLinea built from
' AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes and AJustify. Because those arrays are
' read right after the call, each ConfiguracionLinea must stay directly before its m_oLinea.Add.
' Lines print in the order they are added. Every method uses the same error pattern: an exception
' that is already logged passes through, and any other is logged remotely and replaced by a new
' LogSavedException.
Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports System.Drawing

Partial Public Class ContenidoInformesImpresion

#Region " Atributos privados "

    'Variables que indican posicion x e y del último objeto insertado en m_oLinea

    ' Propiedades de cada objeto de la línea

    'Image
#End Region

#Region " Constantes privadas "

    'Fuentes

    'Coordenada y del margen superior de los informes
    'Longitud máxima del nombre del cliente en transferencias

    Private Const OFICINA_DESCONOCIDA As String = "DESCONOCIDA"
    ''' <summary>
    ''' Marker values stored in the banco and oficina columns; Transferencias prints an empty name
    ''' in their place.
    ''' </summary>
    Private Const BANCO_DESCONOCIDO As String = "DESCONOCIDO"

    ''' <summary>
    ''' Resource key for the bank column heading of the transfers report.
    ''' </summary>
    Private Const TEXT_BANCO As String = "TextBanco"

#End Region

#Region " Métodos privados de COMMON "
    ''' <summary>
    ''' Adds the transfers table from m_dSetInforme: a bold heading row, one row per transfer, an
    ''' underline row and a total row. If the table has no rows, nothing is added, not even the
    ''' heading or the total.
    ''' </summary>
    Private Sub Transferencias()

        Try
            Dim t_Transferencia As DataTable = m_dSetInforme.Tables("Transferencias")
            ' Starts at 0, the Double default, and sums the rounded, sign-flipped amounts of all
            ' rows.
            Dim dSuma As Double
            Dim i As Integer

            If t_Transferencia.Rows.Count > 0 Then

                'El rótulo de la columna "Colegiado" se tomará del archivo de recursos
                ConfiguracionLinea( _
                                    New Object() {Generic.Resources.ResourcesPool.GetString(TEXT_COLEGIADO), "Cuenta", "D.C.", Generic.Resources.ResourcesPool.GetString(TEXT_BANCO), Generic.Resources.ResourcesPool.GetString(TEXT_IMPORTE)}, _
                                    New Object() {57, 18, 8, 77, POSICIONY_INICIAL}, _
                                    New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, _
                                    New Object() {8, 8, 8, 8, 8}, _
                                    New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT}, _
                                    New Object() {ContenidoInformesImpresion.EJustify.Left, ContenidoInformesImpresion.EJustify.Left, ContenidoInformesImpresion.EJustify.Left, ContenidoInformesImpresion.EJustify.Left, ContenidoInformesImpresion.EJustify.Right} _
                                )

                ' The heading row goes in before the loop, so it always comes before the data
                ' rows.
                m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                For i = 0 To t_Transferencia.Rows.Count - 1

                    Dim sBanco As String
                    Dim sOficina As String
                    Dim sCodigoBanco As String
                    Dim sCodigoOficina As String
                    Dim sCuenta As String
                    Dim sDigitoControl As String

                    ' Each field starts empty, so a DBNull column or an unknown-bank marker prints
                    ' as blank text.
                    sBanco = ""
                    sOficina = ""
                    sCodigoBanco = ""
                    sCodigoOficina = ""
                    sCuenta = ""
                    sDigitoControl = ""

                    If Not t_Transferencia.Rows(i).Item("banco") Is DBNull.Value Then
                        ' Late-bound comparison with the marker; when it matches, sBanco stays
                        ' empty and only the codes are printed.
                        If Not t_Transferencia.Rows(i).Item("banco") = BANCO_DESCONOCIDO Then
                            sBanco = CType(t_Transferencia.Rows(i).Item("banco"), String)
                        End If
                    End If

                    If Not t_Transferencia.Rows(i).Item("oficina") Is DBNull.Value Then
                        If Not t_Transferencia.Rows(i).Item("oficina") = OFICINA_DESCONOCIDA Then
                            sOficina = CType(t_Transferencia.Rows(i).Item("oficina"), String)
                        End If
                    End If

                    If Not t_Transferencia.Rows(i).Item("codigo_banco") Is DBNull.Value Then
                        sCodigoBanco = CType(t_Transferencia.Rows(i).Item("codigo_Banco"), String)
                    End If

                    If Not t_Transferencia.Rows(i).Item("codigo_oficina") Is DBNull.Value Then
                        sCodigoOficina = CType(t_Transferencia.Rows(i).Item("codigo_oficina"), String)
                    End If

                    If Not t_Transferencia.Rows(i).Item("Cuenta") Is DBNull.Value Then
                        sCuenta = CType(t_Transferencia.Rows(i).Item("cuenta"), String)
                    End If

                    If Not t_Transferencia.Rows(i).Item("digito_control") Is DBNull.Value Then
                        sDigitoControl = CType(t_Transferencia.Rows(i).Item("digito_Control"), String)
                    End If

                    ' The bank cell joins codes and names as
                    ' "codigo_banco/codigo_oficina:banco,oficina". For example, codes 0049 and
                    ' 1234 with an unknown bank and office CENTRO give "0049/1234:,CENTRO". Nombre
                    ' has no DBNull check before the cast and is shown in upper case.
                    ConfiguracionLinea( _
                                        New Object() { _
                                            CType(t_Transferencia.Rows(i).Item("Nombre"), String).ToUpper, _
                                            sCuenta, _
                                            sDigitoControl, _
                                            sCodigoBanco & "/" & _
                                            sCodigoOficina & ":" & _
                                            sBanco & "," & _
                                            sOficina, _
                                            Utilities.Round((-1) * t_Transferencia.Rows(i).Item("importe"), 2, "C")}, _
                                        New Object() {57, 18, 8, 77, POSICIONY_INICIAL}, _
                                        New Object() {FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular}, _
                                        New Object() {8, 8, 8, 8, 8}, _
                                        New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT}, _
                                        New Object() {EJustify.Left, EJustify.Left, EJustify.Left, EJustify.Left, EJustify.Right} _
                                    )

                    m_oLinea.Add(New LineaPintableInformesImpresion(-8, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                    ' The total is summed from the same negated amounts rounded to 2 decimals,
                    ' without the "C" argument, so it stays numeric. For example, importes of -50
                    ' and -25.5 give dSuma = 75.5.
                    dSuma = dSuma + Utilities.Round((-1) * t_Transferencia.Rows(i).Item("Importe"), 2)

                Next

                ' Underline row: three empty cells, then a run of underscores above the amount
                ' column of the total row that follows.
                ConfiguracionLinea( _
                                        New Object() {"", "", "", "_________________"}, _
                                        New Object() {55, POSICIONY_INICIAL, 80, LONGITUD_MAXIMA_CLIENTE}, _
                                        New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Regular}, _
                                        New Object() {8, 8, 10, 7}, _
                                        New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT}, _
                                        New Object() {EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right} _
                            )

                m_oLinea.Add(New LineaPintableInformesImpresion(-6, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                'Fila del total
                ConfiguracionLinea( _
                                        New Object() {"", "", Generic.Resources.ResourcesPool.GetString(TEXT_TOTAL) & ": ", Utilities.Round(dSuma, 2, "C")}, _
                                        New Object() {55, POSICIONY_INICIAL, 80, LONGITUD_MAXIMA_CLIENTE}, _
                                        New Object() {FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular}, _
                                        New Object() {8, 8, 9, 9}, _
                                        New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT}, _
                                        New Object() {EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right} _
                            )

                ' The total is formatted once more with Round(..., "C"), as each row amount is.
                m_oLinea.Add(New LineaPintableInformesImpresion(0, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))


            End If

            ' Only drops the local reference; the table remains in m_dSetInforme.
            t_Transferencia = Nothing

        Catch ex As Generic.Log.LogSavedException
            ' Already logged further down, so it is passed on unchanged to avoid logging it twice.
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            ' The original exception is recorded only in the remote log; callers receive a bare
            ' LogSavedException.
            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Carga los datos del informe de domiciliaciones en el objeto DataSet que
    ''' gestiona al contenido.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetContenidoDomiciliaciones()
        ' The order sets the layout: the header resets iPosicionX and iPosicionY and loads the
        ' logo, so it must run first; the place-and-date line is added last.
        Try
            'Encabezado
            DomiciliacionesEncabezado()
            'Totales
            DomiciliacionesContador()
            ' The debit rows come after the count line "Num. Dom.:n".
            Domiciliaciones()

            DomiciliacionesLugarFecha()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' No value is ever assigned to the function result, so it returns Nothing;
    ''' SetContenidoDomiciliaciones discards it.
    ''' </summary>
    Private Function DomiciliacionesEncabezado() As Object
        Try
            Dim sColegio As String
            Dim sDelegacion As String
            Dim sDireccion As String
            Dim sNif As String
            Dim ColegioPItem As LineaPintableInformesImpresion


            ' Reads Rows(0) with no row-count check, so an empty Colegio or Delegacion table
            ' raises an exception that ends in the logging catch.
            sColegio = CType(m_dSetInforme.Tables("Colegio").Rows(0).Item("nombre"), String)
            sDelegacion = CType(m_dSetInforme.Tables("Delegacion").Rows(0).Item("nombre"), String)
            sNif = CType(m_dSetInforme.Tables("Delegacion").Rows(0).Item("nif"), String)

            ' Without an address row, sDireccion stays Nothing and the address cell prints empty.
            ' Otherwise it reads like "Mayor 1, 28001 Madrid ", with a trailing space.
            If m_dSetInforme.Tables("DireccionDelegacion").Rows.Count > 0 Then
                sDireccion = m_dSetInforme.Tables("DireccionDelegacion").Rows(0).Item("calle") & ", " & _
                                         m_dSetInforme.Tables("DireccionDelegacion").Rows(0).Item("CP") & " " & _
                                         m_dSetInforme.Tables("DireccionDelegacion").Rows(0).Item("municipio") & " "

            End If

            'Coordenadas X e Y de la primera línea
            iPosicionX = POSICIONX_INICIAL
            ' Resets the drawing position, so any lines added before this method are laid out from
            ' the same starting point.
            iPosicionY = POSICIONY_INICIAL

            'Imagen
            m_oImage = Image.FromFile(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaImagenFacturasLogoTortafen"))

            ' Fixed position and size for the logo loaded from the path in the configuration key.
            Me.CoordenadaXImage = 170
            Me.CoordenadaYImage = 10
            Me.TamañoXImage = 30
            Me.TamañoYImage = 30

            ' Only five arrays are passed here, leaving out the justification array the transfers
            ' report sets; AJustify is still handed to the line constructor below.
            ConfiguracionLinea(New Object() {sColegio}, New Object() {160}, New Object() {Drawing.FontStyle.Regular}, New Object() {16}, New Object() {DF_FONT})

            ColegioPItem = New LineaPintableInformesImpresion(-15, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify)

            m_oLinea.Add(ColegioPItem)

            ConfiguracionLinea(New Object() {sDelegacion}, New Object() {160}, New Object() {Drawing.FontStyle.Bold}, New Object() {12}, New Object() {DF_FONT})

            m_oLinea.Add(New LineaPintableInformesImpresion(-10, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            ' A full-width underscore line that separates the college and delegation names from
            ' the address and NIF row.
            ConfiguracionLinea(New Object() {"___________________________________________________________________________"}, New Object() {185}, New Object() {Drawing.FontStyle.Bold}, New Object() {12}, New Object() {DF_FONT})

            m_oLinea.Add(New LineaPintableInformesImpresion(-10, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))


            ConfiguracionLinea( _
                                New Object() {sDireccion, "  NIF: " & sNif}, _
                                New Object() {150, 30}, _
                                New Object() {Drawing.FontStyle.Regular, Drawing.FontStyle.Regular}, _
                                New Object() {10, 10}, _
                                New Object() {DF_FONT, DF_FONT} _
                            )

            ' The address cell is 150 wide and the NIF cell 30, as in "  NIF: " followed by the
            ' delegation's NIF.
            m_oLinea.Add(New LineaPintableInformesImpresion(7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try


    End Function

    ''' <summary>
    ''' Adds the closing line with today's date in the current culture's short format, preceded by
    ''' the municipality when an address exists.
    ''' </summary>
    Private Sub DomiciliacionesLugarFecha()
        Try

            Dim sFecha As String = Now.ToShortDateString()
            Dim sMunicipio As String

            If m_dSetInforme.Tables("DireccionDelegacion").Rows.Count > 0 Then
                ' The concatenation puts two spaces around each word, e.g. municipio Vigo gives
                ' "En  Vigo  a  " followed by the date.
                sMunicipio = m_dSetInforme.Tables("DireccionDelegacion").Rows(0).Item("municipio")
                ' The empty first cell, 10 wide, shifts the text right in both branches.
                ConfiguracionLinea( _
                                    New Object() {"", "En " & " " & sMunicipio & " " & " a " & " " & sFecha}, _
                                    New Object() {10, 160}, _
                                    New Object() {Drawing.FontStyle.Regular, Drawing.FontStyle.Regular}, _
                                    New Object() {10, 10}, _
                                    New Object() {DF_FONT, DF_FONT} _
                                )
            Else
                ' Without an address row, only the date is printed, in the same 160-wide cell.
                ConfiguracionLinea( _
                                    New Object() {"", sFecha}, _
                                    New Object() {10, 160}, _
                                    New Object() {Drawing.FontStyle.Regular, Drawing.FontStyle.Regular}, _
                                    New Object() {10, 10}, _
                                    New Object() {DF_FONT, DF_FONT} _
                                )
            End If

            m_oLinea.Add(New LineaPintableInformesImpresion(0, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Adds two paragraphs taken from the resource file: a greeting with a 180 width, then the
    ''' report body with a 250 width.
    ''' </summary>
    Private Sub DomiciliacionesTexto()
        Try

            Dim sTexto As String

            sTexto = Generic.Resources.ResourcesPool.GetString(TEXT_DISTINGUIDOSR)
            ConfiguracionLinea(New Object() {sTexto}, New Object() {180}, New Object() {Drawing.FontStyle.Regular}, New Object() {10}, New Object() {DF_FONT})

            m_oLinea.Add(New LineaPintableInformesImpresion(-8, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            sTexto = Generic.Resources.ResourcesPool.GetString("TextTextoInformeDomiciliaciones")
            ConfiguracionLinea(New Object() {sTexto}, New Object() {250}, New Object() {Drawing.FontStyle.Regular}, New Object() {10}, New Object() {DF_FONT})

            m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub
    ''' <summary>
    ''' Prints how many rows the Domiciliaciones table holds, e.g. 3 rows give "Num. Dom.:3", with
    ''' no space after the colon. If the table does not exist, the lookup returns Nothing and the
    ''' exception goes to the logging catch.
    ''' </summary>
    Private Sub DomiciliacionesContador()
        Try
            ConfiguracionLinea(New Object() {"Num. Dom.:" & m_dSetInforme.Tables("Domiciliaciones").Rows.Count.ToString}, New Object() {180}, New Object() {Drawing.FontStyle.Regular}, New Object() {10}, New Object() {DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-8, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region


End Class
