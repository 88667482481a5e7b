' Supplies the ordering rules for the document-structure form's tree and list views, along with
' column index enums and a delegate type declared on the partial form class. CustomNodeSorter
' orders TreeNodes by reading typed attributes from a Hashtable stored in each node's Tag. It
' picks the rule from the first node's type: text order for files and folders, numeric id order
' for documents and directories. COrdenarListview orders ListViewItems by one column, trying
' numeric, then date, then string comparison, and swaps the operands for any order other than
' ascending. Option Strict Off lets the Object attribute values be compared with enum members and
' integers through late binding.
Option Strict Off
Option Explicit On
Imports Generic.Log
Imports Generic.Log.Client
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Gui.FormsC
Imports SolteVan.EvlaRex

Partial Public Class FormEstructuraDocumentalCode


#Region "Variables"

#End Region

#Region "Enumeraciones"

    ''' <summary>
    ''' Zero-based column positions; position 0 is the item's own text, since a ListViewItem's first
    ''' subitem holds it.
    ''' </summary>
    Private Enum ColumnasListViewDetalles
        Nombre = 0
        Carpeta = 1
        EstatusFirma = 2
    End Enum

    ''' <summary>
    ''' Zero-based positions of the signature certificate columns, indexed the same way as
    ''' ListViewItem.SubItems.
    ''' </summary>
    Private Enum ColumnsInfoFirmaArchivos
        Nombre = 0
        Nif = 1
        CA = 2
        EntidadCertificadora = 3
        NumeroSerie = 4
        FechaInicioValidez = 5
        FechaFinValidez = 6
    End Enum

#End Region

