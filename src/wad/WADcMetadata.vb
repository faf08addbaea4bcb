Imports com.sap.bi.et.common.BExXMLServices

Namespace Global.com.sap.bi.et.wad.RTFIntellisense

    ''' <summary>
    ''' The metadata document of the last download, for look-ups of item data.
    ''' </summary>
    Public Class WADcMetadata

        Private Shared sDoc As XmlDocument

        ''' <summary>One m:mitemdata/m:id entry; Data is its da attribute.</summary>
        Public Class MItemDataEntry
            Public Data As String
        End Class

        Public Shared Sub Init(ByVal iFN As String)
            sDoc = New XmlDocument
            sDoc.Load(iFN)
        End Sub

        ''' <summary>The first entry of item iItem with data type iType, or Nothing.</summary>
        Public Shared Function getItemData(ByVal iItem As String, ByVal iType As String) As MItemDataEntry
            Dim lEl As XmlElement = sDoc.SelectSingleNode("m:biwadmd/m:mitemdata/m:id[@in='" & iItem & "' and @dt='" & iType & "']", BINamespaceManager.xmlnsmgr)
            If lEl Is Nothing Then Return Nothing
            Return New MItemDataEntry With {.Data = lEl.GetAttribute("da")}
        End Function

    End Class

End Namespace
