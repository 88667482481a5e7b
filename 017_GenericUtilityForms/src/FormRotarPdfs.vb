' Lets the user set the page orientation of a list of PDF files that arrives as a DataTable in the
' constructor. On load the table is bound to the list view with a file icon and sorted by its date
' column, newest first. Apply runs RotarPdf on every listed file, overwriting it in place, and
' refreshes each row's date. Delete removes rows from the list only, while Enter or a double click
' opens the selected file. Helper methods log unexpected errors and rethrow LogSavedException, so
' the event handlers that catch it show a message without logging the same error twice.
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports iTextSharp.text.pdf
Imports System.IO
Imports Generic.Resources
Imports Gui.Forms
Imports Gui

Public Class FormRotarPdfs
    Implements IResourceKeys, IContextMenuProvider

    Public Sub New(ByVal dTableDocumentos As DataTable)

        ' The table is kept so that CargarListView can bind it when the form loads.
        m_dTableDocumentos = dTableDocumentos

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        'metodo que inicializa las variables con los resourcekeys asociados al formulario
		SetResourceKeys()

        'Inicializamos el WXPContextMenu que se va a utilizar en el form
        InitWXPContextMenu()

    End Sub

    ''' <summary>
    ''' Holds one resource key, so the image list gets a single icon at index 0, which
    ''' CargarListView gives to every row.
    ''' </summary>
    Private oArrayRecursosImagenes As String() = New String(0) {"imgIconoFichero"}
    Private Const EXTENSION_FICHERO_PDF As String = ".pdf"
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Try
            Me.buttonAceptar.ResourceKeyForText = "TextAplicar"
            Me.buttonCancelar.ResourceKeyForText = "TextFinalizar"
            Me.labelAngulo.ResourceKeyForText = "TextOrientacion"
            Me.LabelArchivos.ResourceKeyForText = "TextFichero"
            Me.ResourceKeyForText = "TextHerramientasRotarPdfs"
            Me.labelExplicación.ResourceKeyForText = "TextExplicacionOrientacionpdfs"
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Mostramos mensaje genérico
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#Region "Implementación de la Interfaz IContextMenuProvider"
    '/// <summary> 
    '/// WinContextMenu: Devuelve el menú contextual en formato WinXPContextMenu a ocupar
    '/// </summary> 
    Private m_WXPcontextMenu As WinXPContextMenuGroup
    Dim m_dTableDocumentos As DataTable
    ''' <summary>
    ''' Returns the empty group created in the constructor, so the form supplies no context menu
    ''' entries of its own.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    '/// <summary> 
    '/// InitWXPContextMenu: Crea el menú contextual en formato WinXPContextMenu a ocupar
    '/// </summary> 
    Private Sub InitWXPContextMenu()

        'Inicializamos el WXPContextMenu
        Me.m_WXPcontextMenu = New WinXPContextMenuGroup
    End Sub
#End Region
    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            Dim iNumArchivosReOrientados As Integer
            ' Each file has its own Try, so a file that fails shows an error and the loop goes on
            ' to the next one; the closing message counts only files whose rotation returned
            ' without an exception.
            For Each item As ListViewItem In Me.listViewPdfs.Items
                Try
                    ' True overwrites the original file, and the combo text is converted to the
                    ' Integer angle. Example: choosing 90 sets every page of every listed file to
                    ' 90.
                    RotarPdf(item.SubItems(0).Text, Me.comboAngulo.Text, True)
                    iNumArchivosReOrientados += 1
                    ' Column 1 is the date column used by the sorter, refreshed here so the row
                    ' shows the file's new write time.
                    item.SubItems(1).Text = IOUtils.GetLastModifyDateTime(item.SubItems(0).Text)
                Catch ex As Exception
                    WinMsgForm.ShowError(IOUtils.GetFileNameFromPath(item.SubItems(0).Text) & "  " & ResourcesPool.GetString("TextDefaultError") & "  " & ResourcesPool.GetString("TextMessageAchivoAbiertoProtegidoContraEscritura"))
                End Try
            Next
            WinMsgForm.ShowMsg(iNumArchivosReOrientados.ToString & " " & ResourcesPool.GetString("TextFichero") & " " & ResourcesPool.GetString("TextReOrientados"))
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Mostramos mensaje genérico
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub InicializarImageList()
        Try
            ' Clearing first means a repeated call does not add the icons twice.
            With Me.ImageListIconos
                .Images.Clear()
                .ImageSize = New System.Drawing.Size(16, 16)
                Dim iconoEstado As Image
                For i As Integer = 0 To oArrayRecursosImagenes.Length - 1 Step 1
                    iconoEstado = ResourcesPool.GetBitmap(oArrayRecursosImagenes(i))
                    .Images.Add(iconoEstado)
                Next
                Me.listViewPdfs.SmallImageList = Me.ImageListIconos
            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub FormRotarPdfs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Index 0 gives the angle combo a value before the user can press Apply. The image
            ' list must be filled before CargarListView, because that method sets ImageIndex 0 on
            ' every row.
            Me.comboAngulo.SelectedIndex = 0
            Me.InicializarImageList()
            CargarListView()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Mostramos mensaje genérico
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Friend Sub listViewPdfs_ItemDblClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewPdfs.DoubleClick
        Try

            ' If nothing is selected, the first row is chosen, so a double click on empty space
            ' still opens a file.
            If listViewPdfs.SelectedItems.Count = 0 And listViewPdfs.Items.Count > 0 Then
                listViewPdfs.Items.Item(0).Selected = True
            End If
            If listViewPdfs.SelectedItems.Count > 0 Then
                Me.listViewPdfs.Focus()
                listViewPdfs.SelectedItems.Item(0).Focused = True
                ' The item text is column 0, the full path that RotarPdf also reads.
                Dim sCamino As String = listViewPdfs.SelectedItems.Item(0).Text
                ' A file that was moved or deleted since loading is skipped without a message.
                If IO.File.Exists(sCamino) Then
                    IOUtils.StartFile(sCamino)

                End If
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Mostramos mensaje genérico
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub CargarListView()
        Try
            With Me.listViewPdfs
                ' With single selection the Delete handler removes at most one row per key press.
                .MultiSelect = False

                .Bind(m_dTableDocumentos)
                .Columns.Item(0).Width = "660"
                .Columns.Item(1).Width = "90"

                .ChangeLanguage(ResourcesPool.Manager)
                ' The loop assumes Bind created one item per table row in the same order.
                For i As Integer = 0 To m_dTableDocumentos.Rows.Count - 1 Step 1
                    .Items.Item(i).ImageIndex = 0
                Next

                ' Sorts by column 1 as dates, newest first, matching the column that Apply
                ' refreshes.
                Dim colSorter As ListViewColumnSorter = New ListViewColumnSorter(1)
                colSorter.Sorting = System.Windows.Forms.SortOrder.Descending
                colSorter.CompararPor = ListViewColumnSorter.TipoCompare.Fecha

                .Sorting = System.Windows.Forms.SortOrder.Descending

                .ListViewItemSorter = colSorter
                .Sort()

            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Private Sub listViewPdfs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listViewPdfs.KeyDown
        Try
            Dim iUltimoIndex As Integer
            If e.KeyValue = 46 Then 'Tecla SUPR
                If listViewPdfs.SelectedItems.Count > 0 Then
                    ' Only the list row is removed; the file on disk stays untouched.
                    For Each itm As System.Windows.Forms.ListViewItem In listViewPdfs.SelectedItems
                        iUltimoIndex = itm.Index
                        itm.Remove()

                    Next
                End If

                If listViewPdfs.Items.Count > 0 Then
                    ' Selects the row before the removed one. Example: removing index 3 selects
                    ' index 2, while removing index 0 or 1 selects index 0.
                    If iUltimoIndex - 1 > 0 Then
                        listViewPdfs.Items.Item(iUltimoIndex - 1).Selected = True
                    Else
                        listViewPdfs.Items.Item(0).Selected = True
                    End If
                End If

            End If
            If e.KeyValue = 13 Then ' Enter
                If listViewPdfs.SelectedItems.Count > 0 Then
                    ' Enter reuses the double-click logic, which opens the selected file.
                    listViewPdfs_ItemDblClick(sender, e)

                End If
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Mostramos mensaje genérico
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Clase para controlar el ordenamiento de las columnas del ListView
    ''' </summary>
    Public Class ListViewColumnSorter
        Inherits Object
        Implements IComparer

        Enum TipoCompare
            Cadena
            Numero
            Fecha
        End Enum

        Public CompararPor As TipoCompare

        Public ColumnIndex As Integer = 0
        Public Sorting As SortOrder = SortOrder.Ascending

        Public Sub New()
            Me.ColumnIndex = 0
        End Sub

        Public Sub New(ByVal columna As Int32)
            Me.ColumnIndex = columna
        End Sub

        ''' <summary>
        ''' Returns -1, 0 or 1 using the text of the ColumnIndex subitem of both items. Descending
        ''' swaps the signs of Minimo and Maximo. Example: ascending on dates 01/02 and 03/02 gives
        ''' -1, and descending gives 1.
        ''' </summary>
        Public Overridable Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
            Dim Comparacion As Int32
            Dim Minimo As Int32 = -1
            Dim Maximo As Int32 = 1

            'Valores absolutos
            Dim ValorX As String
            Dim ValorY As String

            ' With SortOrder.None every pair counts as equal, so the current order is kept.
            If Me.Sorting = SortOrder.None Then
                Return 0
            End If

            ValorX = CStr(CType(a, ListViewItem).SubItems(Me.ColumnIndex).Text)
            ValorY = CStr(CType(b, ListViewItem).SubItems(Me.ColumnIndex).Text)

            If Me.Sorting = SortOrder.Descending Then
                Minimo = 1
                Maximo = -1
            End If

            Select Case Me.CompararPor

                ' If either text fails to parse as a date, the code falls back to a
                ' case-insensitive text comparison, flipped by Maximo for descending order.
                Case TipoCompare.Fecha
                    Try
                        Dim fechaX = DateTime.Parse(ValorX)
                        Dim fechaY = DateTime.Parse(ValorY)

                        If fechaX < fechaY Then
                            Comparacion = Minimo
                        ElseIf fechaX = fechaY Then
                            Comparacion = 0
                        Else
                            Comparacion = Maximo
                        End If
                    Catch ex As Exception
                        ' String.Compare may return any sign-bearing value, not just -1 or 1; only
                        ' its sign matters to the sort.
                        Comparacion = String.Compare(ValorX, ValorY, True) * Maximo
                    End Try


                Case TipoCompare.Numero
                    Try
                        Dim numeroX As Decimal = Decimal.Parse(ValorX)
                        Dim numeroY As Decimal = Decimal.Parse(ValorY)

                        If numeroX < numeroY Then
                            Comparacion = Minimo
                        ElseIf numeroX = numeroY Then
                            Comparacion = 0
                        Else
                            Comparacion = Maximo
                        End If
                    Catch ex As Exception
                        Comparacion = String.Compare(ValorX, ValorY, True) * Maximo
                    End Try

                Case Else
                    Comparacion = String.Compare(ValorX, ValorY, True) * Maximo
            End Select

            Return Comparacion
        End Function
    End Class

    ''' <summary>
    ''' Sets the absolute rotation of every page to iAngulo rather than adding to the current one. A
    ''' page already at 90 that is given 90 stays at 90. A path that does not exist returns without
    ''' doing anything and without an error.
    ''' </summary>
    Public Sub RotarPdf(ByVal sRutaArchivoInicial As String, ByVal iAngulo As Integer, ByVal bsobreEscribir As Boolean)
        Dim reader As PdfReader
        Dim stamper As PdfStamper
        Try
            If IO.File.Exists(sRutaArchivoInicial) Then
                Dim sRutaArchvioFinal As String
                Dim sruta As String
                ' Without overwrite, the original is read and the result goes to a new file whose
                ' name ends in "rotado.pdf".
                If Not bsobreEscribir Then

                    sRutaArchvioFinal = sRutaArchivoInicial
                    sruta = IOUtils.GetFileNameWithoutExtension(sRutaArchivoInicial) & "rotado.pdf"

                Else
                    'Vemos cual sería el directorio donde mecanografiar el fichero old y new
                    IO.File.Copy(sRutaArchivoInicial, IOUtils.GetFileNameWithoutExtension(sRutaArchivoInicial) & "temp.pdf")

                    sRutaArchvioFinal = IOUtils.GetFileNameWithoutExtension(sRutaArchivoInicial) & "temp.pdf"
                    sruta = sRutaArchivoInicial
                End If

                reader = New PdfReader(sRutaArchvioFinal)
                ' PDF page numbers in PdfReader start at 1, so the loop runs from 1 to
                ' NumberOfPages inclusive.
                For p As Integer = 1 To reader.NumberOfPages
                    Dim rotate As PdfNumber = New PdfNumber(iAngulo)
                    Dim pageDict As PdfDictionary = reader.GetPageN(p)
                    ' Only the page dictionaries in memory are changed here; nothing is written to
                    ' disk until the stamper is closed.
                    pageDict.Put(PdfName.ROTATE, rotate)
                Next
                ' FileMode.Create truncates an existing file, so in overwrite mode the original is
                ' replaced by the stamped output.
                Using oSalida As New FileStream(sruta, FileMode.Create) ' the served iTextSharp leaves the stream open
                    stamper = New PdfStamper(reader, oSalida)
                    ' Closing the stamper writes the modified PDF to the stream.
                    stamper.Close()
                End Using
                reader.Close()
                ' Setting both to Nothing keeps the Finally block from closing them a second time
                ' on the success path.
                stamper = Nothing
                reader = Nothing

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally

            ' On an error path these close whatever was still open before the temp file is
            ' deleted, because an open reader would lock the copy.
            If Not stamper Is Nothing Then
                stamper.Close()
                stamper = Nothing
            End If
            If Not reader Is Nothing Then
                reader.Close()
                reader = Nothing
            End If
            'Utilizamos un Try Catch por si han salido de la app y el file está cerrado
            Try
                'si es el caso, borramos el archivo temporal
                If IO.File.Exists(IOUtils.GetFileNameWithoutExtension(sRutaArchivoInicial) & "temp.pdf") Then IO.File.Delete(IOUtils.GetFileNameWithoutExtension(sRutaArchivoInicial) & "temp.pdf")
            Catch ex As Exception

            End Try
        End Try
    End Sub

End Class
