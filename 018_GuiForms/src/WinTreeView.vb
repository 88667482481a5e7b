Imports System.Text
Imports System.Xml

Imports Generic
Imports Generic.ServiceComponents

Imports Generic.Resources
Imports Generic.Log.Client
Imports Generic.Log

''' <summary>
''' Elabora el Winform para usarlo en un TreeView 
''' </summary>
Public Class WinTreeView
    Inherits TreeView
    Implements IMultiLanguage
    Implements IToolTipable
    Implements IMultiModeDisplayable
    Implements IColorChanged

#Region "Code for implementing IMultiLanguage"
    ''' <summary>
    ''' tiene el mensaje de error cuando se intenta acceder a la propiedad
    '''     Text sin que la propiedad ResourceKey haya sido previamente inicializada 
    ''' </summary>
    Private m_sErrorMissingKey As String = "Falta ResourceKeyForText de "
    Private m_sKeyForText As String     'tiene la clave con la cual buscar el texto correcto en el ResourcePool.

    Public WriteOnly Property ResourceKeyForText() As String
        Set(ByVal sKey As String)
            ' This pattern is used throughout. An exception already logged (LogSavedException)
            ' passes up unchanged, and any other is sent to the remote log once and replaced
            ' by LogSavedException, so outer layers do not log it twice.
            Try
                m_sKeyForText = sKey
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property
#End Region

#Region "Code for implementing IToolTipable"
    Private m_sKeyForTooltip As String      'tiene el identificador para buscar el tooltip correspondiente

    ''' <summary>
    ''' Almacena la clave con la cual va a buscar en el ResourcePool cuál es el Tooltip que debe utilizar.
    ''' </summary>
    Public Property ResourceKeyForTooltip() As String Implements IToolTipable.ResourceKeyForTooltip
        Get
            Return m_sKeyForTooltip
        End Get
        Set(ByVal sKey As String)
            Try
                m_sKeyForTooltip = sKey
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property
#End Region
#Region "Code for implementing IChangeColor"
    Private m_AllowChangeColor As Boolean

    Public Property AllowChangeColor() As Boolean
        Get
            Try
                Return m_AllowChangeColor
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                m_AllowChangeColor = value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CStr(value))
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property

    Public Sub ChangeColor() Implements IColorChanged.ChangeColor
        Try
            'CAMBIA EL COLOR DEL WINLABEL EMBEBIDO SOLO SI ESTA DEFINIDO
            If Not m_labelReadOnly Is Nothing Then
                ' This is the same colour source as in BuildLabel. Both must stay in step, or
                ' the label changes colour on the next selection.
                m_labelReadOnly.ForeColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxView)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "IMultiModeDisplayable Implementation"

    Private m_iDisplayMode As DisplayModes  'tiene el valor actual del formulario.

    ''' <summary>
    ''' Define que propiedad del estandar voy a cambiar cuando cambie el Visible. Si estoy en Modo ReadOnly o no.
    ''' </summary>
    Public Shadows Property Visible() As Boolean
        Get
            ' This is Shadows, not Overrides. Code holding this control as a TreeView or
            ' Control reaches the base Visible and skips the label switch.
            Try

                'SI LO ESTOY MOSTRANDO EN NORMAL, DEVUELVO EL VISIBLE DEL CONTROL ORIGINAL SI NO EL VISIBLE DEL CONTROL EMBEBIDO
                If m_iDisplayMode = DisplayModes.Edit Then Return MyBase.Visible
                ' In any mode other than Normal, the label's visibility is reported, not the
                ' tree's.
                Return m_labelReadOnly.Visible

            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                ' Showing in a non-Normal mode shows the label and hides the tree. The mode
                ' used is the one last passed to ChangeDisplayMode.
                If value = True Then
                    'SI PONE QUE ES VISIBLE 
                    If m_iDisplayMode = DisplayModes.Edit Then
                        MyBase.Visible = True
                        If Not m_labelReadOnly Is Nothing Then
                            m_labelReadOnly.Visible = False
                        End If
                    Else
                        If Not m_labelReadOnly Is Nothing Then
                            m_labelReadOnly.Visible = True
                        End If
                        MyBase.Visible = False
                    End If
                Else
                    'SI PONE QUE NO QUIERO QUE SEA VISIBLE
                    MyBase.Visible = False
                    If Not m_labelReadOnly Is Nothing Then
                        m_labelReadOnly.Visible = False
                    End If
                End If

            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property

#End Region

#Region "Windows Forms Designer Code"
    ''' <summary>
    ''' constructor por defecto. Necesario para el WinForms Designer
    ''' </summary>
    Public Sub New()
        ' Only this constructor sets the font, so a tree built with any other constructor
        ' keeps the inherited font.
        Me.Font = New Font("Tahoma", 10)
        m_iRootMode = RootDescription.NullValueInTable
        m_sParentIdColumn = ""
        m_sIdColumn = ""
        m_sDescriptionColumn = ""
        m_tNodeRoot = Nothing
        m_oRootValue = Nothing
        m_iTableIndex = 0
        m_imageListNodes = Nothing
        m_dSetTreeData = Nothing
        m_xDocToDisplay = New XmlDocument
        m_sXMLFile = ""
        m_sXMLText = ""

        m_bRootWasSpecified = False
        m_bUsesTableName = False
        m_bUsesImages = False
        m_bUsesXML = False

        m_bSeparatorAtBeginning = False
        m_sSeparator = "\"

        m_sXMLValueAttribute = ""
        m_bShowXMLRoot = True
    End Sub

