' Tables of the typed DataSet Acreditacion_Intercolegial_IXMEVIO that the generated files name but do not hold.
' Their columns are not known here: each table takes the columns of the data merged into it (the
' designer merges with MissingSchemaAction.Add), so the answer of Consulta_Acreditacion_Arquitecto is kept whole.
Option Strict Off
Option Explicit On

Namespace IXMEVIO
Partial Public Class Acreditacion_Intercolegial_IXMEVIO

    ''' <summary>
    ''' A table of the DataSet whose columns come from the data. It copies from the schema table the
    ''' settings that differ from its DataSet, as the typed tables do.
    ''' </summary>
    Public Class TablaAcreditacionDataTable
        Inherits DataTable

        ''' <summary>
        ''' Names an empty table; the parameterless constructors of the named subclasses below pass
        ''' their fixed name here, and the columns arrive later with the data merged into the table.
        ''' </summary>
        Friend Sub New(ByVal sNombre As String)
            MyBase.New(sNombre)
        End Sub

        ''' <summary>
        ''' Takes the name and settings of a schema table but not its columns or rows. The schema
        ''' table must belong to a DataSet, since every comparison below reads that DataSet's
        ''' values.
        ''' </summary>
        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table.TableName)
            ' Each of these three settings is copied only when the schema table's value differs
            ' from its DataSet's. An unset DataTable value follows its DataSet, and setting it
            ' here would stop this table from following.
            If table.CaseSensitive <> table.DataSet.CaseSensitive Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            ' Locales are compared by their culture name. For example, two distinct CultureInfo
            ' objects both named "es-ES" count as equal, so nothing is copied.
            If table.Locale.ToString <> table.DataSet.Locale.ToString Then
                Me.Locale = table.Locale
            End If
            If table.Namespace <> table.DataSet.Namespace Then
                Me.Namespace = table.Namespace
            End If
            ' These three settings are copied every time. DataTable does not take them from its
            ' DataSet.
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
            Me.DisplayExpression = table.DisplayExpression
        End Sub

        ''' <summary>No typed columns to look up.</summary>
        Friend Sub InitVars()
        End Sub
    End Class

    ''' <summary>
    ''' Each named subclass below differs only in its table name. The parameterless constructor
    ''' fixes the name, and the DataTable constructor takes the name from the schema table instead.
    ''' </summary>
    Public Class DATOS_ACREDITACIONDataTable
        Inherits TablaAcreditacionDataTable

        Friend Sub New()
            MyBase.New("DATOS_ACREDITACION")
        End Sub

        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table)
        End Sub
    End Class

    ''' <summary>
    ''' Like the others, it has no typed columns. Rows are read by column name, as merged from the
    ''' web service's answer.
    ''' </summary>
    Public Class LISTA_ARQUITECTOSDataTable
        Inherits TablaAcreditacionDataTable

        Friend Sub New()
            MyBase.New("LISTA_ARQUITECTOS")
        End Sub

        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table)
        End Sub
    End Class

    Public Class PERSONASDataTable
        Inherits TablaAcreditacionDataTable

        Friend Sub New()
            MyBase.New("PERSONAS")
        End Sub

        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table)
        End Sub
    End Class

    Public Class DATOS_IXMEVIODataTable
        Inherits TablaAcreditacionDataTable

        Friend Sub New()
            MyBase.New("DATOS_IXMEVIO")
        End Sub

        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table)
        End Sub
    End Class

    Public Class SITUACIONES_COLEGIALESDataTable
        Inherits TablaAcreditacionDataTable

        Friend Sub New()
            MyBase.New("SITUACIONES_COLEGIALES")
        End Sub

        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table)
        End Sub
    End Class

    ''' <summary>
    ''' The architects' and the firms' colegiaciones, habilitaciones and domicilios each come in a
    ''' separate table.
    ''' </summary>
    Public Class COLEGIACIONES_ARQUITECTOSDataTable
        Inherits TablaAcreditacionDataTable

        Friend Sub New()
            MyBase.New("COLEGIACIONES_ARQUITECTOS")
        End Sub

        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table)
        End Sub
    End Class

    Public Class COLEGIACIONES_SOCIEDADESDataTable
        Inherits TablaAcreditacionDataTable

        Friend Sub New()
            MyBase.New("COLEGIACIONES_SOCIEDADES")
        End Sub

        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table)
        End Sub
    End Class

    Public Class HABILITACIONES_ARQUITECTOSDataTable
        Inherits TablaAcreditacionDataTable

        Friend Sub New()
            MyBase.New("HABILITACIONES_ARQUITECTOS")
        End Sub

        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table)
        End Sub
    End Class

    Public Class HABILITACIONES_SOCIEDADESDataTable
        Inherits TablaAcreditacionDataTable

        Friend Sub New()
            MyBase.New("HABILITACIONES_SOCIEDADES")
        End Sub

        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table)
        End Sub
    End Class

    Public Class DOMICILIOS_ARQUITECTOSDataTable
        Inherits TablaAcreditacionDataTable

        Friend Sub New()
            MyBase.New("DOMICILIOS_ARQUITECTOS")
        End Sub

        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table)
        End Sub
    End Class

    Public Class DOMICILIOS_SOCIEDADESDataTable
        Inherits TablaAcreditacionDataTable

        Friend Sub New()
            MyBase.New("DOMICILIOS_SOCIEDADES")
        End Sub

        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table)
        End Sub
    End Class

    Public Class SOCIEDADESDataTable
        Inherits TablaAcreditacionDataTable

        Friend Sub New()
            MyBase.New("SOCIEDADES")
        End Sub

        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table)
        End Sub
    End Class

    ''' <summary>
    ''' The lookup tables (ESCUELAS, PAISES, PROVINCIAS) take their columns from the data in the
    ''' same way as the rest.
    ''' </summary>
    Public Class ESCUELASDataTable
        Inherits TablaAcreditacionDataTable

        Friend Sub New()
            MyBase.New("ESCUELAS")
        End Sub

        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table)
        End Sub
    End Class

    Public Class PAISESDataTable
        Inherits TablaAcreditacionDataTable

        Friend Sub New()
            MyBase.New("PAISES")
        End Sub

        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table)
        End Sub
    End Class

    Public Class PROVINCIASDataTable
        Inherits TablaAcreditacionDataTable

        Friend Sub New()
            MyBase.New("PROVINCIAS")
        End Sub

        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table)
        End Sub
    End Class

    ''' <summary>
    ''' The row needs a DataRowBuilder, which only its table supplies when it creates a row. The row
    ''' adds no typed accessors over DataRow.
    ''' </summary>
    Public Class SOCIEDADESRow
        Inherits DataRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub
    End Class

    ''' <summary>
    ''' Like SOCIEDADESRow, it is built only by its table and has no typed accessors.
    ''' </summary>
    Public Class SOCIOSRow
        Inherits DataRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub
    End Class

    ''' <summary>
    ''' Carries to RowChanged-style handlers the SOCIOS row that changed and the DataRowAction
    ''' applied to it, such as Add or Delete. Both values are fixed at construction.
    ''' </summary>
    Public Class SOCIOSRowChangeEvent
        Inherits EventArgs

        ''' <summary>
        ''' Set once in the constructor and only read through Row.
        ''' </summary>
        Private eventRow As SOCIOSRow

        Private eventAction As DataRowAction

        ''' <summary>
        ''' The row is stored as given, so a handler sees the live row and not a snapshot.
        ''' </summary>
        Public Sub New(ByVal row As SOCIOSRow, ByVal action As DataRowAction)
            MyBase.New()
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As SOCIOSRow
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
    ''' Handlers of SOCIOS row changes receive the changed row and its action through
    ''' SOCIOSRowChangeEvent.
    ''' </summary>
    Public Delegate Sub SOCIOSRowChangeEventHandler(ByVal sender As Object, ByVal e As SOCIOSRowChangeEvent)

    Public Delegate Sub SOCIEDADES_ESCRITURASRowChangeEventHandler(ByVal sender As Object, ByVal e As SOCIEDADES_ESCRITURASRowChangeEvent)

End Class
End Namespace
