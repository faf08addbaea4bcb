Namespace Global.com.sap.bi.et.common.BExXMLServices

    ''' <summary>An XML document with XSLT rules and file output.</summary>
    Public Class BExXMLDoc
        Inherits XmlDocument

        ''' <summary>Applies the XSLT file named by the rule; returns the result as a new document.</summary>
        Public Function TransformByRule(ByVal iRule As String, Optional ByVal iArgs As BExXSLTArgumentList = Nothing) As BExXMLDoc
            Dim lXslt As New System.Xml.Xsl.XslCompiledTransform
            lXslt.Load(BExFileServices.ResolveFilename(iRule), New System.Xml.Xsl.XsltSettings(True, False), New XmlUrlResolver)
            Dim lDoc As New BExXMLDoc
            Using lW As XmlWriter = lDoc.CreateNavigator().AppendChild()
                lXslt.Transform(Me, iArgs, lW)
            End Using
            Return lDoc
        End Function

        ''' <summary>Replaces this document's content by the rule's result.</summary>
        Public Sub TransformInplaceByRule(ByVal iRule As String, Optional ByVal iArgs As BExXSLTArgumentList = Nothing)
            LoadXml(TransformByRule(iRule, iArgs).OuterXml)
        End Sub

        Public Sub ToFile(ByVal iName As String, ByVal iIndent As Boolean)
            ToFileFN(BExFileServices.ResolveFilename(iName), iIndent)
        End Sub

        ''' <summary>Saves to the file, creating missing folders.</summary>
        Public Sub ToFileFN(ByVal iFN As String, ByVal iIndent As Boolean)
            BExFileServices.AssurePathExistsFN(BExFileServices.ExtractPath(iFN))
            Using lW As XmlWriter = XmlWriter.Create(iFN, New XmlWriterSettings With {.Indent = iIndent})
                Save(lW)
            End Using
        End Sub

        ''' <summary>The indented markup, without XML declaration.</summary>
        Public Function ToIndentString() As String
            Dim lSW As New StringWriter
            Using lW As XmlWriter = XmlWriter.Create(lSW, New XmlWriterSettings With {.Indent = True, .OmitXmlDeclaration = True})
                Save(lW)
            End Using
            Return lSW.ToString
        End Function

    End Class

    ''' <summary>XSLT parameters (no namespace).</summary>
    Public Class BExXSLTArgumentList
        Inherits System.Xml.Xsl.XsltArgumentList

        Public Overloads Sub AddParam(ByVal iName As String, ByVal iValue As Object)
            AddParam(iName, String.Empty, iValue)
        End Sub

        ''' <summary>Passes the resolved path of the named file, for document().</summary>
        Public Sub AddFileParam(ByVal iName As String, ByVal iURN As String)
            AddParam(iName, BExFileServices.ResolveFilename(iURN))
        End Sub

    End Class

    ''' <summary>Prefixes bi (the template tags) and m (the metadata document).</summary>
    Public Class BINamespaceManager

        Public Shared ReadOnly xmlnsmgr As New XmlNamespaceManager(New NameTable)

        Shared Sub New()
            xmlnsmgr.AddNamespace("bi", "http://xml.sap.com/2005/01/bi/wad/bisp")
            xmlnsmgr.AddNamespace("m", "urn:bi:wad:metadata")
        End Sub

    End Class

    Public Module BExXMLFunctions

        ''' <summary>Sets the encoding of an XML declaration to utf-8; text without one is unchanged.</summary>
        Public Function ForceUTF8EncodingDeclarationinXML(ByVal iXML As String) As String
            Return System.Text.RegularExpressions.Regex.Replace(iXML, "(<\?xml\s[^>]*?encoding\s*=\s*[""'])[^""']*", "$1utf-8")
        End Function

    End Module

End Namespace
