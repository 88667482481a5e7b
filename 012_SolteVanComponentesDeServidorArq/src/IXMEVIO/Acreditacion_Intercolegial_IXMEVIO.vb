' Defines typed table, row and event-argument classes nested inside a DataSet subclass, for
' SOCIEDADES_ESCRITURAS and SOCIOS records. Each table builds its columns and constraints in
' InitClass when constructed, and keeps the columns in private fields that the row properties read
' through. After Clone, InitVars looks those fields up again by name. NewRowFromBuilder makes
' NewRow return typed rows, so the CType casts on rows succeed. The row-change notifications from
' the DataTable base are raised again as typed events that carry the row and the action, after the
' base handlers have run.
Option Strict Off
Option Explicit On

Namespace IXMEVIO
Partial Public Class Acreditacion_Intercolegial_IXMEVIO
    Inherits DataSet

    Partial Public Class SOCIEDADESRowChangeEvent
        Inherits EventArgs

        ''' <summary>
        ''' The row the notification refers to; it is set once in the constructor and never changed.
        ''' </summary>
        Private eventRow As SOCIEDADESRow

        Private eventAction As DataRowAction

        ''' <summary>
        ''' Stores the row and action exactly as passed, with no check, so Row is Nothing if the
        ''' caller passes Nothing.
        ''' </summary>
        Public Sub New(ByVal row As SOCIEDADESRow, ByVal action As DataRowAction)
            MyBase.New()
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As SOCIEDADESRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over this table's members instead of into them.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Class SOCIEDADES_ESCRITURASDataTable
        Inherits DataTable
        Implements System.Collections.IEnumerable

        ''' <summary>
        ''' These four events are raised by the OnRow* overrides below, each after the matching base
        ''' method has run.
        ''' </summary>
        Public Event SOCIEDADES_ESCRITURASRowChanged As SOCIEDADES_ESCRITURASRowChangeEventHandler

        Public Event SOCIEDADES_ESCRITURASRowDeleting As SOCIEDADES_ESCRITURASRowChangeEventHandler

        Public Event SOCIEDADES_ESCRITURASRowChanging As SOCIEDADES_ESCRITURASRowChangeEventHandler

        Public Event SOCIEDADES_ESCRITURASRowDeleted As SOCIEDADES_ESCRITURASRowChangeEventHandler

        ''' <summary>
        ''' The column fields are filled by InitClass for a new table and by InitVars for a clone.
        ''' The row properties read through them, so each must point at a column in this table's own
        ''' Columns.
        ''' </summary>
        Private columnCIF As DataColumn

        Private columnNUMERO_ESCRITURA As DataColumn

        Private columnNOTARIO As DataColumn

        Private columnNUMERO_PROTOCOLO As DataColumn

        Private columnREGISTRO_MERCANTIL As DataColumn

        Private columnFOLIO As DataColumn

        Private columnTOMO As DataColumn

        Private columnLIBRO As DataColumn

        Private columnHOJA As DataColumn

        Private columnSECCION As DataColumn

        Private columnFECHA As DataColumn

        ''' <summary>
        ''' Names the table SOCIEDADES_ESCRITURAS and builds the full schema at once, so the column
        ''' fields are usable as soon as construction returns.
        ''' </summary>
        Friend Sub New()
            MyBase.New(CType("SOCIEDADES_ESCRITURAS", String))
            Me.InitClass()
        End Sub

        ''' <summary>
        ''' Copies only table-level settings, and copies the first three only where they differ from
        ''' the source's DataSet. For example, a case-sensitive table in a case-insensitive DataSet
        ''' makes this table case-sensitive. No columns are built here, and table.DataSet must not
        ''' be Nothing.
        ''' </summary>
        Friend Sub New(ByVal table As DataTable)
            MyBase.New(CType(table.TableName, String))
            If table.CaseSensitive <> table.DataSet.CaseSensitive Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            ' Locales are compared by culture name, so two CultureInfo objects with the same name
            ' count as equal and nothing is copied.
            If table.Locale.ToString <> table.DataSet.Locale.ToString Then
                Me.Locale = table.Locale
            End If
            If table.Namespace <> table.DataSet.Namespace Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
            Me.DisplayExpression = table.DisplayExpression
        End Sub

        ''' <summary>
        ''' Browsable(False) hides Count from designer property grids; the value is simply the
        ''' number of rows in Rows.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' These Friend accessors are how SOCIEDADES_ESCRITURASRow finds its columns; each returns
        ''' the cached field as it stands.
        ''' </summary>
        Friend ReadOnly Property CIFColumn() As DataColumn
            Get
                Return Me.columnCIF
            End Get
        End Property

        Friend ReadOnly Property NUMERO_ESCRITURAColumn() As DataColumn
            Get
                Return Me.columnNUMERO_ESCRITURA
            End Get
        End Property

        Friend ReadOnly Property NOTARIOColumn() As DataColumn
            Get
                Return Me.columnNOTARIO
            End Get
        End Property

        Friend ReadOnly Property NUMERO_PROTOCOLOColumn() As DataColumn
            Get
                Return Me.columnNUMERO_PROTOCOLO
            End Get
        End Property

        Friend ReadOnly Property REGISTRO_MERCANTILColumn() As DataColumn
            Get
                Return Me.columnREGISTRO_MERCANTIL
            End Get
        End Property

        Friend ReadOnly Property FOLIOColumn() As DataColumn
            Get
                Return Me.columnFOLIO
            End Get
        End Property

        Friend ReadOnly Property TOMOColumn() As DataColumn
            Get
                Return Me.columnTOMO
            End Get
        End Property

        Friend ReadOnly Property LIBROColumn() As DataColumn
            Get
                Return Me.columnLIBRO
            End Get
        End Property

        Friend ReadOnly Property HOJAColumn() As DataColumn
            Get
                Return Me.columnHOJA
            End Get
        End Property

        Friend ReadOnly Property SECCIONColumn() As DataColumn
            Get
                Return Me.columnSECCION
            End Get
        End Property

        Friend ReadOnly Property FECHAColumn() As DataColumn
            Get
                Return Me.columnFECHA
            End Get
        End Property

        ''' <summary>
        ''' Casting to the typed row works because every row is created through NewRowFromBuilder;
        ''' an index outside 0 to Count-1 throws from Rows.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As SOCIEDADES_ESCRITURASRow
            Get
                Return CType(Me.Rows(index), SOCIEDADES_ESCRITURASRow)
            End Get
        End Property

        ''' <summary>
        ''' Rows.Add raises the Changing/Changed events with action Add, and fails if the row
        ''' already belongs to a table.
        ''' </summary>
        Public Overloads Sub AddSOCIEDADES_ESCRITURASRow(ByVal row As SOCIEDADES_ESCRITURASRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' The ItemArray positions must match the order of Columns.Add in InitClass: CIF goes to
        ''' index 0, NUMERO_ESCRITURA to 1 and FECHA to 10. If that order changes without this
        ''' array, values land in the wrong columns. Strings longer than a column's MaxLength are
        ''' rejected, for example an 11-character NUMERO_PROTOCOLO.
        ''' </summary>
        Public Overloads Function AddSOCIEDADES_ESCRITURASRow( _
                    ByVal CIF As String, _
                    ByVal NUMERO_ESCRITURA As Integer, _
                    ByVal NOTARIO As String, _
                    ByVal NUMERO_PROTOCOLO As String, _
                    ByVal REGISTRO_MERCANTIL As String, _
                    ByVal FOLIO As String, _
                    ByVal TOMO As String, _
                    ByVal LIBRO As String, _
                    ByVal HOJA As String, _
                    ByVal SECCION As String, _
                    ByVal FECHA As Date) As SOCIEDADES_ESCRITURASRow
            Dim rowSOCIEDADES_ESCRITURASRow As SOCIEDADES_ESCRITURASRow = CType(Me.NewRow, SOCIEDADES_ESCRITURASRow)
            rowSOCIEDADES_ESCRITURASRow.ItemArray = New Object() {CIF, NUMERO_ESCRITURA, NOTARIO, NUMERO_PROTOCOLO, REGISTRO_MERCANTIL, FOLIO, TOMO, LIBRO, HOJA, SECCION, FECHA}
            Me.Rows.Add(rowSOCIEDADES_ESCRITURASRow)
            Return rowSOCIEDADES_ESCRITURASRow
        End Function

        ''' <summary>
        ''' Enumerates the underlying DataRow objects untyped, so callers must cast each item to
        ''' SOCIEDADES_ESCRITURASRow.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function

        ''' <summary>
        ''' Base Clone copies the schema but not the data. InitVars then points the clone's fields
        ''' at the columns left in the clone's own collection, so that row properties on the clone
        ''' read the clone's columns.
        ''' </summary>
        Public Overrides Function Clone() As DataTable
            Dim cln As SOCIEDADES_ESCRITURASDataTable = CType(MyBase.Clone, SOCIEDADES_ESCRITURASDataTable)
            cln.InitVars()
            Return cln
        End Function

        ''' <summary>
        ''' Base Clone creates its copy through this method, which is why the CType to
        ''' SOCIEDADES_ESCRITURASDataTable in Clone succeeds.
        ''' </summary>
        Protected Overrides Function CreateInstance() As DataTable
            Return New SOCIEDADES_ESCRITURASDataTable
        End Function

        ''' <summary>
        ''' Looks each column up by name. A name missing from Columns leaves its field Nothing, and
        ''' later accessors on that field fail.
        ''' </summary>
        Friend Sub InitVars()
            Me.columnCIF = MyBase.Columns("CIF")
            Me.columnNUMERO_ESCRITURA = MyBase.Columns("NUMERO_ESCRITURA")
            Me.columnNOTARIO = MyBase.Columns("NOTARIO")
            Me.columnNUMERO_PROTOCOLO = MyBase.Columns("NUMERO_PROTOCOLO")
            Me.columnREGISTRO_MERCANTIL = MyBase.Columns("REGISTRO_MERCANTIL")
            Me.columnFOLIO = MyBase.Columns("FOLIO")
            Me.columnTOMO = MyBase.Columns("TOMO")
            Me.columnLIBRO = MyBase.Columns("LIBRO")
            Me.columnHOJA = MyBase.Columns("HOJA")
            Me.columnSECCION = MyBase.Columns("SECCION")
            Me.columnFECHA = MyBase.Columns("FECHA")
        End Sub

        ''' <summary>
        ''' The order of the Columns.Add calls fixes each column's ordinal, which the ItemArray in
        ''' AddSOCIEDADES_ESCRITURASRow depends on. Constraints are set only after all eleven
        ''' columns exist.
        ''' </summary>
        Private Sub InitClass()
            Me.columnCIF = New DataColumn("CIF", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCIF)
            Me.columnNUMERO_ESCRITURA = New DataColumn("NUMERO_ESCRITURA", GetType(Integer), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNUMERO_ESCRITURA)
            Me.columnNOTARIO = New DataColumn("NOTARIO", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNOTARIO)
            Me.columnNUMERO_PROTOCOLO = New DataColumn("NUMERO_PROTOCOLO", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNUMERO_PROTOCOLO)
            Me.columnREGISTRO_MERCANTIL = New DataColumn("REGISTRO_MERCANTIL", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnREGISTRO_MERCANTIL)
            Me.columnFOLIO = New DataColumn("FOLIO", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFOLIO)
            Me.columnTOMO = New DataColumn("TOMO", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTOMO)
            Me.columnLIBRO = New DataColumn("LIBRO", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLIBRO)
            Me.columnHOJA = New DataColumn("HOJA", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHOJA)
            Me.columnSECCION = New DataColumn("SECCION", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSECCION)
            Me.columnFECHA = New DataColumn("FECHA", GetType(Date), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFECHA)
            ' Every column here rejects DBNull, so an added row must have all eleven values.
            ' MaxLength is set on the string columns except CIF, whose length is left unlimited.
            Me.columnCIF.AllowDBNull = False
            Me.columnNUMERO_ESCRITURA.AllowDBNull = False
            Me.columnNOTARIO.AllowDBNull = False
            Me.columnNOTARIO.MaxLength = 250
            Me.columnNUMERO_PROTOCOLO.AllowDBNull = False
            Me.columnNUMERO_PROTOCOLO.MaxLength = 10
            Me.columnREGISTRO_MERCANTIL.AllowDBNull = False
            Me.columnREGISTRO_MERCANTIL.MaxLength = 250
            Me.columnFOLIO.AllowDBNull = False
            Me.columnFOLIO.MaxLength = 50
            Me.columnTOMO.AllowDBNull = False
            Me.columnTOMO.MaxLength = 50
            Me.columnLIBRO.AllowDBNull = False
            Me.columnLIBRO.MaxLength = 50
            Me.columnHOJA.AllowDBNull = False
            Me.columnHOJA.MaxLength = 50
            Me.columnSECCION.AllowDBNull = False
            Me.columnSECCION.MaxLength = 50
            Me.columnFECHA.AllowDBNull = False
        End Sub

        ''' <summary>
        ''' Returns a detached row that is not yet in Rows; its values must be set and
        ''' AddSOCIEDADES_ESCRITURASRow called before the row takes part in the table.
        ''' </summary>
        Public Function NewSOCIEDADES_ESCRITURASRow() As SOCIEDADES_ESCRITURASRow
            Return CType(Me.NewRow, SOCIEDADES_ESCRITURASRow)
        End Function

        ''' <summary>
        ''' NewRow calls this hook, so every row this table creates is a SOCIEDADES_ESCRITURASRow
        ''' bound to this table.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New SOCIEDADES_ESCRITURASRow(builder)
        End Function

        ''' <summary>
        ''' Tells the base which type to use when it builds arrays of rows, such as the results of
        ''' Select.
        ''' </summary>
        Protected Overrides Function GetRowType() As System.Type
            Return GetType(SOCIEDADES_ESCRITURASRow)
        End Function

        ''' <summary>
        ''' Runs base processing first, then raises the typed event. The cast holds because rows
        ''' come from NewRowFromBuilder.
        ''' </summary>
        Protected Overrides Sub OnRowChanged(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent SOCIEDADES_ESCRITURASRowChanged(Me, New SOCIEDADES_ESCRITURASRowChangeEvent(CType(e.Row, SOCIEDADES_ESCRITURASRow), e.Action))
        End Sub

        ''' <summary>
        ''' An exception thrown by a handler propagates out of the change in progress, which stops
        ''' it.
        ''' </summary>
        Protected Overrides Sub OnRowChanging(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent SOCIEDADES_ESCRITURASRowChanging(Me, New SOCIEDADES_ESCRITURASRowChangeEvent(CType(e.Row, SOCIEDADES_ESCRITURASRow), e.Action))
        End Sub

        ''' <summary>
        ''' Raised after a row has been marked Deleted; its current values can no longer be read
        ''' through the typed properties.
        ''' </summary>
        Protected Overrides Sub OnRowDeleted(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent SOCIEDADES_ESCRITURASRowDeleted(Me, New SOCIEDADES_ESCRITURASRowChangeEvent(CType(e.Row, SOCIEDADES_ESCRITURASRow), e.Action))
        End Sub

        ''' <summary>
        ''' Raised before the delete takes effect, so handlers can still read the row's current
        ''' values.
        ''' </summary>
        Protected Overrides Sub OnRowDeleting(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent SOCIEDADES_ESCRITURASRowDeleting(Me, New SOCIEDADES_ESCRITURASRowChangeEvent(CType(e.Row, SOCIEDADES_ESCRITURASRow), e.Action))
        End Sub

        ''' <summary>
        ''' Rows.Remove takes the row out of the collection at once instead of only marking it
        ''' Deleted, so no pending deletion is left in the table's changes.
        ''' </summary>
        Public Sub RemoveSOCIEDADES_ESCRITURASRow(ByVal row As SOCIEDADES_ESCRITURASRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    ''' <summary>
    ''' Typed row whose properties read and write the values of its table's columns through the
    ''' cached column fields.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Class SOCIEDADES_ESCRITURASRow
        Inherits DataRow

        ''' <summary>
        ''' The owning table, cast once in the constructor so each property reaches the typed column
        ''' accessors directly.
        ''' </summary>
        Private tableSOCIEDADES_ESCRITURAS As SOCIEDADES_ESCRITURASDataTable

        ''' <summary>
        ''' Me.Table comes from the builder; the cast succeeds only because this constructor is
        ''' called from SOCIEDADES_ESCRITURASDataTable.NewRowFromBuilder.
        ''' </summary>
        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
            Me.tableSOCIEDADES_ESCRITURAS = CType(Me.Table, SOCIEDADES_ESCRITURASDataTable)
        End Sub

        ''' <summary>
        ''' The getter converts the stored value with CType; a DBNull value, as in a new row that
        ''' has not been set yet, fails the conversion.
        ''' </summary>
        Public Property CIF() As String
            Get
                Return CType(Me(Me.tableSOCIEDADES_ESCRITURAS.CIFColumn), String)
            End Get
            Set(ByVal Value As String)
                Me(Me.tableSOCIEDADES_ESCRITURAS.CIFColumn) = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored as an Integer column; reading a row whose value was never set fails in the same
        ''' way as the string properties.
        ''' </summary>
        Public Property NUMERO_ESCRITURA() As Integer
            Get
                Return CType(Me(Me.tableSOCIEDADES_ESCRITURAS.NUMERO_ESCRITURAColumn), Integer)
            End Get
            Set(ByVal Value As Integer)
                Me(Me.tableSOCIEDADES_ESCRITURAS.NUMERO_ESCRITURAColumn) = Value
            End Set
        End Property

        Public Property NOTARIO() As String
            Get
                Return CType(Me(Me.tableSOCIEDADES_ESCRITURAS.NOTARIOColumn), String)
            End Get
            Set(ByVal Value As String)
                Me(Me.tableSOCIEDADES_ESCRITURAS.NOTARIOColumn) = Value
            End Set
        End Property

        Public Property NUMERO_PROTOCOLO() As String
            Get
                Return CType(Me(Me.tableSOCIEDADES_ESCRITURAS.NUMERO_PROTOCOLOColumn), String)
            End Get
            Set(ByVal Value As String)
                Me(Me.tableSOCIEDADES_ESCRITURAS.NUMERO_PROTOCOLOColumn) = Value
            End Set
        End Property

        Public Property REGISTRO_MERCANTIL() As String
            Get
                Return CType(Me(Me.tableSOCIEDADES_ESCRITURAS.REGISTRO_MERCANTILColumn), String)
            End Get
            Set(ByVal Value As String)
                Me(Me.tableSOCIEDADES_ESCRITURAS.REGISTRO_MERCANTILColumn) = Value
            End Set
        End Property

        Public Property FOLIO() As String
            Get
                Return CType(Me(Me.tableSOCIEDADES_ESCRITURAS.FOLIOColumn), String)
            End Get
            Set(ByVal Value As String)
                Me(Me.tableSOCIEDADES_ESCRITURAS.FOLIOColumn) = Value
            End Set
        End Property

        Public Property TOMO() As String
            Get
                Return CType(Me(Me.tableSOCIEDADES_ESCRITURAS.TOMOColumn), String)
            End Get
            Set(ByVal Value As String)
                Me(Me.tableSOCIEDADES_ESCRITURAS.TOMOColumn) = Value
            End Set
        End Property

        Public Property LIBRO() As String
            Get
                Return CType(Me(Me.tableSOCIEDADES_ESCRITURAS.LIBROColumn), String)
            End Get
            Set(ByVal Value As String)
                Me(Me.tableSOCIEDADES_ESCRITURAS.LIBROColumn) = Value
            End Set
        End Property

        Public Property HOJA() As String
            Get
                Return CType(Me(Me.tableSOCIEDADES_ESCRITURAS.HOJAColumn), String)
            End Get
            Set(ByVal Value As String)
                Me(Me.tableSOCIEDADES_ESCRITURAS.HOJAColumn) = Value
            End Set
        End Property

        Public Property SECCION() As String
            Get
                Return CType(Me(Me.tableSOCIEDADES_ESCRITURAS.SECCIONColumn), String)
            End Get
            Set(ByVal Value As String)
                Me(Me.tableSOCIEDADES_ESCRITURAS.SECCIONColumn) = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored as a Date column. Setting it stores the Date as passed, with no adjustment for
        ''' time zone or time of day.
        ''' </summary>
        Public Property FECHA() As Date
            Get
                Return CType(Me(Me.tableSOCIEDADES_ESCRITURAS.FECHAColumn), Date)
            End Get
            Set(ByVal Value As Date)
                Me(Me.tableSOCIEDADES_ESCRITURAS.FECHAColumn) = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Event arguments for the four SOCIEDADES_ESCRITURAS events, pairing the typed row with the
    ''' DataRowAction reported by the base.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Class SOCIEDADES_ESCRITURASRowChangeEvent
        Inherits EventArgs

        ''' <summary>
        ''' Holds the row passed to the constructor; Row hands back this same reference.
        ''' </summary>
        Private eventRow As SOCIEDADES_ESCRITURASRow

        Private eventAction As DataRowAction

        ''' <summary>
        ''' Built in each OnRow* override from e.Row and e.Action of the base
        ''' DataRowChangeEventArgs.
        ''' </summary>
        Public Sub New(ByVal row As SOCIEDADES_ESCRITURASRow, ByVal action As DataRowAction)
            MyBase.New()
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As SOCIEDADES_ESCRITURASRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    <System.Diagnostics.DebuggerStepThrough()> _
    Partial Public Class SOCIOSDataTable
        Inherits DataTable
        Implements System.Collections.IEnumerable

        ''' <summary>
        ''' Declared for the typed SOCIOS notifications; OnRowChanged and OnRowChanging raise
        ''' SOCIOSRowChanged and SOCIOSRowChanging.
        ''' </summary>
        Public Event SOCIOSRowDeleting As SOCIOSRowChangeEventHandler

        Public Event SOCIOSRowDeleted As SOCIOSRowChangeEventHandler

        Public Event SOCIOSRowChanging As SOCIOSRowChangeEventHandler

        Public Event SOCIOSRowChanged As SOCIOSRowChangeEventHandler

        ''' <summary>
        ''' The SOCIOS column fields work the same way: InitClass fills them on construction and
        ''' InitVars after Clone.
        ''' </summary>
        Private columnCIF As DataColumn

        Private columnNIF As DataColumn

        Private columnCARGO_EN_SOCIEDAD As DataColumn

        Private columnPORCENTAJE_PARTICIPACION As DataColumn

        Private columnPROFESIONAL As DataColumn

        Private columnPROFESION As DataColumn

        ''' <summary>
        ''' Names the table SOCIOS and builds its six columns straight away.
        ''' </summary>
        Friend Sub New()
            MyBase.New(CType("SOCIOS", String))
            Me.InitClass()
        End Sub

        ''' <summary>
        ''' Copies only the table-level settings, as the SOCIEDADES_ESCRITURAS constructor does, and
        ''' also needs table.DataSet to be set.
        ''' </summary>
        Friend Sub New(ByVal table As DataTable)
            MyBase.New(CType(table.TableName, String))
            If table.CaseSensitive <> table.DataSet.CaseSensitive Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If table.Locale.ToString <> table.DataSet.Locale.ToString Then
                Me.Locale = table.Locale
            End If
            If table.Namespace <> table.DataSet.Namespace Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
            Me.DisplayExpression = table.DisplayExpression
        End Sub

        ''' <summary>
        ''' Hidden from designer grids; returns Rows.Count.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' Friend accessors for the SOCIOS columns; each returns the field cached by InitClass or
        ''' InitVars.
        ''' </summary>
        Friend ReadOnly Property CIFColumn() As DataColumn
            Get
                Return Me.columnCIF
            End Get
        End Property

        Friend ReadOnly Property NIFColumn() As DataColumn
            Get
                Return Me.columnNIF
            End Get
        End Property

        Friend ReadOnly Property CARGO_EN_SOCIEDADColumn() As DataColumn
            Get
                Return Me.columnCARGO_EN_SOCIEDAD
            End Get
        End Property

        Friend ReadOnly Property PORCENTAJE_PARTICIPACIONColumn() As DataColumn
            Get
                Return Me.columnPORCENTAJE_PARTICIPACION
            End Get
        End Property

        Friend ReadOnly Property PROFESIONALColumn() As DataColumn
            Get
                Return Me.columnPROFESIONAL
            End Get
        End Property

        Friend ReadOnly Property PROFESIONColumn() As DataColumn
            Get
                Return Me.columnPROFESION
            End Get
        End Property

        ''' <summary>
        ''' Casts the stored row to SOCIOSRow; an index outside the range of Rows throws.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As SOCIOSRow
            Get
                Return CType(Me.Rows(index), SOCIOSRow)
            End Get
        End Property

        ''' <summary>
        ''' Adds an existing detached row; Rows.Add fails if the row is already in a table.
        ''' </summary>
        Public Overloads Sub AddSOCIOSRow(ByVal row As SOCIOSRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Values go into ItemArray in column order: CIF at 0, NIF at 1, CARGO_EN_SOCIEDAD at 2,
        ''' PORCENTAJE_PARTICIPACION at 3, PROFESIONAL at 4 and PROFESION at 5.
        ''' PORCENTAJE_PARTICIPACION is stored as passed; for example, 150.0 is accepted.
        ''' </summary>
        Public Overloads Function AddSOCIOSRow( _
                    ByVal CIF As String, _
                    ByVal NIF As String, _
                    ByVal CARGO_EN_SOCIEDAD As String, _
                    ByVal PORCENTAJE_PARTICIPACION As Double, _
                    ByVal PROFESIONAL As Boolean, _
                    ByVal PROFESION As String) As SOCIOSRow
            Dim rowSOCIOSRow As SOCIOSRow = CType(Me.NewRow, SOCIOSRow)
            rowSOCIOSRow.ItemArray = New Object() {CIF, NIF, CARGO_EN_SOCIEDAD, PORCENTAJE_PARTICIPACION, PROFESIONAL, PROFESION}
            Me.Rows.Add(rowSOCIOSRow)
            Return rowSOCIOSRow
        End Function

        ''' <summary>
        ''' Yields untyped DataRow objects, which callers cast to SOCIOSRow.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function

        ''' <summary>
        ''' InitVars points the clone's column fields at the clone's own columns after base Clone
        ''' has copied the schema.
        ''' </summary>
        Public Overrides Function Clone() As DataTable
            Dim cln As SOCIOSDataTable = CType(MyBase.Clone, SOCIOSDataTable)
            cln.InitVars()
            Return cln
        End Function

        ''' <summary>
        ''' Lets base Clone create a SOCIOSDataTable, so the cast in Clone succeeds.
        ''' </summary>
        Protected Overrides Function CreateInstance() As DataTable
            Return New SOCIOSDataTable
        End Function

        ''' <summary>
        ''' Looks the six columns up by name; a missing name leaves that field Nothing.
        ''' </summary>
        Friend Sub InitVars()
            Me.columnCIF = MyBase.Columns("CIF")
            Me.columnNIF = MyBase.Columns("NIF")
            Me.columnCARGO_EN_SOCIEDAD = MyBase.Columns("CARGO_EN_SOCIEDAD")
            Me.columnPORCENTAJE_PARTICIPACION = MyBase.Columns("PORCENTAJE_PARTICIPACION")
            Me.columnPROFESIONAL = MyBase.Columns("PROFESIONAL")
            Me.columnPROFESION = MyBase.Columns("PROFESION")
        End Sub

        ''' <summary>
        ''' The order of Columns.Add here fixes the ordinals used by AddSOCIOSRow.
        ''' </summary>
        Private Sub InitClass()
            Me.columnCIF = New DataColumn("CIF", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCIF)
            Me.columnNIF = New DataColumn("NIF", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNIF)
            Me.columnCARGO_EN_SOCIEDAD = New DataColumn("CARGO_EN_SOCIEDAD", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCARGO_EN_SOCIEDAD)
            Me.columnPORCENTAJE_PARTICIPACION = New DataColumn("PORCENTAJE_PARTICIPACION", GetType(Double), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPORCENTAJE_PARTICIPACION)
            Me.columnPROFESIONAL = New DataColumn("PROFESIONAL", GetType(Boolean), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPROFESIONAL)
            Me.columnPROFESION = New DataColumn("PROFESION", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPROFESION)
            ' CARGO_EN_SOCIEDAD and PORCENTAJE_PARTICIPACION accept DBNull, and the other four do
            ' not. Only CARGO_EN_SOCIEDAD (50) and PROFESION (250) have a length limit, so CIF and
            ' NIF accept strings of any length.
            Me.columnCIF.AllowDBNull = False
            Me.columnNIF.AllowDBNull = False
            Me.columnCARGO_EN_SOCIEDAD.MaxLength = 50
            Me.columnPROFESIONAL.AllowDBNull = False
            Me.columnPROFESION.AllowDBNull = False
            Me.columnPROFESION.MaxLength = 250
        End Sub

        ''' <summary>
        ''' Returns a detached SOCIOSRow whose required values must be set before AddSOCIOSRow.
        ''' </summary>
        Public Function NewSOCIOSRow() As SOCIOSRow
            Return CType(Me.NewRow, SOCIOSRow)
        End Function

        ''' <summary>
        ''' NewRow calls this hook, so every row this table creates is a SOCIOSRow.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New SOCIOSRow(builder)
        End Function

        ''' <summary>
        ''' Gives the base the row type to use for typed row arrays, such as the results of Select.
        ''' </summary>
        Protected Overrides Function GetRowType() As System.Type
            Return GetType(SOCIOSRow)
        End Function

        ''' <summary>
        ''' Base processing first, then the typed SOCIOSRowChanged event with the same row and
        ''' action.
        ''' </summary>
        Protected Overrides Sub OnRowChanged(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent SOCIOSRowChanged(Me, New SOCIOSRowChangeEvent(CType(e.Row, SOCIOSRow), e.Action))
        End Sub

        ''' <summary>
        ''' A handler that throws here stops the pending change, because the exception propagates
        ''' out of the change.
        ''' </summary>
        Protected Overrides Sub OnRowChanging(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent SOCIOSRowChanging(Me, New SOCIOSRowChangeEvent(CType(e.Row, SOCIOSRow), e.Action))
        End Sub

    End Class

End Class
End Namespace
