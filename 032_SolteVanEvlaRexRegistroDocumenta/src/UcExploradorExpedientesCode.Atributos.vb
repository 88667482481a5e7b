' Stores per-node attributes for the expediente explorer tree and finds or removes nodes by those
' attributes. Each TreeNode's Tag holds a Hashtable keyed by attribute type, whose values are
' AtributoExploradorExpedientes. AsignarAtributoANodo fills that table and pushes heritable
' attributes down to descendants, ObtenerValorAtributoEnNodo reads it, and BuscarNodoPorAtributo
' walks a subtree comparing the stored values. The BuscarYBorrar methods run that search over each
' root of m_frm.TreeView. Every method logs unexpected exceptions remotely once and rethrows them
' as LogSavedException, letting already-logged ones pass through unchanged.
Imports System.Windows.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Partial Public Class UcExploradorExpedientesCode

    Public Delegate Sub FormShowEventHandler(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

    ''' <summary>
    ''' One attribute stored in a node's Tag table; Heredable decides whether AsignarAtributoANodo
    ''' copies it onto descendant nodes.
    ''' </summary>
    Public Class AtributoExploradorExpedientes
        Private m_bHeredable As Boolean = False
        Private m_sNombre As String = ""
        Private m_oValor As Object = Nothing
        Private m_oTipoValor As System.Type = Nothing
        ''' <summary>
        ''' A new attribute starts as TipoNodo; because the node table is keyed by this value, it
        ''' must be set before the attribute is assigned.
        ''' </summary>
        Private m_iTipoDeAtributo As UcExploradorExpedientes.TipoAtributos = UcExploradorExpedientes.TipoAtributos.TipoNodo

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies all five fields so the table entry is independent of the caller's instance, but
        ''' Valor is copied by reference, so a mutable value object stays shared.
        ''' </summary>
        Public Sub New(ByVal oAtr As AtributoExploradorExpedientes)
            m_bHeredable = oAtr.Heredable
            m_sNombre = oAtr.Nombre
            m_oValor = oAtr.Valor
            m_oTipoValor = oAtr.TipoValor
            m_iTipoDeAtributo = oAtr.TipoDeAtributo
        End Sub

        Property Heredable() As Boolean
            Get
                Return m_bHeredable
            End Get
            Set(ByVal Value As Boolean)
                m_bHeredable = Value
            End Set
        End Property

        Property Nombre() As String
            Get
                Return m_sNombre
            End Get
            Set(ByVal Value As String)
                m_sNombre = Value
            End Set
        End Property

        Property Valor() As Object
            Get
                Return m_oValor
            End Get
            Set(ByVal Value As Object)
                m_oValor = Value
            End Set
        End Property

        Property TipoValor() As System.Type
            Get
                Return m_oTipoValor
            End Get
            Set(ByVal Value As System.Type)
                m_oTipoValor = Value
            End Set
        End Property

        Property TipoDeAtributo() As UcExploradorExpedientes.TipoAtributos
            Get
                Return m_iTipoDeAtributo
            End Get
            Set(ByVal value As UcExploradorExpedientes.TipoAtributos)
                m_iTipoDeAtributo = value
            End Set
        End Property

    End Class


    ''' <summary>
    ''' Returns the first node, in root order, whose ExpedienteCodigo or else
    ''' ExpedienteCodigoEstudio matches sCodExp, or Nothing when no root holds a match. Both
    ''' comparisons ignore case inside BuscarNodoPorAtributo, so the ToUpper here does not change
    ''' the result. When bBorrarNodo is set the node is removed from the tree but is still returned.
    ''' </summary>
    Friend Function BuscarYBorrarNodoDeExpediente(ByVal sCodExp As String, ByVal bBorrarNodo As Boolean) As TreeNode
        Dim i As Integer
        Dim oNodo As TreeNode
        Try
            For i = 0 To m_frm.TreeView.Nodes.Count - 1
                oNodo = Me.BuscarNodoPorAtributo(m_frm.TreeView.Nodes(i), UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo, sCodExp.ToUpper)
                If oNodo Is Nothing Then
                    ' The study code is searched only within this same root, after the main code
                    ' found nothing there.
                    oNodo = Me.BuscarNodoPorAtributo(m_frm.TreeView.Nodes(i), UcExploradorExpedientes.TipoAtributos.ExpedienteCodigoEstudio, sCodExp)
                End If
                If Not oNodo Is Nothing Then
                    If bBorrarNodo Then
                        oNodo.Remove()
                    End If
                    Exit For
                End If
            Next i
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return oNodo
    End Function
    ''' <summary>
    ''' Always removes the matching expediente node; the found node is discarded and the function
    ''' returns Nothing.
    ''' </summary>
    Friend Function BuscarYBorrarNodoDeExpediente(ByVal sCodExp As String)
        Try
            Me.BuscarYBorrarNodoDeExpediente(sCodExp, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' First finds the expediente node by ExpedienteCodigo, matched without regard to case, and
    ''' exits quietly if none exists. It then searches that node's subtree for the first node whose
    ''' IdDocumento equals iIdDocumento and removes it. The document search is therefore limited to
    ''' that single expediente.
    ''' </summary>
    Friend Function BuscarYBorrarNodoDeDocumento(ByVal sCodExp As String, ByVal iIdDocumento As Integer)
        Dim i As Integer
        Dim oNodo As TreeNode
        Try
            Dim oNodoExp As TreeNode
            For i = 0 To m_frm.TreeView.Nodes.Count - 1
                oNodo = Me.BuscarNodoPorAtributo(m_frm.TreeView.Nodes(i), UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo, sCodExp)
                If Not oNodo Is Nothing Then Exit For
            Next i
            ' Exiting here leaves the return value as Nothing.
            If oNodo Is Nothing Then Exit Function
            For i = 0 To oNodo.Nodes.Count - 1
                oNodoExp = Me.BuscarNodoPorAtributo(oNodo, UcExploradorExpedientes.TipoAtributos.IdDocumento, iIdDocumento)
                If Not oNodoExp Is Nothing Then
                    oNodoExp.Remove()
                    Exit For
                End If
            Next i

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Looks up the delegation row by id in the DATOS_ENTIDADES_COLEGIOS_DELEGACIONES table of
    ''' m_dSetTipos and returns its codigo_Delegacion from the first matching row. When no row
    ''' matches, the function ends without a Return and yields Nothing.
    ''' </summary>
    Private Function DameCodigoDeIdDelegacion(ByVal iIdEntidadDel As Integer) As String
        Try
            Dim drows() As DataRow
            Dim sCodigoDelegacion As String
            'Averiguamos el codigo de la delegacion:
            drows = m_dSetTipos.Tables("DATOS_ENTIDADES_COLEGIOS_DELEGACIONES").Select("id_entidad_delegacion=" & iIdEntidadDel.ToString)
            If drows.GetLength(0) > 0 Then
                sCodigoDelegacion = drows(0).Item("codigo_Delegacion")
                Return sCodigoDelegacion
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' This is the reverse of DameCodigoDeIdDelegacion. Single quotes in the code are doubled so
    ''' that the DataTable.Select filter stays one string literal; for example, O'X becomes
    ''' codigo_Delegacion='O''X'. When no row matches, the result is the Integer default 0.
    ''' </summary>
    Private Function DameIdDelegacionDeCodigo(ByVal sCodigoDel As String) As Integer
        Try
            Dim drows() As DataRow
            Dim iIdEntidadDel As Integer
            'Averiguamos el id de la delegacion:
            drows = m_dSetTipos.Tables("DATOS_ENTIDADES_COLEGIOS_DELEGACIONES").Select("codigo_Delegacion='" & Replace(sCodigoDel, "'", "''") & "'")
            If drows.GetLength(0) > 0 Then
                iIdEntidadDel = drows(0).Item("id_entidad_Delegacion")
                Return iIdEntidadDel
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Builds the suffix text shown for a document row. For example, antecedente "A1" and Peso 3
    ''' with m_bVerTodosCampos off give " - A1 - (3)". When antecedente is null or blank, sAux
    ''' starts as Nothing, and VB concatenation treats that as an empty string. Titles are cut to 50
    ''' characters by Trunca.
    ''' </summary>
    Private Function ConstruyeInfoAdicionalDeDocumentoParaGestionVisado(ByVal drow As DataRow)
        Dim sAux As String
        Try
            Dim MaximaLongitudPorCampo As Integer = 50

            If Not drow("antecedente") Is DBNull.Value AndAlso Not drow("antecedente").ToString.Trim = "" Then
                sAux = " - " & drow("antecedente").ToString.Trim & ""
            End If
            If Not drow("Peso") Is DBNull.Value Then
                sAux = sAux & " - (" & drow("Peso") & ")"
            End If
            If Me.m_bVerTodosCampos Then
                ' Un_Colegiado is appended only when TORNERA is off.
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    sAux = sAux & " - " & Trunca(drow("Titulo_documento"), MaximaLongitudPorCampo) & " - " _
                                        & Trunca(drow("Titulo_expediente"), MaximaLongitudPorCampo) & " - " _
                                        & drow("emplazamiento") & " - " _
                                        & drow("Un_Colegiado")
                Else
                    sAux = sAux & " - " & Trunca(drow("Titulo_documento"), MaximaLongitudPorCampo) & " - " _
                                        & Trunca(drow("Titulo_expediente"), MaximaLongitudPorCampo) & " - " _
                                        & drow("emplazamiento")
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return sAux
    End Function

    ''' <summary>
    ''' Shortens strings longer than iLongitud to exactly iLongitud characters, ending in "...". For
    ''' example, a 60-character title with a limit of 50 keeps its first 47 characters and adds
    ''' "...". Strings of 50 or fewer characters are returned unchanged.
    ''' </summary>
    Private Function Trunca(ByVal sCadena As String, ByVal iLongitud As Integer) As String
        Try
            If sCadena.Length > iLongitud Then
                sCadena = sCadena.Substring(0, iLongitud - 3) & "..."
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return sCadena
    End Function


    ''' <summary>
    ''' Adds or updates oAtributo in the node's Tag table, keyed by TipoDeAtributo. On a node's
    ''' first assignment, the node first copies every heritable attribute of its parent. After
    ''' storing, a heritable attribute is pushed recursively into each child, and each child
    ''' inherits in the same way in turn, so the whole subtree ends up carrying it.
    ''' </summary>
    Friend Sub AsignarAtributoANodo(ByVal oAtributo As AtributoExploradorExpedientes, ByVal oNodo As TreeNode)
        Dim i As Integer
        Dim oNodoHijo As TreeNode
        Dim oNodoPadre As TreeNode
        Dim oAtributoAsignado As New AtributoExploradorExpedientes
        Dim AtributosDePadre As Hashtable
        Try
            'Coger la tabla de atributos del nodo, creándola en caso de no existir
            Dim oHashTableAtributosDeNodo As Hashtable
            oHashTableAtributosDeNodo = oNodo.Tag
            If oHashTableAtributosDeNodo Is Nothing Then
                oHashTableAtributosDeNodo = New Hashtable
                ' The new table is placed on the Tag before inheriting. The recursive calls below
                ' then find a table already in place and go straight to assignment instead of
                ' inheriting again.
                oNodo.Tag = oHashTableAtributosDeNodo
                oNodoPadre = oNodo.Parent
                'Heredar los atributos necesarios que no tenga ya asignados:
                If Not oNodoPadre Is Nothing Then
                    'Hay padre. Buscar en sus atributos los heredables
                    'Recorrer todos los atributos buscando los que sean heredables
                    AtributosDePadre = oNodoPadre.Tag
                    Dim enu As IDictionaryEnumerator
                    enu = AtributosDePadre.GetEnumerator
                    enu.Reset()
                    While enu.MoveNext
                        Dim oAt As AtributoExploradorExpedientes = AtributosDePadre.Item(enu.Key)
                        If oAt.Heredable Then
                            Call Me.AsignarAtributoANodo(oAt, oNodo)
                        End If
                    End While
                End If
            End If
            'Asignar al nodo o heredar:
            If oHashTableAtributosDeNodo.ContainsKey(oAtributo.TipoDeAtributo) Then
                'hay que modificar:
                oAtributoAsignado = oHashTableAtributosDeNodo(oAtributo.TipoDeAtributo)
                ' An existing entry is overwritten in place, so the same instance stays in the
                ' table and any reference to it sees the new values.
                With oAtributoAsignado
                    .Nombre = oAtributo.Nombre
                    .TipoDeAtributo = oAtributo.TipoDeAtributo
                    .TipoValor = oAtributo.TipoValor
                    .Heredable = oAtributo.Heredable
                    .Valor = oAtributo.Valor
                End With
            Else
                'no existe en la tabla. Hay que agregar uno:
                oHashTableAtributosDeNodo.Add(oAtributo.TipoDeAtributo, New AtributoExploradorExpedientes(oAtributo))
            End If
            'Si se ha agregado un atributo heredable necesitamos pasar la herencia a los hijos:
            If oAtributo.Heredable Then
                ' Children reached here with no table of their own first inherit from this node,
                ' which already holds the new value, and then have it set again.
                For i = 0 To oNodo.Nodes.Count - 1
                    oNodoHijo = oNodo.Nodes(i)
                    Call Me.AsignarAtributoANodo(oAtributo, oNodoHijo)
                Next i
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Convenience overload that builds the attribute from loose arguments; the table stores its
    ''' own copy, so this temporary object is never kept.
    ''' </summary>
    Friend Sub AsignarAtributoANodo(ByVal oNodo As TreeNode, ByVal sNombreAtributo As String, ByVal iTipoAtributo As UcExploradorExpedientes.TipoAtributos, ByVal bHeredable As Boolean, ByVal oTipoValor As System.Type, ByVal oValor As Object)
        Dim oAtributo As New AtributoExploradorExpedientes
        Try
            With oAtributo
                .Nombre = sNombreAtributo
                .TipoDeAtributo = iTipoAtributo
                .TipoValor = oTipoValor
                .Heredable = bHeredable
                .Valor = oValor
            End With
            Call Me.AsignarAtributoANodo(oAtributo, oNodo)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first, pre-order search that returns the first node in the subtree, the root included,
    ''' whose attribute of the given type matches oValor, or Nothing. Expediente code types are
    ''' compared as upper-cased strings, so "ab12" matches "AB12". Other types use VB's late-bound
    ''' Object equality.
    ''' </summary>
    Friend Function BuscarNodoPorAtributo(ByVal tNodeRaiz As TreeNode, ByVal iTipoAtributo As UcExploradorExpedientes.TipoAtributos, ByVal oValor As Object) As TreeNode
        Dim toret As TreeNode
        Dim i As Integer
        Try
            toret = Nothing
            i = 0

            If iTipoAtributo = UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo Or iTipoAtributo = UcExploradorExpedientes.TipoAtributos.ExpedienteCodigoEstudio Then
                ' The Nothing check comes first because CStr of a missing value cannot be
                ' upper-cased.
                If Not Me.ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) Is Nothing AndAlso CStr(Me.ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo)).ToUpper = CStr(oValor).ToUpper Then
                    toret = tNodeRaiz
                Else
                    ' The loop stops at the first child subtree that returns a node, so siblings
                    ' after it are never visited.
                    While toret Is Nothing AndAlso i < tNodeRaiz.Nodes.Count
                        toret = Me.BuscarNodoPorAtributo(tNodeRaiz.Nodes(i), iTipoAtributo, oValor)
                        i = i + 1
                    End While
                End If
            Else

                If Me.ObtenerValorAtributoEnNodo(tNodeRaiz, iTipoAtributo) = oValor Then
                    toret = tNodeRaiz
                Else
                    'Buscamos recursivamente en todos los sub-nodos:
                    While toret Is Nothing AndAlso i < tNodeRaiz.Nodes.Count
                        toret = Me.BuscarNodoPorAtributo(tNodeRaiz.Nodes(i), iTipoAtributo, oValor)
                        i = i + 1
                    End While
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return toret
    End Function

    ''' <summary>
    ''' Returns the stored Valor, or Nothing when the node is Nothing, has no attribute table yet,
    ''' or lacks that attribute type. Callers cannot tell a missing attribute from one stored with a
    ''' Nothing value.
    ''' </summary>
    Friend Function ObtenerValorAtributoEnNodo(ByVal oNodo As TreeNode, ByVal iTipoAtributo As UcExploradorExpedientes.TipoAtributos)
        Dim oHashTableAtributosDeNodo As Hashtable
        Dim oAtributo As AtributoExploradorExpedientes
        Try
            If oNodo Is Nothing Then Return Nothing
            If oNodo.Tag Is Nothing Then Return Nothing
            oHashTableAtributosDeNodo = oNodo.Tag
            If oHashTableAtributosDeNodo.ContainsKey(iTipoAtributo) Then
                oAtributo = oHashTableAtributosDeNodo(iTipoAtributo)
                Return oAtributo.Valor
            Else : Return Nothing
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

End Class
