Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Xsl

Namespace Generic.ServiceComponents

    ''' <summary>Helpers to pass data as XML text.</summary>
    Public Class XmlUtils

        ''' <summary>
        ''' The row as XML: one element per column holding its value (null columns are left out), inside
        ''' the element sNodoRaiz when bIncluirNodoRaiz. sNodoRaiz may carry attributes
        ''' ("Fase info_tabla=""..."""); the closing tag takes only its name.
        ''' </summary>
        Public Shared Function GetXMLFromDataRow(ByVal dRow As DataRow, ByVal bIncluirNodoRaiz As Boolean, ByVal sNodoRaiz As String) As String
            Dim sb As New StringBuilder()
            If bIncluirNodoRaiz Then sb.Append("<").Append(sNodoRaiz).Append(">")
            For Each dColumn As DataColumn In dRow.Table.Columns
                If Not dRow.IsNull(dColumn) Then
                    Dim sNombre As String = XmlConvert.EncodeLocalName(dColumn.ColumnName)
                    sb.Append("<").Append(sNombre).Append(">")
                    sb.Append(SecurityElementEscape(ValorXml(dRow(dColumn))))
                    sb.Append("</").Append(sNombre).Append(">")
                End If
            Next
            If bIncluirNodoRaiz Then sb.Append("</").Append(sNodoRaiz.Trim().Split(" "c)(0)).Append(">")
            Return sb.ToString()
        End Function

        ''' <summary>The DataSet written as XML with its schema inline.</summary>
        Public Shared Function GetXmlDataAndSchemaFromDataset(ByVal dSet As DataSet) As String
            Using oEscritor As New StringWriter()
                dSet.WriteXml(oEscritor, XmlWriteMode.WriteSchema)
                Return oEscritor.ToString()
            End Using
        End Function

        ''' <summary>The DataSet read from the XML text (with the schema it carries, if any).</summary>
        Public Shared Function GetDataSetFromXmlString(ByVal sXml As String) As DataSet
            Dim dSet As New DataSet()
            Using oLector As New StringReader(sXml)
                dSet.ReadXml(oLector)
            End Using
            Return dSet
        End Function

        ''' <summary>
        ''' Applies the XSL transformation to the XML and returns the result. sXml and sXsl are paths of
        ''' files when their flag is True, else the XML texts themselves.
        ''' </summary>
        Public Shared Function XSLTransformation(ByVal sXml As String, ByVal bXmlEsFichero As Boolean, ByVal sXsl As String, ByVal bXslEsFichero As Boolean) As String
            Dim oTransformacion As New XslCompiledTransform()
            If bXslEsFichero Then
                oTransformacion.Load(sXsl)
            Else
                Using oLectorXsl As XmlReader = XmlReader.Create(New StringReader(sXsl))
                    oTransformacion.Load(oLectorXsl)
                End Using
            End If
            Using oLectorXml As XmlReader = If(bXmlEsFichero, XmlReader.Create(sXml), XmlReader.Create(New StringReader(sXml))), _
                  oEscritor As New StringWriter()
                oTransformacion.Transform(oLectorXml, Nothing, oEscritor)
                Return oEscritor.ToString()
            End Using
        End Function

        Private Shared Function ValorXml(ByVal oValor As Object) As String
            If TypeOf oValor Is Date Then Return XmlConvert.ToString(CDate(oValor), XmlDateTimeSerializationMode.RoundtripKind)
            If TypeOf oValor Is Boolean Then Return XmlConvert.ToString(CBool(oValor))
            If TypeOf oValor Is Double Then Return XmlConvert.ToString(CDbl(oValor))
            If TypeOf oValor Is Decimal Then Return XmlConvert.ToString(CDec(oValor))
            If TypeOf oValor Is Single Then Return XmlConvert.ToString(CSng(oValor))
            If TypeOf oValor Is Byte() Then Return Convert.ToBase64String(DirectCast(oValor, Byte()))
            Return oValor.ToString()
        End Function

        Private Shared Function SecurityElementEscape(ByVal sTexto As String) As String
            Return Global.System.Security.SecurityElement.Escape(sTexto)
        End Function

    End Class

End Namespace
