' The request and reply messages of the cadastre street-map service (CallejerodelasedeelectrónicadelcatastroSoap),
' written from the client in Reference.vb in the same shape as WS_Catastro_Coordenadas' messages: unwrapped bodies,
' members in the catastro namespace, in the order the client fills them.
Option Strict On
Option Explicit On

Namespace WS_Catastro

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Partial Public Class Consulta_DNPRCRequest
        ''' <summary>
        ''' Order 0 puts Provincia first in the body. Order values only rank the members, so
        ''' renumbering one moves the element it writes.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Provincia As String
        ''' <summary>
        ''' Municipio follows Provincia at Order 1. Every request class here that has members starts
        ''' with this same pair.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=1)>  _
        Public Municipio As String
        ''' <summary>
        ''' RefCat comes third. With IsWrapped False, all three elements sit directly under the SOAP
        ''' body rather than inside an operation element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=2)>  _
        Public RefCat As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Partial Public Class Consulta_DNPRCResponse
        ''' <summary>
        ''' The reply element is kept as an untyped XmlNode, so readers walk its children
        ''' themselves. The element name is taken from the field name, so renaming the field changes
        ''' what is matched.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Consulta_DNP As System.Xml.XmlNode
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Partial Public Class ConsultaProvincia
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Partial Public Class ConsultaProvincia1
        ''' <summary>
        ''' Provincias is the only member of this reply. The matching ConsultaProvincia request
        ''' declares no members, so it sends an empty body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Provincias As System.Xml.XmlNode
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Partial Public Class ConsultaMunicipio
        ''' <summary>
        ''' Provincia and Municipio, in this order, make up the whole request.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Provincia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=1)>  _
        Public Municipio As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Partial Public Class ConsultaMunicipio1
        ''' <summary>
        ''' Municipios comes back as raw XML, like the other replies.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Municipios As System.Xml.XmlNode
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Partial Public Class ConsultaVia
        ''' <summary>
        ''' The street query repeats the Provincia and Municipio opening at Orders 0 and 1.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Provincia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=1)>  _
        Public Municipio As String
        ''' <summary>
        ''' TipoVia at Order 2 comes before the street name.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=2)>  _
        Public TipoVia As String
        ''' <summary>
        ''' This street-name field is NombreVia, while ConsultaNumero's is NomVia. Each field writes
        ''' an element of its own name, so the two requests send differently named elements.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=3)>  _
        Public NombreVia As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Partial Public Class ConsultaVia1
        ''' <summary>
        ''' Callejero holds the reply as an XmlNode. ConsultaNumero1 replies under the same member
        ''' name.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Callejero As System.Xml.XmlNode
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Partial Public Class ConsultaNumero
        ''' <summary>
        ''' ConsultaNumero has ConsultaVia's four fields, with the street name as NomVia, plus
        ''' Numero.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Provincia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=1)>  _
        Public Municipio As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=2)>  _
        Public TipoVia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=3)>  _
        Public NomVia As String
        ''' <summary>
        ''' Numero is last at Order 4.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=4)>  _
        Public Numero As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Partial Public Class ConsultaNumero1
        ''' <summary>
        ''' Same Callejero member as ConsultaVia1, so both replies can be read the same way.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Callejero As System.Xml.XmlNode
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Partial Public Class Consulta_DNPLOCRequest
        ''' <summary>
        ''' The nine members of this request use Orders 0 to 8 with no gaps. Adding one in the
        ''' middle means renumbering those after it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Provincia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=1)>  _
        Public Municipio As String
        ''' <summary>
        ''' Sigla and Calle take Orders 2 and 3, where the street queries put TipoVia and the street
        ''' name.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=2)>  _
        Public Sigla As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=3)>  _
        Public Calle As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=4)>  _
        Public Numero As String
        ''' <summary>
        ''' Bloque, Escalera, Planta and Puerta follow Numero at Orders 5 to 8.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=5)>  _
        Public Bloque As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=6)>  _
        Public Escalera As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=7)>  _
        Public Planta As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=8)>  _
        Public Puerta As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Partial Public Class Consulta_DNPLOCResponse
        ''' <summary>
        ''' The reply member is named Consulta_DNP, as in Consulta_DNPRCResponse, so both replies
        ''' carry an element of the same name.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Consulta_DNP As System.Xml.XmlNode
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Partial Public Class Consulta_DNPPPRequest
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Provincia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=1)>  _
        Public Municipio As String
        ''' <summary>
        ''' Poligono and Parcela take the place of the street fields at Orders 2 and 3.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=2)>  _
        Public Poligono As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=3)>  _
        Public Parcela As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Partial Public Class Consulta_DNPPPResponse
        ''' <summary>
        ''' Unlike the other two replies, this member is Consulta_DNPPP, so its element name
        ''' differs.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.catastro.meh.es/", Order:=0)>  _
        Public Consulta_DNPPP As System.Xml.XmlNode
    End Class

End Namespace
