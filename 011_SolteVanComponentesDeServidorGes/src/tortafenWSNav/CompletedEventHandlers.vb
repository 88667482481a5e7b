' Event-based call support of the generated COAGWService SOAP client: the completion delegates
' (the event arguments are in Reference.vb) and the action codes its ExecuteNasAction takes.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel

Namespace tortafenWSNav

    '''<remarks/>
    Public Delegate Sub DBStatusCompletedEventHandler(ByVal sender As Object, ByVal e As DBStatusCompletedEventArgs)

    '''<remarks/>
    Public Delegate Sub NasStatusCompletedEventHandler(ByVal sender As Object, ByVal e As NasStatusCompletedEventArgs)

    '''<remarks/>
    Public Delegate Sub ExecuteNasActionCompletedEventHandler(ByVal sender As Object, ByVal e As ExecuteNasActionCompletedEventArgs)

    '''<remarks/>
    Public Delegate Sub GetTORTAFENDataSetCompletedEventHandler(ByVal sender As Object, ByVal e As GetTORTAFENDataSetCompletedEventArgs)

    '''<remarks/>
    Public Delegate Sub GetDataSetHCOAGXCompletedEventHandler(ByVal sender As Object, ByVal e As GetDataSetHCOAGXCompletedEventArgs)

    '''<remarks/>
    Public Delegate Sub CreatePDFCompletedEventHandler(ByVal sender As Object, ByVal e As CreatePDFCompletedEventArgs)

    '''<remarks/>
    Public Delegate Sub GetPDFBinaryFileCompletedEventHandler(ByVal sender As Object, ByVal e As GetPDFBinaryFileCompletedEventArgs)

    '''<remarks/>
    Public Delegate Sub GetPDFBinaryFile1CompletedEventHandler(ByVal sender As Object, ByVal e As GetPDFBinaryFile1CompletedEventArgs)

    '''<remarks/>
    Public Delegate Sub PDFPrintTriggerCompletedEventHandler(ByVal sender As Object, ByVal e As PDFPrintTriggerCompletedEventArgs)

    '''<remarks/>
    Public Delegate Sub PrintPDFFilesCompletedEventHandler(ByVal sender As Object, ByVal e As PrintPDFFilesCompletedEventArgs)

    '''<remarks/>
    Public Delegate Sub ValidationTriggerCompletedEventHandler(ByVal sender As Object, ByVal e As ValidationTriggerCompletedEventArgs)

    '''<remarks/>
    Public Delegate Sub UpdateFieldsCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateFieldsCompletedEventArgs)

    '''<summary>Action that ExecuteNasAction asks the NAS service to carry out on the data sent.</summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://ws.example/")> _
    Public Enum NASActionCodes
        '''<remarks/>
        Insert
        '''<remarks/>
        Update
        '''<remarks/>
        Delete
    End Enum
End Namespace
