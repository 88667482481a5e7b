Imports Generic.Log
Imports Generic.Log.Client

''' <summary>
''' What goes on envelopes and labels: one table of dSetContenido per label (named by the key the
''' caller gives), a row per printed line part with its title, its text, the line it goes on
''' (MargenSuperior) and its offset from the left (MargenIzquierdo). Imprimible and
''' FormConfiguracionImpresion draw it; UtilidadesImpresion and the screens fill it. No file of the
''' project declares it; written from those callers.
''' </summary>
Public Class ContenidoImprimible

    Private Const COLUMNA_TITULO As String = "TituloLinea"
    Private Const COLUMNA_CONTENIDO As String = "ContenidoLinea"
    Private Const COLUMNA_MARGEN_SUPERIOR As String = "MargenSuperior"
    Private Const COLUMNA_MARGEN_IZQUIERDO As String = "MargenIzquierdo"

    ''' <summary>One table per label, in the order the labels were first given a line.</summary>
    Public dSetContenido As New DataSet
    ''' <summary>Divides the letter size to give the height of a line (mm); larger means closer lines.</summary>
    Public dInterlineado As Double = 1
    ''' <summary>Drawn at the top left of every label when set.</summary>
    Public Imagen As System.Drawing.Image

    ''' <summary>How many labels the content holds.</summary>
    Public ReadOnly Property NumeroTablas() As Integer
        Get
            Return dSetContenido.Tables.Count
        End Get
    End Property

    ''' <summary>
    ''' Adds a titled part to line iLinea of label sTabla, iMargenIzquierdo from the left (a second
    ''' part on the same line goes further right).
    ''' </summary>
    Public Sub AñadirLinea(ByVal sTabla As String, ByVal iLinea As Integer, ByVal sTitulo As String, ByVal sContenido As String, ByVal iMargenIzquierdo As Integer)
        Try
            Dim dTable As DataTable
            If dSetContenido.Tables.Contains(sTabla) Then
                dTable = dSetContenido.Tables(sTabla)
            Else
                dTable = dSetContenido.Tables.Add(sTabla)
                dTable.Columns.Add(COLUMNA_TITULO, GetType(String))
                dTable.Columns.Add(COLUMNA_CONTENIDO, GetType(String))
                dTable.Columns.Add(COLUMNA_MARGEN_SUPERIOR, GetType(Integer))
                dTable.Columns.Add(COLUMNA_MARGEN_IZQUIERDO, GetType(Integer))
            End If
            dTable.Rows.Add(sTitulo, sContenido, iLinea, iMargenIzquierdo)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>A part with no title (addresses on envelopes).</summary>
    Public Sub AñadirLineaSinTitulo(ByVal sTabla As String, ByVal iLinea As Integer, ByVal sContenido As String, ByVal iMargenIzquierdo As Integer)
        AñadirLinea(sTabla, iLinea, "", sContenido, iMargenIzquierdo)
    End Sub

    Public Function DameTituloEntidadLinea(ByVal sTabla As String, ByVal iFila As Integer) As String
        Return dSetContenido.Tables(sTabla).Rows(iFila)(COLUMNA_TITULO).ToString()
    End Function

    Public Function DameContenidoEntidadLinea(ByVal sTabla As String, ByVal iFila As Integer) As String
        Return dSetContenido.Tables(sTabla).Rows(iFila)(COLUMNA_CONTENIDO).ToString()
    End Function

    ''' <summary>The line the part goes on (0 the first).</summary>
    Public Function DameMargenSuperiorLinea(ByVal sTabla As String, ByVal iFila As Integer) As Integer
        Return CInt(dSetContenido.Tables(sTabla).Rows(iFila)(COLUMNA_MARGEN_SUPERIOR))
    End Function

    Public Function DameMargenIzquierdoLinea(ByVal sTabla As String, ByVal iFila As Integer) As Integer
        Return CInt(dSetContenido.Tables(sTabla).Rows(iFila)(COLUMNA_MARGEN_IZQUIERDO))
    End Function

End Class
