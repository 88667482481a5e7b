' Builds the header and data blocks of a printed fee-note report as a list of printable lines,
' reading from the report DataSet in m_dSetInforme. The blocks are the college and delegation
' header, the document data, the member, the client and the work locations. Each block fills the
' shared row layout with ConfiguracionLinea and appends a LineaPintableInformesImpresion to
' m_oLinea, so the order of the calls sets the order of the lines. MinutaEncabezado resets the
' shared X/Y position, so it has to run before the other blocks. Every method logs unexpected
' errors remotely and turns them into LogSavedException.
Imports System.Drawing
Imports System.Drawing.Printing
Imports Generic.CryptoUtils
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.Exceptions
Imports Generic.Log.Client
Imports Generic.Log
Imports Generic.Resources

Partial Public Class ContenidoInformesImpresion
#Region "Miembros"


#End Region

    ''' <summary>
    ''' Resource keys looked up through ResourcesPool.GetString to get the label text for the
    ''' member, client, location heading, situation and work labels.
    ''' </summary>
    Private Const TEXT_COLEGIADO As String = "TextColegiado"
    Private Const TEXT_ENCARGANTE As String = "TextEncargante"
    Private Const TEXT_LOCALIZACIONOBRA As String = "TextLocalizacionObra"
    Private Const TEXT_SITUACION As String = "TextSituacionEtiquetasExpediente"
    Private Const TEXT_TRABAJO As String = "TextTrabajo"