#Region "Delegados"

    Public Delegate Sub FormShowEventHandler(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
#End Region

#Region "Objetos"

#End Region

#Region "Métodos - Públicos"

#End Region

#Region "Métodos - Privados"

#End Region
End Class
#Region "ComparadorNodos"
''' <summary>
''' Clase para ordenar los nodos por colecciones
''' </summary>
''' <remarks></remarks>
Friend Class CustomNodeSorter
    Implements System.Collections.IComparer

#Region "IComparer Members"

    ''' <summary>
    ''' Only x's node type selects the rule, and y's type is never checked. A branch that assigns
    ''' nothing, such as an unknown node type, leaves the default result 0.
    ''' </summary>
    Friend Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim tx As TreeNode = DirectCast(x, TreeNode)
        Dim ty As TreeNode = DirectCast(y, TreeNode)

        If (ObtenerValorAtributoEnNodo(tx, TipoAtributos.TipoNodo) = TipoNodo.Fichero) Then
            ' Files and folders sort by display text using the culture-aware String.CompareTo.
            Compare = tx.Text.CompareTo(ty.Text)

        ElseIf (ObtenerValorAtributoEnNodo(tx, TipoAtributos.TipoNodo) = TipoNodo.Carpeta) Then
            Compare = tx.Text.CompareTo(ty.Text)

        ElseIf (ObtenerValorAtributoEnNodo(tx, TipoAtributos.TipoNodo) = TipoNodo.Documento) Then
            ' IIf never yields 0, so equal ids give 1; for ids 3 and 5 the result is -1. When y
            ' has no id, x comes first.
            If (ObtenerValorAtributoEnNodo(ty, TipoAtributos.IdDocumento) IsNot Nothing) Then
                Compare = IIf(CInt(ObtenerValorAtributoEnNodo(tx, TipoAtributos.IdDocumento)) < CInt(ObtenerValorAtributoEnNodo(ty, TipoAtributos.IdDocumento)), -1, 1)
            Else
                Compare = -1
            End If

        ElseIf (ObtenerValorAtributoEnNodo(tx, TipoAtributos.TipoNodo) = TipoNodo.Directorio) Then

            ' Positive structure ids sort ascending, the same way as document ids.
            If (ObtenerValorAtributoEnNodo(tx, TipoAtributos.EstructuraIdEstructura) > 0) Then
                If (ObtenerValorAtributoEnNodo(ty, TipoAtributos.EstructuraIdEstructura) IsNot Nothing) Then
                    Compare = IIf(CInt(ObtenerValorAtributoEnNodo(tx, TipoAtributos.EstructuraIdEstructura)) < CInt(ObtenerValorAtributoEnNodo(ty, TipoAtributos.EstructuraIdEstructura)), -1, 1)
                Else
                    Compare = -1
                End If
            Else
                ' Non-positive ids sort descending because the test is reversed: for -2 and -7, -2
                ' > -7 gives -1, so -2 comes first. An x without an id assigns nothing and so
                ' yields 0.
                If (ObtenerValorAtributoEnNodo(tx, TipoAtributos.EstructuraIdEstructura) IsNot Nothing) Then
                    If (ObtenerValorAtributoEnNodo(ty, TipoAtributos.EstructuraIdEstructura) IsNot Nothing) Then
                        Compare = IIf(CInt(ObtenerValorAtributoEnNodo(tx, TipoAtributos.EstructuraIdEstructura)) > CInt(ObtenerValorAtributoEnNodo(ty, TipoAtributos.EstructuraIdEstructura)), -1, 1)
                    Else
                        Compare = -1
                    End If
                Else
                End If
            End If


        End If

    End Function

#End Region

    ''' <summary>
    ''' Reads one attribute's Valor from the Hashtable kept in the node's Tag, keyed by
    ''' TipoAtributos. A missing node, Tag or key returns Nothing, which the comparer treats as an
    ''' absent id.
    ''' </summary>
    Private Function ObtenerValorAtributoEnNodo(ByVal oNodo As TreeNode, ByVal iTipoAtributo As TipoAtributos) As Object
        Try
            If oNodo Is Nothing OrElse oNodo.Tag Is Nothing Then
                Return Nothing
            Else
                ' This implicit conversion relies on Option Strict Off; a Tag of another type
                ' throws here and goes through the logging handler below.
                Dim htAtributosDocumento As Hashtable = oNodo.Tag  ' Recuperamos el hashtable q contiene los atributos

                If htAtributosDocumento.ContainsKey(iTipoAtributo) Then
                    Dim oAtributoEstructura As AtributoEstructuraDocumental = htAtributosDocumento(iTipoAtributo)

                    Return oAtributoEstructura.Valor
                Else
                    Return Nothing
                End If
            End If
        Catch ex As LogSavedException
            ' An exception that has already been logged passes through unchanged, so it is not
            ' logged twice.
            Throw ex
        Catch ex As System.Exception
            ' Other failures are written to the remote log once and replaced by LogSavedException,
            ' which the handler above then lets through without logging again.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

End Class
#End Region

#Region "Comparador para ordenar listview"
''' <summary>
''' Orders ListViewItems by the text of one column, with the column and direction fixed at
''' construction; changing either needs a new instance.
''' </summary>
Friend Class COrdenarListview
    Implements System.Collections.IComparer

    Dim vIndiceColumna As Integer       'Indice de columna por el que se va a ordenar
    ''' <summary>
    ''' Any value other than Ascending, including None, takes the descending branch in Ordenar.
    ''' </summary>
    Dim vTipoOrden As System.Windows.Forms.SortOrder         'Tipo de Orden.Ascending= ascendiente; Descending=Descendiente.

    Friend Sub New(ByVal pIndiceColumna As Integer, ByVal pTipoOrden As System.Windows.Forms.SortOrder)
        ' Inicializamos el objeto con la columna por la que se va a ordenar y el tipo de ordenación (ascendente o descendente)
        vIndiceColumna = pIndiceColumna
        vTipoOrden = pTipoOrden
    End Sub

    ''' <summary>
    ''' Returns negative, zero or positive in the IComparer convention; Compare delegates here.
    ''' </summary>
    Friend Function Ordenar(ByVal x As Object, ByVal y As Object) As Integer
        ' Tomamos las dos filas a comparar
        Dim ListViewX As ListViewItem = CType(x, ListViewItem)
        Dim ListViewY As ListViewItem = CType(y, ListViewItem)
        Dim VlValorColumnaX As String
        Dim VlValorColumnaY As String

        If ListViewX.SubItems.Count <= vIndiceColumna Then  ' Evitamos una excepción si tenemos menos columnas que vIndiceColumna
            ' A missing cell counts as an empty string, which is neither numeric nor a date, so
            ' that pair falls back to text comparison.
            VlValorColumnaX = ""
        Else
            VlValorColumnaX = ListViewX.SubItems(vIndiceColumna).Text
        End If
        If ListViewY.SubItems.Count <= vIndiceColumna Then  ' Evitamos una excepción si tenemos menos columnas que vIndiceColumna
            VlValorColumnaY = ""
        Else
            VlValorColumnaY = ListViewY.SubItems(vIndiceColumna).Text
        End If
        ' Tratamos de averiguar un tipo de dato concreto para forzar la ordenación (como entero o como fecha)
        ' si no, por omisión, el valor devuelto por Ordenar ( -1, 0, 1 ) se usará como resultado de la comparación entre las dos filas
        If vTipoOrden = System.Windows.Forms.SortOrder.Ascending Then
            ' Both cells must parse for numeric order: "10" against "9" gives 1 here, whereas text
            ' comparison would put "10" first.
            If IsNumeric(VlValorColumnaX) And IsNumeric(VlValorColumnaY) Then
                Return (CDbl(VlValorColumnaX).CompareTo(CDbl(VlValorColumnaY)))
            ElseIf IsDate(VlValorColumnaX) And IsDate(VlValorColumnaY) Then
                Return (DateTime.Parse(VlValorColumnaX).CompareTo(DateTime.Parse(VlValorColumnaY)))
            Else : Return (String.Compare(VlValorColumnaX, VlValorColumnaY))
            End If
        Else
            If IsNumeric(VlValorColumnaX) And IsNumeric(VlValorColumnaY) Then
                ' Descending swaps the operands rather than negating the result, so equal values
                ' still give 0.
                Return (CDbl(VlValorColumnaY).CompareTo(CDbl(VlValorColumnaX)))
            ElseIf IsDate(VlValorColumnaX) And IsDate(VlValorColumnaY) Then
                Return (DateTime.Parse(VlValorColumnaY).CompareTo(DateTime.Parse(VlValorColumnaX)))
            Else : Return (String.Compare(VlValorColumnaY, VlValorColumnaX))
            End If
        End If
    End Function

#Region "IComparer Members"

    ''' <summary>
    ''' This private implementation is reachable only through an IComparer reference.
    ''' </summary>
    Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Return Ordenar(x, y)
    End Function

#End Region
End Class
#End Region
