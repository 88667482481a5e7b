' Client-side WCF proxy types for a file transfer service. Result carries a success flag and an
' error message back from the service. IService declares upload and download operations, each as a
' blocking call and as a Begin/End pair. Result keeps unrecognised XML members in ExtensionData so
' they survive a round trip. Its setters raise PropertyChanged only when the stored value actually
' changes.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace MtomServiceTortafen
    
    <System.SerializableAttribute()>  _
    Partial Public Class Result
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' NonSerialized keeps the extension bag out of binary serialization; only the data
        ''' contract serializer fills it, through ExtensionData.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets binary deserialization succeed when a payload lacks this field,
        ''' leaving it at its default.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ErrorMessageField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SuccessField As Boolean
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ErrorMessage() As String
            Get
                Return Me.ErrorMessageField
            End Get
            Set
                ' This compares references, not text: a different String instance with the same
                ' text still raises the event, while the same instance, or Nothing over Nothing,
                ' does not.
                If (Object.ReferenceEquals(Me.ErrorMessageField, value) <> true) Then
                    Me.ErrorMessageField = value
                    Me.RaisePropertyChanged("ErrorMessage")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Success() As Boolean
            Get
                Return Me.SuccessField
            End Get
            Set
                ' This is a value comparison, so setting True when the field is already True
                ' raises no event.
                If (Me.SuccessField.Equals(value) <> true) Then
                    Me.SuccessField = value
                    Me.RaisePropertyChanged("Success")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The delegate is copied to a local first, so a handler detached between the null test
            ' and the call cannot cause a null invocation.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="MtomServiceTortafen.IService")>  _
    Public Interface IService
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService/UploadFile", ReplyAction:="http://tempuri.org/IService/UploadFileResponse")>  _
        Function UploadFile(ByVal request As RemoteFileInfo) As Result
        
        ''' <summary>
        ''' AsyncPattern pairs this with EndUploadFile under the same Action as UploadFile, so the
        ''' service sees one operation whichever form the client uses.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://tempuri.org/IService/UploadFile", ReplyAction:="http://tempuri.org/IService/UploadFileResponse")>  _
        Function BeginUploadFile(ByVal request As RemoteFileInfo, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' There is no attribute here because an End method takes its contract from the matching
        ''' Begin method; it must receive the IAsyncResult that Begin returned.
        ''' </summary>
        Function EndUploadFile(ByVal result As System.IAsyncResult) As Result
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService/DownloadFile", ReplyAction:="http://tempuri.org/IService/DownloadFileResponse")>  _
        Function DownloadFile(ByVal request As DownloadRequest) As RemoteFileInfo
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://tempuri.org/IService/DownloadFile", ReplyAction:="http://tempuri.org/IService/DownloadFileResponse")>  _
        Function BeginDownloadFile(ByVal request As DownloadRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndDownloadFile(ByVal result As System.IAsyncResult) As RemoteFileInfo
    End Interface
    
End Namespace
