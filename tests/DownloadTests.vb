Imports com.sap.bi.et.common
Imports com.sap.bi.et.wad.WADMetadataGeneration

''' <summary>One connected download into a folder whose user settings hold a row of the user's own.</summary>
Public Class DownloadFixture
    ''' <summary>
    ''' The metadata folder the single download wrote into; each test reads its outputs from there
    ''' through Live.
    ''' </summary>
    Public ReadOnly Dir As String

    ''' <summary>
    ''' xUnit builds this fixture once for the whole DownloadTests class, so the download runs once
    ''' and every test checks its results.
    ''' </summary>
    Public Sub New()
        Connect()
        Dir = NewMetadataDir()
        ' Only this folder is created; the MimeDirectories file written next lies in the same
        ' CONFIG/USER folder and relies on it.
        Dim lUser As String = Live(Dir, "CONFIG/USER/TableStyles.xml")
        Directory.CreateDirectory(Path.GetDirectoryName(lUser))
        ' The download must keep PLAIN's class "mine" and the OWN row;
        ' UserSettingsAreMergedWithTheSystemsAndWin checks both.
        File.WriteAllText(lUser, "<DTSTableStyles><TableStyle><NAME>PLAIN</NAME><CLASS>mine</CLASS></TableStyle>" & _
                                 "<TableStyle><NAME>OWN</NAME><CLASS>own</CLASS></TableStyle></DTSTableStyles>")
        File.WriteAllText(Live(Dir, "CONFIG/USER/MimeDirectories.xml"), _
            "<DTSMimeDirectories><MimeDirectory><DIRECTORY>own\</DIRECTORY></MimeDirectory></DTSMimeDirectories>")
        ' The download runs last, after both user files exist, so it has to merge into them rather
        ' than create them.
        Call New WADMetadataGeneration().DownloadMetadata()
    End Sub

    Public Function Text(ByVal iName As String) As String
        Return File.ReadAllText(Live(Dir, iName))
    End Function
End Class

Public Class DownloadTests
    Implements IClassFixture(Of DownloadFixture)

    Private ReadOnly mD As DownloadFixture

    Public Sub New(ByVal iFixture As DownloadFixture)
        mD = iFixture
    End Sub

    <Fact>
    Public Sub PublishesEveryOutputComputedFromTheMetadata()
        ' Each assertion names one output file and a marker it must contain, so a missing or
        ' incomplete output fails here.
        Assert.Contains("name=""CHART""", mD.Text("schema/bi_explicit.xsd"))
        Assert.Contains("QUERY_VIEW", mD.Text("dialogs/DialogConfigNew.xml"))
        Assert.Contains("SET_FILTER", mD.Text("dialogs/DialogConfigCommand.xml"))
        Assert.Contains("<DIALOG item=""CHART"">", mD.Text("mditem/CHART/dialog.xml"))
        Assert.Contains("STRIPED", mD.Text("mditem/TABLE/pattern.xml"))
        Assert.Contains("BUTTON_GROUP", mD.Text("itemtree/ItemTree0.xml"))
        Assert.Contains("<CAT>BITAG</CAT>", mD.Text("CONFIG/SYSTEM/dtsIS.xml"))
        Assert.Contains("TYPE=CHART", mD.Text("snippets/snippets_txt.txt"))
        Assert.Contains("{\rtf1", mD.Text("snippets/snippets_rtf.txt"))
        Assert.Contains("<xsl:stylesheet", mD.Text("transform/rules/template2errors/TEMPLATE_VALIDATION.xsl"))
        Assert.Contains("<xsl:stylesheet", mD.Text("transform/fix/BI__CHART__VAL__1.xsl"))
        Assert.NotEmpty(mD.Text("download_report.txt"))
        Assert.Equal("20240115093000", mD.Text("timestamp.txt"))
        ' The temporary download folder under the temp path must be gone once the download
        ' returns.
        Assert.False(Directory.Exists(Path.GetTempPath() & "bw/tmpDOWNLOAD"))
    End Sub

    <Fact>
    Public Sub TagListMapsKeywordsItemsCommandsAndParameters()
        Dim lDoc As New XmlDocument
        lDoc.Load(Live(mD.Dir, "schema/taglist.xml"))
        ' Each direct child becomes "localname:genericname:name"; a missing genericname leaves the
        ' middle empty, as in METATAG::data_provider.
        Dim lTags = lDoc.DocumentElement.ChildNodes.Cast(Of XmlElement).Select( _
            Function(e) e.LocalName & ":" & e.GetAttribute("genericname") & ":" & e.GetAttribute("name")).ToList()
        Assert.Contains("METATAG::data_provider", lTags)
        Assert.Contains("TAG:data_provider:QUERY_VIEW", lTags)
        Assert.Contains("TAG:item:CHART", lTags)
        Assert.Contains("TAG:command:SET_FILTER", lTags)
        Assert.Contains("TAG:param:WIDTH", lTags)
        Assert.DoesNotContain(lTags, Function(t) t.EndsWith("ITEM_LINK"))
    End Sub

    <Fact>
    Public Sub ItemDataFilesAreNamedAfterNamespaceItemTypeAndNumber()
        ' File names join BI, the item, a code and a suffix with double underscores, inside a
        ' folder named after the item.
        Assert.Contains("DEFAULTS", mD.Text("mditem/CHART/BI__CHART__DVA__1.xml"))
        Assert.Contains("ITEMDATA", mD.Text("mditem/TABLE/BI__TABLE__IDA__A.xml"))
    End Sub

    <Fact>
    Public Sub SnippetSizeIsClampedAndTakenFromTheMarkup()
        Dim lHtml As String = mD.Text("snippets/snippets_html.txt")
        ' The HTML flavour carries each preview image with the size worked out for it: 1000 by 250
        ' for TABLE, 300 by 200 for CHART.
        Assert.Contains("TABLE.gif"" width=""1000"" height=""250""", lHtml)
        Assert.Contains("CHART.gif"" width=""300"" height=""200""", lHtml)
    End Sub

    <Fact>
    Public Sub ValidationTemplateHoldsEachValRuleAfterItsMarker()
        Dim lTemplate As String = mD.Text("validation/VALIDATION_TEMPLATE.xml")
        ' Each rule must follow its own marker comment directly, and the INSERTHERE marker must no
        ' longer appear.
        Assert.Contains("<!-- BI:CHART 1 --><xsl:template match=""bi:CHART", lTemplate)
        Assert.Contains("<!-- BI:TABLE 1 --><xsl:template match=""bi:TABLE", lTemplate)
        Assert.DoesNotContain("INSERTHERE", lTemplate)
        Assert.Contains("A chart needs a name", mD.Text("validation/VALIDATION_TEMPLATE.xmlt"))
    End Sub

    <Fact>
    Public Sub UserSettingsAreMergedWithTheSystemsAndWin()
        Dim lStyles As New DataSet
        lStyles.ReadXml(Live(mD.Dir, "CONFIG/USER/TableStyles.xml"))
        ' Rows become a NAME-to-CLASS map; ToDictionary throws if the merge left two rows with one
        ' NAME.
        Dim lClass = lStyles.Tables(0).Rows.Cast(Of DataRow).ToDictionary(Function(r) CStr(r("NAME")), Function(r) CStr(r("CLASS")))
        ' The user's class wins for PLAIN, OWN stays, and STRIPED arrives from the system.
        Assert.Equal("mine", lClass("PLAIN"))
        Assert.Equal("own", lClass("OWN"))
        Assert.Equal("tableStriped", lClass("STRIPED"))
        Dim lMimes As String = File.ReadAllText(Live(mD.Dir, "CONFIG/USER/MimeDirectories.xml"))
        ' Mime folders merge too: the system's preview folder joins the user's own one.
        Assert.Contains("mime\preview\", lMimes)
        Assert.Contains("own\", lMimes)
    End Sub

End Class