#Region "properties"

    Private m_labelReadOnly As New WinLabel
    Private m_iRootMode As RootDescription = RootDescription.NullValueInTable
    Private m_sParentIdColumn As String = ""
    Private m_sIdColumn As String = ""
    Private m_sDescriptionColumn As String = ""
    Private m_tNodeRoot As TreeNode = Nothing
    Private m_oRootValue As Object = Nothing

    '''<remarks>0 es el valor por defecto provisto por el .Net Framework</remarks>
    Private m_iTableIndex As Integer = 0
    Private m_sTableName As String
    Private m_imageListNodes As ImageList = Nothing
    Private m_dSetTreeData As DataSet = Nothing
    Private m_xDocToDisplay As New XmlDocument
    Private m_sXMLFile As String = ""
    Private m_sXMLText As String = ""

    Private m_bRootWasSpecified As Boolean = False
    Private m_bUsesTableName As Boolean = False
    Private m_bUsesImages As Boolean = False
    Private m_bUsesXML As Boolean = False
    Private m_bExpandAll As Boolean

    Private m_sSeparator As String
    Private m_bSeparatorAtBeginning As Boolean
    Private m_sXMLValueAttribute As String
    Private m_bShowXMLRoot As Boolean

#End Region


#Region "property wrappers and accessors"
    Public ReadOnly Property IsUsingXML() As Boolean
        Get
            Return m_bUsesXML
        End Get
    End Property
#Region "properties for the DataSet"
    Public Property RootNode() As TreeNode
        Get
            Return m_tNodeRoot
        End Get
        Set(ByVal Value As TreeNode)
            Try
                m_tNodeRoot = Value
                ' This flag decides, in both render paths, whether everything is hung under
                ' this node.
                If m_tNodeRoot Is Nothing Then
                    m_bRootWasSpecified = False
                Else
                    m_bRootWasSpecified = True
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property
    Public Property ParentIdColumn() As String
        Get
            Return m_sParentIdColumn
        End Get
        Set(ByVal Value As String)
            Try
                'NOS ASEGURAMOS DE QUE NO ESTE APUNTANDO UN XMLDOC Y AL MISMO TIEMPO UNA COLUMNA
                If value IsNot Nothing AndAlso value.Length > 0 Then m_bUsesXML = False
                m_sParentIdColumn = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property
    Public Property IdColumn() As String
        Get
            Return m_sIdColumn
        End Get
        Set(ByVal Value As String)
            Try
                'NOS ASEGURAMOS DE QUE NO ESTE APUNTANDO UN XMLDOC Y AL MISMO TIEMPO UNA COLUMNA
                If value IsNot Nothing AndAlso value.Length > 0 Then m_bUsesXML = False
                m_sIdColumn = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property
    Public Property DescriptionColumn() As String
        Get
            Return m_sDescriptionColumn
        End Get
        Set(ByVal Value As String)
            Try
                'NOS ASEGURAMOS DE QUE NO ESTE APUNTANDO UN XMLDOC Y AL MISMO TIEMPO UNA COLUMNA
                If value IsNot Nothing AndAlso value.Length > 0 Then m_bUsesXML = False
                m_sDescriptionColumn = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property

    '''<summary>
    '''La interpretaciòn del RootValue cambia de acuerdo tanto a RootMode como a RootNode
    '''</summary>
    '''<remarks>
    '''La interpretación del valor de RootValue es la siguiente
    '''+----------+-----------------+---------------+
    '''| RootMode | RootNode        | RootValue     |
    '''+----------+-----------------+---------------+
    '''|RootNull  | not Nothing     | can be Nothing|
    '''|          +-----------------+---------------+
    '''|          | Nothing         | must be       |
    '''|          |                 | Dbnull        |
    '''+----------+-----------------+---------------+
    '''|RootValue | not Nothing     | can be Nothing|
    '''|          +-----------------+---------------+
    '''|          | Nothing         | can be Nothing|
    '''|          |                 | or not Dbnull |
    '''+----------+-----------------+---------------+
    '''</remarks>
    Public Enum RootDescription
        NullValueInTable
        ChosenValueInTable
    End Enum
    Public Property RootMode() As RootDescription
        Get
            Return m_iRootMode
        End Get
        Set(ByVal Value As RootDescription)
            Try
                m_iRootMode = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property

    Public Property RootValue() As Object
        Get
            Return m_oRootValue
        End Get
        Set(ByVal Value As Object)
            Try
                m_oRootValue = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property
    Public Property TableName() As String
        Get
            Return m_sTableName
        End Get
        Set(ByVal Value As String)
            Try
                'NOS ASEGURAMOS DE QUE NO ESTE APUNTANDO UN XMLDOC Y AL MISMO TIEMPO UNA INDEX
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    m_bUsesTableName = True
                    m_bUsesXML = False
                End If

                m_sTableName = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property
    Public Property TableIndex() As Integer
        Get
            Return m_iTableIndex
        End Get
        Set(ByVal Value As Integer)
            Try
                ' Setting an index always drops the table-name lookup too, so a TableIndex set
                ' after TableName wins. A TableName set after TableIndex is looked up and, if
                ' found, overwrites the index.
                m_bUsesTableName = False
                m_bUsesXML = False
                m_iTableIndex = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property
    Public Property NodeImages() As ImageList
        Get
            Return m_imageListNodes
        End Get
        Set(ByVal Value As ImageList)
            Try
                If Value Is Nothing Then
                    m_bUsesImages = False
                Else
                    m_bUsesImages = True
                End If
                m_imageListNodes = Value
                ' The image code reads Me.ImageList, while m_bUsesImages is set only here, so
                ' both should be changed through this property.
                MyBase.ImageList = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property
    Public Property HierarchyDataSet() As DataSet
        Get
            Return m_dSetTreeData
        End Get
        Set(ByVal Value As DataSet)
            Try
                'NOS ASEGURAMOS DE QUE NO ESTE APUNTANDO UN XMLDOC Y AL MISMO TIEMPO UNA COLUMNA
                If Not value Is Nothing Then m_bUsesXML = False
                m_dSetTreeData = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property
#End Region

#Region "properties for the XML"
    Public Property XMLHierarchyDocument() As XmlDocument
        Get
            Return m_xDocToDisplay
        End Get
        Set(ByVal Value As XmlDocument)
            Try
                ' Setting Nothing leaves the mode flag as it was but still drops the current
                ' document.
                If Not Value Is Nothing Then m_bUsesXML = True
                m_xDocToDisplay = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property
    Public Property XMLHierarchyFile() As String
        Get
            Return m_sXMLFile
        End Get
        Set(ByVal Value As String)
            Try
                ' Loading happens here, not in RenderTree, and RenderTree must be called to
                ' show the result. Empty or Nothing keeps the current document and mode but is
                ' still stored. If Load fails, XML mode is already on, the error is logged,
                ' LogSavedException is thrown and m_sXMLFile keeps its old value.
                If Value IsNot Nothing AndAlso Value.Length > 0 Then
                    m_bUsesXML = True
                    ' With no resolver, external DTDs and entities named in the file are not
                    ' fetched during the load.
                    m_xDocToDisplay.XmlResolver = Nothing
                    m_xDocToDisplay.Load(Value)
                End If
                m_sXMLFile = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property
    Public Property XMLHierarchyText() As String
        Get
            Return m_sXMLText
        End Get
        Set(ByVal Value As String)
            Try
                ' The text is parsed here with no resolver, as for a file. A parse failure
                ' leaves XML mode on and m_sXMLText unchanged.
                If Value IsNot Nothing AndAlso Value.Length > 0 Then
                    m_bUsesXML = True
                    m_xDocToDisplay.XmlResolver = Nothing
                    m_xDocToDisplay.LoadXml(Value)
                End If
                m_sXMLText = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property
