' Defines a WCF client for a coordinate service with three operations. The first takes province,
' municipality, a spatial reference system (SRS) and a cadastral reference; the other two take an
' SRS and an X/Y pair. Each operation uses its own message-contract request and response classes.
' Because IsWrapped is False, every public field becomes its own SOAP body element in the service
' namespace, sent in the order given by Order. The client passes typed requests to the channel.
' Its string overloads build a request, call through the contract interface and return the single
' XmlNode in the response.
Option Strict On
Option Explicit On


Namespace WS_Catastro_Coordenadas
    
    ''' <summary>
    ''' No Name is given, so the contract name in the service description defaults to the interface
    ''' name. The endpoint configuration is looked up under ConfigurationName.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://tempuri.org/OVCServWeb/OVCCoordenadas", ConfigurationName:="WS_Catastro_Coordenadas.OVCCoordenadasSoap")>  _
    Public Interface OVCCoordenadasSoap
        
        ''' <summary>
        ''' Every operation here has an explicit SOAPAction, accepts any reply action and maps SOAP
        ''' faults to FaultException.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/OVCServWeb/OVCCoordenadas/Consulta_CPMRC", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function Consulta_CPMRC(ByVal request As Consulta_CPMRCRequest) As Consulta_CPMRCResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/OVCServWeb/OVCCoordenadas/Consulta_RCCOOR", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function Consulta_RCCOOR(ByVal request As Consulta_RCCOORRequest) As Consulta_RCCOORResponse
        
        ''' <summary>
        ''' Takes the same three inputs as Consulta_RCCOOR but has its own action and its own
        ''' response type. The two calls cannot be swapped by reusing one message class.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/OVCServWeb/OVCCoordenadas/Consulta_RCCOOR_Distancia", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function Consulta_RCCOOR_Distancia(ByVal request As Consulta_RCCOOR_DistanciaRequest) As Consulta_RCCOOR_DistanciaResponse
    End Interface
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class Consulta_CPMRCRequest
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Provincia As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=1)>  _
        Public Municipio As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=2)>  _
        Public SRS As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=3)>  _
        Public RefCat As String
        
        ''' <summary>
        ''' The parameterless constructor lets the message-contract serializer create the instance
        ''' before filling in its fields. The client overloads also use it and then assign the
        ''' fields one by one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments follow body order 0 to 3: province, municipality, SRS, reference. The
        ''' serializer writes them in that order whatever order they are assigned in.
        ''' </summary>
        Public Sub New(ByVal Provincia As String, ByVal Municipio As String, ByVal SRS As String, ByVal RefCat As String)
            MyBase.New
            Me.Provincia = Provincia
            Me.Municipio = Municipio
            Me.SRS = SRS
            Me.RefCat = RefCat
        End Sub
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class Consulta_CPMRCResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Consulta_Coordenadas As System.Xml.XmlNode
        
        ''' <summary>
        ''' Used when reading a reply: the serializer creates the object, then stores the raw body
        ''' element in Consulta_Coordenadas.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The XmlNode is stored as given, without copying or parsing; whoever reads it must
        ''' interpret its structure.
        ''' </summary>
        Public Sub New(ByVal Consulta_Coordenadas As System.Xml.XmlNode)
            MyBase.New
            Me.Consulta_Coordenadas = Consulta_Coordenadas
        End Sub
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class Consulta_RCCOORRequest
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public SRS As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=1)>  _
        Public CoorX As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=2)>  _
        Public CoorY As String
        
        ''' <summary>
        ''' An empty request, filled in field by field by the coordinate-lookup overload.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' SRS comes first in the body, then X, then Y. The coordinates stay strings, so their text
        ''' goes out exactly as the caller formatted it, with no numeric or culture conversion here.
        ''' </summary>
        Public Sub New(ByVal SRS As String, ByVal CoorX As String, ByVal CoorY As String)
            MyBase.New
            Me.SRS = SRS
            Me.CoorX = CoorX
            Me.CoorY = CoorY
        End Sub
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class Consulta_RCCOORResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Consulta_Coordenadas As System.Xml.XmlNode
        
        ''' <summary>
        ''' Reply holder for the coordinate lookup, created by the serializer when a response
        ''' arrives.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The response shares its member name with the reference-query response but is a separate
        ''' class, so the two replies are never confused.
        ''' </summary>
        Public Sub New(ByVal Consulta_Coordenadas As System.Xml.XmlNode)
            MyBase.New
            Me.Consulta_Coordenadas = Consulta_Coordenadas
        End Sub
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class Consulta_RCCOOR_DistanciaRequest
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public SRS As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=1)>  _
        Public CoorX As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=2)>  _
        Public CoorY As String
        
        ''' <summary>
        ''' Same fields and order as the coordinate-lookup request, kept as its own class so that
        ''' this operation's message stays independent.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments map to body orders 0, 1 and 2 in that sequence; all are strings sent without
        ''' conversion.
        ''' </summary>
        Public Sub New(ByVal SRS As String, ByVal CoorX As String, ByVal CoorY As String)
            MyBase.New
            Me.SRS = SRS
            Me.CoorX = CoorX
            Me.CoorY = CoorY
        End Sub
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class Consulta_RCCOOR_DistanciaResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Consulta_Coordenadas_Distancia As System.Xml.XmlNode
        
        ''' <summary>
        ''' The single body member here is Consulta_Coordenadas_Distancia, not Consulta_Coordenadas.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores the reply node as given for the Distancia overload to return.
        ''' </summary>
        Public Sub New(ByVal Consulta_Coordenadas_Distancia As System.Xml.XmlNode)
            MyBase.New
            Me.Consulta_Coordenadas_Distancia = Consulta_Coordenadas_Distancia
        End Sub
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class OVCCoordenadasSoapClient
        Inherits System.ServiceModel.ClientBase(Of WS_Catastro_Coordenadas.OVCCoordenadasSoap)
        Implements WS_Catastro_Coordenadas.OVCCoordenadasSoap
        
        ''' <summary>
        ''' Uses the one configured endpoint for OVCCoordenadasSoap. It throws if that lookup finds
        ''' no endpoint or several.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects the configuration endpoint whose name attribute equals the given string.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Keeps the named endpoint's binding but sends to the given address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Works without any configuration file, since binding and address come straight from code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Consulta_CPMRC(ByVal request As WS_Catastro_Coordenadas.Consulta_CPMRCRequest) As WS_Catastro_Coordenadas.Consulta_CPMRCResponse Implements WS_Catastro_Coordenadas.OVCCoordenadasSoap.Consulta_CPMRC
            ' Sends the request over the lazily created channel. Faults and transport failures are
            ' raised as exceptions to the caller.
            Return MyBase.Channel.Consulta_CPMRC(request)
        End Function
        
        ''' <summary>
        ''' Fills all four request fields from the arguments and returns only the
        ''' Consulta_Coordenadas node of the reply.
        ''' </summary>
        Public Function Consulta_CPMRC(ByVal Provincia As String, ByVal Municipio As String, ByVal SRS As String, ByVal RefCat As String) As System.Xml.XmlNode
            Dim inValue As WS_Catastro_Coordenadas.Consulta_CPMRCRequest = New WS_Catastro_Coordenadas.Consulta_CPMRCRequest()
            inValue.Provincia = Provincia
            inValue.Municipio = Municipio
            inValue.SRS = SRS
            inValue.RefCat = RefCat
            ' The cast to the interface sends the call to the typed implementation above rather
            ' than back into this overload.
            Dim retVal As WS_Catastro_Coordenadas.Consulta_CPMRCResponse = CType(Me,WS_Catastro_Coordenadas.OVCCoordenadasSoap).Consulta_CPMRC(inValue)
            Return retVal.Consulta_Coordenadas
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Consulta_RCCOOR(ByVal request As WS_Catastro_Coordenadas.Consulta_RCCOORRequest) As WS_Catastro_Coordenadas.Consulta_RCCOORResponse Implements WS_Catastro_Coordenadas.OVCCoordenadasSoap.Consulta_RCCOOR
            ' Forwards the typed coordinate request unchanged.
            Return MyBase.Channel.Consulta_RCCOOR(request)
        End Function
        
        ''' <summary>
        ''' Builds the request from SRS, X and Y and returns the reply's Consulta_Coordenadas node.
        ''' Null arguments are sent as they are.
        ''' </summary>
        Public Function Consulta_RCCOOR(ByVal SRS As String, ByVal CoorX As String, ByVal CoorY As String) As System.Xml.XmlNode
            Dim inValue As WS_Catastro_Coordenadas.Consulta_RCCOORRequest = New WS_Catastro_Coordenadas.Consulta_RCCOORRequest()
            inValue.SRS = SRS
            inValue.CoorX = CoorX
            inValue.CoorY = CoorY
            Dim retVal As WS_Catastro_Coordenadas.Consulta_RCCOORResponse = CType(Me,WS_Catastro_Coordenadas.OVCCoordenadasSoap).Consulta_RCCOOR(inValue)
            Return retVal.Consulta_Coordenadas
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Consulta_RCCOOR_Distancia(ByVal request As WS_Catastro_Coordenadas.Consulta_RCCOOR_DistanciaRequest) As WS_Catastro_Coordenadas.Consulta_RCCOOR_DistanciaResponse Implements WS_Catastro_Coordenadas.OVCCoordenadasSoap.Consulta_RCCOOR_Distancia
            ' Forwards the typed request to the Distancia operation on the channel.
            Return MyBase.Channel.Consulta_RCCOOR_Distancia(request)
        End Function
        
        ''' <summary>
        ''' Same inputs as Consulta_RCCOOR, but the call goes to the Distancia action.
        ''' </summary>
        Public Function Consulta_RCCOOR_Distancia(ByVal SRS As String, ByVal CoorX As String, ByVal CoorY As String) As System.Xml.XmlNode
            Dim inValue As WS_Catastro_Coordenadas.Consulta_RCCOOR_DistanciaRequest = New WS_Catastro_Coordenadas.Consulta_RCCOOR_DistanciaRequest()
            inValue.SRS = SRS
            inValue.CoorX = CoorX
            inValue.CoorY = CoorY
            Dim retVal As WS_Catastro_Coordenadas.Consulta_RCCOOR_DistanciaResponse = CType(Me,WS_Catastro_Coordenadas.OVCCoordenadasSoap).Consulta_RCCOOR_Distancia(inValue)
            ' Reads Consulta_Coordenadas_Distancia, the only member this response type has.
            Return retVal.Consulta_Coordenadas_Distancia
        End Function
    End Class
End Namespace
