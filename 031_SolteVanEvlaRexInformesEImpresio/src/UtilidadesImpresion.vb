' Builds printable address labels, envelopes and file stickers by filling a caller-supplied
' ContenidoImprimible with lines and returning that same object. Most methods get a DataSet of
' addresses from a new Impresion instance. The address comes from an architect/client query, a
' list of entities or a list of notices. They then write one block of lines per row under an
' ordering key. The sticker and certificate methods read a single DataRow instead, and leave the
' content untouched apart from the image when that row is Nothing. Methods share no state, so they
' can be called in any order. Each one ends in the same two-branch exception handling.
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Log.Client.LogClient
Imports Generic.Resources.ResourcesPool
Imports System.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.ServiceComponents
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.UserInterface
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.States
Imports SolteVan.ComponentesDeServidor.InformesEImpresion
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.Utilidades


Public Class UtilidadesImpresion

    Public Function ObtenerArrayEntidadesFiltro(ByVal sFiltroQuery As String) As String

        Try

            Dim oImpresion As New Impresion

        Catch err As LogSavedException

            ' An exception that is already a LogSavedException is passed on without logging again.
            ' Any other exception is sent to SaveErrorInRemoteLogFile and replaced by a new
            ' LogSavedException, so callers never see the original exception object.
            Throw err

        Catch errGen As Exception

            SaveErrorInRemoteLogFile(errGen)

            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Writes three lines per address row: name, street line, then postal code and town. The
    ''' address type sent to Impresion is decided only by bEsArquitecto.
    ''' </summary>
    Public Function LeerContenidoMultiImprimibleSobre(ByVal Image As System.Drawing.Image, ByVal oContenidoImprimible As ContenidoImprimible, ByVal bEsArquitecto As Boolean, ByVal sQuery As String, ByVal ETipoDomicilio As TiposDomicilios) As ContenidoImprimible


        Try

            Dim i As Integer
            Dim sCampoOrderBy As String = "inexistente"
            Dim oImpresion As New Impresion
            Dim dSetDirecciones As New DataSet
            Dim sCalle As String
            Dim sPiso As String
            Dim sNumero As String
            Dim sCodPostal As String
            Dim sMunicipio As String

            ' Architects get their Profesional address and everyone else gets their Fiscal
            ' address. The query text is passed on unchanged to
            ' DameDireccionesArquitectosEncargantes.
            If bEsArquitecto Then
                dSetDirecciones = oImpresion.DameDireccionesArquitectosEncargantes(sQuery, bEsArquitecto, TiposDomicilios.Profesional)
            Else
                dSetDirecciones = oImpresion.DameDireccionesArquitectosEncargantes(sQuery, bEsArquitecto, TiposDomicilios.Fiscal)
            End If
            ' A Nothing image leaves any image already set on the content as it was, rather than
            ' clearing it.
            If Not Image Is Nothing Then oContenidoImprimible.Imagen = Image


            ' The row count comes from the table named "Direcciones", but every value below is
            ' read from Tables(0), so both must be the same table. With zero rows the loop body
            ' never runs: no lines are added and dInterlineado is not set.
            For i = 0 To dSetDirecciones.Tables("Direcciones").Rows.Count - 1
                With oContenidoImprimible
                    .dInterlineado = 2.6
                    ' The row index is the ordering key, and it is shared by the three lines of
                    ' one row so they stay together as one block.
                    sCampoOrderBy = i.ToString
                    If dSetDirecciones.Tables("Direcciones").Rows.Count > 0 Then
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("nombre")) Then
                            .AñadirLineaSinTitulo(sCampoOrderBy, 0, CType(dSetDirecciones.Tables(0).Rows(i).Item("nombre"), String), 0)
                        Else
                            .AñadirLineaSinTitulo(sCampoOrderBy, 0, "-", 0)
                        End If
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("Calle")) Then
                            sCalle = CType(dSetDirecciones.Tables(0).Rows(i).Item("Calle"), String)
                        Else
                            sCalle = " - "
                        End If
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("piso")) Then
                            sPiso = CType(dSetDirecciones.Tables(0).Rows(i).Item("piso"), String)
                        Else
                            sPiso = " "
                        End If
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("numero")) Then
                            sNumero = CType(dSetDirecciones.Tables(0).Rows(i).Item("numero"), String)
                        Else
                            sNumero = " "
                        End If

                        ' Street, number and floor are joined with single spaces. With Calle
                        ' "Mayor", numero "5" and a null piso, the result is "Mayor 5  ". With a
                        ' null Calle it starts with " - ".
                        .AñadirLineaSinTitulo(sCampoOrderBy, 1, sCalle & " " & sNumero & " " & sPiso, 0)

                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("Cp")) Then

                            sCodPostal = CType(dSetDirecciones.Tables(0).Rows(i).Item("Cp"), String)

                            ' A numeric postal code equal to zero is blanked. "00000" passes
                            ' IsNumeric and converts to 0, so it prints as " ". "28001" is kept as
                            ' read.
                            If IsNumeric(dSetDirecciones.Tables(0).Rows(i).Item("Cp")) AndAlso CType(dSetDirecciones.Tables(0).Rows(i).Item("Cp"), Integer) = 0 Then
                                sCodPostal = " "
                            End If
                        Else
                            sCodPostal = " "
                        End If

                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("Municipio")) Then
                            sMunicipio = CType(dSetDirecciones.Tables(0).Rows(i).Item("Municipio"), String)
                        Else
                            sMunicipio = " "
                        End If

                        .AñadirLineaSinTitulo(sCampoOrderBy, 2, sCodPostal & " " & sMunicipio, 0)
                    End If

                End With

            Next


            Return oContenidoImprimible


        Catch err As LogSavedException

            Throw err

        Catch errGen As Exception

            SaveErrorInRemoteLogFile(errGen)

            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Produces exactly the same lines and keys as LeerContenidoMultiImprimibleSobre, with the
    ''' address type again chosen by bEsArquitecto. The two differ only in the caller's choice of
    ''' printer layout for the returned content.
    ''' </summary>
    Public Function LeerContenidoMultiImprimibleEtiqueta(ByVal Image As System.Drawing.Image, ByVal oContenidoImprimible As ContenidoImprimible, ByVal bEsArquitecto As Boolean, ByVal sQuery As String) As ContenidoImprimible

        Try

            Dim i As Integer
            Dim sCampoOrderBy As String = "inexistente"
            Dim oImpresion As New Impresion
            Dim dSetDirecciones As New DataSet
            Dim sCalle As String
            Dim sPiso As String
            Dim sNumero As String
            Dim sCodPostal As String
            Dim sMunicipio As String

            If bEsArquitecto Then
                dSetDirecciones = oImpresion.DameDireccionesArquitectosEncargantes(sQuery, bEsArquitecto, TiposDomicilios.Profesional)
            Else
                dSetDirecciones = oImpresion.DameDireccionesArquitectosEncargantes(sQuery, bEsArquitecto, TiposDomicilios.Fiscal)

            End If

            If Not Image Is Nothing Then oContenidoImprimible.Imagen = Image


            ' Same loop as the envelope variant, and Tables(0) must again be the "Direcciones"
            ' table.
            For i = 0 To dSetDirecciones.Tables("Direcciones").Rows.Count - 1
                With oContenidoImprimible
                    .dInterlineado = 2.6
                    sCampoOrderBy = i.ToString
                    If dSetDirecciones.Tables("Direcciones").Rows.Count > 0 Then
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("nombre")) Then
                            .AñadirLineaSinTitulo(sCampoOrderBy, 0, CType(dSetDirecciones.Tables(0).Rows(i).Item("nombre"), String), 0)
                        Else
                            .AñadirLineaSinTitulo(sCampoOrderBy, 0, "-", 0)
                        End If
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("Calle")) Then
                            sCalle = CType(dSetDirecciones.Tables(0).Rows(i).Item("Calle"), String)
                        Else
                            sCalle = " - "
                        End If
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("piso")) Then
                            sPiso = CType(dSetDirecciones.Tables(0).Rows(i).Item("piso"), String)
                        Else
                            sPiso = " "
                        End If
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("numero")) Then
                            sNumero = CType(dSetDirecciones.Tables(0).Rows(i).Item("numero"), String)
                        Else
                            sNumero = " "
                        End If

                        .AñadirLineaSinTitulo(sCampoOrderBy, 1, sCalle & " " & sNumero & " " & sPiso, 0)

                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("Cp")) Then

                            sCodPostal = CType(dSetDirecciones.Tables(0).Rows(i).Item("Cp"), String)

                            ' Zero postal codes are blanked here as in the envelope variant. For
                            ' example, "00000" becomes " ".
                            If IsNumeric(dSetDirecciones.Tables(0).Rows(i).Item("Cp")) AndAlso CType(dSetDirecciones.Tables(0).Rows(i).Item("Cp"), Integer) = 0 Then
                                sCodPostal = " "
                            End If
                        Else
                            sCodPostal = " "
                        End If

                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("Municipio")) Then
                            sMunicipio = CType(dSetDirecciones.Tables(0).Rows(i).Item("Municipio"), String)
                        Else
                            sMunicipio = " "
                        End If

                        .AñadirLineaSinTitulo(sCampoOrderBy, 2, sCodPostal & " " & sMunicipio, 0)
                    End If

                End With

            Next

            Return oContenidoImprimible


        Catch err As LogSavedException

            Throw err

        Catch errGen As Exception

            SaveErrorInRemoteLogFile(errGen)

            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Unlike the multi variants, the caller chooses the address type here. The ordering key is
    ''' built from the postal code and street, so blocks can be grouped by postal area instead of by
    ''' row order.
    ''' </summary>
    Public Function LeerContenidoImprimibleSobre(ByVal Image As System.Drawing.Image, ByVal oContenidoImprimible As ContenidoImprimible, ByVal sEntidades As String, ByVal ETipoDomicilio As TiposDomicilios) As ContenidoImprimible


        Try

            Dim i As Integer
            Dim sCampoOrderBy As String = "inexistente"
            Dim oImpresion As New Impresion
            Dim dSetDirecciones As New DataSet
            Dim sCalle As String
            Dim sPiso As String
            Dim sNumero As String
            Dim sCodPostal As String
            Dim sMunicipio As String

            ' Entity addresses are fetched for the caller's ETipoDomicilio. The same three-line
            ' layout is then applied to every returned row.
            dSetDirecciones = oImpresion.DameDireccionesDeEntidades(sEntidades, ETipoDomicilio)
            If Not Image Is Nothing Then oContenidoImprimible.Imagen = Image

            For i = 0 To dSetDirecciones.Tables("Direcciones").Rows.Count - 1
                With oContenidoImprimible
                    .dInterlineado = 2.6
                    If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("cp")) Then
                        ' The key is postal code, then street, then "->" and the row index. Postal
                        ' code "28001", street "Mayor" and row 3 give "28001Mayor->3". The index
                        ' keeps the key unique when two rows share postal code and street. If cp
                        ' is null, the key is "->" and the row index alone.
                        sCampoOrderBy = CType(dSetDirecciones.Tables(0).Rows(i).Item("cp"), String) & dSetDirecciones.Tables(0).Rows(i).Item("Calle").ToString & "->" & i.ToString
                    Else
                        ' A null cp gives a key made only of the index, for example "->4" for row
                        ' 4. These keys differ from every key that starts with a postal code.
                        sCampoOrderBy = "->" & i.ToString
                    End If
                    If dSetDirecciones.Tables("Direcciones").Rows.Count > 0 Then
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("nombre")) Then
                            .AñadirLineaSinTitulo(sCampoOrderBy, 0, CType(dSetDirecciones.Tables(0).Rows(i).Item("nombre"), String), 0)
                        Else
                            .AñadirLineaSinTitulo(sCampoOrderBy, 0, "-", 0)
                        End If
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("Calle")) Then
                            sCalle = CType(dSetDirecciones.Tables(0).Rows(i).Item("Calle"), String)
                        Else
                            sCalle = " - "
                        End If
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("piso")) Then
                            sPiso = CType(dSetDirecciones.Tables(0).Rows(i).Item("piso"), String)
                        Else
                            sPiso = " "
                        End If
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("numero")) Then
                            sNumero = CType(dSetDirecciones.Tables(0).Rows(i).Item("numero"), String)
                        Else
                            sNumero = " "
                        End If

                        .AñadirLineaSinTitulo(sCampoOrderBy, 1, sCalle & " " & sNumero & " " & sPiso, 0)

                        ' This variant prints a numeric zero postal code as it was read. Only null
                        ' is replaced by " ".
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("Cp")) Then
                            sCodPostal = CType(dSetDirecciones.Tables(0).Rows(i).Item("Cp"), String)
                        Else
                            sCodPostal = " "
                        End If

                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("Municipio")) Then
                            sMunicipio = CType(dSetDirecciones.Tables(0).Rows(i).Item("Municipio"), String)
                        Else
                            sMunicipio = " "
                        End If

                        .AñadirLineaSinTitulo(sCampoOrderBy, 2, sCodPostal & " " & sMunicipio, 0)
                    End If

                End With

            Next

            Return oContenidoImprimible

        Catch err As LogSavedException

            Throw err

        Catch errGen As Exception

            SaveErrorInRemoteLogFile(errGen)

            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Same three-line layout over entity addresses as LeerContenidoImprimibleSobre, but with a
    ''' single ordering key shared by every row.
    ''' </summary>
    Public Function LeerContenidoImprimibleEtiqueta(ByVal Image As System.Drawing.Image, ByVal oContenidoImprimible As ContenidoImprimible, ByVal sEntidades As String, ByVal ETipoDomicilio As TiposDomicilios) As Object


        Try

            Dim i As Integer
            Dim sCampoOrderBy As String = ""
            Dim oImpresion As New Impresion
            Dim dSetDirecciones As New DataSet
            Dim sCalle As String
            Dim sPiso As String
            Dim sNumero As String
            Dim sCodPostal As String
            Dim sMunicipio As String

            dSetDirecciones = oImpresion.DameDireccionesDeEntidades(sEntidades, ETipoDomicilio)
            If Not Image Is Nothing Then oContenidoImprimible.Imagen = Image

            ' Here i is still 0, so the key is the postal code of the first row, and all blocks
            ' get that key. A null first cp leaves the key as "". With an empty table, Rows(0)
            ' raises before the loop, and the logged-exception branch below handles it.
            If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("cp")) Then
                sCampoOrderBy = CType(dSetDirecciones.Tables(0).Rows(i).Item("cp"), String)
            End If

            For i = 0 To dSetDirecciones.Tables("Direcciones").Rows.Count - 1
                With oContenidoImprimible
                    .dInterlineado = 2.6

                    If dSetDirecciones.Tables("Direcciones").Rows.Count > 0 Then
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("nombre")) Then
                            .AñadirLineaSinTitulo(sCampoOrderBy, 0, CType(dSetDirecciones.Tables(0).Rows(i).Item("nombre"), String), 0)
                        Else
                            .AñadirLineaSinTitulo(sCampoOrderBy, 0, "-", 0)
                        End If
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("Calle")) Then
                            sCalle = CType(dSetDirecciones.Tables(0).Rows(i).Item("Calle"), String)
                        Else
                            sCalle = " - "
                        End If
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("piso")) Then
                            sPiso = CType(dSetDirecciones.Tables(0).Rows(i).Item("piso"), String)
                        Else
                            sPiso = " "
                        End If
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("numero")) Then
                            sNumero = CType(dSetDirecciones.Tables(0).Rows(i).Item("numero"), String)
                        Else
                            sNumero = " "
                        End If

                        .AñadirLineaSinTitulo(sCampoOrderBy, 1, sCalle & " " & sNumero & " " & sPiso, 0)

                        ' As in the entity envelope, only a null postal code is replaced. A zero
                        ' code is printed unchanged.
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("Cp")) Then
                            sCodPostal = CType(dSetDirecciones.Tables(0).Rows(i).Item("Cp"), String)
                        Else
                            sCodPostal = " "
                        End If

                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("Municipio")) Then
                            sMunicipio = CType(dSetDirecciones.Tables(0).Rows(i).Item("Municipio"), String)
                        Else
                            sMunicipio = " "
                        End If

                        .AñadirLineaSinTitulo(sCampoOrderBy, 2, sCodPostal & " " & sMunicipio, 0)
                    End If

                End With

            Next

            Return oContenidoImprimible

        Catch err As LogSavedException

            Throw err

        Catch errGen As Exception

            SaveErrorInRemoteLogFile(errGen)

            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Lays out one sticker from a single DataRow in seven lines (0 to 6), each a title and value
    ''' pair. A Nothing row leaves the content unchanged apart from the image.
    ''' </summary>
    Public Function ConfigurarContenidoImprimibleEtiquetaVisado(ByVal Image As System.Drawing.Image, ByVal oContenidoImprimible As ContenidoImprimible, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal drowEtiqueta As DataRow)

        Try


            Dim oImpresion As New Impresion

            If Not Image Is Nothing Then oContenidoImprimible.Imagen = Image
            ' The key joins the two ids with a comma. File 15 and document 3 give "15,3", so every
            ' line of the sticker sorts under that one key.
            Dim sOrderby As String = iIdExpediente.ToString & "," & iIdDocumento.ToString

            Dim sExpediente As String = ""
            Dim sDocumento As String = ""
            Dim dFechaVisado As String = ""
            Dim sTituloExpediente As String = ""
            Dim sTituloDocumento As String = ""
            Dim sColegiados As String = ""
            Dim sEncargantes As String = ""
            Dim sPEM As String = ""
            Dim sSuperficie As String = ""
            Dim sSituacion As String = ""
            Dim sMunicipio As String = ""
            If Not drowEtiqueta Is Nothing Then
                With oContenidoImprimible
                    ' Stickers use 1.6 line spacing, tighter than the 2.6 used by the address
                    ' labels.
                    .dInterlineado = 1.6
                    ' Each optional column becomes "" when null and is trimmed otherwise, so empty
                    ' fields print as blanks instead of failing.
                    If Not drowEtiqueta.Item("Expediente_Codigo") Is DBNull.Value Then sExpediente = Trim(CType(drowEtiqueta.Item("Expediente_Codigo"), String))
                    If Not drowEtiqueta.Item("Documento_Codigo") Is DBNull.Value Then sDocumento = Trim(CType(drowEtiqueta.Item("Documento_Codigo"), String))
                    If Not drowEtiqueta.Item("Expediente_Titulo") Is DBNull.Value Then sTituloExpediente = Trim(CType(drowEtiqueta.Item("Expediente_Titulo"), String))
                    If Not drowEtiqueta.Item("Documento_Titulo") Is DBNull.Value Then sTituloDocumento = Trim(CType(drowEtiqueta.Item("Documento_Titulo"), String))
                    ' Fecha_Visado is the one column converted without a DBNull test. A null there
                    ' makes the String conversion raise, and the call ends in the logged-exception
                    ' branch.
                    dFechaVisado = Trim(CType(drowEtiqueta.Item("Fecha_Visado"), String))
                    If Not drowEtiqueta.Item("Colegiados") Is DBNull.Value Then sColegiados = Trim(CType(drowEtiqueta.Item("Colegiados"), String))
                    If Not drowEtiqueta.Item("Encargantes") Is DBNull.Value Then sEncargantes = Trim(CType(drowEtiqueta.Item("Encargantes"), String))
                    If Not drowEtiqueta.Item("PEM") Is DBNull.Value Then sPEM = Trim(CType(drowEtiqueta.Item("PEM"), String))
                    If Not drowEtiqueta.Item("Superficie") Is DBNull.Value Then sSuperficie = Trim(CType(drowEtiqueta.Item("Superficie"), String))
                    If Not drowEtiqueta.Item("Situacion") Is DBNull.Value Then sSituacion = Trim(CType(drowEtiqueta.Item("Situacion"), String))
                    If Not drowEtiqueta.Item("Municipio") Is DBNull.Value Then sMunicipio = Trim(CType(drowEtiqueta.Item("Municipio"), String))

                    .AñadirLinea(sOrderby, 0, "Nº Exp:", sExpediente, 0)
                    .AñadirLinea(sOrderby, 0, "Nº Doc:", sDocumento, 18)
                    .AñadirLinea(sOrderby, 0, GetString("TextFechaVisado"), dFechaVisado.Trim, 30)
                    .AñadirLinea(sOrderby, 1, GetString("TextObra"), "", 0)
                    .AñadirLinea(sOrderby, 1, "", sTituloExpediente, 10)
                    .AñadirLinea(sOrderby, 2, GetString("TextSituacionEtiquetasExpediente"), "", 0)
                    ' Location and town are concatenated with no separator, so any space between
                    ' them must already be in the column values.
                    .AñadirLinea(sOrderby, 2, "", sSituacion & sMunicipio, 10)
                    .AñadirLinea(sOrderby, 3, GetString("TextDocumento") & ":", "", 0)
                    .AñadirLinea(sOrderby, 3, "", sTituloDocumento, 10)
                    .AñadirLinea(sOrderby, 4, GetString("TextSuperficie"), "", 0)

                    ' Linea ampliada a 25 caracteres para mejorar el resultado estetico (PEM incluye dos caracteres separadoes)
                    .AñadirLinea(sOrderby, 4, "", sSuperficie & " ", 10)
                    .AñadirLinea(sOrderby, 4, GetString("TextPEM"), sPEM & " ", 25)

                    ' Añadida etiqueta colegiados y encargantes
                    .AñadirLinea(sOrderby, 5, GetString("TextColegiados") & ":", "", 0)
                    .AñadirLinea(sOrderby, 5, "", sColegiados, 10)
                    .AñadirLinea(sOrderby, 6, GetString("TextEncargantes") & ":", "", 0)
                    .AñadirLinea(sOrderby, 6, "", sEncargantes, 10)

                End With
            End If


            Return oContenidoImprimible

        Catch err As LogSavedException

            Throw err

        Catch errGen As Exception

            SaveErrorInRemoteLogFile(errGen)

            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Prints the Fiscal address of each notice with the envelope layout, plus a fourth line
    ''' carrying the notice reference and a marker for second or third notices.
    ''' </summary>
    Public Function LeerContenidoMultiImprimibleEtiquetaAvisos(ByVal Image As System.Drawing.Image, ByVal oContenidoImprimible As ContenidoImprimible, ByVal sAvisos As String) As ContenidoImprimible

        Try

            Dim i As Integer
            Dim sCampoOrderBy As String = "inexistente"
            Dim oImpresion As New Impresion
            Dim dSetDirecciones As New DataSet()
            Dim sCalle As String
            Dim sPiso As String
            Dim sNumero As String
            Dim sCodPostal As String
            Dim sMunicipio As String

            ' The address type is fixed to Fiscal and is not chosen by the caller.
            dSetDirecciones = oImpresion.DameDireccionesDeAvisos(sAvisos, TiposDomicilios.Fiscal)

            If Not Image Is Nothing Then oContenidoImprimible.Imagen = Image

            For i = 0 To dSetDirecciones.Tables("Direcciones").Rows.Count - 1
                With oContenidoImprimible
                    .dInterlineado = 2.6
                    ' The row index is again the key, shared by the four lines of the row.
                    sCampoOrderBy = i.ToString
                    If dSetDirecciones.Tables("Direcciones").Rows.Count > 0 Then
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("nombre")) Then
                            .AñadirLineaSinTitulo(sCampoOrderBy, 0, CType(dSetDirecciones.Tables(0).Rows(i).Item("nombre"), String), 0)
                        Else
                            .AñadirLineaSinTitulo(sCampoOrderBy, 0, "-", 0)
                        End If
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("Calle")) Then
                            sCalle = CType(dSetDirecciones.Tables(0).Rows(i).Item("Calle"), String)
                        Else
                            sCalle = " - "
                        End If
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("piso")) Then
                            sPiso = CType(dSetDirecciones.Tables(0).Rows(i).Item("piso"), String)
                        Else
                            sPiso = " "
                        End If
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("numero")) Then
                            sNumero = CType(dSetDirecciones.Tables(0).Rows(i).Item("numero"), String)
                        Else
                            sNumero = " "
                        End If

                        .AñadirLineaSinTitulo(sCampoOrderBy, 1, sCalle & " " & sNumero & " " & sPiso, 0)

                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("Cp")) Then

                            sCodPostal = CType(dSetDirecciones.Tables(0).Rows(i).Item("Cp"), String)

                            ' Zero postal codes are blanked, as in the multi address variants. For
                            ' example, "00000" prints as " ".
                            If IsNumeric(dSetDirecciones.Tables(0).Rows(i).Item("Cp")) AndAlso CType(dSetDirecciones.Tables(0).Rows(i).Item("Cp"), Integer) = 0 Then
                                sCodPostal = " "
                            End If
                        Else
                            sCodPostal = " "
                        End If

                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("Municipio")) Then
                            sMunicipio = CType(dSetDirecciones.Tables(0).Rows(i).Item("Municipio"), String)
                        Else
                            sMunicipio = " "
                        End If

                        .AñadirLineaSinTitulo(sCampoOrderBy, 2, sCodPostal & " " & sMunicipio, 0)

                        ' The suffix starts empty for each row, so a first notice, or any other
                        ' series, adds nothing after the reference.
                        Dim sUnidadesUrbanas As String = ""

                        ' id_tipo_serie is compared with the two ETipoSerie values. The
                        ' second-notice series gives "2ª AV" and the third-notice series gives "3ª
                        ' AV".
                        If dSetDirecciones.Tables(0).Rows(i).Item("id_tipo_serie") = ETipoSerie.RevisionObraOficialSegundoAviso Then
                            sUnidadesUrbanas = "2ª AV"
                        ElseIf dSetDirecciones.Tables(0).Rows(i).Item("id_tipo_serie") = ETipoSerie.RevisionObraOficialTercerAviso Then
                            sUnidadesUrbanas = "3ª AV"

                        End If
                        If Not IsDBNull(dSetDirecciones.Tables(0).Rows(i).Item("Referencia")) Then
                            .AñadirLineaSinTitulo(sCampoOrderBy, 3, dSetDirecciones.Tables(0).Rows(i).Item("Referencia") & "   " & sUnidadesUrbanas, 0)
                        Else
                            .AñadirLineaSinTitulo(sCampoOrderBy, 3, "", 0)
                        End If


                    End If

                End With

            Next

            Return oContenidoImprimible


        Catch err As LogSavedException

            Throw err

        Catch errGen As Exception

            SaveErrorInRemoteLogFile(errGen)

            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Fills a modified-works certificate sticker from one DataRow with four untitled lines of
    ''' resource text, the earlier document's stamp date and its reference. A Nothing row leaves the
    ''' content unchanged apart from the image.
    ''' </summary>
    Public Function ConfigurarContenidoImprimibleCertificadoModificado(ByVal Image As System.Drawing.Image, ByVal oContenidoImprimible As ContenidoImprimible, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal drowEtiqueta As DataRow)

        Try

            Dim oImpresion As New Impresion

            If Not Image Is Nothing Then oContenidoImprimible.Imagen = Image
            ' Same key format as the visado sticker: file 15 and document 3 give "15,3".
            Dim sOrderby As String = iIdExpediente.ToString & "," & iIdDocumento.ToString

            Dim sDocumento As String = ""

            Dim sFechaVisadoAnterior As String = ""

            If Not drowEtiqueta Is Nothing Then
                With oContenidoImprimible
                    .dInterlineado = 1.6

                    ' The reference is the file code and the earlier document id joined by a
                    ' comma. Code "E-15" and id 7 give "E-15,7". Neither column is tested for
                    ' DBNull, so a null raises and ends in the logged-exception branch.
                    sDocumento = Trim(CType(drowEtiqueta.Item("Expediente_Codigo"), String)) & "," & Trim(CType(drowEtiqueta.Item("Id_Documento_Anterior"), String))
                    ' The earlier stamp date must convert to Date. A null or a non-date value
                    ' raises before any line is added.
                    Dim dFechaVisadoAnterior As Date = CType(drowEtiqueta.Item("Fecha_Visado_Documento_Anterior"), Date)

                    ' ToShortDateString follows the current culture, so the printed date format
                    ' depends on the machine's regional settings.
                    sFechaVisadoAnterior = Trim(dFechaVisadoAnterior.ToShortDateString)

                    .AñadirLineaSinTitulo(sOrderby, 0, GetString("TextPegatinaCertificadoObraModificado"), 0)
                    .AñadirLineaSinTitulo(sOrderby, 1, GetString("TextPegatinaCertificadoObraModificadotexto1"), 0)
                    .AñadirLineaSinTitulo(sOrderby, 2, GetString("TextPegatinaCertificadoObraModificadotexto2"), 0)
                    .AñadirLineaSinTitulo(sOrderby, 3, GetString("TextPegatinaCertificadoObraModificadotexto3") & " " & sFechaVisadoAnterior & " " & GetString("TextPegatinaCertificadoObraModificadotexto4") & " " & sDocumento, 0)

                End With
            End If


            ' Returns the same instance it was given, now holding the added lines.
            Return oContenidoImprimible

        Catch err As LogSavedException

            Throw err

        Catch errGen As Exception

            SaveErrorInRemoteLogFile(errGen)

            Throw New LogSavedException
        End Try

    End Function

End Class