#End Region
    Public Property SeparatorAtBeginning() As Boolean
        Get
            Return m_bSeparatorAtBeginning
        End Get
        Set(ByVal bValue As Boolean)
            m_bSeparatorAtBeginning = bValue
        End Set
    End Property

    Public ReadOnly Property SelectedPath() As String
        Get
            ' This walks from the selected node up to its top-level node, putting each text in
            ' front. Example: C under B under A with separator "\" gives "A\B\C", or "\A\B\C"
            ' with SeparatorAtBeginning. A supplied root's text is the first part. Texts are
            ' not escaped, so a text that contains the separator cannot be told apart when the
            ' path is split.
            If SelectedNode Is Nothing Then Return ""
            Dim sbPath = New StringBuilder
            Dim tNodeSel = SelectedNode

            Do Until tNodeSel.Parent Is Nothing
                sbPath.Insert(0, tNodeSel.Text)
                sbPath.Insert(0, m_sSeparator)
                tNodeSel = tNodeSel.Parent
            Loop
            sbPath.Insert(0, tNodeSel.Text)
            If SeparatorAtBeginning Then sbPath.Insert(0, m_sSeparator)
            Return sbPath.ToString
        End Get
    End Property

    Public Property Separator() As String
        Get
            Return m_sSeparator
        End Get
        Set(ByVal sValue As String)
            m_sSeparator = sValue
        End Set
    End Property
    Public Property XMLValueAttribute() As String
        Get
            Return m_sXMLValueAttribute
        End Get
        Set(ByVal sValue As String)
            m_sXMLValueAttribute = sValue
        End Set
    End Property
    Public Property ShowXMLRootNode() As Boolean
        Get
            Return m_bShowXMLRoot
        End Get
        Set(ByVal bValue As Boolean)
            m_bShowXMLRoot = bValue
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            Try
                Return MyBase.Text
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                MyBase.Text = Value
                ' The label gets the same text here, but BuildLabel and ChangeLanguage later
                ' overwrite it with SelectedPath.
                If Not m_labelReadOnly Is Nothing Then m_labelReadOnly.Text = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException
            End Try
        End Set
    End Property

#End Region

#End Region

