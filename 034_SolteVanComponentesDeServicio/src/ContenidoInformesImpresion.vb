' Builds the printable content of a report from a DataSet. The constructor stores the DataSet and
' runs Llenado, which loads label texts from a configured XML file and, depending on the DataSet's
' name, calls one builder that appends LineaPintableInformesImpresion objects to an ordered list.
' Each builder describes a line as parallel column arrays (content, width, style, font size, font
' type, justification): ConfiguracionLinea rebuilds the shared A* fields, and the builder passes
' them to the new line immediately, so configure and add must stay paired. The header builder also
' sets the logo image, its placement and the starting position used by later lines. Callers read
' the result through NumeroLineas and the default indexer. Unexpected exceptions are logged
' remotely and rethrown as LogSavedException, while an existing LogSavedException passes through
' untouched so each error is logged once.
Imports System.Math
Imports System.Drawing
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents

Partial Public Class ContenidoInformesImpresion

#Region "Atributos"

    ''' <summary>
    ''' The source DataSet. Its DataSetName selects the builder, and its tables (Facturas, Colegio,
    ''' Delegacion, Colegiado and others) supply the values. Builders read row 0 of most tables, so
    ''' those tables need at least one row or an exception is logged and wrapped.
    ''' </summary>
    Private m_dSetInforme As DataSet


    Private bnuevaPagina As Boolean
    Private NumeroPagina As String
    Private Const TamañoPaginaY As Integer = 280

    ''' <summary>
    ''' The header builder sets m_oImage, not this field.
    ''' </summary>
    Private oImage As Image
    ''' <summary>
    ''' Horizontal start of every line. EncabezadoFactura sets it, and the builders that run after
    ''' it pass it to each new line.
    ''' </summary>
    Private iPosicionX As Integer
    Private iPosicionY As Integer
    ''' <summary>
    ''' Ordered list of LineaPintableInformesImpresion. Insertion order is print order. Llenado
    ''' creates it, so it is never Nothing on a constructed instance.
    ''' </summary>
    Private m_oLinea As ArrayList

    ''' <summary>
    ''' Scratch column settings for the line being built. ConfiguracionLinea replaces all six with
    ''' new ArrayLists on each call, so lines already added keep their own lists and are not altered
    ''' by later configuration.
    ''' </summary>
    Private AContenido As ArrayList
    Private AAnchos As ArrayList
    Private AEstilos As ArrayList
    Private ATamFuentes As ArrayList
    Private ATiposFuentes As ArrayList
    Private AJustify As ArrayList

    Private m_oImage As Image
    Private m_Coordenada_X As Integer
    Private m_Coordenada_Y As Integer
    Private m_Tamaño_X As Integer
    Private m_TamañoY As Integer

    ''' <summary>
    ''' Label texts loaded from XML. Builders read row 0 of its "Textos" table, using the TEXT_*
    ''' constants as column names.
    ''' </summary>
    Private dSetTextos As New DataSet



#End Region

#Region "Propiedades"

    ''' <summary>
    ''' The logo image and its placement, read by the printing side after construction.
    ''' EncabezadoFactura sets them to 170, 10 and a size of 30 by 30.
    ''' </summary>
    Public Property Imagen() As Image
        Get
            Return m_oImage
        End Get
        Set(ByVal value As Image)
            m_oImage = value
        End Set
    End Property

    Public Property CoordenadaXImage() As Integer
        Get
            Return m_Coordenada_X
        End Get
        Set(ByVal value As Integer)
            m_Coordenada_X = value
        End Set
    End Property

    Public Property CoordenadaYImage() As Integer
        Get
            Return m_Coordenada_Y
        End Get
        Set(ByVal value As Integer)
            m_Coordenada_Y = value
        End Set
    End Property

    Public Property TamañoXImage() As Integer
        Get
            Return m_Tamaño_X
        End Get
        Set(ByVal value As Integer)
            m_Tamaño_X = value
        End Set
    End Property

    Public Property TamañoYImage() As Integer
        Get
            Return m_TamañoY
        End Get
        Set(ByVal value As Integer)
            m_TamañoY = value
        End Set
    End Property

#End Region

#Region "Contructor"

    ''' <summary>
    ''' Construction does all the work, so a failure in loading texts or building lines surfaces
    ''' here as LogSavedException and no instance is returned.
    ''' </summary>
    Public Sub New(ByVal dSetContenido As DataSet)
        Try
            m_dSetInforme = dSetContenido

            'se generan las lineas a pintar en el informe
            Llenado()

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Dim oExc As Exception = ex
            LogClient.SaveErrorInRemoteLogFile(oExc)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Funciones para crear el contenido"

    ''' <summary>
    ''' Convenience overload for lines where every column is left-justified. Passing Nothing as
    ''' Justify makes the full overload fill one Left entry per content item.
    ''' </summary>
    Private Sub ConfiguracionLinea(ByVal Contenido As Object, ByVal Anchos As Object, ByVal Estilos As Object, ByVal TamFuentes As Object, ByVal TiposFuentes As Object)
        Try
            ConfiguracionLinea(Contenido, Anchos, Estilos, TamFuentes, TiposFuentes, Nothing)
        Catch ex As LogSavedException
            Throw ex
        Catch oExc As System.Exception
            LogClient.SaveErrorInRemoteLogFile(oExc)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Loads one line's column settings into the shared A* fields. Every argument is expected to be
    ''' a collection with one entry per column; counts are not compared, so the arrays must be kept
    ''' parallel by the caller. Example: two content items with no justification give AJustify =
    ''' {Left, Left}. A Nothing argument other than Justify makes AddRange throw, which ends up as
    ''' LogSavedException.
    ''' </summary>
    Private Sub ConfiguracionLinea(ByVal Contenido As Object, ByVal Anchos As Object, ByVal Estilos As Object, ByVal TamFuentes As Object, ByVal TiposFuentes As Object, ByVal Justify As Object)
        Try
            'Inicializacion de array list
            Me.AContenido = New ArrayList
            Me.AAnchos = New ArrayList
            Me.AEstilos = New ArrayList
            Me.ATiposFuentes = New ArrayList
            Me.ATamFuentes = New ArrayList
            Me.AJustify = New ArrayList

            Me.AContenido.AddRange(Contenido)
            Me.AAnchos.AddRange(Anchos)
            Me.AEstilos.AddRange(Estilos)
            Me.ATamFuentes.AddRange(TamFuentes)
            Me.ATiposFuentes.AddRange(TiposFuentes)
            ' The Left count follows AContenido, so it matches the number of columns even when the
            ' caller leaves justification out.
            If IsNothing(Justify) Then
                For i As Integer = 0 To AContenido.Count - 1
                    Me.AJustify.Add(EJustify.Left)
                Next
            Else
                Me.AJustify.AddRange(Justify)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch oExc As System.Exception
            LogClient.SaveErrorInRemoteLogFile(oExc)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Método que devuelve el contenido a pintar en el informe
    ''' </summary>
    Private Sub Llenado()
        Try
            ' ReadXml merges into dSetTextos. Because Llenado runs once per instance, the Textos
            ' table holds a single load.
            dSetTextos.ReadXml(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("ConfigRecursosXml"))

            Me.m_oLinea = New ArrayList

            ' The names are distinct, so at most one builder runs even though the checks are
            ' separate Ifs. An unknown name leaves m_oLinea empty and NumeroLineas returns 0.
            If m_dSetInforme.DataSetName = "LIQUIDACION DE HONORARIOS" Then
                'Rellena todos los datos del resumen
                Me.SetContenidoResumen()
            End If

            If m_dSetInforme.DataSetName = "FACTURA DE DESCUENTOS" Then
                Me.SetContenidoFacturaDescuentos()
            End If

            If m_dSetInforme.DataSetName = "MINUTA" Then
                Me.SetContenidoMinuta()
            End If

            If m_dSetInforme.DataSetName = "TRANSFERENCIAS" Then
                Me.SetContenidoTransferencias()
            End If

            If m_dSetInforme.DataSetName = "DOMICILIACIONES" Then
                Me.SetContenidoDomiciliaciones()
            End If

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Dim oExc As Exception = ex
            LogClient.SaveErrorInRemoteLogFile(oExc)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' The call order is the order of the printed sections. EncabezadoFactura must come first
    ''' because it sets iPosicionX/iPosicionY and the logo that the later sections rely on.
    ''' </summary>
    Private Sub SetContenidoFacturaDescuentos()
        Try
            EncabezadoFactura()
            NumeroFactura()
            Colegiado()
            DescuentosFactura()
            LugarFechaFactura()
            Documentos()
            ResumenResena()
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Dim oExc As Exception = ex
            LogClient.SaveErrorInRemoteLogFile(oExc)
            Throw New LogSavedException
        End Try
    End Sub

    Private Function EncabezadoFactura() As Object
        Dim sNombreColegio As String
        Dim sNombreDelegacion As String
        Dim sDireccion As String
        Dim sFecha As String
        Dim sNif As String
        Dim sNombreInforme As String
        Try
            sNombreInforme = m_dSetInforme.DataSetName

            ' The date comes from the first invoice row. If there are no invoices it comes from
            ' the first Resumen row, and if that table is also empty it is today's short date.
            If m_dSetInforme.Tables("Facturas").Rows.Count > 0 Then
                sFecha = CStr(m_dSetInforme.Tables("Facturas").Rows(0)("Fecha"))
            ElseIf m_dSetInforme.Tables("Resumen").Rows.Count > 0 Then
                sFecha = CStr(m_dSetInforme.Tables("Resumen").Rows(0)("Fecha"))
            Else
                sFecha = Now.ToShortDateString()
            End If

            ' Colegio and Delegacion must each have a row, and these columns must not be DBNull,
            ' or CStr throws.
            sNombreColegio = CStr(m_dSetInforme.Tables("Colegio").Rows(0)("nombre"))
            sNombreDelegacion = CStr(m_dSetInforme.Tables("Delegacion").Rows(0)("nombre"))
            sNif = CStr(m_dSetInforme.Tables("Delegacion").Rows(0)("nif"))

            ' The address is optional. Example: calle "C/ Uno 1", CP "00000", municipio "Villa"
            ' gives "C/ Uno 1, 00000 Villa ". With no row, sDireccion stays Nothing and the
            ' address column prints empty.
            If m_dSetInforme.Tables("DireccionDelegacion").Rows.Count > 0 Then
                sDireccion = CStr(m_dSetInforme.Tables("DireccionDelegacion").Rows(0)("calle") & ", " & m_dSetInforme.Tables("DireccionDelegacion").Rows(0)("CP") & " " & m_dSetInforme.Tables("DireccionDelegacion").Rows(0)("municipio") & " ")
            End If

            iPosicionX = POSICIONX_INICIAL
            iPosicionY = POSICIONY_INICIAL

            ' The logo path comes from configuration, so a missing or unreadable file fails the
            ' whole report construction.
            m_oImage = Image.FromFile(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaImagenFacturasLogoTortafen"))
            CoordenadaXImage = 170
            CoordenadaYImage = 10
            TamañoXImage = 30
            TamañoYImage = 30

            ' Four header lines: the college name (16 pt), the delegation name in bold, a rule of
            ' underscores 185 wide, then the address and NIF side by side in columns 150 and 30
            ' wide.
            Me.ConfiguracionLinea(New Object() {sNombreColegio}, New Object() {160}, New Object() {FontStyle.Regular}, New Object() {16}, New Object() {DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-15, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            Me.ConfiguracionLinea(New Object() {sNombreDelegacion}, New Object() {160}, New Object() {FontStyle.Bold}, New Object() {12}, New Object() {DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-10, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            Me.ConfiguracionLinea(New Object() {"__________________________________________________________________________"}, New Object() {185}, New Object() {FontStyle.Bold}, New Object() {12}, New Object() {DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-10, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            Me.ConfiguracionLinea(New Object() {sDireccion, "  NIF: " & sNif}, New Object() {150, 30}, New Object() {FontStyle.Regular, FontStyle.Regular}, New Object() {10, 10}, New Object() {DF_FONT, DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-6, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

        Catch ex As LogSavedException
            Throw ex
        Catch oExc As System.Exception
            LogClient.SaveErrorInRemoteLogFile(oExc)
            Throw New LogSavedException
        End Try
    End Function

    Private Sub NumeroFactura()
        Try
            ' Label from the Textos table with ":" appended, followed by the invoice number.
            ' Unlike the header date, this requires Facturas to have at least one row.
            Me.ConfiguracionLinea(New Object() {dSetTextos.Tables("Textos").Rows(0)("TextNumero_Factura") & ":", m_dSetInforme.Tables("Facturas").Rows(0)("Num_factura")}, New Object() {30, 30}, New Object() {FontStyle.Bold, FontStyle.Bold}, New Object() {11, 10}, New Object() {DF_FONT, DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-15, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            Me.ConfiguracionLinea(New Object() {"_____________________"}, New Object() {180}, New Object() {FontStyle.Bold}, New Object() {12}, New Object() {DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))
        Catch ex As LogSavedException
            Throw ex
        Catch oExc As System.Exception
            LogClient.SaveErrorInRemoteLogFile(oExc)
            Throw New LogSavedException
        End Try
    End Sub

    Private Function Colegiado() As Object
        Dim sIdColegiado As String
        Dim sNombre As String
        Dim sCodigoPostal As String
        Dim sCalle As String
        Dim sMunicipio As String
        Dim sNif As String
        Try
            ' Colegiado must have a row, while its address is optional. Without a
            ' DireccionColegiado row the three address fields stay Nothing, so the postcode line
            ' prints as a single space.
            sIdColegiado = CStr(m_dSetInforme.Tables("Colegiado").Rows(0)("id_Colegiado"))
            sNombre = CStr(m_dSetInforme.Tables("Colegiado").Rows(0)("nombre"))
            sNif = CStr(m_dSetInforme.Tables("Colegiado").Rows(0)("nif"))

            If m_dSetInforme.Tables("DireccionColegiado").Rows.Count > 0 Then
                sCalle = CStr(m_dSetInforme.Tables("DireccionColegiado").Rows(0)("calle"))
                sCodigoPostal = CStr(m_dSetInforme.Tables("DireccionColegiado").Rows(0)("CP"))
                sMunicipio = CStr(m_dSetInforme.Tables("DireccionColegiado").Rows(0)("municipio"))
            End If

            ' Two columns, a 100-wide right-justified label column and an 80-wide left-justified
            ' value column. Only the first line has a label; the following lines put "" in the
            ' first column so their values align under the id.
            Me.ConfiguracionLinea(New Object() {dSetTextos.Tables("Textos").Rows(0)(TEXT_COLEGIADO) & ": ", sIdColegiado}, New Object() {100, 80}, New Object() {FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8}, New Object() {DF_FONT, DF_FONT}, New Object() {EJustify.Right, EJustify.Left})
            m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            Me.ConfiguracionLinea(New Object() {"", sNombre}, New Object() {100, 80}, New Object() {FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8}, New Object() {DF_FONT, DF_FONT}, New Object() {EJustify.Right, EJustify.Left})
            m_oLinea.Add(New LineaPintableInformesImpresion(-8, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            Me.ConfiguracionLinea(New Object() {"", sCalle}, New Object() {100, 80}, New Object() {FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8}, New Object() {DF_FONT, DF_FONT}, New Object() {EJustify.Right, EJustify.Left})
            m_oLinea.Add(New LineaPintableInformesImpresion(-8, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            Me.ConfiguracionLinea(New Object() {"", sCodigoPostal & " " & sMunicipio}, New Object() {100, 80}, New Object() {FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8}, New Object() {DF_FONT, DF_FONT}, New Object() {EJustify.Right, EJustify.Left})
            m_oLinea.Add(New LineaPintableInformesImpresion(-8, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            Me.ConfiguracionLinea(New Object() {"", sNif}, New Object() {100, 80}, New Object() {FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8}, New Object() {DF_FONT, DF_FONT}, New Object() {EJustify.Right, EJustify.Left})
            ' The last line of this block passes 0 as its first argument, where the preceding
            ' lines pass -7 or -8.
            m_oLinea.Add(New LineaPintableInformesImpresion(0, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

        Catch ex As LogSavedException
            Throw ex
        Catch oExc As System.Exception
            LogClient.SaveErrorInRemoteLogFile(oExc)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Valid indexes for GetLinea run from 0 to this count minus 1.
    ''' </summary>
    Public ReadOnly Property NumeroLineas() As Integer
        Get
            Return Me.m_oLinea.Count
        End Get
    End Property

    ''' <summary>
    ''' Default property, so a caller can write contenido(i). An index outside 0..NumeroLineas-1
    ''' makes ArrayList throw ArgumentOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property GetLinea(ByVal indice As Integer) As LineaPintableInformesImpresion
        Get
            Return Me.m_oLinea(indice)
        End Get
    End Property

#End Region

#Region "constantes"

    ''' <summary>
    ''' Spacing values in the same negative form as the per-line values passed to
    ''' LineaPintableInformesImpresion.
    ''' </summary>
    Const ESPACIADO_TITULOS_DETALLE As Integer = -6
    Const ESPACIADO_DETALLE As Integer = -7

    Const TEXT_MARCA_SUPLIDO As String = "(1)"

    ''' <summary>
    ''' Declared as a field, not Const, so unlike its neighbours it can be reassigned.
    ''' </summary>
    Private CODIGO_ESTATUS_RESUMEN_PROVISIONAL As String = "P"

    ''' <summary>
    ''' TEXT_* values are column names in the Textos table of dSetTextos, not the printed text
    ''' itself.
    ''' </summary>
    Const TEXT_HEMOS_RECIBIDO_DE As String = "TextHemosRecibidode"
    Const TEXT_CON_NIFCIF As String = "TextConNifCif"
    Const TEXT_DOMICILIO_EN As String = "TextDomicilioEn"
    Const TEXT_MUNICIPIO_DE As String = "TextMunicipioDe"


    Const TEXT_TOTALES As String = "TextTotales"
    Const TEXT_CLIENTE As String = "TextCliente"
    Const TEXT_ANTICIPOS As String = "TextAnticipos"
    Const TEXT_CARGOSABONOS As String = "TextCargosAbonos"
    Const TEXT_TOTALLIQUIDORECIBIR As String = "TextTotalLiquidoRecibir"
    Const TEXT_TOTALLIQUIDOPERCIBIR As String = "TextTotalLiquidoPercibir"

    Const TEXT_MINUTAS As String = "TextMinuta"
    Const TEXT_NUMIVA As String = "TextNumIva"
    Const TEXT_LIQUIDACIONEFECTIVACUENTA As String = "TextLiquidacionEfectivaCuenta"
    Const TEXT_EMPLAZAMIENTO As String = "TextEmplazamiento"
    Const TEXT_TEXTOTRANSFERENCIAS As String = "TextInformeTransferencias"

    Const TEXT_CUENTA As String = "TextCuenta"
    Const TEXT_DOCUMENTOS As String = "TextDocumento"
    Const TEXT_FASE As String = "TextFase"

#End Region


    Private Const IMAGEN_LOGO_TORTAFEN As String = "logoTORTAFEN"
    
End Class
