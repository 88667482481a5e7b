Imports Generic.Databases
Imports Generic.DataManager
Imports Generic.DataManager.Client
Imports Gui.Forms

''' <summary>
''' 015 Generic.DataManager: the tables editor reads a member's specialities (ARQ_Especialista) from
''' the server's database stand-in into its grid, as ConfiguracionABMsColegiado sets it up.
''' </summary>
Public Class Part015Tests

    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    ''' <summary>A database with two specialities of member 7, one of them deleted (Fecha_Baja set), and one of member 8.</summary>
    Private Shared Sub NuevaBaseDeDatos()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO ARQ_Especialista (Id_Colegiado, Num_Especialidad, ID_Especialidad, Fecha_Alta) VALUES (7, 2, 20, '2020-01-10');" & vbLf &
            "INSERT INTO ARQ_Especialista (Id_Colegiado, Num_Especialidad, ID_Especialidad, Fecha_Alta) VALUES (7, 1, 10, '2019-05-02');" & vbLf &
            "INSERT INTO ARQ_Especialista (Id_Colegiado, Num_Especialidad, ID_Especialidad, Fecha_Alta, Fecha_Baja) VALUES (7, 3, 30, '2018-03-04', '2021-06-30');" & vbLf &
            "INSERT INTO ARQ_Especialista (Id_Colegiado, Num_Especialidad, ID_Especialidad, Fecha_Alta) VALUES (8, 1, 10, '2017-01-01');" & vbLf)
    End Sub

    Private Shared Function Columna(ByVal sNombre As String, ByVal sAlias As String) As TablesManagerColumn
        Dim oColumn As New TablesManagerColumn
        oColumn.ColumnName = sNombre
        If sAlias IsNot Nothing Then oColumn.ColumnAlias = sAlias
        oColumn.TableName = "ARQ_Especialista"
        Return oColumn
    End Function

    ''' <summary>The specialities editor of member 7, optionally with logical delete on Fecha_Baja.</summary>
    Private Shared Function Editor(ByVal bBorradoLogico As Boolean) As TablesManager
        Dim oTablesManager As New TablesManager
        oTablesManager.Reset()
        Dim oColumn As TablesManagerColumn = Columna("Id_Colegiado", Nothing)
        oColumn.IsPK = True
        oColumn.Filter = " = 7 "
        oColumn.Visibility = TablesManagerColumn.iVisibility.VeryHidden
        oTablesManager.AddColumn(oColumn)
        oColumn = Columna("Num_Especialidad", "Numero")
        oColumn.OrderBy = True
        oTablesManager.AddColumn(oColumn)
        oColumn = Columna("ID_Especialidad", "Especialidad")
        oColumn.IsPK = True
        oTablesManager.AddColumn(oColumn)
        oColumn = Columna("Fecha_Alta", Nothing)
        oColumn.IsPK = True
        oTablesManager.AddColumn(oColumn)
        oTablesManager.AddColumn(Columna("Fecha_Baja", Nothing))
        oTablesManager.AddTable("ARQ_Especialista", "ARQ_Especialista", 1)
        If bBorradoLogico Then
            oTablesManager.HasLogicDelete = True
            oTablesManager.LogicDeleteFilter = " Convert(isNull(Fecha_Baja,''),System.String) <> '' "
        End If
        Return oTablesManager
    End Function

    ''' <summary>The rows the form's visible grid shows (the paging grid's or the plain one), once the form is up.</summary>
    Private Shared Function FilasMostradas(ByVal frm As Form) As DataView
        frm.Show()
        GuiColores.Esperar()
        Dim oGrid As WinDataGrid = GridVisible(frm)
        Return New DataView(DirectCast(oGrid.DataSource, DataTable), "", "Numero", DataViewRowState.CurrentRows)
    End Function

    Private Shared Function GridVisible(ByVal oParent As Control) As WinDataGrid
        For Each oControl As Control In oParent.Controls
            If TypeOf oControl Is WinDataGrid AndAlso oControl.Visible Then Return DirectCast(oControl, WinDataGrid)
            Dim oGrid As WinDataGrid = GridVisible(oControl)
            If oGrid IsNot Nothing Then Return oGrid
        Next
        Return Nothing
    End Function

    ''' <summary>The editor shows the rows of member 7 only, in the order of Num_Especialidad.</summary>
    <Test>
    Public Sub TablesManagerReadsRowsOfTheTable()
        NuevaBaseDeDatos()
        Using frm As Form = Editor(False).GetForm("DBCentral")
            Dim dView As DataView = FilasMostradas(frm)
            Check.AreEqual(3, dView.Count, "rows of member 7")
            Check.AreEqual(10, CInt(dView(0)("Especialidad")))
            Check.AreEqual(20, CInt(dView(1)("Especialidad")))
        End Using
    End Sub

    ''' <summary>With logical delete, the grid shows the current rows only; a row with Fecha_Baja set is a deleted one.</summary>
    <Test>
    Public Sub LogicDeleteLeavesDeletedRowsOutOfTheGrid()
        NuevaBaseDeDatos()
        Using frm As Form = Editor(True).GetForm("DBCentral")
            Dim dView As DataView = FilasMostradas(frm)
            Check.AreEqual(2, dView.Count, "current rows of member 7")
            For Each dRow As DataRowView In dView
                Check.IsTrue(dRow("Fecha_Baja") Is DBNull.Value, "no deleted row shown")
            Next
        End Using
    End Sub

    ''' <summary>A column marked Hidden is hidden in the grid, also when it is the last one.</summary>
    <Test>
    Public Sub HiddenLastColumnIsHidden()
        NuevaBaseDeDatos()
        Dim oTablesManager As TablesManager = Editor(False)
        DirectCast(oTablesManager.Columns(oTablesManager.Columns.Count - 1), TablesManagerColumn).Visibility = TablesManagerColumn.iVisibility.Hidden
        Using frm As Form = oTablesManager.GetForm("DBCentral")
            FilasMostradas(frm)
            Dim oGrid As WinDataGrid = GridVisible(frm)
            Dim iUltima As Integer = oGrid.Binder.InternalColumns.Count
            Check.IsTrue(oGrid.GetColHidden(iUltima), "Fecha_Baja hidden")
            Check.IsTrue(Not oGrid.GetColHidden(iUltima - 1), "Fecha_Alta shown")
        End Using
    End Sub

End Class