#Region "constructors"

    ''' <summary>
    ''' constructor para ser usado cuando se desea bindear 
    ''' con un dataset ya existente 
    ''' </summary>
    Public Sub New(ByVal sIdColumn As String, ByVal sParentIdColumn As String, ByVal sDescriptionColumn As String, ByVal dSetHierarchyData As DataSet)
        m_sParentIdColumn = sParentIdColumn
        m_sIdColumn = sIdColumn
        m_sDescriptionColumn = sDescriptionColumn
        m_tNodeRoot = Nothing
        m_oRootValue = Nothing
        m_iTableIndex = 0
        m_imageListNodes = Nothing
        m_dSetTreeData = dSetHierarchyData
        m_xDocToDisplay = New XmlDocument
        m_sXMLFile = ""
        m_sXMLText = ""

        m_bRootWasSpecified = False
        m_bUsesTableName = False
        m_bUsesImages = False
        m_bUsesXML = False

        m_bSeparatorAtBeginning = False
        m_sSeparator = "\"

        m_sXMLValueAttribute = ""
        m_bShowXMLRoot = True
        ' Every constructor renders at once with all nodes expanded.
        RenderTree(True)
    End Sub
    ''' <summary>
    ''' constructor para ser usado cuando se desea bindear 
    ''' con un dataset y un dataview ya existente 
    ''' </summary>
    ''' <param name="tNodeRoot">nodo que servirá de raiz para todos los resultados de la consulta</param>
    Public Sub New(ByVal sIdColumn As String, ByVal sParentIdColumn As String, ByVal sDescriptionColumn As String, ByVal dSetHierarchyData As DataSet, ByVal tNodeRoot As TreeNode)
        m_sParentIdColumn = sParentIdColumn
        m_sIdColumn = sIdColumn
        m_sDescriptionColumn = sDescriptionColumn
        m_tNodeRoot = tNodeRoot
        m_oRootValue = Nothing
        m_iTableIndex = 0
        m_imageListNodes = Nothing
        m_dSetTreeData = dSetHierarchyData
        m_xDocToDisplay = New XmlDocument
        m_sXMLFile = ""
        m_sXMLText = ""

        m_bRootWasSpecified = True
        m_bUsesTableName = False
        m_bUsesImages = False
        m_bUsesXML = False

        m_bSeparatorAtBeginning = False
        m_sSeparator = "\"

        m_sXMLValueAttribute = ""
        m_bShowXMLRoot = True
        RenderTree(True)
    End Sub

    ''' <summary>
    ''' constructor para ser usado cuando se desea bindear 
    ''' un nodo cuyo campo de ID tiene el valor oRootValue
    ''' con un dataset y un dataview ya existente 
    ''' </summary>
    ''' <param name="oRootValue">objeto que almacena el Id que sirve de raiz para todos los resultados de la consulta</param>
    Public Sub New(ByVal sIdColumn As String, ByVal sParentIdColumn As String, ByVal sDescriptionColumn As String, ByVal dSetHierarchyData As DataSet, ByVal oRootValue As Object)
        m_iRootMode = RootDescription.ChosenValueInTable
        m_sParentIdColumn = sParentIdColumn
        m_sIdColumn = sIdColumn
        m_sDescriptionColumn = sDescriptionColumn
        m_tNodeRoot = Nothing
        m_oRootValue = oRootValue
        m_iTableIndex = 0
        m_imageListNodes = Nothing
        m_dSetTreeData = dSetHierarchyData
        m_xDocToDisplay = New XmlDocument
        m_sXMLFile = ""
        m_sXMLText = ""

        m_bRootWasSpecified = False
        m_bUsesTableName = False
        m_bUsesImages = False
        m_bUsesXML = False

        m_bSeparatorAtBeginning = False
        m_sSeparator = "\"

        m_sXMLValueAttribute = ""
        m_bShowXMLRoot = True
        RenderTree(True)
    End Sub

    ''' <summary>
    ''' constructor para ser usado cuando se desea bindear 
    ''' con un dataset y un dataview ya existente 
    ''' utilizando una fila cuyo dato en el columna de ID es oRootValue.
    ''' Además, el parámetro tNodeRoot marcará en el árbol el nodo por el cual comenzará el enlace con el DataSource
    ''' </summary>
    ''' <param name="tNodeRoot">nodo que servirá de raiz para todos los resultados de la consulta</param>
    '''<param name="oRootValue">objeto que almacena el Id que sirve de raiz para todos los resultados de la consulta</param>
    Public Sub New(ByVal sIdColumn As String, ByVal sParentIdColumn As String, ByVal sDescriptionColumn As String, ByVal dSetHierarchyData As DataSet, ByVal tNodeRoot As TreeNode, ByVal oRootValue As Object)
        m_iRootMode = RootDescription.ChosenValueInTable
        m_sParentIdColumn = sParentIdColumn
        m_sIdColumn = sIdColumn
        m_sDescriptionColumn = sDescriptionColumn
        m_tNodeRoot = tNodeRoot
        m_oRootValue = oRootValue
        m_iTableIndex = 0
        m_imageListNodes = Nothing
        m_dSetTreeData = dSetHierarchyData
        m_xDocToDisplay = New XmlDocument
        m_sXMLFile = ""
        m_sXMLText = ""

        m_bRootWasSpecified = True
        m_bUsesTableName = False
        m_bUsesImages = False
        m_bUsesXML = False

        m_bSeparatorAtBeginning = False
        m_sSeparator = "\"

        m_sXMLValueAttribute = ""
        m_bShowXMLRoot = True
        RenderTree(True)
    End Sub

    ''' <summary>
    ''' constructor para ser usado cuando se desea bindear 
    ''' la tabla sTableName de un dataset con un dataview ya existente 
    ''' </summary>
    ''' <param name="sTableName">Nombre de la tabla a usar</param>
    Public Sub New(ByVal sIdColumn As String, ByVal sParentIdColumn As String, ByVal sDescriptionColumn As String, ByVal dSetHierarchyData As DataSet, ByVal sTableName As String)
        ' A String in the fifth position binds to this overload, not to the one taking
        ' oRootValue As Object, so a string root id passed here is read as a table name.
        m_iRootMode = RootDescription.NullValueInTable
        m_sParentIdColumn = sParentIdColumn
        m_sIdColumn = sIdColumn
        m_sDescriptionColumn = sDescriptionColumn
        m_tNodeRoot = Nothing
        m_oRootValue = Nothing
        m_sTableName = sTableName
        m_iTableIndex = 0
        m_imageListNodes = Nothing
        m_dSetTreeData = dSetHierarchyData
        m_xDocToDisplay = New XmlDocument
        m_sXMLFile = ""
        m_sXMLText = ""

        m_bRootWasSpecified = False
        m_bUsesTableName = True
        m_bUsesImages = False
        m_bUsesXML = False

        m_bSeparatorAtBeginning = False
        m_sSeparator = "\"

        m_sXMLValueAttribute = ""
        m_bShowXMLRoot = True
        RenderTree(True)
    End Sub

    ''' <summary>
    ''' constructor para ser usado cuando se desea bindear 
    ''' la tabla sTableName de un dataset con un dataview ya existente 
    ''' </summary>
    ''' <param name="sTableName">Nombre de la tabla a usar</param>
    ''' <param name="tNodeRoot">nodo que servirá de raiz para todos los resultados de la consulta</param>
    Public Sub New(ByVal sIdColumn As String, ByVal sParentIdColumn As String, ByVal sDescriptionColumn As String, ByVal dSetHierarchyData As DataSet, ByVal sTableName As String, ByVal tNodeRoot As TreeNode)
        m_iRootMode = RootDescription.NullValueInTable
        m_sParentIdColumn = sParentIdColumn
        m_sIdColumn = sIdColumn
        m_sDescriptionColumn = sDescriptionColumn
        m_tNodeRoot = tNodeRoot
        m_oRootValue = Nothing
        m_sTableName = sTableName
        m_iTableIndex = 0
        m_imageListNodes = Nothing
        m_dSetTreeData = dSetHierarchyData
        m_xDocToDisplay = New XmlDocument
        m_sXMLFile = ""
        m_sXMLText = ""

        m_bRootWasSpecified = True
        m_bUsesTableName = True
        m_bUsesImages = False
        m_bUsesXML = False

        m_bSeparatorAtBeginning = False
        m_sSeparator = "\"

        m_sXMLValueAttribute = ""
        m_bShowXMLRoot = True
        RenderTree(True)
    End Sub

    ''' <summary>
    ''' constructor para ser usado cuando se desea bindear 
    ''' la tabla sTableName de un dataset con un dataview ya existente 
    ''' utilizando una fila cuyo dato en el columna de ID es oRootValue. 
    ''' </summary>
    ''' <param name="sTableName">Nombre de la tabla a usar</param>
    '''<param name="oRootValue">objeto que almacena el Id que sirve de raiz para todos los resultados de la consulta</param>
    Public Sub New(ByVal sIdColumn As String, ByVal sParentIdColumn As String, ByVal sDescriptionColumn As String, ByVal dSetHierarchyData As DataSet, ByVal sTableName As String, ByVal oRootValue As Object)
        m_iRootMode = RootDescription.ChosenValueInTable
        m_sParentIdColumn = sParentIdColumn
        m_sIdColumn = sIdColumn
        m_sDescriptionColumn = sDescriptionColumn
        m_tNodeRoot = Nothing
        m_oRootValue = oRootValue
        m_sTableName = sTableName
        m_iTableIndex = 0
        m_imageListNodes = Nothing
        m_dSetTreeData = dSetHierarchyData
        m_xDocToDisplay = New XmlDocument
        m_sXMLFile = ""
        m_sXMLText = ""

        m_bRootWasSpecified = False
        m_bUsesTableName = True
        m_bUsesImages = False
        m_bUsesXML = False

        m_bSeparatorAtBeginning = False
        m_sSeparator = "\"

        m_sXMLValueAttribute = ""
        m_bShowXMLRoot = True
        RenderTree(True)
    End Sub

    ''' <summary>
    ''' constructor para ser usado cuando se desea bindear 
    ''' la tabla sTableName de un dataset con un dataview ya existente 
    ''' utilizando una fila cuyo dato en el columna de ID es oRootValue. 
    ''' Además, el parámetro tNodeRoot marcará en el árbol el nodo por el cual comenzará el enlace con el DataSource
    ''' </summary>
    ''' <param name="sTableName">Nombre de la tabla a usar</param>
    '''<param name="oRootValue">objeto que almacena el Id que sirve de raiz para todos los resultados de la consulta</param>
    Public Sub New(ByVal sIdColumn As String, ByVal sParentIdColumn As String, ByVal sDescriptionColumn As String, ByVal dSetHierarchyData As DataSet, ByVal sTableName As String, ByVal tNodeRoot As TreeNode, ByVal oRootValue As Object)
        m_iRootMode = RootDescription.ChosenValueInTable
        m_sParentIdColumn = sParentIdColumn
        m_sIdColumn = sIdColumn
        m_sDescriptionColumn = sDescriptionColumn
        m_tNodeRoot = tNodeRoot
        m_oRootValue = oRootValue
        m_sTableName = sTableName
        m_iTableIndex = 0
        m_imageListNodes = Nothing
        m_dSetTreeData = dSetHierarchyData
        m_xDocToDisplay = New XmlDocument
        m_sXMLFile = ""
        m_sXMLText = ""

        m_bRootWasSpecified = True
        m_bUsesTableName = True
        m_bUsesImages = False
        m_bUsesXML = False

        m_bSeparatorAtBeginning = False
        m_sSeparator = "\"

        m_sXMLValueAttribute = ""
        m_bShowXMLRoot = True
        RenderTree(True)
    End Sub

    'CONSTRUCTORES NUEVOS PARA SUPORTAR DOCUMENTOS
    Public Sub New(ByVal xDocHierarchy As XmlDocument)
        m_sParentIdColumn = ""
        m_sIdColumn = ""
        m_sDescriptionColumn = ""
        m_tNodeRoot = Nothing
        m_oRootValue = Nothing
        m_iTableIndex = 0
        m_imageListNodes = Nothing
        m_dSetTreeData = Nothing
        m_xDocToDisplay = xDocHierarchy
        m_sXMLFile = ""
        m_sXMLText = ""

        m_bRootWasSpecified = False
        m_bUsesTableName = False
        m_bUsesImages = False
        m_bUsesXML = True

        m_bSeparatorAtBeginning = False
        m_sSeparator = "\"

        m_sXMLValueAttribute = ""
        m_bShowXMLRoot = True
        RenderTree(True)
    End Sub

    Public Sub New(ByVal sXMLFile As String)
        m_sParentIdColumn = ""
        m_sIdColumn = ""
        m_sDescriptionColumn = ""
        m_tNodeRoot = Nothing
        m_oRootValue = Nothing
        m_iTableIndex = 0
        m_imageListNodes = Nothing
        m_dSetTreeData = Nothing
        m_xDocToDisplay = New XmlDocument
        m_sXMLFile = sXMLFile
        m_sXMLText = ""

        m_bRootWasSpecified = False
        m_bUsesTableName = False
        m_bUsesImages = False
        m_bUsesXML = True

        m_bSeparatorAtBeginning = False
        m_sSeparator = "\"

        m_sXMLValueAttribute = ""
        m_bShowXMLRoot = True

        m_xDocToDisplay.XmlResolver = Nothing
        ' Unlike the XMLHierarchyFile setter, a failed load here is neither caught nor logged.
        ' The XmlDocument exception reaches the caller.
        m_xDocToDisplay.Load(sXMLFile)
        RenderTree(True)
    End Sub
#End Region

#Region "methods"
    Public Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool) Implements IMultiLanguage.ChangeLanguage
        Try
            ' A missing key is only logged. Text stays as it was and no exception is raised.
            If m_sKeyForText Is Nothing OrElse m_sKeyForText = "" Then
                ' Example: a control named treeAreas logs "Falta ResourceKeyForText de
                ' treeAreas".
                Dim str = m_sErrorMissingKey & Me.Name
                LogClient.SaveErrorInRemoteLogFile(str, ResourcesPool.ActualLanguage)
            Else
                ' The translated text goes to the tree, while the label below is given the
                ' selected path instead.
                Me.Text = ResourcesPool.GetString(m_sKeyForText)
                'CAMBIA EL TEXT DE WINLABEL EMBEBIDO SOLO SI ESTA DEFINIDO
                If Not m_labelReadOnly Is Nothing Then
                    'TAMBIEN ME ENCARGO DE PONER LA NUEVA PROPIEDAD EN EL READONLY.
                    m_labelReadOnly.Text = Me.SelectedPath
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, ResourcesPool.ActualLanguage)
            Throw New LogSavedException
        End Try
    End Sub

    Public Sub ChangeDisplayMode(ByVal iMode As DisplayModes) Implements IMultiModeDisplayable.ChangeDisplayMode
        ' Show and Hide act on the base Visible, not the shadowed one. The mode is stored only
        ' after the switch, and modes other than Normal and ReadOnly are stored but change
        ' nothing on screen.
        Select Case iMode
            Case DisplayModes.Edit
                Me.Show()
                m_labelReadOnly.Visible = False
            Case DisplayModes.View
                ' BuildLabel runs first, so the label takes the tree's current place, size and
                ' selected path before it appears.
                BuildLabel()
                m_labelReadOnly.Visible = True
                Me.Hide()
        End Select

        m_iDisplayMode = iMode
    End Sub

    ''' <summary>
    ''' aplica el dataset especificado como datasource, con tabla especificada, 
    ''' y nodo root porporcionado, utilizando los campos especificados del dataset para descripciones e IDs.
    ''' </summary>
    ''' <remarks>para cada nodo se utiliza el campo m_sDescriptionColumn como descripción del nodo,
    ''' mientras que el m_sIdColumn es utilizado para armar la Tag del nodo</remarks>
    Private Sub RenderDataSet()
        Try
            ' With no DataSet, or with any of the three column names empty, nothing happens.
            ' The current nodes stay and are not cleared.
            If Not m_dSetTreeData Is Nothing _
                                                  And m_sParentIdColumn.Length <> 0 _
                                                  And m_sIdColumn.Length <> 0 _
                                                  And m_sDescriptionColumn.Length <> 0 Then

                Me.Cursor = Cursors.WaitCursor
                Me.BeginUpdate()
                Try
                Me.Nodes.Clear()

                'variable para almacenar la condicion para los select en la tabla
                Dim sCondition As String
                Select Case m_iRootMode
                    Case RootDescription.NullValueInTable
                        sCondition = sCreateCondition(Nothing)
                    Case RootDescription.ChosenValueInTable
                        sCondition = sCreateRootCondition(m_oRootValue)
                End Select

                'determinamos la tabla a usar
                If m_bUsesTableName Then
                    ' A name not found in the DataSet leaves m_iTableIndex as it was, 0 unless
                    ' set before, and that table is used instead. When the name is found, its
                    ' index is written back to the field, because AddDataSetNodes reaches the
                    ' table only through m_iTableIndex.
                    If m_dSetTreeData.Tables.Contains(m_sTableName) _
                       Then m_iTableIndex = m_dSetTreeData.Tables.IndexOf(m_sTableName)
                End If
                Dim dTableData As DataTable = m_dSetTreeData.Tables(m_iTableIndex)

                'almacenará el vector de filas que se construirán con el select sobre la tabla
                Dim dRows() As DataRow = dTableData.Select(sCondition)

                'almacenará la cantidad de filas almacenadas en dRows
                Dim iCountRows As Integer = dRows.Length

                If m_bRootWasSpecified Then
                    'ES IMPORTANTE LIMPIAR ANTES DE AGREGAR ALGUNA COLUMNA, 
                    '      ASI NO SE AGRUPAN LOS NIVELES CON LOS SUBNIVELES
                    m_tNodeRoot.Nodes.Clear()
                    ' The same caller-supplied node object is added again on every render.
                    ' Me.Nodes was cleared above, so it is never in the tree twice, but it
                    ' must not belong to another TreeView.
                    Me.Nodes.Add(m_tNodeRoot)
                    Dim tNodeParent As TreeNode = m_tNodeRoot
                    ' With a supplied root, the root takes image 0, the first data level takes
                    ' 1, and deeper levels take their depth. Example: with 3 images, a node at
                    ' depth 4 gets image 2.
                    If m_bUsesImages Then tNodeParent.ImageIndex = 0

                    Dim tNodeChild As TreeNode
                    For iIndex = 0 To iCountRows - 1
                        tNodeChild = tNodeParent.Nodes.Add(dRows(iIndex).Item(m_sDescriptionColumn))
                        If m_bUsesImages Then tNodeChild.ImageIndex = 1
                        ' The Tag keeps the raw id value in the column's own type.
                        ' AddDataSetNodes passes it back as the parent value of the next
                        ' Select, so nothing else may be stored in Tag.
                        tNodeChild.Tag = dRows(iIndex).Item(m_sIdColumn)
                        Me.AddDataSetNodes(tNodeChild, 2)
                    Next iIndex
                Else
                    Dim tNodeParent As TreeNode
                    For iIndex = 0 To iCountRows - 1
                        tNodeParent = Me.Nodes.Add(dRows(iIndex).Item(m_sDescriptionColumn))
                        ' Without a supplied root, the top data level takes image 0 and its
                        ' children start at depth 1.
                        If m_bUsesImages Then tNodeParent.ImageIndex = 0
                        tNodeParent.Tag = dRows(iIndex).Item(m_sIdColumn)
                        Me.AddDataSetNodes(tNodeParent, 1)
                    Next iIndex
                End If

                ' ExpandAll runs before EndUpdate, so the expanded tree is drawn once.
                If m_bExpandAll Then ExpandAll()
                Finally
                Me.EndUpdate()
                Me.Cursor = Cursors.Default
                End Try
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' método recursivo para agregar nodos a partir de una selección sobre un datatable.
    ''' </summary>
    Private Sub AddDataSetNodes(ByVal tNodeIn As TreeNode, ByVal iDepth As Integer)
        Try
            ' The recursion ends only when a Select returns no rows. Each call scans the whole
            ' table again, so the cost grows with rows times nodes.
            Dim dTableData As DataTable = m_dSetTreeData.Tables(m_iTableIndex)

            'variable para almacenar la condicion para los select en la tabla
            Dim sCondition As String = sCreateCondition(tNodeIn.Tag)

            'almacenará el vector de filas que se construirán con el select sobre la tabla
            Dim dRows() As DataRow = dTableData.Select(sCondition)

            'almacenará la cantidad de filas resultantes de la select
            Dim iCountRows As Integer = dRows.Length

            Dim tNodeChild As TreeNode
            'agrego los NUEVOS elementos para hijos del valor dado, 
            'y llamo recursivamente para que haga lo mismo el dejo
            For iIndex = 0 To iCountRows - 1
                tNodeChild = tNodeIn.Nodes.Add(dRows(iIndex).Item(m_sDescriptionColumn))
                If m_bUsesImages Then
                    ' Depth picks the image. Past the end of the list the last image is
                    ' reused, and an empty list sets no index at all. Example: 2 images and
                    ' depth 3 give image 1.
                    If iDepth < Me.ImageList.Images.Count Then
                        tNodeChild.ImageIndex = iDepth
                    Else
                        If Me.ImageList.Images.Count > 0 Then tNodeChild.ImageIndex = Me.ImageList.Images.Count - 1
                    End If
                End If
                tNodeChild.Tag = dRows(iIndex).Item(m_sIdColumn)
                Me.AddDataSetNodes(tNodeChild, iDepth + 1)
            Next iIndex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    Private Sub AddDataSetNodes(ByVal tNodeIn As TreeNode)
        Try
            Dim dTableData As DataTable = m_dSetTreeData.Tables(m_iTableIndex)

            'variable para almacenar la condicion para los select en la tabla
            Dim sCondition As String = sCreateCondition(tNodeIn.Tag)

            'almacenará el vector de filas que se construirán con el select sobre la tabla
            Dim dRows() As DataRow = dTableData.Select(sCondition)

            'almacenará la cantidad de filas resultantes de la select
            Dim iCountRows As Integer = dRows.Length

            Dim tNodeChild As TreeNode
            'agrego los NUEVOS elementos para hijos del valor dado, 
            'y llamo recursivamente para que haga lo mismo el dejo
            For iIndex = 0 To iCountRows - 1
                tNodeChild = tNodeIn.Nodes.Add(dRows(iIndex).Item(m_sDescriptionColumn))
                If m_bUsesImages Then
                    If 0 < Me.ImageList.Images.Count Then
                        tNodeChild.ImageIndex = 0
                    Else
                        If Me.ImageList.Images.Count > 0 Then tNodeChild.ImageIndex = Me.ImageList.Images.Count - 1
                    End If
                End If
                tNodeChild.Tag = dRows(iIndex).Item(m_sIdColumn)
                Me.AddDataSetNodes(tNodeChild, 1)
            Next iIndex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' crea la condición para el select. En caso que la condición vaya a ser de igualdad, 
    ''' entonces la condición para verificar que sea IS NULL y no que tenga el valor de Nothing
    ''' </summary>
    Private Function sCreateCondition(ByVal oValueToCheck As Object) As String
        Try
            'almacena la condición que se pasará al Select de la tabla
            Dim sbCondition = New StringBuilder(256)
            ' Column names go into the expression as they are, so they must be valid
            ' unbracketed in a DataTable expression. Example: parent column ParentId, id
            ' column Id and tag 7 give "ParentId = 7 AND NOT Id = 7", with each 7 in the form
            ' QueryLiteral writes it.
            sbCondition.Append(m_sParentIdColumn)
            ' Only Nothing becomes "is null". DBNull.Value is not Nothing, so a DBNull id
            ' taken from a row goes on to the literal branches below.
            If oValueToCheck Is Nothing Then
                sbCondition.Append(" is null")
            Else
                sbCondition.Append(" = ")
                ' The order of the type tests decides the literal. Boolean, Date and String
                ' each have their own form, and every other type is handed to FromNumber.
                If GetType(Boolean).IsInstanceOfType(oValueToCheck) Then
                    sbCondition.Append(Generic.Databases.Database.QueryLiteral.FromBoolean(CType(oValueToCheck, Boolean)))
                ElseIf GetType(Date).IsInstanceOfType(oValueToCheck) Then
                    sbCondition.Append(Generic.Databases.Database.QueryLiteral.FromDateTime(CType(oValueToCheck, Date)))
                ElseIf GetType(String).IsInstanceOfType(oValueToCheck) Then
                    sbCondition.Append(Generic.Databases.Database.QueryLiteral.FromString(CType(oValueToCheck, String)))
                Else
                    sbCondition.Append(Generic.Databases.Database.QueryLiteral.FromNumber(oValueToCheck))
                End If

                'condición para que no tenga  como hijo a sí mismo
                sbCondition.Append(" AND NOT ")
                ' Only a row whose id equals its own parent id is left out here. A loop
                ' through two or more rows is not caught by this filter or anywhere else in
                ' the recursion, so the table must hold no such loop.
                sbCondition.Append(m_sIdColumn)
                sbCondition.Append(" = ")
                If GetType(Boolean).IsInstanceOfType(oValueToCheck) Then
                    sbCondition.Append(Generic.Databases.Database.QueryLiteral.FromBoolean(CType(oValueToCheck, Boolean)))
                ElseIf GetType(Date).IsInstanceOfType(oValueToCheck) Then
                    sbCondition.Append(Generic.Databases.Database.QueryLiteral.FromDateTime(CType(oValueToCheck, Date)))
                ElseIf GetType(String).IsInstanceOfType(oValueToCheck) Then
                    sbCondition.Append(Generic.Databases.Database.QueryLiteral.FromString(CType(oValueToCheck, String)))
                Else
                    sbCondition.Append(Generic.Databases.Database.QueryLiteral.FromNumber(oValueToCheck))
                End If
            End If

            Return sbCondition.ToString
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' This builds the top-level filter when RootMode is ChosenValueInTable. It selects the
    ''' rows whose parent id equals RootValue, that is the children of that value, not the row
    ''' that has it as its id. It has no self-exclusion, so a row whose id and parent id both
    ''' equal RootValue is kept here.
    ''' </summary>
    Private Function sCreateRootCondition(ByVal oValueToCheck As Object) As String
        Try
            'almacena la condición que se pasará al Select de la tabla
            Dim sbCondition = New StringBuilder(256)
            sbCondition.Append(m_sParentIdColumn)
            If oValueToCheck Is Nothing Then
                sbCondition.Append(" is null")
            Else
                sbCondition.Append(" = ")
                If GetType(Boolean).IsInstanceOfType(oValueToCheck) Then
                    sbCondition.Append(Generic.Databases.Database.QueryLiteral.FromBoolean(CType(oValueToCheck, Boolean)))
                ElseIf GetType(Date).IsInstanceOfType(oValueToCheck) Then
                    sbCondition.Append(Generic.Databases.Database.QueryLiteral.FromDateTime(CType(oValueToCheck, Date)))
                ElseIf GetType(String).IsInstanceOfType(oValueToCheck) Then
                    sbCondition.Append(Generic.Databases.Database.QueryLiteral.FromString(CType(oValueToCheck, String)))
                Else
                    sbCondition.Append(Generic.Databases.Database.QueryLiteral.FromNumber(oValueToCheck))
                End If
            End If

            Return sbCondition.ToString
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

