' Pivots surface rows, each holding one Cu coefficient id and one Superficie, into a grid table
' and writes grid edits back. The grid has one row per group of shared Planta, tipo, Ct and
' Numero_Plantas values and one Double column per active Cu type. Building goes: number the
' surface rows in Identificador_Cu, reset Cu Orden values, fill an intermediate table that maps
' each surface row to a grid Fila and Columna, add the grid columns, then fill the cells. Writing
' back walks each grid cell through the intermediate table and stamps superseded surface rows with
' Fecha_Eliminacion. The Cu type table's Orden is the grid column position, so it, both helper
' tables and the grid columns must change together.
Imports Generic
Imports Generic.ServiceComponents
Imports System.Text
Imports SolteVan.ComponentesDeServidor.GestionEconomica.Servicios


''' <summary>
''' Holds one edit session. m_dSet carries the caller's surface table and, while the grid view is
''' built, the tables named TablaIntermedia and TablaFinal; m_dSetTipos carries the Cu and Ct type
''' lists. NombreTablaInicial must be set before any view method runs, and so must dSetSuperficies
''' when the one-argument constructor is used, because every method reaches the surface table
''' through m_dSet.Tables(m_sTablaInicial).
''' </summary>
Public Class SuperficiesTransformacion
#Region "Atributos privados"
    ''' <summary>
    ''' Copied into Id_Expediente of every surface row created from a grid cell.
    ''' </summary>
    Private m_iIdExpediente As Integer
    ''' <summary>
    ''' Copied into Id_Documento of every surface row created from a grid cell.
    ''' </summary>
    Private m_iIdDocumento As Integer
    ''' <summary>
    ''' Name of the surface table inside m_dSet. That table must already hold the Planta, tipo, Ct,
    ''' Cu, Superficie and Fecha_Eliminacion columns the pivot reads.
    ''' </summary>
    Private m_sTablaInicial As String
    ''' <summary>
    ''' Points at the intermediate table once it is built. Most methods reach that table by name
    ''' through m_dSet, so replacing this reference through the property does not change what they
    ''' use.
    ''' </summary>
    Private m_dTableIntermedio As DataTable
    Private m_dTableFinal As DataTable
    ''' <summary>
    ''' True while the helper tables exist. TransformaVistaSuperficies uses it to choose between
    ''' building the grid and writing it back.
    ''' </summary>
    Private m_bVistaPlantasActiva As Boolean
    Private m_dSet As DataSet
    Private m_bVistaPlantasGuardada As Boolean
    ''' <summary>
    ''' Holds Tipos_Cu and Tipos_Ct. In Tipos_Cu the Orden value encodes grid state: null means no
    ''' grid column, a positive k means the column at index k + OFFSETCOLUMNSCU, and a negative
    ''' value marks a column being dropped inside GestionaSeleccionUsosCu.
    ''' </summary>
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Key passed to DataBases.Database.Item, both for the type queries and for the sequence that
    ''' numbers new surface rows.
    ''' </summary>
    Private m_DBORIGEN As String

    ''' <summary>
    ''' Sequence name used to draw Id_Superficie for surface rows created from grid cells.
    ''' </summary>
    Private Const TABLA_SUPERFICIES As String = "Documentos_Superficies_Baremar"
    Private Const TIPOS_CT_CU As String = "Tipos_Baremacion_Coeficientes_Uso_Valores"
    Private Const TIPOS_CT_CU_IDIOMAS As String = "Tipos_Baremacion_Coeficientes_Uso_Valores_Idiomas"
    Private Const CODIGO_CU As String = "2"
    Private Const CODIGO_CT As String = "1"
    Private Const TIPOS_CU As String = "Tipos_Cu"
    Private Const TABLAINTERMEDIA As String = "TablaIntermedia"
    Private Const TABLAFINAL As String = "TablaFinal"
    Private Const TIPOS_CT As String = "Tipos_Ct"

    Private Const ID_SUPERFICIE As String = "Id_Superficie"
    Private Const EXPEDIENTE As String = "Id_Expediente"
    Private Const DOCUMENTO As String = "Id_Documento"
    Private Const NUMERO_PLANTAS As String = "Numero_Plantas"
    Private Const PLANTA As String = "Planta"

    Private Const ID_TIPO_SUPERFICIE As String = "Id_Tipo_Superficie"
    Private Const ID_TIPO_PLANTA As String = "Id_Tipo_Planta"
    Private Const ID_COEFICIENTE_USO_CT As String = "Id_Coeficiente_Uso_Ct"
    Private Const ID_COEFICIENTE_USO_CU As String = "Id_Coeficiente_Uso_Cu"
    Private Const CT As String = "Ct"
    Private Const CU As String = "Cu"
    Private Const SUPERFICIE As String = "Superficie"
    Private Const FECHA_ELIMINACION As String = "Fecha_Eliminacion"

    Private Const ID_COEFICIENTE_USO As String = "Id_coeficiente_Uso"
    Private Const NOMBRE_CORTO As String = "Nombre_Corto"
    Private Const VALOR As String = "Valor"
    Private Const ORDEN As String = "Orden"

    Private Const STRING_AGRUPADOR As String = "Agrupador"
    Private Const IDENTIFICADOR_CU As String = "Identificador_Cu"
    Private Const FILA As String = "Fila"
    Private Const COLUMNA As String = "Columna"

    ''' <summary>
    ''' TablaFinal has seven fixed columns at indexes 0 to 6 (Fila through Numero_Plantas), so the
    ''' Cu column with Orden k sits at index k + 6: Orden 1 at index 7, Orden 3 at index 9. This
    ''' holds only while Cu columns are appended in Orden order.
    ''' </summary>
    Public Const OFFSETCOLUMNSCU As Integer = 6
    ''' <summary>
    ''' All three markers are written as -1 into the intermediate Fila column. A row with Fila -1 is
    ''' left out of the grid, and on write-back its surface row gets Fecha_Eliminacion. Because the
    ''' three values are equal, EliminarFilasEnTablaInicial cannot tell the three cases apart.
    ''' </summary>
    Private Const ID_FILA_LINEA_DUPLICADA As Integer = -1
    Private Const ID_FILA_LINEA_COLUMNA_CU_ELIMINADA As Integer = -1
    Private Const ID_FILA_LINEA_ELIMINADA As Integer = -1

    Private Const ID_COEFICIENTE_CU_IMPORTADO As String = "0"
    Private Const ID_COEFICIENTE_CT_IMPORTADO As String = "0"


#End Region

#Region "Propiedades Publicas"
    Public Property DBORIGEN() As String
        Get
            DBORIGEN = m_DBORIGEN
        End Get
        Set(ByVal Value As String)
            m_DBORIGEN = Value
        End Set
    End Property
    Public Property IdExpediente() As Integer
        Get
            IdExpediente = m_iIdExpediente
        End Get
        Set(ByVal Value As Integer)
            m_iIdExpediente = Value
        End Set
    End Property
    Public Property IdDocumento() As Integer
        Get
            IdDocumento = m_iIdDocumento
        End Get
        Set(ByVal Value As Integer)
            m_iIdDocumento = Value
        End Set
    End Property
    Public Property NombreTablaInicial() As String
        Get
            NombreTablaInicial = m_sTablaInicial
        End Get
        Set(ByVal Value As String)
            m_sTablaInicial = Value
        End Set
    End Property
    Public Property bVistaPlantasGuardada() As Boolean
        Get
            bVistaPlantasGuardada = m_bVistaPlantasGuardada
        End Get
        Set(ByVal Value As Boolean)
            m_bVistaPlantasGuardada = Value
        End Set
    End Property
    Public Property dTableFinal() As DataTable
        Get
            dTableFinal = m_dTableFinal
        End Get
        Set(ByVal Value As DataTable)
            m_dTableFinal = Value
        End Set
    End Property
    Public Property dTableIntermedio() As DataTable
        Get
            dTableIntermedio = m_dTableIntermedio
        End Get
        Set(ByVal Value As DataTable)
            m_dTableIntermedio = Value
        End Set
    End Property
    Public Property bVistaPlantasActiva() As Boolean
        Get
            bVistaPlantasActiva = m_bVistaPlantasActiva
        End Get
        Set(ByVal Value As Boolean)
            m_bVistaPlantasActiva = Value
        End Set
    End Property
    Public Property dSetSuperficies() As DataSet
        Get
            dSetSuperficies = m_dSet
        End Get
        Set(ByVal Value As DataSet)
            m_dSet = Value
        End Set
    End Property

#End Region

