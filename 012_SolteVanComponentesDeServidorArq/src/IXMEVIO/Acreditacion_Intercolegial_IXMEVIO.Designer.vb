Option Strict Off
Option Explicit On

Namespace IXMEVIO
'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.ComponentModel.ToolboxItem(true),  _
 Global.System.Diagnostics.DebuggerStepThrough()>  _
Public Partial Class Acreditacion_Intercolegial_IXMEVIO
    Inherits Global.System.Data.DataSet
    
    Private tableDATOS_ACREDITACION As DATOS_ACREDITACIONDataTable
    
    Private tableLISTA_ARQUITECTOS As LISTA_ARQUITECTOSDataTable
    
    Private tablePERSONAS As PERSONASDataTable
    
    Private tableDATOS_IXMEVIO As DATOS_IXMEVIODataTable
    
    Private tableSITUACIONES_COLEGIALES As SITUACIONES_COLEGIALESDataTable
    
    Private tableCOLEGIACIONES_ARQUITECTOS As COLEGIACIONES_ARQUITECTOSDataTable
    
    Private tableCOLEGIACIONES_SOCIEDADES As COLEGIACIONES_SOCIEDADESDataTable
    
    Private tableHABILITACIONES_ARQUITECTOS As HABILITACIONES_ARQUITECTOSDataTable
    
    Private tableHABILITACIONES_SOCIEDADES As HABILITACIONES_SOCIEDADESDataTable
    
    Private tableDOMICILIOS_ARQUITECTOS As DOMICILIOS_ARQUITECTOSDataTable
    
    Private tableDOMICILIOS_SOCIEDADES As DOMICILIOS_SOCIEDADESDataTable
    
    Private tableSOCIEDADES As SOCIEDADESDataTable
    
    Private tableSOCIEDADES_ESCRITURAS As SOCIEDADES_ESCRITURASDataTable
    
    Private tableSOCIOS As SOCIOSDataTable
    
    Private tableESCUELAS As ESCUELASDataTable
    
    Private tablePAISES As PAISESDataTable
    
    Private tablePROVINCIAS As PROVINCIASDataTable
    
    Public Sub New()
        MyBase.New
        Me.InitClass
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler Me.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub
    
    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        If (Not (strSchema) Is Nothing) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            If (Not (ds.Tables("DATOS_ACREDITACION")) Is Nothing) Then
                Me.Tables.Add(New DATOS_ACREDITACIONDataTable(ds.Tables("DATOS_ACREDITACION")))
            End If
            If (Not (ds.Tables("LISTA_ARQUITECTOS")) Is Nothing) Then
                Me.Tables.Add(New LISTA_ARQUITECTOSDataTable(ds.Tables("LISTA_ARQUITECTOS")))
            End If
            If (Not (ds.Tables("PERSONAS")) Is Nothing) Then
                Me.Tables.Add(New PERSONASDataTable(ds.Tables("PERSONAS")))
            End If
            If (Not (ds.Tables("DATOS_IXMEVIO")) Is Nothing) Then
                Me.Tables.Add(New DATOS_IXMEVIODataTable(ds.Tables("DATOS_IXMEVIO")))
            End If
            If (Not (ds.Tables("SITUACIONES_COLEGIALES")) Is Nothing) Then
                Me.Tables.Add(New SITUACIONES_COLEGIALESDataTable(ds.Tables("SITUACIONES_COLEGIALES")))
            End If
            If (Not (ds.Tables("COLEGIACIONES_ARQUITECTOS")) Is Nothing) Then
                Me.Tables.Add(New COLEGIACIONES_ARQUITECTOSDataTable(ds.Tables("COLEGIACIONES_ARQUITECTOS")))
            End If
            If (Not (ds.Tables("COLEGIACIONES_SOCIEDADES")) Is Nothing) Then
                Me.Tables.Add(New COLEGIACIONES_SOCIEDADESDataTable(ds.Tables("COLEGIACIONES_SOCIEDADES")))
            End If
            If (Not (ds.Tables("HABILITACIONES_ARQUITECTOS")) Is Nothing) Then
                Me.Tables.Add(New HABILITACIONES_ARQUITECTOSDataTable(ds.Tables("HABILITACIONES_ARQUITECTOS")))
            End If
            If (Not (ds.Tables("HABILITACIONES_SOCIEDADES")) Is Nothing) Then
                Me.Tables.Add(New HABILITACIONES_SOCIEDADESDataTable(ds.Tables("HABILITACIONES_SOCIEDADES")))
            End If
            If (Not (ds.Tables("DOMICILIOS_ARQUITECTOS")) Is Nothing) Then
                Me.Tables.Add(New DOMICILIOS_ARQUITECTOSDataTable(ds.Tables("DOMICILIOS_ARQUITECTOS")))
            End If
            If (Not (ds.Tables("DOMICILIOS_SOCIEDADES")) Is Nothing) Then
                Me.Tables.Add(New DOMICILIOS_SOCIEDADESDataTable(ds.Tables("DOMICILIOS_SOCIEDADES")))
            End If
            If (Not (ds.Tables("SOCIEDADES")) Is Nothing) Then
                Me.Tables.Add(New SOCIEDADESDataTable(ds.Tables("SOCIEDADES")))
            End If
            If (Not (ds.Tables("SOCIEDADES_ESCRITURAS")) Is Nothing) Then
                Me.Tables.Add(New SOCIEDADES_ESCRITURASDataTable(ds.Tables("SOCIEDADES_ESCRITURAS")))
            End If
            If (Not (ds.Tables("SOCIOS")) Is Nothing) Then
                Me.Tables.Add(New SOCIOSDataTable(ds.Tables("SOCIOS")))
            End If
            If (Not (ds.Tables("ESCUELAS")) Is Nothing) Then
                Me.Tables.Add(New ESCUELASDataTable(ds.Tables("ESCUELAS")))
            End If
            If (Not (ds.Tables("PAISES")) Is Nothing) Then
                Me.Tables.Add(New PAISESDataTable(ds.Tables("PAISES")))
            End If
            If (Not (ds.Tables("PROVINCIAS")) Is Nothing) Then
                Me.Tables.Add(New PROVINCIASDataTable(ds.Tables("PROVINCIAS")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.InitClass
        End If
        Me.GetSerializationData(info, context)
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler Me.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property DATOS_ACREDITACION() As DATOS_ACREDITACIONDataTable
        Get
            Return Me.tableDATOS_ACREDITACION
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property LISTA_ARQUITECTOS() As LISTA_ARQUITECTOSDataTable
        Get
            Return Me.tableLISTA_ARQUITECTOS
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property PERSONAS() As PERSONASDataTable
        Get
            Return Me.tablePERSONAS
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property DATOS_IXMEVIO() As DATOS_IXMEVIODataTable
        Get
            Return Me.tableDATOS_IXMEVIO
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property SITUACIONES_COLEGIALES() As SITUACIONES_COLEGIALESDataTable
        Get
            Return Me.tableSITUACIONES_COLEGIALES
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property COLEGIACIONES_ARQUITECTOS() As COLEGIACIONES_ARQUITECTOSDataTable
        Get
            Return Me.tableCOLEGIACIONES_ARQUITECTOS
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property COLEGIACIONES_SOCIEDADES() As COLEGIACIONES_SOCIEDADESDataTable
        Get
            Return Me.tableCOLEGIACIONES_SOCIEDADES
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property HABILITACIONES_ARQUITECTOS() As HABILITACIONES_ARQUITECTOSDataTable
        Get
            Return Me.tableHABILITACIONES_ARQUITECTOS
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property HABILITACIONES_SOCIEDADES() As HABILITACIONES_SOCIEDADESDataTable
        Get
            Return Me.tableHABILITACIONES_SOCIEDADES
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property DOMICILIOS_ARQUITECTOS() As DOMICILIOS_ARQUITECTOSDataTable
        Get
            Return Me.tableDOMICILIOS_ARQUITECTOS
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property DOMICILIOS_SOCIEDADES() As DOMICILIOS_SOCIEDADESDataTable
        Get
            Return Me.tableDOMICILIOS_SOCIEDADES
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property SOCIEDADES() As SOCIEDADESDataTable
        Get
            Return Me.tableSOCIEDADES
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property SOCIEDADES_ESCRITURAS() As SOCIEDADES_ESCRITURASDataTable
        Get
            Return Me.tableSOCIEDADES_ESCRITURAS
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property SOCIOS() As SOCIOSDataTable
        Get
            Return Me.tableSOCIOS
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property ESCUELAS() As ESCUELASDataTable
        Get
            Return Me.tableESCUELAS
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property PAISES() As PAISESDataTable
        Get
            Return Me.tablePAISES
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property PROVINCIAS() As PROVINCIASDataTable
        Get
            Return Me.tablePROVINCIAS
        End Get
    End Property
    
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As Acreditacion_Intercolegial_IXMEVIO = CType(MyBase.Clone,Acreditacion_Intercolegial_IXMEVIO)
        cln.InitVars
        Return cln
    End Function
    
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As Global.System.Xml.XmlReader)
        Me.Reset
        Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
        ds.ReadXml(reader)
        If (Not (ds.Tables("DATOS_ACREDITACION")) Is Nothing) Then
            Me.Tables.Add(New DATOS_ACREDITACIONDataTable(ds.Tables("DATOS_ACREDITACION")))
        End If
        If (Not (ds.Tables("LISTA_ARQUITECTOS")) Is Nothing) Then
            Me.Tables.Add(New LISTA_ARQUITECTOSDataTable(ds.Tables("LISTA_ARQUITECTOS")))
        End If
        If (Not (ds.Tables("PERSONAS")) Is Nothing) Then
            Me.Tables.Add(New PERSONASDataTable(ds.Tables("PERSONAS")))
        End If
        If (Not (ds.Tables("DATOS_IXMEVIO")) Is Nothing) Then
            Me.Tables.Add(New DATOS_IXMEVIODataTable(ds.Tables("DATOS_IXMEVIO")))
        End If
        If (Not (ds.Tables("SITUACIONES_COLEGIALES")) Is Nothing) Then
            Me.Tables.Add(New SITUACIONES_COLEGIALESDataTable(ds.Tables("SITUACIONES_COLEGIALES")))
        End If
        If (Not (ds.Tables("COLEGIACIONES_ARQUITECTOS")) Is Nothing) Then
            Me.Tables.Add(New COLEGIACIONES_ARQUITECTOSDataTable(ds.Tables("COLEGIACIONES_ARQUITECTOS")))
        End If
        If (Not (ds.Tables("COLEGIACIONES_SOCIEDADES")) Is Nothing) Then
            Me.Tables.Add(New COLEGIACIONES_SOCIEDADESDataTable(ds.Tables("COLEGIACIONES_SOCIEDADES")))
        End If
        If (Not (ds.Tables("HABILITACIONES_ARQUITECTOS")) Is Nothing) Then
            Me.Tables.Add(New HABILITACIONES_ARQUITECTOSDataTable(ds.Tables("HABILITACIONES_ARQUITECTOS")))
        End If
        If (Not (ds.Tables("HABILITACIONES_SOCIEDADES")) Is Nothing) Then
            Me.Tables.Add(New HABILITACIONES_SOCIEDADESDataTable(ds.Tables("HABILITACIONES_SOCIEDADES")))
        End If
        If (Not (ds.Tables("DOMICILIOS_ARQUITECTOS")) Is Nothing) Then
            Me.Tables.Add(New DOMICILIOS_ARQUITECTOSDataTable(ds.Tables("DOMICILIOS_ARQUITECTOS")))
        End If
        If (Not (ds.Tables("DOMICILIOS_SOCIEDADES")) Is Nothing) Then
            Me.Tables.Add(New DOMICILIOS_SOCIEDADESDataTable(ds.Tables("DOMICILIOS_SOCIEDADES")))
        End If
        If (Not (ds.Tables("SOCIEDADES")) Is Nothing) Then
            Me.Tables.Add(New SOCIEDADESDataTable(ds.Tables("SOCIEDADES")))
        End If
        If (Not (ds.Tables("SOCIEDADES_ESCRITURAS")) Is Nothing) Then
            Me.Tables.Add(New SOCIEDADES_ESCRITURASDataTable(ds.Tables("SOCIEDADES_ESCRITURAS")))
        End If
        If (Not (ds.Tables("SOCIOS")) Is Nothing) Then
            Me.Tables.Add(New SOCIOSDataTable(ds.Tables("SOCIOS")))
        End If
        If (Not (ds.Tables("ESCUELAS")) Is Nothing) Then
            Me.Tables.Add(New ESCUELASDataTable(ds.Tables("ESCUELAS")))
        End If
        If (Not (ds.Tables("PAISES")) Is Nothing) Then
            Me.Tables.Add(New PAISESDataTable(ds.Tables("PAISES")))
        End If
        If (Not (ds.Tables("PROVINCIAS")) Is Nothing) Then
            Me.Tables.Add(New PROVINCIASDataTable(ds.Tables("PROVINCIAS")))
        End If
        Me.DataSetName = ds.DataSetName
        Me.Prefix = ds.Prefix
        Me.Namespace = ds.Namespace
        Me.Locale = ds.Locale
        Me.CaseSensitive = ds.CaseSensitive
        Me.EnforceConstraints = ds.EnforceConstraints
        Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
        Me.InitVars
    End Sub
    
    Protected Overrides Function GetSchemaSerializable() As Global.System.Xml.Schema.XmlSchema
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
        Me.WriteXmlSchema(New Global.System.Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return Global.System.Xml.Schema.XmlSchema.Read(New Global.System.Xml.XmlTextReader(stream), Nothing)
    End Function
    
    Friend Overloads Sub InitVars()
        Me.tableDATOS_ACREDITACION = CType(Me.Tables("DATOS_ACREDITACION"),DATOS_ACREDITACIONDataTable)
        If (Not (Me.tableDATOS_ACREDITACION) Is Nothing) Then
            Me.tableDATOS_ACREDITACION.InitVars
        End If
        Me.tableLISTA_ARQUITECTOS = CType(Me.Tables("LISTA_ARQUITECTOS"),LISTA_ARQUITECTOSDataTable)
        If (Not (Me.tableLISTA_ARQUITECTOS) Is Nothing) Then
            Me.tableLISTA_ARQUITECTOS.InitVars
        End If
        Me.tablePERSONAS = CType(Me.Tables("PERSONAS"),PERSONASDataTable)
        If (Not (Me.tablePERSONAS) Is Nothing) Then
            Me.tablePERSONAS.InitVars
        End If
        Me.tableDATOS_IXMEVIO = CType(Me.Tables("DATOS_IXMEVIO"),DATOS_IXMEVIODataTable)
        If (Not (Me.tableDATOS_IXMEVIO) Is Nothing) Then
            Me.tableDATOS_IXMEVIO.InitVars
        End If
        Me.tableSITUACIONES_COLEGIALES = CType(Me.Tables("SITUACIONES_COLEGIALES"),SITUACIONES_COLEGIALESDataTable)
        If (Not (Me.tableSITUACIONES_COLEGIALES) Is Nothing) Then
            Me.tableSITUACIONES_COLEGIALES.InitVars
        End If
        Me.tableCOLEGIACIONES_ARQUITECTOS = CType(Me.Tables("COLEGIACIONES_ARQUITECTOS"),COLEGIACIONES_ARQUITECTOSDataTable)
        If (Not (Me.tableCOLEGIACIONES_ARQUITECTOS) Is Nothing) Then
            Me.tableCOLEGIACIONES_ARQUITECTOS.InitVars
        End If
        Me.tableCOLEGIACIONES_SOCIEDADES = CType(Me.Tables("COLEGIACIONES_SOCIEDADES"),COLEGIACIONES_SOCIEDADESDataTable)
        If (Not (Me.tableCOLEGIACIONES_SOCIEDADES) Is Nothing) Then
            Me.tableCOLEGIACIONES_SOCIEDADES.InitVars
        End If
        Me.tableHABILITACIONES_ARQUITECTOS = CType(Me.Tables("HABILITACIONES_ARQUITECTOS"),HABILITACIONES_ARQUITECTOSDataTable)
        If (Not (Me.tableHABILITACIONES_ARQUITECTOS) Is Nothing) Then
            Me.tableHABILITACIONES_ARQUITECTOS.InitVars
        End If
        Me.tableHABILITACIONES_SOCIEDADES = CType(Me.Tables("HABILITACIONES_SOCIEDADES"),HABILITACIONES_SOCIEDADESDataTable)
        If (Not (Me.tableHABILITACIONES_SOCIEDADES) Is Nothing) Then
            Me.tableHABILITACIONES_SOCIEDADES.InitVars
        End If
        Me.tableDOMICILIOS_ARQUITECTOS = CType(Me.Tables("DOMICILIOS_ARQUITECTOS"),DOMICILIOS_ARQUITECTOSDataTable)
        If (Not (Me.tableDOMICILIOS_ARQUITECTOS) Is Nothing) Then
            Me.tableDOMICILIOS_ARQUITECTOS.InitVars
        End If
        Me.tableDOMICILIOS_SOCIEDADES = CType(Me.Tables("DOMICILIOS_SOCIEDADES"),DOMICILIOS_SOCIEDADESDataTable)
        If (Not (Me.tableDOMICILIOS_SOCIEDADES) Is Nothing) Then
            Me.tableDOMICILIOS_SOCIEDADES.InitVars
        End If
        Me.tableSOCIEDADES = CType(Me.Tables("SOCIEDADES"),SOCIEDADESDataTable)
        If (Not (Me.tableSOCIEDADES) Is Nothing) Then
            Me.tableSOCIEDADES.InitVars
        End If
        Me.tableSOCIEDADES_ESCRITURAS = CType(Me.Tables("SOCIEDADES_ESCRITURAS"),SOCIEDADES_ESCRITURASDataTable)
        If (Not (Me.tableSOCIEDADES_ESCRITURAS) Is Nothing) Then
            Me.tableSOCIEDADES_ESCRITURAS.InitVars
        End If
        Me.tableSOCIOS = CType(Me.Tables("SOCIOS"),SOCIOSDataTable)
        If (Not (Me.tableSOCIOS) Is Nothing) Then
            Me.tableSOCIOS.InitVars
        End If
        Me.tableESCUELAS = CType(Me.Tables("ESCUELAS"),ESCUELASDataTable)
        If (Not (Me.tableESCUELAS) Is Nothing) Then
            Me.tableESCUELAS.InitVars
        End If
        Me.tablePAISES = CType(Me.Tables("PAISES"),PAISESDataTable)
        If (Not (Me.tablePAISES) Is Nothing) Then
            Me.tablePAISES.InitVars
        End If
        Me.tablePROVINCIAS = CType(Me.Tables("PROVINCIAS"),PROVINCIASDataTable)
        If (Not (Me.tablePROVINCIAS) Is Nothing) Then
            Me.tablePROVINCIAS.InitVars
        End If
    End Sub
    
    Private Sub InitClass()
        Me.DataSetName = "Acreditacion_Intercolegial_IXMEVIO"
        Me.Prefix = ""
        Me.Namespace = ""
        Me.Locale = New Global.System.Globalization.CultureInfo("en-US")
        Me.CaseSensitive = false
        Me.EnforceConstraints = true
        Me.tableDATOS_ACREDITACION = New DATOS_ACREDITACIONDataTable()
        Me.Tables.Add(Me.tableDATOS_ACREDITACION)
        Me.tableLISTA_ARQUITECTOS = New LISTA_ARQUITECTOSDataTable()
        Me.Tables.Add(Me.tableLISTA_ARQUITECTOS)
        Me.tablePERSONAS = New PERSONASDataTable()
        Me.Tables.Add(Me.tablePERSONAS)
        Me.tableDATOS_IXMEVIO = New DATOS_IXMEVIODataTable()
        Me.Tables.Add(Me.tableDATOS_IXMEVIO)
        Me.tableSITUACIONES_COLEGIALES = New SITUACIONES_COLEGIALESDataTable()
        Me.Tables.Add(Me.tableSITUACIONES_COLEGIALES)
        Me.tableCOLEGIACIONES_ARQUITECTOS = New COLEGIACIONES_ARQUITECTOSDataTable()
        Me.Tables.Add(Me.tableCOLEGIACIONES_ARQUITECTOS)
        Me.tableCOLEGIACIONES_SOCIEDADES = New COLEGIACIONES_SOCIEDADESDataTable()
        Me.Tables.Add(Me.tableCOLEGIACIONES_SOCIEDADES)
        Me.tableHABILITACIONES_ARQUITECTOS = New HABILITACIONES_ARQUITECTOSDataTable()
        Me.Tables.Add(Me.tableHABILITACIONES_ARQUITECTOS)
        Me.tableHABILITACIONES_SOCIEDADES = New HABILITACIONES_SOCIEDADESDataTable()
        Me.Tables.Add(Me.tableHABILITACIONES_SOCIEDADES)
        Me.tableDOMICILIOS_ARQUITECTOS = New DOMICILIOS_ARQUITECTOSDataTable()
        Me.Tables.Add(Me.tableDOMICILIOS_ARQUITECTOS)
        Me.tableDOMICILIOS_SOCIEDADES = New DOMICILIOS_SOCIEDADESDataTable()
        Me.Tables.Add(Me.tableDOMICILIOS_SOCIEDADES)
        Me.tableSOCIEDADES = New SOCIEDADESDataTable()
        Me.Tables.Add(Me.tableSOCIEDADES)
        Me.tableSOCIEDADES_ESCRITURAS = New SOCIEDADES_ESCRITURASDataTable()
        Me.Tables.Add(Me.tableSOCIEDADES_ESCRITURAS)
        Me.tableSOCIOS = New SOCIOSDataTable()
        Me.Tables.Add(Me.tableSOCIOS)
        Me.tableESCUELAS = New ESCUELASDataTable()
        Me.Tables.Add(Me.tableESCUELAS)
        Me.tablePAISES = New PAISESDataTable()
        Me.Tables.Add(Me.tablePAISES)
        Me.tablePROVINCIAS = New PROVINCIASDataTable()
        Me.Tables.Add(Me.tablePROVINCIAS)
    End Sub
    
    Private Function ShouldSerializeDATOS_ACREDITACION() As Boolean
        Return false
    End Function
    
    Private Function ShouldSerializeLISTA_ARQUITECTOS() As Boolean
        Return false
    End Function
    
    Private Function ShouldSerializePERSONAS() As Boolean
        Return false
    End Function
    
    Private Function ShouldSerializeDATOS_IXMEVIO() As Boolean
        Return false
    End Function
    
    Private Function ShouldSerializeSITUACIONES_COLEGIALES() As Boolean
        Return false
    End Function
    
    Private Function ShouldSerializeCOLEGIACIONES_ARQUITECTOS() As Boolean
        Return false
    End Function
    
    Private Function ShouldSerializeCOLEGIACIONES_SOCIEDADES() As Boolean
        Return false
    End Function
    
    Private Function ShouldSerializeHABILITACIONES_ARQUITECTOS() As Boolean
        Return false
    End Function
    
    Private Function ShouldSerializeHABILITACIONES_SOCIEDADES() As Boolean
        Return false
    End Function
    
    Private Function ShouldSerializeDOMICILIOS_ARQUITECTOS() As Boolean
        Return false
    End Function
    
    Private Function ShouldSerializeDOMICILIOS_SOCIEDADES() As Boolean
        Return false
    End Function
    
    Private Function ShouldSerializeSOCIEDADES() As Boolean
        Return false
    End Function
    
    Private Function ShouldSerializeSOCIEDADES_ESCRITURAS() As Boolean
        Return false
    End Function
    
    Private Function ShouldSerializeSOCIOS() As Boolean
        Return false
    End Function
    
    Private Function ShouldSerializeESCUELAS() As Boolean
        Return false
    End Function
    
    Private Function ShouldSerializePAISES() As Boolean
        Return false
    End Function
    
    Private Function ShouldSerializePROVINCIAS() As Boolean
        Return false
    End Function
    
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CollectionChangeEventArgs)
        If (e.Action = Global.System.ComponentModel.CollectionChangeAction.Remove) Then
            Me.InitVars
        End If
    End Sub
    
End Class
End Namespace