#Region "rendering the XML document"
    ''' <summary>
    ''' aplica el XML especificado como datasource, con tabla especificada, 
    ''' y nodo root porporcionado, utilizando los campos especificados del dataset para descripciones e IDs.
    ''' </summary>
    ''' <remarks>para cada nodo se utiliza el campo m_sDescriptionColumn como descripción del nodo,
    ''' mientras que el m_sIdColumn es utilizado para armar la Tag del nodo</remarks>
    Private Sub RenderXMLDocument()
        Try
            UpdateXMLTree(m_bExpandAll)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    Private Sub UpdateXMLTree(ByVal bExpandAll As Boolean)
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.BeginUpdate()
            Try
            Me.Nodes.Clear()

            Dim xRootElement As XmlNode
            Dim xNodeAttr As XmlAttribute
            ' DocumentElement is Nothing for an empty XmlDocument, such as the one made by the
            ' default constructor, so XML mode needs a loaded document first.
            xRootElement = m_xDocToDisplay.DocumentElement
            If m_bShowXMLRoot Then
                If m_bRootWasSpecified Then
                    'ES IMPORTANTE LIMPIAR ANTES DE AGREGAR ALGUNA COLUMNA, 
                    '      ASI NO SE AGRUPAN LOS NIVELES CON LOS SUBNIVELES
                    m_tNodeRoot.Nodes.Clear()
                    Me.Nodes.Add(m_tNodeRoot)
                    Dim tRootNode As TreeNode
                    If m_bUsesImages Then m_tNodeRoot.ImageIndex = 0

                    'agrego el NUEVO elemento root
                    Dim xChildNode As XmlNode = Nothing
                    Dim tChileNode As TreeNode = Nothing
                    Dim iChildIndex As Integer = 0
                    'BUSCO EL TEXTO DENTRO DEL CDATA PARA PONERLE EL VALOR AL TAG
                    Do While iChildIndex < xRootElement.ChildNodes.Count And tChileNode Is Nothing
                        ' The CDATA value becomes the node text, not its Tag. The Tag comes
                        ' only from the attribute below.
                        xChildNode = xRootElement.ChildNodes(iChildIndex)
                        If xChildNode.NodeType = XmlNodeType.CDATA Then tChileNode = New TreeNode(xChildNode.Value)
                        iChildIndex += 1
                    Loop

                    'OBTENGO LA VARIABLE VALUE DEL NODE
                    If tChileNode Is Nothing Then tChileNode = New TreeNode(xRootElement.Name)
                    ' Tag gets the value of the attribute named by XMLValueAttribute when the
                    ' element has one, otherwise it stays Nothing. Here the Tag is always a
                    ' String, unlike the DataSet mode where it keeps the column's type.
                    If Not m_sXMLValueAttribute Is Nothing AndAlso m_sXMLValueAttribute <> "" Then
                        xNodeAttr = xRootElement.Attributes(m_sXMLValueAttribute)
                        If Not xNodeAttr Is Nothing Then tChileNode.Tag = xNodeAttr.Value
                    End If

                    m_tNodeRoot.Nodes.Add(tChileNode)

                    ' Nodes(0) is the node just added, since m_tNodeRoot.Nodes was cleared
                    ' above.
                    tRootNode = m_tNodeRoot.Nodes(0)

                    ' With a supplied root, image 0 goes to that root and 1 goes to the
                    ' document element, and its children start at depth 2.
                    If m_bUsesImages Then tRootNode.ImageIndex = 1

                    Me.AddXMLNodes(xRootElement, tRootNode, 2)
                Else
                    'agrego el NUEVO elemento root
                    Dim xChildNode As XmlNode = Nothing
                    Dim tChileNode As TreeNode = Nothing
                    Dim iChildIndex As Integer = 0
                    'BUSCO EL TEXTO DENTRO DEL CDATA PARA PONERLE EL VALOR AL TAG
                    Do While iChildIndex < xRootElement.ChildNodes.Count And tChileNode Is Nothing
                        xChildNode = xRootElement.ChildNodes(iChildIndex)
                        If xChildNode.NodeType = XmlNodeType.CDATA Then tChileNode = New TreeNode(xChildNode.Value)
                        iChildIndex = iChildIndex + 1
                    Loop

                    'OBTENGO LA VARIABLE VALUE DEL NODE
                    If tChileNode Is Nothing Then tChileNode = New TreeNode(xRootElement.Name)
                    If Not m_sXMLValueAttribute Is Nothing AndAlso m_sXMLValueAttribute <> "" Then
                        xNodeAttr = xRootElement.Attributes(m_sXMLValueAttribute)
                        If Not xNodeAttr Is Nothing Then tChileNode.Tag = xNodeAttr.Value
                    End If

                    Me.Nodes.Add(tChileNode)
                    Dim tRootNode As TreeNode
                    tRootNode = Me.Nodes(0)

                    ' Without a supplied root, the document element gets no image index here
                    ' and its children start at depth 1.
                    Me.AddXMLNodes(xRootElement, tRootNode, 1)
                End If
            Else
                ' With ShowXMLRootNode off, the document element itself is not shown. Its
                ' child elements become the top-level nodes at depth 0.
                Me.AddXMLNodes(xRootElement, Nothing, 0)
            End If

            If bExpandAll Then ExpandAll()
            Finally
            Me.EndUpdate()
            Me.Cursor = Cursors.Default
            End Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Agrega a tNodeIn los hijos del XmlNode xNodeIn.
    ''' </summary>
    ''' <param name="xNodeIn">nodo ancestro del que se desean agregar los hijos</param>
    ''' <param name="tNodeIn">TreeNode ancestro en el cual se han de agregar los elementos</param>
    ''' <remarks>
    ''' en el caso que no haya una columna que mapee en el dataset, 
    ''' se utilizara OuterXml y el InnerText del nodo</remarks>
    Private Sub AddXMLNodes(ByRef xNodeIn As XmlNode, _
                            ByRef tNodeIn As TreeNode, _
                            Optional ByVal iDepth As Integer = 0)
        Try
            'Si no tuviera elemento hijo, agrego el OuterXml
            If xNodeIn.HasChildNodes Then
                Dim xChildDoc As XmlNodeList = xNodeIn.ChildNodes
                Dim xChildNode As XmlNode
                Dim tChileNode As TreeNode
                Dim tAddedNode As TreeNode
                Dim iChildIndex As Long
                Dim iChildCount As Long
                Dim iNode As Integer
                Dim xNodeAttr As XmlAttribute

                'agrego los NUEVOS elementos para hijos del valor dado, 
                'y llamo recursivamente para que haga lo mismo el dejo
                For iChildIndex = 0 To xChildDoc.Count - 1
                    xChildNode = xNodeIn.ChildNodes(iChildIndex)
                    tChileNode = Nothing
                    ' Only element children become nodes. Text, comments and CDATA directly
                    ' under an element never get a node of their own.
                    If xChildNode.NodeType = XmlNodeType.Element Then
                        'when a child node is not Element type but the parent node come with the type CDATA.
                        iChildCount = 0
                        ' The node text is the value of the first CDATA child. If there is
                        ' none, the element name is used.
                        If xChildNode.HasChildNodes Then
                            Do While iChildCount < xChildNode.ChildNodes.Count AndAlso tChileNode Is Nothing
                                Dim xSubChildNode As XmlNode
                                xSubChildNode = xChildNode.ChildNodes(iChildCount)
                                If xSubChildNode.NodeType = XmlNodeType.CDATA Then tChileNode = New TreeNode(xSubChildNode.Value)
                                iChildCount += 1
                            Loop
                            If tChileNode Is Nothing Then tChileNode = New TreeNode(xChildNode.Name)
                        End If
                        If tChileNode Is Nothing Then tChileNode = New TreeNode(xChildNode.Name)

                        'OBTENGO LA VARIABLE VALUE DEL NODE
                        If Not m_sXMLValueAttribute Is Nothing AndAlso m_sXMLValueAttribute <> "" Then
                            xNodeAttr = xChildNode.Attributes(m_sXMLValueAttribute)
                            If Not xNodeAttr Is Nothing Then tChileNode.Tag = xNodeAttr.Value
                        End If

                        ' tNodeIn is Nothing only in the top call when the document element is
                        ' hidden. The children then go straight into Me.Nodes.
                        If tNodeIn Is Nothing Then
                            iNode = Me.Nodes.Add(tChileNode)
                            tAddedNode = Me.Nodes(iNode)
                        Else
                            iNode = tNodeIn.Nodes.Add(tChileNode)
                            tAddedNode = tNodeIn.Nodes(iNode)
                        End If
                        If m_bUsesImages Then
                            If iDepth < Me.ImageList.Images.Count Then
                                tAddedNode.ImageIndex = iDepth
                            Else
                                If Me.ImageList.Images.Count > 0 Then tAddedNode.ImageIndex = Me.ImageList.Images.Count - 1
                            End If
                        End If
                        Me.AddXMLNodes(xChildNode, tAddedNode, iDepth + 1)
                    End If
                Next iChildIndex
            Else
                ' A leaf element, one with no child nodes at all, replaces the text its caller
                ' gave it with its own trimmed OuterXml. Example: <item id="3"/> is shown as
                ' <item id="3" />. An element holding only text or CDATA still has children,
                ' so it keeps its name or its CDATA text.
                If tNodeIn IsNot Nothing Then tNodeIn.Text = xNodeIn.OuterXml.Trim
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
#End Region

    ''' <param name="bExpandAll">indica si se quiere o no expandir los elementos del tree</param>
    Public Sub RenderTree(Optional ByVal bExpandAll As Boolean = False)
        Try
            ' The flag is kept in m_bExpandAll because both render paths read it from there.
            ' No setter re-renders, so call this after changing source, columns, root or
            ' images.
            m_bExpandAll = bExpandAll
            If m_bUsesXML Then
                RenderXMLDocument()
            Else
                RenderDataSet()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    Private Sub BuildLabel()
        ' This runs at creation, on every selection and when switching to ReadOnly. It copies
        ' position, size, anchor, tab order and font as they are at that moment, so later
        ' moves of the tree reach the label only on the next call. The label text is the
        ' selected path, not the translated Text.
        If Not m_labelReadOnly Is Nothing Then
            m_labelReadOnly.EmbeddedInControl = True
            m_labelReadOnly.Location = Me.Location
            m_labelReadOnly.Name = "label" & Me.Name
            m_labelReadOnly.Size = Me.Size
            m_labelReadOnly.TabIndex = Me.TabIndex
            m_labelReadOnly.Visible = (m_iDisplayMode <> DisplayModes.Edit)
            m_labelReadOnly.Anchor = Me.Anchor
            m_labelReadOnly.Font = Me.Font
            m_labelReadOnly.Text = Me.SelectedPath
            'AGREGA EL LABEL EMBEBIDO EN EL PARENT CONTROL SI YA NO ESTA
            If m_labelReadOnly.Parent Is Nothing Then
                ' The label joins the parent's controls only once. If the tree has no parent
                ' yet, this is tried again on each later call.
                If Not Me.Parent Is Nothing AndAlso Not Me.Parent.Controls Is Nothing Then
                    Me.Parent.Controls.Add(m_labelReadOnly)
                End If
            End If

            'EN EL READ ONLY SATISFAGO LA NECESIDAD DE MOSTRAR EL FONDO DEL PADRE, EN EL NORMAL NO LO PUEDO PONER
            'PORQUE SE TAPAN ENTRE SI LOS COMBOS CUANDO LO PONES.
            If Not Me.Parent Is Nothing Then m_labelReadOnly.BackColor = Me.Parent.BackColor

            m_labelReadOnly.ForeColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxView)
            m_labelReadOnly.TextAlign = HorizontalAlignment.Left

        End If
    End Sub

    'EN ESTE CASO, SE LO ENGANCHO PORQUE CAMBIA EL DOCUMENTO.
    Protected Overrides Sub OnCreateControl()
        Try
            ' The label is put into the parent as soon as the control is created, so later
            ' mode switches find it in place.
            BuildLabel()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    'LO MANEJO PORQUE TAMBIEN LO UTILIZO PARA CONTROLAR EL READ ONLY
    Private Sub WinTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Me.AfterSelect
        Try
            ' Rebuilding on each selection keeps the label text equal to SelectedPath.
            BuildLabel()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    Protected Overrides Sub DefWndProc(ByRef m As System.Windows.Forms.Message)
        Const WM_LBUTTONDBLCLK As Integer = &H203
        Try
            ' Only a left double-click is kept from the native default handling, so the native
            ' tree's own double-click response does not run. All other messages go to the
            ' base.
            Select Case m.Msg
                Case WM_LBUTTONDBLCLK
                    Exit Sub
                Case Else
                    MyBase.DefWndProc(m)
            End Select
        Catch
            'dummy catch
        Finally

        End Try
    End Sub
#End Region
End Class
