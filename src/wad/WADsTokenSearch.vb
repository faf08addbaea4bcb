Imports com.sap.bi.et.common.BExFileServices
Imports com.sap.bi.et.common.BExXMLServices
Imports com.sap.bi.et.wad.wadconst

Namespace Global.com.sap.bi.et.wad.WADTokenSearch

    ''' <summary>
    ''' The tag names known to the designer, from the live tag list file.
    ''' </summary>
    Public Class WADsTokenSearch

        Public Shared ReadOnly Tokens As New List(Of String)

        ''' <summary>
        ''' Reloads Tokens: the names of the METATAG and TAG entries; empty without the file.
        ''' </summary>
        Public Shared Sub Init()
            Tokens.Clear()
            Dim lFN As String = ResolveFilename(Resources.TagListFile.TagListFileLocation)
            If Not File.Exists(lFN) Then Return
            Dim lDoc As New XmlDocument
            lDoc.Load(lFN)
            For Each lEl As XmlElement In lDoc.SelectNodes("//bi:METATAG|//bi:TAG", BINamespaceManager.xmlnsmgr)
                Tokens.Add(lEl.GetAttribute("name"))
            Next
        End Sub

    End Class

End Namespace
