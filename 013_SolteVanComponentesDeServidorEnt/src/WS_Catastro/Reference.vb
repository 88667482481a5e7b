' Defines a SOAP client for a street-directory service, built on WCF. The interface declares seven
' operations, each tied to a fixed SOAPAction and serialized with XmlSerializer. The client class
' implements that interface by handing each request object to the WCF channel. Each operation also
' has an overload that takes plain strings, fills a new request object, calls the interface
' implementation and returns one XmlNode from the response. Callers of those overloads never
' handle the request and response message types themselves.
Option Strict On
Option Explicit On


Namespace WS_Catastro
    
    ''' <summary>
    ''' ConfigurationName is the key WCF uses to find this contract's endpoint in the configuration
    ''' file. Name and Namespace set the contract's identity in the service description, so changing
    ''' them changes which messages the service recognises.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Name:="Callejero de la sede electrónica del catastro.Soap", [Namespace]:="http://tempuri.org/OVCServWeb/OVCCallejero", ConfigurationName:="WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap")>  _
    Public Interface CallejerodelasedeelectrónicadelcatastroSoap
        
        ''' <summary>
        ''' The explicit Action, not the .NET method name, is what the service matches on the wire.
        ''' ReplyAction "*" accepts a reply with any action, and SupportFaults lets SOAP faults come
        ''' back as FaultException instead of failing during deserialization.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/OVCServWeb/OVCCallejero/Consulta_DNPRC", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function Consulta_DNPRC(ByVal request As Consulta_DNPRCRequest) As Consulta_DNPRCResponse
        
        ''' <summary>
        ''' The method is named ObtenerProvincias but sends the ConsultaProvincia action, so the
        ''' method can be renamed without changing the message sent.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/OVCServWeb/OVCCallejero/ConsultaProvincia", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ObtenerProvincias(ByVal request As ConsultaProvincia) As ConsultaProvincia1
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/OVCServWeb/OVCCallejero/ConsultaMunicipio", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ObtenerMunicipios(ByVal request As ConsultaMunicipio) As ConsultaMunicipio1
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/OVCServWeb/OVCCallejero/ConsultaVia", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ObtenerCallejero(ByVal request As ConsultaVia) As ConsultaVia1
        
        ''' <summary>
        ''' The action here is ConsultaNumero, whatever the method name suggests.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/OVCServWeb/OVCCallejero/ConsultaNumero", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ObtenerNumerero(ByVal request As ConsultaNumero) As ConsultaNumero1
        
        ''' <summary>
        ''' This operation takes the most inputs: a full address down to block, staircase, floor and
        ''' door.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/OVCServWeb/OVCCallejero/Consulta_DNPLOC", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function Consulta_DNPLOC(ByVal request As Consulta_DNPLOCRequest) As Consulta_DNPLOCResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/OVCServWeb/OVCCallejero/Consulta_DNPPP", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function Consulta_DNPPP(ByVal request As Consulta_DNPPPRequest) As Consulta_DNPPPResponse
    End Interface
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class CallejerodelasedeelectrónicadelcatastroSoapClient
        Inherits System.ServiceModel.ClientBase(Of WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap)
        Implements WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap
        
        ''' <summary>
        ''' With no arguments, ClientBase looks up the single configured endpoint for this contract.
        ''' It throws if the configuration has none or more than one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The name must match an endpoint's name attribute in the configuration for this contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' The binding comes from the named configuration entry, but this address string replaces
        ''' the address stored there.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration file at all, since binding and address are both supplied in code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Consulta_DNPRC(ByVal request As WS_Catastro.Consulta_DNPRCRequest) As WS_Catastro.Consulta_DNPRCResponse Implements WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap.Consulta_DNPRC
            ' The Channel property creates the proxy on first use. A transport error or SOAP fault
            ' surfaces here as an exception rather than as a null result.
            Return MyBase.Channel.Consulta_DNPRC(request)
        End Function
        
        ''' <summary>
        ''' Builds a request from province, municipality and reference, and returns only the
        ''' Consulta_DNP node. Any other response content is dropped.
        ''' </summary>
        Public Function Consulta_DNPRC(ByVal Provincia As String, ByVal Municipio As String, ByVal RefCat As String) As System.Xml.XmlNode
            Dim inValue As WS_Catastro.Consulta_DNPRCRequest = New WS_Catastro.Consulta_DNPRCRequest()
            inValue.Provincia = Provincia
            inValue.Municipio = Municipio
            inValue.RefCat = RefCat
            ' The cast to the contract interface sends the call to the message-contract method
            ' above instead of resolving back into this string overload.
            Dim retVal As WS_Catastro.Consulta_DNPRCResponse = CType(Me,WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap).Consulta_DNPRC(inValue)
            Return retVal.Consulta_DNP
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ObtenerProvincias(ByVal request As WS_Catastro.ConsultaProvincia) As WS_Catastro.ConsultaProvincia1 Implements WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap.ObtenerProvincias
            Return MyBase.Channel.ObtenerProvincias(request)
        End Function
        
        ''' <summary>
        ''' Sends a request with no fields set and returns the Provincias node from the reply.
        ''' </summary>
        Public Function ObtenerProvincias() As System.Xml.XmlNode
            Dim inValue As WS_Catastro.ConsultaProvincia = New WS_Catastro.ConsultaProvincia()
            Dim retVal As WS_Catastro.ConsultaProvincia1 = CType(Me,WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap).ObtenerProvincias(inValue)
            ' No null check is made on retVal, so the caller receives whatever node the reply
            ' carried.
            Return retVal.Provincias
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ObtenerMunicipios(ByVal request As WS_Catastro.ConsultaMunicipio) As WS_Catastro.ConsultaMunicipio1 Implements WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap.ObtenerMunicipios
            Return MyBase.Channel.ObtenerMunicipios(request)
        End Function
        
        ''' <summary>
        ''' Province and municipality are copied unchanged into the request; no trimming or
        ''' validation happens here.
        ''' </summary>
        Public Function ObtenerMunicipios(ByVal Provincia As String, ByVal Municipio As String) As System.Xml.XmlNode
            Dim inValue As WS_Catastro.ConsultaMunicipio = New WS_Catastro.ConsultaMunicipio()
            inValue.Provincia = Provincia
            inValue.Municipio = Municipio
            Dim retVal As WS_Catastro.ConsultaMunicipio1 = CType(Me,WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap).ObtenerMunicipios(inValue)
            Return retVal.Municipios
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ObtenerCallejero(ByVal request As WS_Catastro.ConsultaVia) As WS_Catastro.ConsultaVia1 Implements WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap.ObtenerCallejero
            Return MyBase.Channel.ObtenerCallejero(request)
        End Function
        
        ''' <summary>
        ''' The four strings go into the request in the same order they are passed. The Callejero
        ''' node of the reply is returned.
        ''' </summary>
        Public Function ObtenerCallejero(ByVal Provincia As String, ByVal Municipio As String, ByVal TipoVia As String, ByVal NombreVia As String) As System.Xml.XmlNode
            Dim inValue As WS_Catastro.ConsultaVia = New WS_Catastro.ConsultaVia()
            inValue.Provincia = Provincia
            inValue.Municipio = Municipio
            inValue.TipoVia = TipoVia
            inValue.NombreVia = NombreVia
            Dim retVal As WS_Catastro.ConsultaVia1 = CType(Me,WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap).ObtenerCallejero(inValue)
            Return retVal.Callejero
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ObtenerNumerero(ByVal request As WS_Catastro.ConsultaNumero) As WS_Catastro.ConsultaNumero1 Implements WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap.ObtenerNumerero
            Return MyBase.Channel.ObtenerNumerero(request)
        End Function
        
        ''' <summary>
        ''' Adds a street number to the street query. The result is read from a response member also
        ''' named Callejero, although the response type differs from the street query's.
        ''' </summary>
        Public Function ObtenerNumerero(ByVal Provincia As String, ByVal Municipio As String, ByVal TipoVia As String, ByVal NomVia As String, ByVal Numero As String) As System.Xml.XmlNode
            Dim inValue As WS_Catastro.ConsultaNumero = New WS_Catastro.ConsultaNumero()
            inValue.Provincia = Provincia
            inValue.Municipio = Municipio
            inValue.TipoVia = TipoVia
            inValue.NomVia = NomVia
            inValue.Numero = Numero
            Dim retVal As WS_Catastro.ConsultaNumero1 = CType(Me,WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap).ObtenerNumerero(inValue)
            Return retVal.Callejero
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Consulta_DNPLOC(ByVal request As WS_Catastro.Consulta_DNPLOCRequest) As WS_Catastro.Consulta_DNPLOCResponse Implements WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap.Consulta_DNPLOC
            Return MyBase.Channel.Consulta_DNPLOC(request)
        End Function
        
        ''' <summary>
        ''' All nine address parts pass through as strings, and any of them may be left null. The
        ''' result is the Consulta_DNP node, the same member the reference query returns.
        ''' </summary>
        Public Function Consulta_DNPLOC(ByVal Provincia As String, ByVal Municipio As String, ByVal Sigla As String, ByVal Calle As String, ByVal Numero As String, ByVal Bloque As String, ByVal Escalera As String, ByVal Planta As String, ByVal Puerta As String) As System.Xml.XmlNode
            Dim inValue As WS_Catastro.Consulta_DNPLOCRequest = New WS_Catastro.Consulta_DNPLOCRequest()
            inValue.Provincia = Provincia
            inValue.Municipio = Municipio
            inValue.Sigla = Sigla
            inValue.Calle = Calle
            inValue.Numero = Numero
            inValue.Bloque = Bloque
            inValue.Escalera = Escalera
            inValue.Planta = Planta
            inValue.Puerta = Puerta
            Dim retVal As WS_Catastro.Consulta_DNPLOCResponse = CType(Me,WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap).Consulta_DNPLOC(inValue)
            Return retVal.Consulta_DNP
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Consulta_DNPPP(ByVal request As WS_Catastro.Consulta_DNPPPRequest) As WS_Catastro.Consulta_DNPPPResponse Implements WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap.Consulta_DNPPP
            Return MyBase.Channel.Consulta_DNPPP(request)
        End Function
        
        ''' <summary>
        ''' Queries by province, municipality, polygon and parcel, and returns the reply's
        ''' Consulta_DNPPP node.
        ''' </summary>
        Public Function Consulta_DNPPP(ByVal Provincia As String, ByVal Municipio As String, ByVal Poligono As String, ByVal Parcela As String) As System.Xml.XmlNode
            Dim inValue As WS_Catastro.Consulta_DNPPPRequest = New WS_Catastro.Consulta_DNPPPRequest()
            inValue.Provincia = Provincia
            inValue.Municipio = Municipio
            inValue.Poligono = Poligono
            inValue.Parcela = Parcela
            Dim retVal As WS_Catastro.Consulta_DNPPPResponse = CType(Me,WS_Catastro.CallejerodelasedeelectrónicadelcatastroSoap).Consulta_DNPPP(inValue)
            Return retVal.Consulta_DNPPP
        End Function
    End Class
End Namespace
