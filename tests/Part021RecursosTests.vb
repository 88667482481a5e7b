Imports System.Drawing
Imports System.Text.RegularExpressions
Imports Generic.Resources

''' <summary>
''' 021's shared resources, registered as TorneRa's start registers them (SolteVan.TorneRa.Recursos, key 1):
''' every key that the code reads with a literal or a constant (also a side menu's item and a grid's column header) is there
''' with the type its reader expects,
''' and Galician gives the Spanish text of a key it lacks.
''' </summary>
Public Class Part021RecursosTests

    Shared Sub New()
        Dim oRecursos As New ResourceItem()
        oRecursos.ResourceName = "SolteVan.TorneRa.Recursos"
        oRecursos.AddLanguage(LanguagesClass.Languages.Spanish, "RecursosEspanol")
        oRecursos.AddLanguage(LanguagesClass.Languages.Galician, "RecursosGallego")
        oRecursos.AddImagesResource("imagenestraza")
        ResourcesPool.AddResourceItem(1, oRecursos)
    End Sub

    ''' <summary>The .vb files of the parts in the build (019 is not) and of Generic.</summary>
    Private Shared Function Fuentes() As List(Of String)
        Dim sRaiz As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(sRaiz, "TorneRa.slnx"))
            sRaiz = Path.GetDirectoryName(sRaiz.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Dim oFicheros As New List(Of String)
        For Each sCarpeta As String In Directory.GetDirectories(sRaiz)
            Dim sNombre As String = Path.GetFileName(sCarpeta)
            If (Regex.IsMatch(sNombre, "^\d{3}_") AndAlso Not sNombre.StartsWith("019")) OrElse sNombre = "Generic" Then
                For Each sFichero As String In Directory.GetFiles(sCarpeta, "*.vb", SearchOption.AllDirectories)
                    If Not Regex.IsMatch(sFichero, "[/\\](bin|obj)[/\\]") Then oFicheros.Add(File.ReadAllText(sFichero))
                Next
            End If
        Next
        Return oFicheros
    End Function

    <Test>
    Public Sub CadaClaveQueLeeElCodigoEstaEnLosRecursosEnEspanolConSuTipo()
        Dim oFuentes As List(Of String) = Fuentes()
        ' The constants and fields that hold a key: name -> values.
        Dim oConstantes As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
        Dim rConstante As New Regex("^\s*(?:(?:Private|Protected|Public|Friend|Shared|ReadOnly|Dim|Const)\s+)+(\w+)(?:\s+As\s+(?:String|Object))?\s*=\s*""([^""]*)""\s*(?:'.*)?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
        For Each sFuente As String In oFuentes
            For Each m As Match In rConstante.Matches(sFuente)
                If Not oConstantes.ContainsKey(m.Groups(1).Value) Then oConstantes(m.Groups(1).Value) = New List(Of String)
                oConstantes(m.Groups(1).Value).Add(m.Groups(2).Value)
            Next
        Next
        ' The arrays of keys that a reader takes by index (CStr(array(i))).
        Dim oArrays As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
        ' This search begins at its literal, and the column search below runs only on the files that name TablesManagerColumn:
        ' Mono tries a leading (\w+) at every character of the sources, which took minutes.
        For Each sFuente As String In oFuentes
            For Each m As Match In Regex.Matches(sFuente, "(?<=\b(\w+)\s+)As\s+String\(\)\s*=\s*New\s+String\(\)\s*\{([^}]*)\}", RegexOptions.IgnoreCase)
                oArrays(m.Groups(1).Value) = Regex.Matches(m.Groups(2).Value, """([^""]*)""").Cast(Of Match)().Select(Function(c) c.Groups(1).Value).ToList()
            Next
        Next
        Dim Claves = Function(sArgumento As String) As List(Of String)
                         Dim mArray As Match = Regex.Match(sArgumento, "^\s*\(?\s*CStr\(\s*(\w+)\s*\(", RegexOptions.IgnoreCase)
                         If mArray.Success Then Return If(oArrays.ContainsKey(mArray.Groups(1).Value), oArrays(mArray.Groups(1).Value), New List(Of String))
                         Dim sArg As String = sArgumento.Trim().Trim("("c, ")"c).Trim()
                         If sArg.StartsWith("""") Then Return New List(Of String) From {sArg.Trim(""""c)}
                         Dim sNombre As String = sArg.Substring(sArg.LastIndexOf("."c) + 1)
                         If oConstantes.ContainsKey(sNombre) Then Return oConstantes(sNombre)
                         Return New List(Of String)
                     End Function
        Dim rLector As New Regex("ResourcesPool\.(GetString|GetStringServidor|GetBitmap|GetObject|GetIcon)\s*\(\s*(\(\s*""[^""]*""\s*\)|""[^""]*""|\(\s*[\w.]+\s*\)|CStr\(\s*\w+\s*\(\s*\w+\s*\)\s*\)|[\w.]+)\s*\)(\s*,\s*(?:System\.Drawing\.)?Icon\b)?", RegexOptions.IgnoreCase)
        ' The server components ask in the caller's language: GetStringServidor(key, language).
        Dim rServidor As New Regex("\bGetStringServidor\s*\(\s*(""[^""]*""|[\w.]+)\s*,", RegexOptions.IgnoreCase)
        ' A side menu's item gets its text from the key passed to AddMenuItem.
        Dim rMenu As New Regex("\.AddMenuItem\(\s*(?:_\s*)?(""[^""\s]*""|[\w.]+)\s*(?:_\s*)?,", RegexOptions.IgnoreCase)
        ' A grid's header is "TextColumn" and the name (or alias) of the column a TablesManagerColumn adds, unless it is hidden.
        Dim rColumna As New Regex("(\w+)\s*=\s*New\s+(?:[\w.]*\.)?TablesManagerColumn\b(.*?)\.AddColumn\(\s*\1\s*\)", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        Dim rPropiedad As New Regex("\.ResourceKey(For(?:Text|Title|Tooltip|Question|RegistersText|GroupText|DateCheckError|PageText|OfText|NextButton|PreviousButtonText|TootipMessage|Picture|Image|ImageOver|ImageDown|BgImage|Tick))?\s*=\s*(""[^""]*""|[\w.]+)\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
        Dim oFaltan As New List(Of String)
        Dim nClaves As Integer = 0
        Dim Comprobar = Sub(sClave As String, sTipo As String)
                            If sClave.Trim() = "" Then Return
                            nClaves += 1
                            Select Case sTipo
                                Case "Text"
                                    ' A missing key gives itself back; asked in capitals, a key whose text is its own name ("Información") gives its text.
                                    If ResourcesPool.GetString(sClave.ToUpper()) = sClave.ToUpper() Then oFaltan.Add(sClave & " (texto)")
                                Case "Icon"
                                    If Not TypeOf ResourcesPool.GetObject(sClave) Is Icon Then oFaltan.Add(sClave & " (Icon)")
                                Case Else
                                    If Not TypeOf ResourcesPool.GetObject(sClave) Is Image Then oFaltan.Add(sClave & " (Image)")
                            End Select
                        End Sub
        ResourcesPool.LoadLanguage(LanguagesClass.Languages.Spanish)
        For Each sFuente As String In oFuentes
            For Each m As Match In rLector.Matches(sFuente)
                Dim sLector As String = m.Groups(1).Value.ToLower()
                Dim sTipo As String = If(sLector.StartsWith("getstring"), "Text", If(sLector = "geticon" OrElse m.Groups(3).Success, "Icon", "Image"))
                For Each sClave As String In Claves(m.Groups(2).Value)
                    Comprobar(sClave, sTipo)
                Next
            Next
            ' A file that imports ResourcesPool reads a key with a bare GetString("key").
            If sFuente.Contains("Imports Generic.Resources.ResourcesPool") Then
                For Each m As Match In Regex.Matches(sFuente, "(?<![.\w])GetString\s*\(\s*""([^""]+)""\s*\)")
                    Comprobar(m.Groups(1).Value, "Text")
                Next
            End If
            For Each m As Match In rServidor.Matches(sFuente)
                For Each sClave As String In Claves(m.Groups(1).Value)
                    Comprobar(sClave, "Text")
                Next
            Next
            For Each m As Match In rMenu.Matches(sFuente)
                For Each sClave As String In Claves(m.Groups(1).Value)
                    Comprobar(sClave, "Text")
                Next
            Next
            If sFuente.IndexOf("TablesManagerColumn", StringComparison.OrdinalIgnoreCase) >= 0 Then
                For Each m As Match In rColumna.Matches(sFuente)
                    Dim sMiembro As String = "(?:\b" & m.Groups(1).Value & "|^\s*)\."
                    If Regex.IsMatch(m.Groups(2).Value, sMiembro & "Visibility\s*=\s*\S*Hidden", RegexOptions.Multiline Or RegexOptions.IgnoreCase) Then Continue For
                    Dim mNombre As Match = Regex.Match(m.Groups(2).Value, sMiembro & "ColumnAlias\s*=\s*(""[^""]*""|[\w.]+)", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    If Not mNombre.Success Then mNombre = Regex.Match(m.Groups(2).Value, sMiembro & "ColumnName\s*=\s*(""[^""]*""|[\w.]+)", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    For Each sColumna As String In Claves(mNombre.Groups(1).Value)
                        Comprobar("TextColumn" & sColumna, "Text")
                    Next
                Next
            End If
            For Each m As Match In rPropiedad.Matches(sFuente)
                Dim sTipo As String = If(Regex.IsMatch(m.Groups(1).Value, "Picture|Image|Tick", RegexOptions.IgnoreCase), "Image", "Text")
                For Each sClave As String In Claves(m.Groups(2).Value)
                    Comprobar(sClave, sTipo)
                Next
            Next
        Next
        Check.IsTrue(nClaves > 2000, "the code's keys were found (" & nClaves & ")")
        Check.AreEqual(0, oFaltan.Count, "keys missing from the Spanish resources: " & String.Join(", ", oFaltan.Distinct().Take(40)))
    End Sub

    ''' <summary>
    ''' A file's Firmas grid in the structure screen binds the table that 032 builds in code (PrepararDatosFirmasArchivoParaListView,
    ''' which the scan above can't read): each header, "TextColumn" and the column's name, has its Spanish text.
    ''' </summary>
    <Test>
    Public Sub LaRejillaDeFirmasDeUnFicheroTieneSusCabecerasEnEspanol()
        ResourcesPool.LoadLanguage(LanguagesClass.Languages.Spanish)
        Dim tCodigo As Type = GetType(SolteVan.EvlaRex.RegistroDocumental.FormEstructuraDocumentalCode)
        Dim oCodigo As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(tCodigo)
        Using oRejilla As New Gui.Forms.WinListView()
            oRejilla.Bind(DirectCast(tCodigo.GetMethod("PrepararDatosFirmasArchivoParaListView", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oCodigo, New Object() {Nothing}), DataTable))
            Dim asCabeceras As String() = oRejilla.Columns.Cast(Of ColumnHeader)().Select(Function(c) c.Text).ToArray()
            Check.AreEqual(7, asCabeceras.Length, "the grid's columns")
            Check.AreEqual("", String.Join(", ", asCabeceras.Where(Function(s) s.StartsWith("TextColumn", StringComparison.OrdinalIgnoreCase))), "headers without their text")
        End Using
    End Sub

    <Test>
    Public Sub GallegoDaSuTextoYElEspanolDeLaClaveQueNoTiene()
        Try
            ResourcesPool.LoadLanguage(LanguagesClass.Languages.Galician)
            Check.AreEqual("Busca de arquitectos", ResourcesPool.GetString("TextBusquedaArq"))
            Check.AreEqual("Selección de certificados", ResourcesPool.GetString("TextSeleccionDeCertificados"))
        Finally
            ResourcesPool.LoadLanguage(LanguagesClass.Languages.Spanish)
        End Try
    End Sub

End Class
