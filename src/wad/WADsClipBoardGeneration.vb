Namespace Global.com.sap.bi.et.wad.wadhtmlediting

    ''' <summary>
    ''' Builds the clipboard content of a snippet.
    ''' </summary>
    Public Class WADsClipBoardGeneration

        Public Enum EnumCBTypes
            ''' <summary>A snippet for the auto complete.</summary>
            cmIS
        End Enum

        ''' <summary>
        ''' Text: iMarkup; Html: the preview image (resolved to its file) at iWidth x iHeight, then the escaped markup;
        ''' Rtf: the markup as a minimal RTF document.
        ''' </summary>
        Public Shared Function GetDataObject(ByVal iMarkup As String, ByVal iType As EnumCBTypes, ByVal iPreview As String, ByVal iWidth As Integer, ByVal iHeight As Integer) As System.Windows.Forms.DataObject
            Dim lObj As New System.Windows.Forms.DataObject
            lObj.SetData(System.Windows.Forms.DataFormats.Text, iMarkup)
            lObj.SetData(System.Windows.Forms.DataFormats.Html, _
                "<img src=""" & System.Net.WebUtility.HtmlEncode(com.sap.bi.et.common.BExFileServices.ResolveFilename(iPreview)) & """ width=""" & iWidth & """ height=""" & iHeight & """><br>" & _
                System.Net.WebUtility.HtmlEncode(iMarkup))
            ' \ { } escaped, lines become \par, non-ASCII characters \uN?
            Dim lRtf As String = System.Text.RegularExpressions.Regex.Replace(iMarkup.Replace(vbCr, ""), "[\\{}]", "\$0")
            lRtf = System.Text.RegularExpressions.Regex.Replace(lRtf, "[^\x00-\x7F]|\n", _
                Function(m) If(m.Value = vbLf, "\par ", "\u" & AscW(m.Value) & "?"))
            lObj.SetData(System.Windows.Forms.DataFormats.Rtf, "{\rtf1\ansi " & lRtf & "}")
            Return lObj
        End Function

    End Class

End Namespace
