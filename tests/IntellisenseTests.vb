Imports com.sap.bi.et.common.BExXMLServices
Imports com.sap.bi.et.wad.RTFIntellisense
Imports com.sap.bi.et.wad.WADMetadataGeneration

''' <summary>The autocomplete database built from a small metadata document and the sample's rules.</summary>
Public Class IntellisenseTests

    ''' <summary>
    ''' H, HG and HT carry the settings that hide them, which the id range test relies on; VIS with
    ''' its value list, FLAG of type BOOL and SRC with an OD help are the parameters that get head
    ''' matches.
    ''' </summary>
    Private Const cMD As String = _
        "<m:biwadmd xmlns:m='urn:bi:wad:metadata'><m:mitems>" & _
        "<m:it in='A' ic='ITE'/><m:it in='B' ic='ITE'/><m:it in='H' ic='ITE' gr='MY_HIDDEN'/><m:it in='C' ic='CMD'/>" & _
        "<m:it in='D' ic='DP'/><m:it in='K' ic='KYW'/></m:mitems><m:params>" & _
        "<m:pa pn='P' ca='Plain'/><m:pa pn='HG' gr='HIDDENGROUP'/><m:pa pn='HT' pt='HIDDEN'/>" & _
        "<m:pa pn='VIS' f4='LI'><m:pvs><m:pv vk='ON' ca='On'/><m:pv vk='OFF' ca='Off'/></m:pvs></m:pa>" & _
        "<m:pa pn='FLAG' pt='BOOL'/><m:pa pn='SRC' ca='Source' f4='OD' od='QUERY'/></m:params></m:biwadmd>"

    Private Function Generate() As dtsIS
        Connect()
        NewMetadataDir()
        Return GenerateFrom(cMD)
    End Function

    Private Function GenerateFrom(ByVal iMD As String, Optional ByVal iPrefix As String = Nothing) As dtsIS
        Dim lDoc As New BExXMLDoc
        lDoc.LoadXml(iMD)
        Dim lDTS As dtsIS = Nothing
        ' The table set comes back through the ByRef last argument; iPrefix, when given, replaces
        ' the sample system's files folder as the prefix passed in.
        WADRTFIsGenerateDB.GenerateIntellisenseDTS(lDoc, If(iPrefix, Path.Combine(SystemDir, "files") & "/"), Nothing, lDTS)
        Return lDTS
    End Function

    ''' <summary>Writes a file of the live folder, making its folder.</summary>
    Private Sub PutLive(ByVal iDir As String, ByVal iName As String, ByVal iText As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Live(iDir, iName)))
        File.WriteAllText(Live(iDir, iName), iText)
    End Sub

    Private Function Row(ByVal iDTS As dtsIS, ByVal iID As Integer) As DataRow
        ' Select returns the matching rows; SingleOrDefault gives Nothing when no row has the ID,
        ' which the Assert.Null checks rely on.
        Return iDTS.ISINSERTS.Select("ID=" & iID).SingleOrDefault()
    End Function

    <Fact>
    Public Sub BuildsRowsAndHeadMatchesAfterTheHandcraftedOnes()
        Dim lDTS As dtsIS = Generate()
        Assert.Equal("BIKEYWORD", Row(lDTS, 1)("CAT"))
        Assert.Equal("BIPARNAME", Row(lDTS, 411)("CAT"))
        ' Head matches follow the parameter order of cMD and exist only for VIS, FLAG and SRC; P,
        ' HG and HT get none.
        Assert.Equal({"BI__VIS", "BI__FLAG", "BI__SRC"}, lDTS.HEADMATCH.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CAT"))).ToArray())
        ' HEADLENGTH counts the characters of the head up to the value: <bi:VIS value=" is 15.
        Assert.Equal("<bi:VIS value=""".Length, lDTS.HEADMATCH.Rows(0)("HEADLENGTH"))
    End Sub

    <Fact>
    Public Sub SectionsKeepTheirIdRangesAndHiddenEntriesOnlyUseIds()
        Dim lDTS As dtsIS = Generate()
        ' With hidden entries off, 412 and 413 have no rows, yet VIS still lands on 414: P is 411,
        ' so HG and HT used up 412 and 413 without rows.
        Assert.Null(Row(lDTS, 412))
        Assert.Null(Row(lDTS, 413))
        Assert.Equal("BIPARNAME", Row(lDTS, 414)("CAT"))
        Assert.Equal("BIPTAG", Row(lDTS, 5001)("CAT"))
        ' Likewise A, B, H and C count 12211 to 12214, and H's id stays empty.
        Assert.Equal("C", Row(lDTS, 12214)("KEYTEXT"))
        Assert.Null(Row(lDTS, 12213))
        ' closing tags: 5 items, commands and providers, then the keyword, then the 6 parameters
        Assert.Equal("k", Row(lDTS, 13016)("KEYTEXT"))
        Assert.Equal("SRC", Row(lDTS, 13022)("KEYTEXT"))
        Assert.Equal("BIITAG", Row(lDTS, 15201)("CAT"))
        Assert.Equal("BICTAG", Row(lDTS, 17801)("CAT"))
        Assert.Equal("OFF", Row(lDTS, 2812)("KEYTEXT"))
        ' The VIS head match points at 2812, the row whose KEYTEXT is OFF.
        Assert.Equal(2812, lDTS.HEADMATCH.Rows(0)("ID"))
        Assert.Equal("X", Row(lDTS, 19012)("KEYTEXT"))
        Assert.Equal("biwad://OD:QUERY", Row(lDTS, 4511)("MATCHTEXT"))

        ' With UnhideHidden set, the next Generate fills the ids left free before with the hidden
        ' rows.
        Using lKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\BEx\WAD")
            lKey.SetValue("UnhideHidden", True)
        End Using
        Try
            lDTS = Generate()
            Assert.Equal("HG", Row(lDTS, 412)("KEYTEXT"))
            Assert.Equal("HT", Row(lDTS, 413)("KEYTEXT"))
            Assert.Equal("H", Row(lDTS, 12213)("KEYTEXT"))
        Finally
            ' Runs even when an assertion fails, deleting the whole key so other tests generate
            ' with hidden entries hidden.
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\BEx\WAD")
        End Try
    End Sub

    <Fact>
    Public Sub CursorLandsInTheEmptiedPlaceholder()
        Dim lDTS As dtsIS = Generate()
        For Each lID As Integer In {5001, 10812, 15201}
            Dim lRow As DataRow = Row(lDTS, lID)
            Dim lPos As Integer = CInt(lRow("CURSORPOS"))
            ' CURSORPOS is the insertion index between the two quotes: for P value="" /> and 9,
            ' characters 8 and 9 are the quotes.
            Assert.Equal("""""", CStr(lRow("INITIALINSERT")).Substring(lPos - 1, 2))
            Assert.DoesNotContain("??", CStr(lRow("INITIALINSERT")))
        Next
        ' Row 10812 is item B's opening insert, with its name left empty.
        Assert.StartsWith("B name="""" />", CStr(Row(lDTS, 10812)("INITIALINSERT")))
        Assert.Equal("SRC"" value=""$1"" text=""$2""/>", Row(lDTS, 4511)("INITIALINSERT"))
    End Sub

    <Fact>
    Public Sub ParameterWithoutSnippetGetsItsNameAndAnEmptyValue()
        Connect()
        Dim lDir As String = NewMetadataDir()
        ' Only the handcrafted rows and an item-parameter snippet rule that yields an empty
        ' SNIPPETS element go into the new folder, which is passed as the prefix below.
        PutLive(lDir, "CONFIG/SYSTEM/dtsIS_handcrafted.xml", File.ReadAllText(Path.Combine(SystemDir, "files/070/EN/CONFIG/SYSTEM/dtsIS_handcrafted.xml")))
        PutLive(lDir, "transform/rules/RSWADMD2ItemParameterSnippet.xsl", _
            "<xsl:stylesheet version='1.0' xmlns:xsl='http://www.w3.org/1999/XSL/Transform'><xsl:template match='/'><SNIPPETS/></xsl:template></xsl:stylesheet>")
        Dim lRow As DataRow = Row(GenerateFrom("<m:biwadmd xmlns:m='urn:bi:wad:metadata'><m:params><m:pa pn='P'/></m:params></m:biwadmd>", lDir), 5001)
        Assert.Equal("P value="""" />", lRow("INITIALINSERT"))
        Assert.Equal(9, lRow("CURSORPOS"))
    End Sub

    <Fact>
    Public Sub GenericSnippetGetsTheCompactInsertOfItsTag()
        Connect()
        Dim lDir As String = NewMetadataDir()
        PutLive(lDir, "transform/rules/Generic2Compact.xsl", File.ReadAllText(Path.Combine(SystemDir, "files/070/EN/transform/rules/Generic2Compact.xsl")))
        PutLive(lDir, "schema/taglist.xml", _
            "<bi:TAGLIST xmlns:bi='http://xml.sap.com/2005/01/bi/wad/bisp'><bi:TAG genericname='item' genericattrname='type' name='TABLE'/></bi:TAGLIST>")
        Dim lDTS As dtsIS = GenerateFrom("<m:biwadmd xmlns:m='urn:bi:wad:metadata'><m:mitems><m:it in='TABLE' ic='ITE'/></m:mitems><m:mitemdata>" & _
            "<m:id dt='ISN' in='TABLE' da='&lt;bi:item name=""TABLE_1"" type=""TABLE"" xmlns:bi=""http://xml.sap.com/2005/01/bi/wad/bisp""/&gt;'/></m:mitemdata></m:biwadmd>")
        ' The ISN item data is turned into its compact form through the tag list, which maps TABLE
        ' to the generic item tag, so the insert starts with TABLE and keeps the name TABLE_1.
        Assert.StartsWith("TABLE name=""TABLE_1""", CStr(Row(lDTS, 10811)("INITIALINSERT")))
    End Sub

End Class