#Region "Metodos Publicos"

    ''' <summary>
    ''' The type tables are loaded before the dataset is stored, so a database failure leaves m_dSet
    ''' unset. Any error that is not already a LogSavedException is logged remotely and replaced by
    ''' one; every method here repeats this pattern, so each error is logged once.
    ''' </summary>
    Public Sub New(ByVal dSet As DataSet, ByVal iIdiomaActual As Byte, ByVal sDbOrigen As String)
        Try
            m_DBORIGEN = sDbOrigen
            ' Cargamos los tipos de uso
            Me.CargarTablasTipos(iIdiomaActual)
            m_dSet = dSet
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try
    End Sub

    Public Sub New(ByVal dSet As DataSet, ByVal filter As String, ByVal iIdiomaActual As Byte, ByVal sDbOrigen As String)
        Try
            m_DBORIGEN = sDbOrigen
            ' Cargamos los tipos de uso
            Me.CargarTablasTipos(iIdiomaActual)
            m_dSet = dSet
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Loads the type lists for language 2 and leaves m_dSet as Nothing, so dSetSuperficies must be
    ''' assigned before any view method runs.
    ''' </summary>
    Public Sub New(ByVal sDbOrigen As String)
        Try
            m_DBORIGEN = sDbOrigen
            ' Cargamos los tipos de uso
            Me.CargarTablasTipos(2)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try
    End Sub


    'Transforma vista superfies de plantas a usos y viceversa
    Public Sub TransformaVistaSuperficies(ByVal iIdioma As Byte)

        ' Acts as a toggle. With the grid active, edits are first written into the surface table,
        ' and only then are the helper tables and Identificador_Cu dropped, since
        ' ModificarTablaInicial reads all three. Otherwise the grid is built in the order each
        ' step needs: Identificador_Cu before the intermediate rows that copy it, the Orden reset
        ' before RellenarTablaIntermedia reassigns Orden, and the grid columns before the cells
        ' are filled.
        Try
            'Si pasamos 1ª vez a vista plantas
            If m_bVistaPlantasActiva Then

                ModificarTablaInicial()
                EliminarTablasColumnasAuxiliares()

                m_bVistaPlantasActiva = False

            Else
                ' Añadimos la columna identificador Cu a la tabla inicial
                AñadirTableInicialColumnaIdentificadorCu()

                ResetearOrdenTiposCuSiNoHaySuperficies(iIdioma)
                'Creamos la tabla intermedia
                CrearTablaIntermedia()
                'Rellena la tabla intermedia
                RellenarTablaIntermedia()
                'Crea tabla final
                CrearTablaFinal()
                'Rellena tabla final
                RellenarTablaFinal()
                m_bVistaPlantasActiva = True
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try
    End Sub


    'Refresca vista superificies ( Elimina y vuelve a transformar vista de planta a uso)
    Public Sub RefrescarVistaSuperficies(ByVal iIdioma As Byte)

        ' Rebuilds without writing back: grid edits not yet passed through ModificarTablaInicial
        ' or PreparaVistaPlantasParaGuardar are discarded when the helper tables are removed.
        Try
            ' Eliminamos y volvemos a crear las tablas auxiliares
            m_dTableFinal = Nothing
            m_dTableIntermedio = Nothing

            EliminarTablasColumnasAuxiliares()
            m_bVistaPlantasActiva = False
            ' Añadimos la columna identificador Cu a la tabla inicial
            AñadirTableInicialColumnaIdentificadorCu()

            ResetearOrdenTiposCuSiNoHaySuperficies(iIdioma)
            'Creamos la tabla intermedia
            CrearTablaIntermedia()
            'Rellena la tabla intermedia
            RellenarTablaIntermedia()
            'Crea tabla final
            CrearTablaFinal()
            'Rellena tabla final
            RellenarTablaFinal()
            m_bVistaPlantasActiva = True

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try
    End Sub

    'Marcamos superficies como eliminadas (como eliminadas en la tabla inicial y la intermedia)
    Public Function MarcaSuperficiesParaEliminar(ByVal iFilainicial As Integer, ByVal iFilaFinal As Integer)

        ' iFilainicial and iFilaFinal are 1-based positions in TablaFinal, hence the - 1 on each
        ' lookup. Nothing happens when the intermediate table is empty.
        Try
            If m_dSet.Tables(TABLAINTERMEDIA).Rows.Count > 0 Then

                Dim i As Integer, j As Integer, sFiltro As String
                Dim Array() As DataRow
                Dim ArrayTF() As DataRow
                Dim numFilasEliminadas As Integer

                ' Tags every intermediate row behind each selected grid row with -1, so that
                ' write-back stamps its surface row as deleted. Grid rows with a null Fila were
                ' never saved and have nothing to tag.
                For i = iFilainicial To iFilaFinal
                    If Not m_dSet.Tables(TABLAFINAL).Rows(i - 1).Item(FILA) Is DBNull.Value Then
                        sFiltro = FILA & "=" & m_dSet.Tables(TABLAFINAL).Rows(i - 1).Item(FILA).ToString
                        Array = m_dSet.Tables(TABLAINTERMEDIA).Select(sFiltro)
                        For j = 0 To Array.GetLength(0) - 1
                            Array(j).Item(FILA) = ID_FILA_LINEA_DUPLICADA
                        Next
                    End If
                Next

                ' El número de líneas que se eliminan
                numFilasEliminadas = 0
                ' Counts only the grid rows in the range that have a Fila. For positions 3 to 4
                ' holding Fila 2 and 3, the count is 2.
                sFiltro = FILA & ">=" & (iFilainicial - 1).ToString & " And " & FILA & "<=" & (iFilaFinal - 1).ToString & " And " & FILA & " is not null "
                ArrayTF = m_dSet.Tables(TABLAFINAL).Select(sFiltro)
                numFilasEliminadas = ArrayTF.GetLength(0)

                ' Desplazamos las filas superiores el número de líneas eliminadas.
                'Filtramos por las filas superiores a la que eliminamos  
                sFiltro = FILA & ">" & (iFilainicial - 1).ToString

                ' Shifts every Fila above the first removed one down by the count, in both tables,
                ' so that grid row position and Fila stay equal; later lookups such as
                ' Rows(idFila) depend on that. With a count of 2, a row with Fila 5 becomes 3.
                ' Intermediate rows already tagged -1 fall outside the filter.
                Array = m_dSet.Tables(TABLAINTERMEDIA).Select(sFiltro)
                ArrayTF = m_dSet.Tables(TABLAFINAL).Select(sFiltro)

                'Les descontamos el número de filas eliminadas a la fila en cada tabla  
                For i = 0 To ArrayTF.GetLength(0) - 1
                    With ArrayTF(i)
                        .Item(FILA) -= numFilasEliminadas ' la fila pasa a estar en la posición de la eliminada otra vez
                    End With
                Next
                For i = 0 To Array.GetLength(0) - 1
                    With Array(i)
                        .Item(FILA) -= numFilasEliminadas ' la fila pasa a estar en la posición de la eliminada otra vez
                    End With
                Next

            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally

        End Try
    End Function

    'Marca una superficie como eliminada (como eliminada en la tabla inicial y la intermedia)
    Public Function MarcaSuperficieParaEliminar(ByVal iFilaDatatable As Integer)
        ' Single-row form of MarcaSuperficiesParaEliminar. iFilaDatatable is a 1-based TablaFinal
        ' position, and the range filter covers just that Fila, so the shift count is 1 when the
        ' row has a Fila and 0 when it does not.
        Try

            Dim FilaEliminada As Integer = iFilaDatatable

            If m_dSet.Tables(TABLAINTERMEDIA).Rows.Count > 0 Then

                Dim j As Integer, sFiltro As String
                Dim Array() As DataRow
                Dim ArrayTF() As DataRow
                Dim numFilasEliminadas As Integer

                If Not m_dSet.Tables(TABLAFINAL).Rows(FilaEliminada - 1).Item(FILA) Is DBNull.Value Then
                    sFiltro = FILA & "=" & m_dSet.Tables(TABLAFINAL).Rows(FilaEliminada - 1).Item(FILA).ToString
                    Array = m_dSet.Tables(TABLAINTERMEDIA).Select(sFiltro)
                    For j = 0 To Array.GetLength(0) - 1
                        Array(j).Item(FILA) = ID_FILA_LINEA_DUPLICADA
                    Next
                End If


                ' El número de líneas que se eliminan
                numFilasEliminadas = 0
                sFiltro = FILA & ">=" & (FilaEliminada - 1).ToString & " And " & FILA & "<=" & (FilaEliminada - 1).ToString & " And " & FILA & " is not null "
                ArrayTF = m_dSet.Tables(TABLAFINAL).Select(sFiltro)
                numFilasEliminadas = ArrayTF.GetLength(0)

                ' Desplazamos las filas superiores el número de líneas eliminadas.
                'Filtramos por las filas superiores a la que eliminamos  
                sFiltro = FILA & ">" & (FilaEliminada - 1).ToString

                Array = m_dSet.Tables(TABLAINTERMEDIA).Select(sFiltro)
                ArrayTF = m_dSet.Tables(TABLAFINAL).Select(sFiltro)

                'Les descontamos el número de filas eliminadas a la fila en cada tabla  
                For j = 0 To ArrayTF.GetLength(0) - 1
                    With ArrayTF(j)
                        .Item(FILA) -= numFilasEliminadas ' la fila pasa a estar en la posición de la eliminada otra vez
                    End With
                Next
                For j = 0 To Array.GetLength(0) - 1
                    With Array(j)
                        .Item(FILA) -= numFilasEliminadas ' la fila pasa a estar en la posición de la eliminada otra vez
                    End With
                Next

            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally

        End Try
    End Function

    'Gestiona Alta,Baja y Orden de CU y recalcula columnas 
    Public Sub GestionaSeleccionUsosCu(ByVal dTableUsosSeleccionados As DataTable)
        Dim dColumnaCuEliminada As DataColumn

        ' Brings the grid in line with dTableUsosSeleccionados, matched on Id_coeficiente_Uso, in
        ' four passes: drop the columns of deselected types, renumber the surviving Orden values,
        ' renumber intermediate Columna values and tag the dropped cells, then add columns for
        ' newly selected types. Negative values mark what is being dropped between passes, so the
        ' passes must stay in this order.
        Try
            'Comprueba cambios en la selección de usos
            Dim dTableTiposCu As DataTable
            Dim Arrayintermedio() As DataRow
            Dim ArrayTipos() As DataRow
            Dim i As Integer, j As Integer

            ' Works on the live Tipos_Cu table, so Orden changes made here persist until
            ' ResetearOrdenTiposCuSiNoHaySuperficies clears or reloads them.
            dTableTiposCu = m_dSetTipos.Tables(TIPOS_CU)

            ' Buscamos elementos eliminados
            For i = 0 To dTableTiposCu.Rows.Count - 1
                ' A type counts as deselected only when it currently has a column (Orden not null)
                ' and no selected row carries its id.
                If dTableUsosSeleccionados.Select(ID_COEFICIENTE_USO & "=" & dTableTiposCu.Rows(i).Item(ID_COEFICIENTE_USO) & "").GetLength(0) = 0 And Not dTableTiposCu.Rows(i).Item(ORDEN) Is DBNull.Value Then
                    ' La tabla de tipos la usamos para controlar que elimina 
                    Me.EliminarColumnaCuExistente(dTableTiposCu.Rows(i).Item(NOMBRE_CORTO).ToString)

                    ' Actualizamos la tabla intermedia y la usamos para eliminar la columna Cu
                    Arrayintermedio = m_dSet.Tables(TABLAINTERMEDIA).Select(ID_COEFICIENTE_USO_CU & "=" & dTableTiposCu.Rows(i).Item(ID_COEFICIENTE_USO) & "")
                    ' Negating Columna keeps the old position, as its absolute value, for the
                    ' renumbering pass below.
                    For j = 0 To Arrayintermedio.GetLength(0) - 1
                        Arrayintermedio(j).Item(COLUMNA) = -Arrayintermedio(j).Item(COLUMNA)
                    Next

                    ' Marcamos la columna como eliminada
                    dTableTiposCu.Rows(i).Item(ORDEN) = -dTableTiposCu.Rows(i).Item(ORDEN)
                End If
            Next

            'Recalculamos el orden ante eliminaciones
            ArrayTipos = dTableTiposCu.Select("Orden>0")
            ' Dropped types are taken most negative first, that is highest old position first, so
            ' each comparison uses positions not yet shifted. Example with Orden 1 to 4 and types
            ' 1 and 3 dropped: -3 goes first and moves 4 to 3, then -1 moves 2 to 1 and 3 to 2,
            ' leaving Orden 1 and 2.
            Dim ArrayEliminados() As DataRow = dTableTiposCu.Select("Orden<0", "Orden ASC")
            For i = 0 To ArrayEliminados.GetLength(0) - 1
                For j = 0 To ArrayTipos.GetLength(0) - 1
                    If Math.Abs(CShort(ArrayEliminados(i).Item(ORDEN))) < ArrayTipos(j).Item(ORDEN) Then
                        ArrayTipos(j).Item(ORDEN) = IIf(ArrayTipos(j).Item(ORDEN) > 0, ArrayTipos(j).Item(ORDEN) - 1, ArrayTipos(j).Item(ORDEN) + 1)
                    End If
                Next
                ' Clearing Orden makes any later selection of this type treat it as having no
                ' column.
                ArrayEliminados(i).Item(ORDEN) = DBNull.Value
            Next

            Dim lstColumnsCu As ArrayList
            'Recalculo columna CU ante una eliminación
            Arrayintermedio = m_dSet.Tables(TABLAINTERMEDIA).Select(COLUMNA & "<0" & " And " & FILA & "<>" & ID_FILA_LINEA_COLUMNA_CU_ELIMINADA)
            Array.Sort(New Object() {COLUMNA})

            lstColumnsCu = New ArrayList

            ' Each dropped cell gets Fila -1, so write-back removes it and stamps its surface row
            ' with Fecha_Eliminacion. Rows already at -1 are excluded by the filter and keep their
            ' negative Columna. For each distinct dropped column, every positive Columna above its
            ' old position drops by one: dropping column 2 out of 1, 2 and 3 turns 3 into 2.
            For i = 0 To Arrayintermedio.GetLength(0) - 1
                Arrayintermedio(i).Item(FILA) = ID_FILA_LINEA_ELIMINADA

                If Not lstColumnsCu.Contains(Arrayintermedio(i).Item(COLUMNA)) Then
                    lstColumnsCu.Add(Arrayintermedio(i).Item(COLUMNA))
                    For j = 0 To m_dSet.Tables(TABLAINTERMEDIA).Rows.Count - 1
                        If m_dSet.Tables(TABLAINTERMEDIA).Rows(j).Item(COLUMNA) > 0 And (Math.Abs(CShort(Arrayintermedio(i).Item(COLUMNA))) < Math.Abs(CShort(m_dSet.Tables(TABLAINTERMEDIA).Rows(j).Item(COLUMNA)))) Then
                            m_dSet.Tables(TABLAINTERMEDIA).Rows(j).Item(COLUMNA) = IIf(m_dSet.Tables(TABLAINTERMEDIA).Rows(j).Item(COLUMNA) > 0, m_dSet.Tables(TABLAINTERMEDIA).Rows(j).Item(COLUMNA) - 1, m_dSet.Tables(TABLAINTERMEDIA).Rows(j).Item(COLUMNA) + 1)
                        End If
                    Next
                End If
            Next

            ' Buscamos elementos que se han dado de alta
            For i = 0 To dTableTiposCu.Rows.Count - 1
                ' Each selected type with a null Orden gets a column appended at the end and the
                ' next Orden, so the new column's index still equals Orden + 6.
                If dTableUsosSeleccionados.Select(ID_COEFICIENTE_USO & "=" & dTableTiposCu.Rows(i).Item(ID_COEFICIENTE_USO) & "").GetLength(0) > 0 And dTableTiposCu.Rows(i).Item(ORDEN) Is DBNull.Value Then
                    AnadirNuevaColumnaCu(dTableTiposCu.Rows(i).Item(ID_COEFICIENTE_USO), dTableTiposCu.Rows(i).Item(NOMBRE_CORTO))
                End If
            Next

            dTableTiposCu = Nothing
        Catch ex As Log.LogSavedException
            ' RejectChanges returns row values in both helper tables to their last AcceptChanges.
            ' It does not restore removed or added columns, nor Orden edits in the type table.
            m_dSet.Tables(TABLAINTERMEDIA).RejectChanges()
            m_dSet.Tables(TABLAFINAL).RejectChanges()
            Throw ex
        Catch ex As Exception
            m_dSet.Tables(TABLAINTERMEDIA).RejectChanges()
            m_dSet.Tables(TABLAFINAL).RejectChanges()
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    Public Sub ConfirmarCambiosTablaFinal()
        Try
            ' Accepting makes the current grid values the baseline that a later RejectChanges
            ' returns to.
            If Not m_dSet Is Nothing AndAlso Not m_dSet.Tables(TABLAFINAL) Is Nothing Then
                m_dSet.Tables(TABLAFINAL).AcceptChanges()
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

#End Region

#Region "Métodos Privados"

    'Recarga los tipos Cu si no hay superficies en la tabla inicial; si las hay, pone a NOTHING el ORDEN de las columnas Cu
    Private Sub ResetearOrdenTiposCuSiNoHaySuperficies(ByVal iIdioma As Byte)
        ' When the surface table is empty, or every row is marked Deleted, Tipos_Cu is reloaded so
        ' that the Orden values stored in the database decide the initial columns; Rows.Count
        ' includes Deleted rows, and GetChanges returns Nothing when there are none, hence the
        ' AndAlso. Otherwise every Orden is cleared, and RellenarTablaIntermedia then numbers the
        ' types in the order their Cu ids first occur among the surface rows.
        Try
            Dim lstFilasBorradas As DataRow()
            Dim i As Integer

            If m_dSet.Tables(m_sTablaInicial).Rows.Count = 0 Or _
                (Not m_dSet.Tables(m_sTablaInicial).GetChanges(DataRowState.Deleted) Is Nothing AndAlso _
                m_dSet.Tables(m_sTablaInicial).GetChanges(DataRowState.Deleted).Rows.Count = m_dSet.Tables(m_sTablaInicial).Rows.Count) Then
                ReCargarTablaTiposCu(iIdioma)
            Else
                lstFilasBorradas = m_dSetTipos.Tables(TIPOS_CU).Select(ORDEN & " is not null")
                For i = 0 To lstFilasBorradas.GetLength(0) - 1
                    lstFilasBorradas(i).Item(ORDEN) = DBNull.Value
                Next
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    'Creamos la columna Cu en la tabla final y le asignamos orden en la tabla de tipos
    Private Sub AnadirNuevaColumnaCu(ByVal iIdCoeficienteUsoCu As Integer)
        ' Finds the Cu type by id; an unknown id does nothing. Otherwise the column is named after
        ' the type's Nombre_Corto, and Orden is set through iAsociaOrdenColumnaCu, which keeps any
        ' existing Orden.
        Dim dColumnaNueva As DataColumn
        Dim iOrdenColumnaCu As Integer

        Try
            Dim drowCu As DataRow()
            Dim dTableTiposCu As DataTable
            Dim filter As String
            Dim bExiste As Boolean

            dTableTiposCu = m_dSetTipos.Tables(TIPOS_CU)
            filter = ID_COEFICIENTE_USO & "=" & iIdCoeficienteUsoCu.ToString
            drowCu = dTableTiposCu.Select(filter)
            bExiste = drowCu.GetLength(0) > 0

            'Crea la columna si el Tipo Cu existe
            If bExiste Then
                CreaColumnaCu(drowCu(0))
                iAsociaOrdenColumnaCu(iIdCoeficienteUsoCu)
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    'Creamos la columna Cu en la tabla final y le asignamos orden en la tabla de tipos
    Private Sub AnadirNuevaColumnaCu(ByVal iIdCoeficienteUsoCu As Integer, ByVal sNombreColumna As String)
        Dim dColumnaNueva As DataColumn
        Dim iOrdenColumnaCu As Integer

        ' Unlike the id overload, this one does not check the type table. When the id is unknown,
        ' iAsociaOrdenColumnaCu fails after the column has already been added.
        Try
            CreaColumnaCu(sNombreColumna)
            iAsociaOrdenColumnaCu(iIdCoeficienteUsoCu)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    'Eliminamos la columna Cu de la tabla final
    Private Sub EliminarColumnaCuExistente(ByVal iIdCoeficienteUsoCu As Integer)
        ' An id absent from Tipos_Cu does nothing; otherwise the column named after its
        ' Nombre_Corto is removed if present. The type's Orden is left untouched.
        Try
            Dim drowCu As DataRow()
            Dim dTableTiposCu As DataTable
            Dim filter As String
            Dim bExiste As Boolean

            dTableTiposCu = m_dSetTipos.Tables(TIPOS_CU)
            filter = ID_COEFICIENTE_USO & "=" & iIdCoeficienteUsoCu.ToString
            drowCu = dTableTiposCu.Select(filter)
            bExiste = drowCu.GetLength(0) > 0

            'Elimina la columna si el Tipo Cu existe
            If bExiste Then
                EliminaColumnaCu(drowCu(0))
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    'Eliminamos la columna Cu de la tabla final
    Private Sub EliminarColumnaCuExistente(ByVal sNombreColumna As String)
        ' Removing by name does nothing when no such column exists.
        Try
            'Elimina la columna si ya existe
            EliminaColumnaCu(sNombreColumna)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    'Nos devuelve una arraylist con los index de las columnas cargadas segun la tabla de tipos que tengan el campo orden con valor(Es decir, los cargados y que no esten pendientes de borrar)
    Public Function DameIndexItemsCuActivos() As ArrayList
        ' Returns positions in Tipos_Cu, not Orden values: with Orden null, 2, null, 1 the result
        ' is 1 and 3. Clearing the local in Finally does not affect the list already returned.
        Dim lstItemsCUActivos As ArrayList
        Try
            Dim i As Integer
            lstItemsCUActivos = New ArrayList
            ' Recuperamos todos los item válidos ( Con valor orden ) de CU de la tabla tipos
            For i = 0 To m_dSetTipos.Tables(TIPOS_CU).Rows.Count - 1
                If Not m_dSetTipos.Tables(TIPOS_CU).Rows(i).Item(ORDEN) Is DBNull.Value Then
                    lstItemsCUActivos.Add(i)
                End If
            Next

            Return lstItemsCUActivos

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            lstItemsCUActivos = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Returns the live Tipos_Cu table itself, so a caller that edits Orden changes the grid column
    ''' mapping this class relies on.
    ''' </summary>
    Public Function DameListaCoeficientesCu() As DataTable
        Try
            Return m_dSetTipos.Tables(TIPOS_CU)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function


    'Revertimos la transformación de Vista Plantas a Vista Usos
    Public Sub PreparaVistaPlantasParaGuardar()

        ' Writes grid edits into the surface table but keeps both helper tables and the active
        ' flag, so the grid stays usable after a save. Intermediate rows tagged -1 are removed as
        ' part of this.
        Try
            ModificarTablaInicial()

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    'Crea la tabla intermedia y la registra en el Dataset( dSet)
    Private Sub CrearTablaIntermedia()

        ' Registers the table in m_dSet before adding its columns. Adding fails with a duplicate
        ' name when TablaIntermedia already exists, so the helper tables must be removed before
        ' any rebuild. Fila and Columna are Int16, so positions above 32767 do not fit.
        Try
            Dim dColumnaAgrupador As DataColumn
            Dim dColumnaCode As DataColumn

            'Creamos la tabla intermedia
            m_dTableIntermedio = New DataTable
            m_dTableIntermedio.TableName = TABLAINTERMEDIA
            m_dSet.Tables.Add(m_dTableIntermedio)
            With m_dTableIntermedio
                .Columns.Add(STRING_AGRUPADOR, Type.GetType("System.String"))
                .Columns.Add(IDENTIFICADOR_CU, Type.GetType("System.Int16"))
                .Columns.Add(PLANTA, Type.GetType("System.Int16"))
                .Columns.Add(ID_TIPO_PLANTA, Type.GetType("System.Int16"))
                .Columns.Add(ID_TIPO_SUPERFICIE, Type.GetType("System.Byte"))
                .Columns.Add(ID_COEFICIENTE_USO_CT, Type.GetType("System.Int16"))
                .Columns.Add(CT, Type.GetType("System.String"))
                .Columns.Add(NUMERO_PLANTAS, Type.GetType("System.Int16"))
                .Columns.Add(ID_COEFICIENTE_USO_CU, Type.GetType("System.Int16"))
                .Columns.Add(SUPERFICIE, Type.GetType("System.Double"))
                .Columns.Add(FILA, Type.GetType("System.Int16"))
                .Columns.Add(COLUMNA, Type.GetType("System.Int16"))
            End With

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    'Rellenamos la tabla intermedia
    Private Sub RellenarTablaIntermedia()

        ' Builds one intermediate row per live surface row, skipping Deleted rows and rows with a
        ' Fecha_Eliminacion. Identificador_Cu takes the loop index i, which counts skipped rows
        ' too, so it matches the value AñadirTableInicialColumnaIdentificadorCu wrote.
        Try
            Dim sPlanta As String
            Dim lstPlantas As ArrayList
            Dim rowNuevo As DataRow
            Dim dtSuperficies As DataTable
            Dim iFila As Integer, iColumna As Integer
            Dim ArrayIntermedio() As DataRow
            Dim i As Integer

            lstPlantas = New ArrayList()
            dtSuperficies = m_dSet.Tables(m_sTablaInicial)

            For i = 0 To dtSuperficies.Rows.Count - 1
                If dtSuperficies.Rows(i).RowState <> DataRowState.Deleted AndAlso dtSuperficies.Rows(i).Item(FECHA_ELIMINACION) Is DBNull.Value Then

                    sPlanta = dtSuperficies.Rows(i).Item(PLANTA) & "," & dtSuperficies.Rows(i).Item(ID_TIPO_PLANTA) & "," & _
                                   dtSuperficies.Rows(i).Item(ID_COEFICIENTE_USO_CT) & "," & _
                                   dtSuperficies.Rows(i).Item(ID_TIPO_SUPERFICIE) & _
                                   "," & dtSuperficies.Rows(i).Item(NUMERO_PLANTAS) & "," & _
                                   IIf(Me.IsNull(dtSuperficies.Rows(i).Item(SUPERFICIE), 0) >= 0, "+", "-")

                    ' The grouping key joins Planta, Id_Tipo_Planta, Id_Coeficiente_Uso_Ct,
                    ' Id_Tipo_Superficie, Numero_Plantas and the sign of Superficie, so positive
                    ' and negative surfaces of the same group land on separate grid rows. A new
                    ' key gets the next Fila, so Fila values appear in increasing order of first
                    ' occurrence: keys A, B, A give Fila 0, 1, 0.
                    If Not lstPlantas.Contains(sPlanta) Then
                        lstPlantas.Add(sPlanta)
                        iFila = lstPlantas.Count - 1
                    Else
                        'Obtener línea con mismo agrupador
                        ArrayIntermedio = m_dSet.Tables(TABLAINTERMEDIA).Select(STRING_AGRUPADOR & "='" & sPlanta & "'" & " And " & ID_COEFICIENTE_USO_CU & "=" & dtSuperficies.Rows(i).Item(ID_COEFICIENTE_USO_CU) & "")
                        ' Same key and same Cu as an earlier row: the rounded surface is added
                        ' into the first intermediate row, and this row gets Fila -1. On
                        ' write-back the merged total goes to the first surface row and this one
                        ' is stamped deleted. For 10.5 and 4.25 in one cell, the first row holds
                        ' 14.75.
                        If ArrayIntermedio.GetLength(0) > 0 Then
                            ArrayIntermedio(0).Item(SUPERFICIE) += Generic.ServiceComponents.Utilities.Round(Me.IsNull(dtSuperficies.Rows(i).Item(SUPERFICIE), 0), 2)
                            iFila = ID_FILA_LINEA_DUPLICADA
                        Else
                            ' Same key but a different Cu: the row joins the existing grid row in
                            ' another column.
                            iFila = lstPlantas.IndexOf(sPlanta)
                        End If
                    End If
                    rowNuevo = m_dSet.Tables(TABLAINTERMEDIA).NewRow
                    rowNuevo.Item(STRING_AGRUPADOR) = sPlanta
                    rowNuevo.Item(IDENTIFICADOR_CU) = i

                    rowNuevo.Item(NUMERO_PLANTAS) = dtSuperficies.Rows(i).Item(NUMERO_PLANTAS)
                    rowNuevo.Item(PLANTA) = dtSuperficies.Rows(i).Item(PLANTA)
                    rowNuevo.Item(ID_TIPO_PLANTA) = dtSuperficies.Rows(i).Item(ID_TIPO_PLANTA)
                    rowNuevo.Item(ID_TIPO_SUPERFICIE) = dtSuperficies.Rows(i).Item(ID_TIPO_SUPERFICIE)
                    rowNuevo.Item(ID_COEFICIENTE_USO_CT) = dtSuperficies.Rows(i).Item(ID_COEFICIENTE_USO_CT)
                    rowNuevo.Item(CT) = dtSuperficies.Rows(i).Item(CT)
                    rowNuevo.Item(ID_COEFICIENTE_USO_CU) = dtSuperficies.Rows(i).Item(ID_COEFICIENTE_USO_CU)
                    ' Surfaces are rounded to two decimals, and a null Superficie counts as 0.
                    rowNuevo.Item(SUPERFICIE) = Generic.ServiceComponents.Utilities.Round(Me.IsNull(dtSuperficies.Rows(i).Item(SUPERFICIE), 0), 2)
                    ' Fila is the group position or -1. Columna comes from iAsociaOrdenColumnaCu,
                    ' which gives any Cu type without an Orden the next one: after the reset, Cu
                    ' ids 7, 4, 7 in that order get Orden 1, 2, 1.
                    rowNuevo.Item(FILA) = iFila

                    'En la vista plantas: Comprobar que la columna de Uso destino existe ya que es posible
                    'que se haya insertado una superficie en una Cu que no habilitada en la tabla tipos
                    rowNuevo.Item(COLUMNA) = iAsociaOrdenColumnaCu(dtSuperficies.Rows(i).Item(ID_COEFICIENTE_USO_CU))

                    m_dSet.Tables(TABLAINTERMEDIA).Rows.Add(rowNuevo)
                End If
            Next

            dtSuperficies = Nothing

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    'Creamos la tabla final 
    Private Sub CrearTablaFinal()
        Dim dColumn As DataColumn

        ' The seven fixed columns must be added in this order, Fila first, because OFFSETCOLUMNSCU
        ' assumes the Cu columns start at index 7. Numero_Plantas defaults to 1 and the other
        ' descriptive columns reject nulls, so grid rows added by a user must supply them.
        ' AñadirColumnasCu runs after the table is registered because CreaColumnaCu finds it by
        ' name in m_dSet.
        Try
            'Creamos la tabla Final
            m_dTableFinal = New DataTable
            m_dTableFinal.TableName = TABLAFINAL

            With m_dTableFinal
                'Añadimos las columnas que forman la planta en la vista de plantas
                .Columns.Add(FILA, Type.GetType("System.Int16"))
                .Columns.Add(PLANTA, Type.GetType("System.Int16"))
                .Columns.Add(ID_TIPO_PLANTA, Type.GetType("System.Int16"))
                .Columns.Add(ID_TIPO_SUPERFICIE, Type.GetType("System.Byte"))
                .Columns.Add(ID_COEFICIENTE_USO_CT, Type.GetType("System.Int16"))
                .Columns.Add(CT, Type.GetType("System.String"))
                .Columns.Add(NUMERO_PLANTAS, Type.GetType("System.Int16"))

                .Columns(PLANTA).AllowDBNull = False
                .Columns(ID_TIPO_PLANTA).AllowDBNull = False
                .Columns(ID_TIPO_SUPERFICIE).AllowDBNull = False
                .Columns(ID_COEFICIENTE_USO_CT).AllowDBNull = False
                .Columns(CT).AllowDBNull = False
                .Columns(NUMERO_PLANTAS).AllowDBNull = False
                .Columns(NUMERO_PLANTAS).DefaultValue = 1

            End With

            m_dSet.Tables.Add(m_dTableFinal)

            Me.AñadirColumnasCu()

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    'Rellenamos la tabla Final
    Private Function RellenarTablaFinal()
        ' Relies on Fila being the grid row position. Fila values first appear in increasing order
        ' 0, 1, 2, so the row created for each new Fila lands at index Fila and Rows.Item(ifila)
        ' finds it. Rows tagged -1 are skipped.
        Try

            Dim i As Integer, ifila As Integer
            Dim lstFilas As ArrayList
            Dim iGrupo As Integer
            Dim rowNuevo As DataRow
            Dim iColumnaUsoCu As Integer
            Dim sPlanta As String

            lstFilas = New ArrayList
            For i = 0 To m_dSet.Tables(TABLAINTERMEDIA).Rows.Count - 1

                ifila = m_dSet.Tables(TABLAINTERMEDIA).Rows(i).Item(FILA)

                If Not ifila = ID_FILA_LINEA_DUPLICADA Then
                    ' Si no existe la fila en la tabla final la rellenamos
                    If Not lstFilas.Contains(ifila) Then
                        rowNuevo = m_dSet.Tables(TABLAFINAL).NewRow
                        rowNuevo.Item(FILA) = ifila
                        rowNuevo.Item(NUMERO_PLANTAS) = m_dSet.Tables(TABLAINTERMEDIA).Rows(i).Item(NUMERO_PLANTAS)
                        rowNuevo.Item(PLANTA) = m_dSet.Tables(TABLAINTERMEDIA).Rows(i).Item(PLANTA)
                        rowNuevo.Item(ID_TIPO_PLANTA) = m_dSet.Tables(TABLAINTERMEDIA).Rows(i).Item(ID_TIPO_PLANTA)
                        rowNuevo.Item(ID_TIPO_SUPERFICIE) = m_dSet.Tables(TABLAINTERMEDIA).Rows(i).Item(ID_TIPO_SUPERFICIE)
                        rowNuevo.Item(ID_COEFICIENTE_USO_CT) = m_dSet.Tables(TABLAINTERMEDIA).Rows(i).Item(ID_COEFICIENTE_USO_CT)
                        rowNuevo.Item(CT) = m_dSet.Tables(TABLAINTERMEDIA).Rows(i).Item(CT)
                        m_dSet.Tables(TABLAFINAL).Rows.Add(rowNuevo)
                        lstFilas.Add(ifila)
                    End If
                    ' The cell index is Columna + 6, so Columna 2 fills index 8.
                    iColumnaUsoCu = m_dSet.Tables(TABLAINTERMEDIA).Rows(i).Item(COLUMNA) + OFFSETCOLUMNSCU
                    ' Rellenamos el valor de superficie 
                    m_dSet.Tables(TABLAFINAL).Rows.Item(ifila).Item(iColumnaUsoCu) = m_dSet.Tables(TABLAINTERMEDIA).Rows(i).Item(SUPERFICIE)
                End If
            Next
            ' Accepting here makes the freshly built grid the baseline for RejectChanges in
            ' GestionaSeleccionUsosCu.
            m_dSet.Tables(TABLAFINAL).AcceptChanges()
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    'Modificamos la tabla inicial de superficies para dejarle preparada
    Private Sub ModificarTablaInicial()
        ' Processes each non-deleted grid row and each Cu column from index 7 on, reading a null
        ' cell as 0. The value goes to CuFilaExistenteToTablaInicial when the row has a Fila, and
        ' otherwise to CuFilaNuevaToTablaInicial with the row position. Fila is tested per cell
        ' because CuFilaNuevaToTablaInicial sets it on the first non-zero cell, which sends later
        ' cells of that row down the existing-row path.
        Try
            Dim i As Integer, j As Integer
            Dim dTableFinal As DataTable

            'Obtenemos las tablas del DataSet
            dTableFinal = m_dSet.Tables(TABLAFINAL)

            'Modificamos la tabla inicial
            For i = 0 To dTableFinal.Rows.Count - 1
                'Buscamos la fila donde tenemos el Cu 
                If Not dTableFinal.Rows(i).RowState = DataRowState.Deleted Then

                    'Si hay fila es que la superficie se ha introducido en la tabla final
                    For j = OFFSETCOLUMNSCU + 1 To dTableFinal.Columns.Count - 1

                        'Si tenemos Fila es que el registro existe
                        If Not IsDBNull(dTableFinal.Rows(i).Item(FILA)) Then
                            ' Buscamos el registro en la tabla intermedia
                            CuFilaExistenteToTablaInicial(dTableFinal.Rows(i).Item(FILA), j - OFFSETCOLUMNSCU, IIf(IsDBNull(dTableFinal.Rows(i).Item(j)), 0, dTableFinal.Rows(i).Item(j)))
                        Else
                            CuFilaNuevaToTablaInicial(i, j - OFFSETCOLUMNSCU, IIf(IsDBNull(dTableFinal.Rows(i).Item(j)), 0, dTableFinal.Rows(i).Item(j)))
                        End If

                    Next
                End If
            Next

            ' Runs after every cell is processed, so rows tagged -1 by merges, dropped columns and
            ' grid deletions are stamped deleted together. Since the three markers are equal, the
            ' first call removes all of them and the next two find no rows.
            Me.EliminarFilasEnTablaInicial(ID_FILA_LINEA_ELIMINADA)
            Me.EliminarFilasEnTablaInicial(ID_FILA_LINEA_DUPLICADA)

            EliminarFilasEnTablaInicial(ID_FILA_LINEA_COLUMNA_CU_ELIMINADA)

            dTableFinal = Nothing
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' idFila is both the intermediate Fila and the TablaFinal row index. If an intermediate row
    ''' matches, a zero value removes that row and stamps its surface row deleted, while a non-zero
    ''' value copies the grid row's descriptive fields and the value into both the intermediate and
    ''' the surface row. With no match, a non-zero value creates new rows through
    ''' CuFilaNuevaToTablaInicial. The surface row is found by Identificador_Cu and must exist.
    ''' </summary>
    Private Sub CuFilaExistenteToTablaInicial(ByVal idFila As Integer, ByVal IdColumnaCu As Integer, ByVal ValorSuperficie As Double)
        Dim ArrayIntermedia As DataRow()
        Dim ArrayInicial As DataRow()
        Dim filter As String
        Dim i As Integer
        Try
            ValorSuperficie = IsNull(ValorSuperficie, 0)

            filter = COLUMNA & "=" & IdColumnaCu & " And " & FILA & "=" & CStr(idFila)
            ArrayIntermedia = Me.m_dSet.Tables(TABLAINTERMEDIA).Select(filter)

            If ArrayIntermedia.GetLength(0) > 0 Then
                filter = IDENTIFICADOR_CU & "=" & ArrayIntermedia(0).Item(IDENTIFICADOR_CU)
                ArrayInicial = Me.m_dSet.Tables(m_sTablaInicial).Select(filter)

                ' Borramos la línea ya que el dato a cero
                If ValorSuperficie = 0 Then
                    Me.m_dSet.Tables(TABLAINTERMEDIA).Rows.Remove(ArrayIntermedia(0))
                    ArrayInicial(0).Item(FECHA_ELIMINACION) = Now

                Else ' Modificamos
                    ArrayIntermedia(0).Item(NUMERO_PLANTAS) = Me.m_dSet.Tables(TABLAFINAL).Rows(idFila).Item(NUMERO_PLANTAS)
                    ArrayIntermedia(0).Item(PLANTA) = Me.m_dSet.Tables(TABLAFINAL).Rows(idFila).Item(PLANTA)
                    ArrayIntermedia(0).Item(ID_TIPO_PLANTA) = Me.m_dSet.Tables(TABLAFINAL).Rows(idFila).Item(ID_TIPO_PLANTA)
                    ArrayIntermedia(0).Item(ID_COEFICIENTE_USO_CT) = Me.m_dSet.Tables(TABLAFINAL).Rows(idFila).Item(ID_COEFICIENTE_USO_CT)
                    ArrayIntermedia(0).Item(ID_TIPO_SUPERFICIE) = Me.m_dSet.Tables(TABLAFINAL).Rows(idFila).Item(ID_TIPO_SUPERFICIE)
                    ArrayIntermedia(0).Item(CT) = Me.m_dSet.Tables(TABLAFINAL).Rows(idFila).Item(CT)
                    ArrayIntermedia(0).Item(SUPERFICIE) = ValorSuperficie

                    ArrayInicial(0).Item(NUMERO_PLANTAS) = Me.m_dSet.Tables(TABLAFINAL).Rows(idFila).Item(NUMERO_PLANTAS)
                    ArrayInicial(0).Item(PLANTA) = Me.m_dSet.Tables(TABLAFINAL).Rows(idFila).Item(PLANTA)
                    ArrayInicial(0).Item(ID_TIPO_PLANTA) = Me.m_dSet.Tables(TABLAFINAL).Rows(idFila).Item(ID_TIPO_PLANTA)
                    ArrayInicial(0).Item(ID_TIPO_SUPERFICIE) = Me.m_dSet.Tables(TABLAFINAL).Rows(idFila).Item(ID_TIPO_SUPERFICIE)
                    ArrayInicial(0).Item(ID_COEFICIENTE_USO_CT) = Me.m_dSet.Tables(TABLAFINAL).Rows(idFila).Item(ID_COEFICIENTE_USO_CT)
                    ArrayInicial(0).Item(CT) = Me.m_dSet.Tables(TABLAFINAL).Rows(idFila).Item(CT)
                    ArrayInicial(0).Item(SUPERFICIE) = ValorSuperficie
                End If

            Else ' Añadimos una nueva línea a las tablas
                Me.CuFilaNuevaToTablaInicial(idFila, IdColumnaCu, ValorSuperficie)
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Removes every intermediate row whose Fila equals sIdTipoFila and stamps the matching surface
    ''' rows, found by Identificador_Cu, with Now. A date that is already set is kept, so the first
    ''' removal time stays. The closing AcceptChanges also commits other pending intermediate edits,
    ''' such as the Columna renumbering from GestionaSeleccionUsosCu.
    ''' </summary>
    Private Sub EliminarFilasEnTablaInicial(ByVal sIdTipoFila As String)
        Dim ArrayFilasAEliminar As DataRow()
        Dim ArrayFilasEliminadasTablaInicial As DataRow()
        Dim j As Integer, h As Integer
        Dim filter As String
        Try


            ' Buscamos las filas que coinciden con el tipo
            filter = "Fila" & "=" & sIdTipoFila
            ArrayFilasAEliminar = Me.m_dSet.Tables(TABLAINTERMEDIA).Select(filter)


            ' - En la tabla inicial como FECHA_ELIMINACION = Now
            ' - En la tabla intermedia las eliminamos 

            For j = 0 To ArrayFilasAEliminar.GetLength(0) - 1
                filter = IDENTIFICADOR_CU & "=" & ArrayFilasAEliminar(j).Item(IDENTIFICADOR_CU)
                ArrayFilasEliminadasTablaInicial = Me.m_dSet.Tables(m_sTablaInicial).Select(filter)

                'Eliminamos en la Tabla intermedia
                Me.m_dSet.Tables(TABLAINTERMEDIA).Rows.Remove(ArrayFilasAEliminar(j))

                'Actualizamos la fecha de eliminación en la inicial
                For h = 0 To ArrayFilasEliminadasTablaInicial.GetLength(0) - 1
                    ' Sólo almacenamos la fecha de la primera eliminación
                    If ArrayFilasEliminadasTablaInicial(h).Item(FECHA_ELIMINACION) Is DBNull.Value Then
                        ArrayFilasEliminadasTablaInicial(h).Item(FECHA_ELIMINACION) = Now
                    End If
                Next

            Next

            Me.m_dSet.Tables(TABLAINTERMEDIA).AcceptChanges()

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Zero cells create nothing. A non-zero cell creates one intermediate row and one initial row.
    ''' The new Identificador_Cu is one above the highest non-negative one in the initial table,
    ''' rows stamped deleted included, or 0 when there is none. drowUsoCu(0) needs a Cu type with
    ''' Orden = IdColumnaCu, and drowTipoCT(0) needs a Ct type with the row's Ct id.
    ''' </summary>
    Private Sub CuFilaNuevaToTablaInicial(ByVal idFila As Integer, ByVal IdColumnaCu As Integer, ByVal ValorSuperficie As Double)

        Try

            If ValorSuperficie <> 0 Then


                Dim iMaxidentificador As Integer = IsNull(Me.m_dSet.Tables(m_sTablaInicial).Compute("max(IDENTIFICADOR_CU)", "Identificador_Cu>=0"), -1)

                Dim rowIntermedio As DataRow = Me.m_dSet.Tables(TABLAINTERMEDIA).NewRow
                Dim rowInicial As DataRow
                Dim drowUsoCu As DataRow() = dRowDameCuFromColumnaCU(IdColumnaCu)
                Dim drowTipoCT As DataRow()

                With Me.m_dSet.Tables(TABLAFINAL)

                    rowIntermedio.Item(IDENTIFICADOR_CU) = iMaxidentificador + 1
                    rowIntermedio.Item(NUMERO_PLANTAS) = .Rows(idFila).Item(NUMERO_PLANTAS)
                    rowIntermedio.Item(PLANTA) = .Rows(idFila).Item(PLANTA)
                    rowIntermedio.Item(ID_TIPO_PLANTA) = .Rows(idFila).Item(ID_TIPO_PLANTA)
                    rowIntermedio.Item(ID_COEFICIENTE_USO_CT) = .Rows(idFila).Item(ID_COEFICIENTE_USO_CT)
                    rowIntermedio.Item(ID_TIPO_SUPERFICIE) = .Rows(idFila).Item(ID_TIPO_SUPERFICIE)
                    rowIntermedio.Item(CT) = .Rows(idFila).Item(CT)
                    rowIntermedio.Item(SUPERFICIE) = ValorSuperficie
                    rowIntermedio.Item(ID_COEFICIENTE_USO_CU) = drowUsoCu(0).Item(ID_COEFICIENTE_USO)
                    rowIntermedio.Item(FILA) = idFila
                    rowIntermedio.Item(COLUMNA) = IdColumnaCu


                End With
                Me.m_dSet.Tables(TABLAINTERMEDIA).Rows.Add(rowIntermedio)

                ' En la Tabla Inicial
                rowInicial = Me.m_dSet.Tables(m_sTablaInicial).NewRow
                With Me.m_dSet.Tables(TABLAFINAL)

                    ' Id_Superficie is drawn from the database sequence for the surfaces table,
                    ' one value per created row.
                    rowInicial.Item(ID_SUPERFICIE) = DataBases.Database.Item(m_DBORIGEN).Sequences.GetNextSequence(TABLA_SUPERFICIES)
                    rowInicial.Item(EXPEDIENTE) = m_iIdExpediente
                    rowInicial.Item(DOCUMENTO) = m_iIdDocumento

                    rowInicial.Item(NUMERO_PLANTAS) = .Rows(idFila).Item(NUMERO_PLANTAS)
                    rowInicial.Item(PLANTA) = .Rows(idFila).Item(PLANTA)
                    rowInicial.Item(ID_TIPO_PLANTA) = .Rows(idFila).Item(ID_TIPO_PLANTA)
                    rowInicial.Item(ID_TIPO_SUPERFICIE) = .Rows(idFila).Item(ID_TIPO_SUPERFICIE)
                    rowInicial.Item(ID_COEFICIENTE_USO_CT) = .Rows(idFila).Item(ID_COEFICIENTE_USO_CT)

                    drowTipoCT = Me.m_dSetTipos.Tables(TIPOS_CT).Select("Id_coeficiente_Uso =" & .Rows(idFila).Item(ID_COEFICIENTE_USO_CT))

                    ' Ct on the surface row comes from the Ct type's Valor, while the intermediate
                    ' row above copies the grid's Ct text.
                    rowInicial.Item(CT) = drowTipoCT(0).Item(VALOR)
                    rowInicial.Item(ID_COEFICIENTE_USO_CU) = drowUsoCu(0).Item(ID_COEFICIENTE_USO)
                    ' Cu likewise takes the Valor of the Cu type found by Orden.
                    rowInicial.Item(CU) = drowUsoCu(0).Item(VALOR)
                    rowInicial.Item(SUPERFICIE) = ValorSuperficie
                    rowInicial.Item(IDENTIFICADOR_CU) = iMaxidentificador + 1

                End With
                Me.m_dSet.Tables(m_sTablaInicial).Rows.Add(rowInicial)
                ' Setting Fila on the grid row routes this row's remaining cells in
                ' ModificarTablaInicial through CuFilaExistenteToTablaInicial. For a column with
                ' no matching cell, that method finds nothing and calls back here.
                Me.m_dSet.Tables(TABLAFINAL).Rows(idFila).Item(FILA) = idFila
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try
    End Sub

    'Nos devuelve la posición de la columna en función del id_coeficiente_Cu de la tabla tipos
    Private Function iAsociaOrdenColumnaCu(ByVal id_coeficiente_Cu As String) As Integer
        ' Returns the Orden of the Cu type with this id, first giving it max(Orden) + 1 when it
        ' has none. With Orden 1 and 2 taken the new type gets 3, and with none taken it gets 1.
        ' An existing negative Orden is returned unchanged. An id missing from Tipos_Cu fails on
        ' drowTipoCu(0).
        Try
            Dim sFiltro As String
            Dim drowTipoCu As DataRow()
            sFiltro = ID_COEFICIENTE_USO & "=" & id_coeficiente_Cu
            drowTipoCu = m_dSetTipos.Tables(TIPOS_CU).Select(sFiltro)

            If IsDBNull(drowTipoCu(0).Item(ORDEN)) Then
                Dim iOrdenMaximo As Integer
                iOrdenMaximo = IsNull(m_dSetTipos.Tables(TIPOS_CU).Compute("max(orden)", ID_COEFICIENTE_USO & ">=0"), 0)
                drowTipoCu(0).Item(ORDEN) = iOrdenMaximo + 1
            End If

            Return drowTipoCu(0).Item(ORDEN)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try
    End Function

    'Nos devuelve el DRow del Tipo asociado a la posición de la columna indicada
    Private Function dRowDameCuFromColumnaCU(ByVal idColumnaCu As Integer) As DataRow()
        ' Returns every Cu type whose Orden equals idColumnaCu, which may be none; callers take
        ' the first.
        Dim sFiltro As String

        Try
            sFiltro = ORDEN & "=" & idColumnaCu.ToString
            dRowDameCuFromColumnaCU = m_dSetTipos.Tables(TIPOS_CU).Select(sFiltro)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try
    End Function

    'Nos devuelve el Valor del Tipo asociado al nombre corto indicado
    Public Function dDameValorCuFromColumnaCU(ByVal sNombreCorto As String) As String
        ' Looks up the type by Nombre_Corto; no match fails on row(0) and surfaces as a
        ' LogSavedException.
        Dim sFiltro As String
        Dim sValor As String

        Try
            sFiltro = NOMBRE_CORTO & "='" & sNombreCorto & "'"
            Dim row As DataRow() = m_dSetTipos.Tables(TIPOS_CU).Select(sFiltro)
            sValor = row(0).Item(VALOR)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try

        dDameValorCuFromColumnaCU = sValor
    End Function

    'Añade las columnas Cu a la tabla final (basado en la tabla de tipos)
    Private Sub AñadirColumnasCu()
        ' Creates a column for each type with a positive Orden; types with a null or negative
        ' Orden get none. A column that already has the same name is left alone.
        Dim drowCu As DataRow()
        Dim dColumnaNueva As DataColumn
        Dim iNumeroCu As Integer, iCu As Integer

        Try
            drowCu = m_dSetTipos.Tables(TIPOS_CU).Select(ORDEN & ">0")
            iNumeroCu = drowCu.GetLength(0)

            For iCu = 0 To iNumeroCu - 1
                CreaColumnaCu(drowCu(iCu))
            Next

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Numbers each non-deleted surface row with its position i. Deleted rows still count in the
    ''' numbering, so the values match the i that RellenarTablaIntermedia stores. Deleted rows keep
    ''' whatever value they had. The column is Int16, so positions above 32767 overflow.
    ''' </summary>
    Private Sub AñadirTableInicialColumnaIdentificadorCu()
        Try
            Dim i As Integer
            ' Creamos un campo que identifica cada fila de la tabla inicial
            Dim dColumnIdentificadorCU As New DataColumn
            dColumnIdentificadorCU.ColumnName = IDENTIFICADOR_CU
            ' Añadimos el campo si no existe
            If Not m_dSet.Tables(m_sTablaInicial).Columns.Contains(dColumnIdentificadorCU.ColumnName) Then
                dColumnIdentificadorCU.DataType = Type.GetType("System.Int16")
                m_dSet.Tables(m_sTablaInicial).Columns.Add(dColumnIdentificadorCU)
            End If

            For i = 0 To m_dSet.Tables(m_sTablaInicial).Rows.Count - 1
                If Not m_dSet.Tables(m_sTablaInicial).Rows(i).RowState = DataRowState.Deleted Then
                    m_dSet.Tables(m_sTablaInicial).Rows(i).Item(IDENTIFICADOR_CU) = i
                End If
            Next
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Each removal is guarded, so calling this with no helpers present does nothing;
    ''' DataSet.Tables(name) returns Nothing for a missing table.
    ''' </summary>
    Private Sub EliminarTablasColumnasAuxiliares()
        Try


            'Eliminamos la tabla final
            If Not m_dSet.Tables(TABLAFINAL) Is Nothing Then
                m_dSet.Tables.Remove(TABLAFINAL)
            End If

            'Eliminamos la tabla intermedia
            If Not m_dSet.Tables(TABLAINTERMEDIA) Is Nothing Then
                m_dSet.Tables.Remove(TABLAINTERMEDIA)
            End If

            'Eliminamos la columna identificadora de la tabla inicial
            If m_dSet.Tables(m_sTablaInicial).Columns.Contains(IDENTIFICADOR_CU) Then
                ' Removing the column discards all Identificador_Cu values, so the next build
                ' numbers the rows from scratch.
                m_dSet.Tables(m_sTablaInicial).Columns.Remove(IDENTIFICADOR_CU)
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    'Crear y añade la columna Cu en el datatable correspondiente
    Private Sub CreaColumnaCu(ByVal drowCu As DataRow)
        ' The column is appended after all existing ones and defaults to 0, so new grid rows start
        ' with zero in every Cu cell. A name already present leaves the grid unchanged.
        Dim dColumna As DataColumn

        Try
            If Not m_dSet.Tables(TABLAFINAL).Columns.Contains(drowCu(NOMBRE_CORTO)) Then
                'Creamos la columna para el uso Cu
                dColumna = New DataColumn
                dColumna.ColumnName = IsNull(drowCu(NOMBRE_CORTO), "")
                dColumna.DataType = Type.GetType("System.Double")
                dColumna.AllowDBNull = True
                dColumna.DefaultValue = 0
                m_dSet.Tables(TABLAFINAL).Columns.Add(dColumna)
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    'Crear y añade la columna Cu en el datatable correspondiente
    Private Sub CreaColumnaCu(ByVal sNombreColumna As String)
        Dim dColumna As DataColumn

        Try
            If Not m_dSet.Tables(TABLAFINAL).Columns.Contains(sNombreColumna) Then
                'Creamos la columna para el uso Cu
                dColumna = New DataColumn
                dColumna.ColumnName = sNombreColumna
                dColumna.DataType = Type.GetType("System.Double")
                dColumna.AllowDBNull = True
                dColumna.DefaultValue = 0
                m_dSet.Tables(TABLAFINAL).Columns.Add(dColumna)
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    'Elimina la columna Cu en el datatable correspondiente
    Private Sub EliminaColumnaCu(ByVal drowCu As DataRow)

        ' Removing a column shifts every later Cu column one index left, so Orden and Columna
        ' values above it must be renumbered afterwards.
        Try
            If m_dSet.Tables(TABLAFINAL).Columns.Contains(drowCu(NOMBRE_CORTO).ToString) Then
                m_dSet.Tables(TABLAFINAL).Columns.Remove(drowCu(NOMBRE_CORTO).ToString)
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub
    'Elimina la columna Cu en el datatable correspondiente
    Private Sub EliminaColumnaCu(ByVal sNombreColumna As String)
        Try
            If m_dSet.Tables(TABLAFINAL).Columns.Contains(sNombreColumna) Then
                m_dSet.Tables(TABLAFINAL).Columns.Remove(sNombreColumna)
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub


    'Carga las tabla de tipos de CU y CT
    Private Sub CargarTablasTipos(ByVal iIdiomaActual As Byte)
        ' Replaces m_dSetTipos with a new DataSet filled with Tipos_Cu and Tipos_Ct for the given
        ' language, so any Orden edits made earlier are lost.
        Dim SSQL As StringBuilder

        Try
            Try
                ' cargamos las tablas de CU
                m_dSetTipos = New DataSet

                Dim cm As IDbCommand = DataBases.Database.Item(m_DBORIGEN).NewCommand(sQuerySelectCu(iIdiomaActual))
                DataBases.Database.Item(m_DBORIGEN).GetDataSetFromQuery(cm, m_dSetTipos, TIPOS_CU)

                cm = DataBases.Database.Item(m_DBORIGEN).NewCommand(sQuerySelectCt(iIdiomaActual))
                DataBases.Database.Item(m_DBORIGEN).GetDataSetFromQuery(cm, m_dSetTipos, TIPOS_CT)

                cm = Nothing

            Catch ex As Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException()
            End Try
        Finally
            SSQL = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Drops and refills only Tipos_Cu, restoring the database Orden values; Tipos_Ct is kept as it
    ''' is.
    ''' </summary>
    Private Sub ReCargarTablaTiposCu(ByVal iIdiomaActual As Byte)
        Dim SSQL As StringBuilder

        Try
            Try
                If Not m_dSetTipos.Tables(TIPOS_CU) Is Nothing Then
                    m_dSetTipos.Tables.Remove(TIPOS_CU)
                End If

                Dim cm As IDbCommand = DataBases.Database.Item(m_DBORIGEN).NewCommand(sQuerySelectCu(iIdiomaActual))
                DataBases.Database.Item(m_DBORIGEN).GetDataSetFromQuery(cm, m_dSetTipos, TIPOS_CU)


                cm = Nothing

            Catch ex As Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException()
            End Try
        Finally
            SSQL = Nothing
        End Try
    End Sub


    'Retorna el valor de IsNull si el objeto es DBNull , sino retorna el valor del objeto
    Private Function IsNull(ByVal objeto As Object, ByVal ValorSiEsNulo As String) As String
        ' The result is a String, so callers get numbers back by implicit conversion:
        ' IsNull(DBNull.Value, 0) gives "0", which is read as 0.
        If IsDBNull(objeto) Then
            Return ValorSiEsNulo
        Else
            Return objeto
        End If
    End Function

    'Devuelve la consulta Sql para obtener los tipos de USOS (Cu)
    Private Function sQuerySelectCu(ByVal iIdiomaActual As Integer) As String
        ' Selects Cu types (Id_Tipo_Coeficiente_Uso 2) joined with their names in the requested
        ' language, skipping coefficient 0. Rows are sorted by Orden descending, then by name.
        ' This is the Tipos_Cu row order that DameIndexItemsCuActivos positions refer to. The
        ' language value is rendered through QueryLiteral.FromNumber.
        Try
            Dim StrSQL As New StringBuilder(377)
            StrSQL.Append("SELECT T.Id_Tipo_Coeficiente_Uso,T.Id_coeficiente_uso, I.Nombre  , T.Valor, I.Nombre_Corto,T.orden  ")
            StrSQL.Append(" FROM Tipos_Baremacion_Coeficientes_Uso_Valores T,Tipos_Baremacion_Coeficientes_Uso_Valores_Idiomas I")
            StrSQL.Append(" WHERE ")
            StrSQL.Append(" T.Id_Tipo_Coeficiente_Uso =  I.Id_Tipo_Coeficiente_Uso ")
            StrSQL.Append(" AND T.Id_Coeficiente_Uso =  I.Id_Coeficiente_Uso ")
            StrSQL.Append(" AND T.Id_Tipo_Coeficiente_Uso = 2")
            StrSQL.Append(" AND Id_Idioma = " & DataBases.Database.Item(m_DBORIGEN).QueryLiteral.FromNumber(iIdiomaActual))
            StrSQL.Append(" AND T.Id_coeficiente_uso<>0")
            StrSQL.Append("  order by t.orden desc, i.nombre ")
            Return StrSQL.ToString
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    'Devuelve la consulta Sql para obtener los tipos Ct
    Private Function sQuerySelectCt(ByVal iIdiomaActual As Integer) As String
        ' Same join for Ct types (Id_Tipo_Coeficiente_Uso 1), sorted by name.
        ' CuFilaNuevaToTablaInicial reads Valor from this table by Id_coeficiente_Uso.
        Try
            Dim StrSQL As New StringBuilder(377)
            StrSQL.Append("SELECT T.Id_Tipo_Coeficiente_Uso,T.Id_coeficiente_uso, I.Nombre  , T.Valor, I.Nombre_Corto,T.orden  ")
            StrSQL.Append(" FROM Tipos_Baremacion_Coeficientes_Uso_Valores T,Tipos_Baremacion_Coeficientes_Uso_Valores_Idiomas I")
            StrSQL.Append(" WHERE ")
            StrSQL.Append(" T.Id_Tipo_Coeficiente_Uso =  I.Id_Tipo_Coeficiente_Uso ")
            StrSQL.Append(" AND T.Id_Coeficiente_Uso =  I.Id_Coeficiente_Uso ")
            StrSQL.Append(" AND T.Id_Tipo_Coeficiente_Uso = 1")
            StrSQL.Append(" AND Id_Idioma = " & DataBases.Database.Item(m_DBORIGEN).QueryLiteral.FromNumber(iIdiomaActual))
            StrSQL.Append(" AND T.Id_coeficiente_uso<>0")
            StrSQL.Append(" ORDER BY I.nombre ")
            Return StrSQL.ToString
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

#End Region

End Class 'SuperficiesTransformacion