#Region "Minuta Fase1"

    ''' <summary>
    ''' Only the first row of Resumen, Colegio and Delegacion is read, so an empty table throws and
    ''' ends up as a LogSavedException.
    ''' </summary>
    Private Function MinutaEncabezado()
        Dim sNombreColegio As String
        Dim sNombreDelegacion, sDireccionDelegacion As String
        Dim sNIFDelegacion As String
        Dim dtFechaAlta As String
        Dim sNombre As String
        Try
            sNombre = m_dSetInforme.DataSetName
            dtFechaAlta = m_dSetInforme.Tables("Resumen").Rows(0).Item("fecha")
            sNombreColegio = m_dSetInforme.Tables("Colegio").Rows(0).Item("nombre")
            sNombreDelegacion = m_dSetInforme.Tables("Delegacion").Rows(0).Item("nombre")
            sNIFDelegacion = m_dSetInforme.Tables("Delegacion").Rows(0).Item("nif")
            ' The delegation address is built only when the address table has rows; otherwise
            ' sDireccionDelegacion is never assigned before it becomes the first cell of the
            ' address line.
            If m_dSetInforme.Tables("DireccionDelegacion").Rows.Count > 0 Then
                sDireccionDelegacion = m_dSetInforme.Tables("DireccionDelegacion").Rows(0).Item("calle") & ", " & m_dSetInforme.Tables("DireccionDelegacion").Rows(0).Item("CP") & " " & m_dSetInforme.Tables("DireccionDelegacion").Rows(0).Item("municipio") & " "
            End If

            ' Resets the shared cursor to its starting position, which the later blocks keep
            ' moving from instead of resetting themselves.
            iPosicionX = POSICIONX_INICIAL
            iPosicionY = POSICIONY_INICIAL

            'INICIO DEL LOGO EN EL INFORME 
            m_oImage = Drawing.Image.FromFile(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaImagenFacturasLogoTortafen"))

            Me.CoordenadaXImage = 170
            Me.CoordenadaYImage = 10
            Me.TamañoXImage = 30
            Me.TamañoYImage = 30

            'FIN DEL LOGO EN EL INFORME

            Me.ConfiguracionLinea(New Object() {sNombreColegio}, New Object() {160}, New Object() {FontStyle.Regular}, New Object() {16}, New Object() {DF_FONT})
            ' Each Add reads the shared AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes
            ' and AJustify fields right after a ConfiguracionLinea call, so every configure call
            ' must stay directly before its own Add.
            m_oLinea.Add(New LineaPintableInformesImpresion(-15, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            Me.ConfiguracionLinea(New Object() {sNombreDelegacion}, New Object() {160}, New Object() {FontStyle.Bold}, New Object() {12}, New Object() {DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-10, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            ' A run of underscores with a width of 185 acts as a horizontal rule under the
            ' delegation name.
            Me.ConfiguracionLinea(New Object() {"__________________________________________________________________________"}, New Object() {185}, New Object() {FontStyle.Bold}, New Object() {12}, New Object() {DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-10, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            ' Two cells on one line: the address, 150 wide, and the NIF, 30 wide.
            Me.ConfiguracionLinea(New Object() {sDireccionDelegacion, "  NIF: " & sNIFDelegacion}, New Object() {150, 30}, New Object() {FontStyle.Regular, FontStyle.Regular}, New Object() {10, 10}, New Object() {DF_FONT, DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(0, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))


        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so it is rethrown unchanged; any other
            ' exception is logged once and replaced, which keeps callers from logging it a second
            ' time.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Function MinutaDatos()
        Dim sEstado As String
        Dim idMinuta As String
        Dim fechaMaximaCobroIva As DateTime
        Dim sFechaDesglose As DateTime
        Dim sNumIva As String

        Try
            Try
                ' The VAT cutoff date comes from application settings. If reading or converting it
                ' throws, the fixed literal below is used instead.
                fechaMaximaCobroIva = System.Configuration.ConfigurationSettings.AppSettings("FechaMaximaCobroCX")
            Catch ex As Exception
                fechaMaximaCobroIva = "1/1/2008"
            End Try


            'DESGLOSE
            If m_dSetInforme.Tables("Resumen").Rows.Count > 0 Then
                ' The breakdown date is the Resumen date, or today's date with the time part
                ' removed when Resumen is empty.
                sFechaDesglose = m_dSetInforme.Tables("Resumen").Rows(0).Item("Fecha")
            Else
                sFechaDesglose = Now.ToShortDateString
            End If

            If m_dSetInforme.Tables("Minutas").Rows.Count > 0 Then
                ' The table is looked up as "minutas" here but as "Minutas" in the check above;
                ' DataSet table lookup falls back to a case-insensitive match, so both names reach
                ' the same table.
                idMinuta = m_dSetInforme.Tables("minutas").Rows(0).Item("Documento")
                sEstado = m_dSetInforme.Tables("minutas").Rows(0).Item("estatus")
                sNumIva = m_dSetInforme.Tables("minutas").Rows(0).Item("num_colexiado_iva")

                Me.ConfiguracionLinea(New Object() {"Documento: ", idMinuta}, New Object() {POSICIONY_INICIAL, 60}, New Object() {FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8}, New Object() {DF_FONT, DF_FONT})
                m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                Me.ConfiguracionLinea(New Object() {"Estado: ", sEstado}, New Object() {POSICIONY_INICIAL, 140}, New Object() {FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8}, New Object() {DF_FONT, DF_FONT})
                m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                ' Adds the VAT number line only when the breakdown date is strictly before the
                ' cutoff. For example, a Resumen date one day before the cutoff prints the line,
                ' while a date equal to the cutoff leaves it out.
                If sFechaDesglose < fechaMaximaCobroIva Then
                    'Solo lo sacamos para los desgloses anteriores a la fecha maxima
                    Me.ConfiguracionLinea(New Object() {"Num. Iva.: ", sNumIva}, New Object() {POSICIONY_INICIAL, 140}, New Object() {FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8}, New Object() {DF_FONT, DF_FONT})
                    m_oLinea.Add(New LineaPintableInformesImpresion(-6, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Function MinutaColegiado()
        Dim sNombreColegiado As String
        Dim sNumeroColegiado As String
        Dim sNIFColegiado As String

        Try
            ' The member number comes from Resumen rather than from the Colegiado table, which
            ' supplies only the name and NIF.
            sNumeroColegiado = m_dSetInforme.Tables("Resumen").Rows(0).Item("id_Colegiado")
            sNombreColegiado = m_dSetInforme.Tables("Colegiado").Rows(0).Item("nombre")
            sNIFColegiado = m_dSetInforme.Tables("Colegiado").Rows(0).Item("nif")

            Me.ConfiguracionLinea(New Object() {ResourcesPool.GetString(TEXT_COLEGIADO) & ": ", sNumeroColegiado}, New Object() {POSICIONY_INICIAL, 60}, New Object() {FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8}, New Object() {DF_FONT, DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))
            ' The empty first cell leaves the label column blank, so the name and NIF lines line
            ' up under the member number.
            Me.ConfiguracionLinea(New Object() {"", sNombreColegiado}, New Object() {POSICIONY_INICIAL, 140}, New Object() {FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8}, New Object() {DF_FONT, DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))
            Me.ConfiguracionLinea(New Object() {"", sNIFColegiado}, New Object() {POSICIONY_INICIAL, 140}, New Object() {FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8}, New Object() {DF_FONT, DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-6, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Function MinutaEncargantes()
        Dim sNombreEncargante As String
        Dim sNIFEncargante As String
        Try
            ' Only the first Encargante row is printed, and there is no row-count check, so an
            ' empty table raises an error that is logged and rethrown.
            sNombreEncargante = m_dSetInforme.Tables("Encargante").Rows(0).Item("nombre")
            sNIFEncargante = m_dSetInforme.Tables("Encargante").Rows(0).Item("nif")
            Me.ConfiguracionLinea(New Object() {ResourcesPool.GetString(TEXT_ENCARGANTE) & ":", sNombreEncargante}, New Object() {POSICIONY_INICIAL, 140}, New Object() {FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8}, New Object() {DF_FONT, DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))
            Me.ConfiguracionLinea(New Object() {"", sNIFEncargante}, New Object() {POSICIONY_INICIAL, 140}, New Object() {FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8}, New Object() {DF_FONT, DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(0, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Sub MinutaLocalizacion()
        Dim sExpediente As String
        Dim sSituacion As String

        Dim tbExpedientes As DataTable

        Try
            tbExpedientes = m_dSetInforme.Tables("Expedientes")

            ' The location heading is added before the row check, so it appears even when there
            ' are no case files.
            Me.ConfiguracionLinea(New Object() {ResourcesPool.GetString(TEXT_LOCALIZACIONOBRA)}, New Object() {60}, New Object() {FontStyle.Bold}, New Object() {10}, New Object() {DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-6, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))
            If tbExpedientes.Rows.Count > 0 Then
                For i As Integer = 0 To tbExpedientes.Rows.Count - 1
                    ' Consecutive rows with the same case-file code share one work-title line.
                    ' Only the previous row's code is compared, so the grouping depends on the
                    ' rows arriving ordered by code. For codes A, A, B the output is: title A,
                    ' situation, situation, title B, situation.
                    If tbExpedientes.Rows(i).Item("expediente_Codigo") <> sExpediente Then
                        sExpediente = tbExpedientes.Rows(i).Item("expediente_Codigo")
                        ' The first cell, empty, right-justified and 6 wide, indents the label and
                        ' title columns.
                        Me.ConfiguracionLinea(New Object() {"", ResourcesPool.GetString(TEXT_TRABAJO) & ": ", tbExpedientes.Rows(i).Item("titulo")}, New Object() {6, POSICIONY_INICIAL, 150}, New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8, 8}, New Object() {DF_FONT, DF_FONT, DF_FONT}, New Object() {ContenidoInformesImpresion.EJustify.Right, ContenidoInformesImpresion.EJustify.Left, ContenidoInformesImpresion.EJustify.Left})
                        m_oLinea.Add(New LineaPintableInformesImpresion(-6, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))
                        ' Only the title lines move the shared Y cursor down by the line spacing;
                        ' the situation lines do not.
                        iPosicionY -= ESPACIADO_LINEA
                    End If

                    sSituacion = tbExpedientes.Rows(i).Item("Calle")
                    ' The municipality and postal code are appended, trimmed and comma-separated,
                    ' only when they are not blank. The street is used untrimmed. For example, a
                    ' street, a municipality and a blank postal code give "street,municipality".
                    If Trim(tbExpedientes.Rows(i).Item("Municipio")) <> "" Then sSituacion = sSituacion & "," & Trim(tbExpedientes.Rows(i).Item("Municipio"))
                    If Trim(tbExpedientes.Rows(i).Item("cp")) <> "" Then sSituacion = sSituacion & "," & Trim(tbExpedientes.Rows(i).Item("cp"))
                    Me.ConfiguracionLinea(New Object() {"", ResourcesPool.GetString(TEXT_SITUACION) & ": ", sSituacion}, New Object() {6, POSICIONY_INICIAL, 140}, New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8, 8}, New Object() {DF_FONT, DF_FONT, DF_FONT}, New Object() {ContenidoInformesImpresion.EJustify.Right, ContenidoInformesImpresion.EJustify.Left, ContenidoInformesImpresion.EJustify.Left})

                    ' The last row's line is built with 0 as its first argument, while every
                    ' earlier row uses -7, which sets the last situation line apart from the ones
                    ' before it.
                    If i = tbExpedientes.Rows.Count - 1 Then
                        m_oLinea.Add(New LineaPintableInformesImpresion(0, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                    Else
                        m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))
                    End If
                Next
            End If
            ' Drops the local reference to the table once every row has been turned into lines.
            tbExpedientes = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

End Class
