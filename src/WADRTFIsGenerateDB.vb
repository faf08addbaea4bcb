' Builds the intellisense dataset (dtsIS) for the web template editor from a metadata XML document
' and can save it to a file. GenerateIntellisenseDTS first loads a base set of rows from a file,
' then calls MakeFullSnippet to fill the shared sFullSnippets document. It then walks the m:params
' and m:mitems nodes section by section, adding ISINSERTS rows and, for value helps, HEADMATCH
' rows. Each section numbers its rows from its own ID base constant, and the ObtainInitialInsert
' helpers read their snippets from sFullSnippets, so MakeFullSnippet must run before them. A
' shared Progress event reports each phase, and while error tracing is on, duplicate row IDs are
' logged.
Imports System.Xml
Imports System.IO

Imports com.sap.bi.et.wad.wadconst
Imports com.sap.bi.et.common.BExXMLServices
Imports com.sap.bi.et.wad.RTFIntellisense

Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl

Public Class WADRTFIsGenerateDB
    ''' <summary>
    ''' Progress is reported once every 20 items inside the longer loops, using a modulo test on a
    ''' running counter.
    ''' </summary>
    Const cCNTStep As Integer = 20
    ''' <summary>
    ''' ID bases for the generated sections. Each loop sets Indx to a base and increments it before
    ''' adding a row, so the first row gets base+1. A section must stay below the next base:
    ''' parameter names, for example, may use IDs 411 to 2810, so more than 2400 parameters would
    ''' run into the list value-help range.
    ''' </summary>
    Const cBIPARNAME As Integer = 410
    Const cPARVHLI As Integer = 2810
    Const cPARVHOD As Integer = 4510
    Const cBIPTAG As Integer = 5000
    Const cBITAG As Integer = 10810
    Const cBITYPE As Integer = 12210
    Const cBITAGEND_IT As Integer = 13010

    ''' <summary>
    ''' The BIITAG range starts at 15201 and stays unique only up to 2599 items before reaching the
    ''' BICTAG base.
    ''' </summary>
    Const cBIITAG As Integer = 15200
    Const cBICTAG As Integer = 17800
    Const cPARVHBOOL As Integer = 19010

    ''' <summary>
    ''' The first argument is a running step number. The second argument is Nothing in every call
    ''' here, and the third carries the phase text, sometimes with an "n of m" count.
    ''' </summary>
    Public Shared Event Progress(ByVal iNr As Integer, ByVal iTaskStr As String, ByVal iSubTaskString As String)
    ''' <summary>
    ''' Shared across calls. It is reset and rebuilt on each generation run and read by both
    ''' ObtainInitialInsert functions.
    ''' </summary>
    Private Shared sFullSnippets As BExXMLDoc
    ''' <summary>
    ''' Any dataset passed in through eDTSIS is replaced by a new one. If iDestFileFN is Nothing,
    ''' the result is only returned, not written.
    ''' </summary>
    Public Shared Sub GenerateIntellisenseDTS(ByVal iMDNew As BExXMLDoc, ByVal iTempDownloadPathPrefix As String, ByVal iDestFileFN As String, Optional ByRef eDTSIS As dtsIS = Nothing)

        Dim tReferenceMDNode As XmlNode = iMDNew.DocumentElement
        eDTSIS = New dtsIS()

        ' When this setting is on, every hidden check below is skipped and hidden groups and types
        ' get rows too.
        Dim lUnhideHidden As Boolean = (PubSettings.AppSettings.UnhideHidden)
        Try
            With eDTSIS
                .BeginInit()
                .ISINSERTS.BeginLoadData()
                ' Loads the prebuilt rows from the file resolved under the download prefix. The
                ' generated rows are added on top of these.
                .ReadXml(BExFileServices.ResolveFilename(iTempDownloadPathPrefix & BExFileServices.StripBWURN(Resources.DTSISHandcrafted)))
                .ISINSERTS.BeginLoadData()

                Dim NodeList As Xml.XmlNodeList
                Dim Node As XmlElement
                Dim Indx As Integer
                Dim Attribute As String
                Dim cTaskCounter As Integer = 0
                ' Every phase adds 1 before it raises its event, so the first reported value is
                ' 36.
                Dim totalProgress As Integer = 35

                sFullSnippets = Nothing

                ' Must come before the loops, because ObtainInitialInsertParameter and
                ' ObtainInitialInsertMDItem query the document this call stores.
                MakeFullSnippet(iMDNew, iTempDownloadPathPrefix)

                totalProgress += 1
                Dim tTaskStr As String = "Generating Parameter Names"
                RaiseEvent Progress(totalProgress, Nothing, tTaskStr)

                NodeList = tReferenceMDNode.SelectNodes("./m:params/m:pa", BINamespaceManager.xmlnsmgr)

                ' Indx is incremented for every node, hidden or not. The filter only skips the
                ' row, so IDs stay the same whether UnhideHidden is on or off.
                Indx = cBIPARNAME
                For Each Node In NodeList
                    Attribute = Node.GetAttribute("pn")
                    Indx += 1
                    Dim tCaption As String = Node.GetAttribute("ca")

                    If lUnhideHidden OrElse (Not CheckIfHiddenGroup(Node) AndAlso Not CheckIfHiddenType(Node)) Then
                        ' For pn="FOO" and ca="Foo text", the display text is "FOO Foo text" and
                        ' the match text is FOO followed by a double quote.
                        .ISINSERTS.AddISINSERTSRow("BIPARNAME", Attribute & " " & tCaption, Attribute, Attribute, Indx, 0, String.Empty, 0, String.Empty, Attribute & """", _
                        "[a-zA-Z0-9_?]*""", String.Empty)
                    End If
                Next

                totalProgress += 1
                tTaskStr = "Generating Initial Parameter Values"
                RaiseEvent Progress(totalProgress, Nothing, tTaskStr)
                NodeList = tReferenceMDNode.SelectNodes("./m:params/m:pa", BINamespaceManager.xmlnsmgr)

                Indx = cBIPTAG
                For Each Node In NodeList
                    Attribute = Node.GetAttribute("pn")
                    Indx += 1
                    cTaskCounter += 1
                    If cTaskCounter Mod cCNTStep = 0 Then
                        totalProgress += 1
                        RaiseEvent Progress(totalProgress, Nothing, tTaskStr & ": " & cTaskCounter.ToString & " of " & NodeList.Count.ToString)
                    End If

                    Dim tParamCaption As String = Node.GetAttribute("ca")

                    LOG.Push(" NOW: " & Indx.ToString & " " & Attribute)
                    ' The returned snippet has its leading "<bi:" already removed, for example
                    ' `FOO value="" />`.
                    Dim initialinsert As String = ObtainInitialInsertParameter(Attribute, iTempDownloadPathPrefix)
                    Dim cursorpos As Integer = 0
                    Dim mv As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(initialinsert, "value=\""")
                    If mv.Success Then
                        ' This places the cursor just after the opening quote of value. In `FOO
                        ' value="" />` the match is at index 4, and 4 plus 7 gives 11, which is
                        ' between the two quotes. If there is no value attribute, the cursor stays
                        ' at 0.
                        cursorpos = mv.Index + "value=""".Length
                    End If

                    If lUnhideHidden OrElse (Not CheckIfHiddenGroup(Node) AndAlso Not CheckIfHiddenType(Node)) Then
                        .ISINSERTS.AddISINSERTSRow("BIPTAG", "<bi:" & Attribute & " " & tParamCaption, Attribute, Attribute, Indx, 0, initialinsert, cursorpos, String.Empty, _
                        Attribute & " ", "[A-Z0-9_]+\s", "[a-zA-Z0-9_]*\s+[a-z]+=[^&gt;]*&gt;")


                    End If
                Next

                totalProgress += 1
                tTaskStr = "Generating Web Items and Commands"
                RaiseEvent Progress(totalProgress, Nothing, tTaskStr)

                ' Both ITE and CMD items get a BITYPE row, numbered from 12211.
                NodeList = tReferenceMDNode.SelectNodes("./m:mitems/m:it[@ic='ITE' or @ic ='CMD']", BINamespaceManager.xmlnsmgr)

                Indx = cBITYPE
                For Each Node In NodeList
                    Indx += 1
                    Attribute = Node.GetAttribute("in")

                    If lUnhideHidden OrElse (Not CheckIfHiddenGroup(Node) AndAlso Not CheckIfHiddenType(Node)) Then
                        .ISINSERTS.AddISINSERTSRow("BITYPE", Attribute, Attribute, Attribute, indx, 0, String.Empty, 0, String.Empty, Attribute & """", "[a-zA-Z0-9_]*""", String.Empty)
                    End If
                Next

                totalProgress += 1
                tTaskStr = "Generating Initial Web Items and Commands Values"
                RaiseEvent Progress(totalProgress, Nothing, tTaskStr)

                NodeList = tReferenceMDNode.SelectNodes("./m:mitems/m:it[@ic='ITE']", BINamespaceManager.xmlnsmgr)

                Indx = cBITAG
                For Each Node In NodeList
                    Indx += 1
                    Attribute = Node.GetAttribute("in")

                    ' Looks up the mitemdata entry with dt='ISN' for this item. If one exists, its
                    ' "da" attribute becomes the insert text.
                    Dim Id As XmlElement = tReferenceMDNode.SelectSingleNode("./m:mitemdata/m:id[@in='" & Attribute & "' and @dt='ISN']", BINamespaceManager.xmlnsmgr)

                    Dim innerstring As String = ""
                    If Id IsNot Nothing Then
                        innerstring = Id.GetAttribute("da")

                        Try
                            ' Leading whitespace is removed so that the "<bi:" prefix test below
                            ' can match.
                            While innerstring <> String.Empty AndAlso Char.IsWhiteSpace(innerstring(0))
                                innerstring = innerstring.Substring(1)
                            End While

                            Dim dowriteout As New BExXMLDoc()
                            dowriteout.LoadXml(innerstring)
                            Dim params As BExXSLTArgumentList = New BExXSLTArgumentList()
                            params.AddFileParam("TAGLISTFILE", Resources.TagListFile.TagListFileLocation)
                            'require a terminating '/' (short tag notation) for all no-close-Mitems !
                            dowriteout.TransformInplaceByRule(rules.Generic2Compact.Rule, params)
                            innerstring = dowriteout.OuterXml()

                            ' Serialization adds the bi namespace declaration to the root tag, and
                            ' it is removed here so the inserted text stays a bare tag.
                            innerstring = innerstring.Replace("xmlns:bi=""http://xml.sap.com/2005/01/bi/wad/bisp""", "")
                        Catch ex As Exception
                            ' Any parse or transform error is logged only. innerstring keeps
                            ' whatever value it had when the error happened and is still used
                            ' below.
                            Log.Trace.Exception(ex)
                        End Try

                        If innerstring.StartsWith("<bi:") Then
                            ' Drops the four characters "<bi:", because the user has already typed
                            ' them when this insert applies.
                            innerstring = innerstring.Substring(4)
                        End If
                    Else
                        ' The default insert when no ISN entry exists. It carries the ?? marker
                        ' that the next step turns into a cursor position.
                        innerstring = Attribute & " name=""??"" />"
                    End If

                    Dim cursorpos As Integer = 0
                    Dim mv As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(innerstring, "name=\""(\?\?)\""")
                    If mv.Success Then
                        ' For `CHART name="??" />`, group 1 starts at index 12. The ?? is then
                        ' removed, giving `CHART name="" />`, with the cursor left between the
                        ' quotes.
                        cursorpos = mv.Groups(1).Index
                        innerstring = System.Text.RegularExpressions.Regex.Replace(innerstring, "name=\""(\?\?)\""", String.Format("name=""{0}""", String.Empty))
                    Else
                        ' If there is no ?? marker, the cursor goes right after the first name="
                        ' instead. If there is no name attribute either, it stays at 0.
                        mv = System.Text.RegularExpressions.Regex.Match(innerstring, "name=\""")
                        If mv.Success Then
                            cursorpos = mv.Index + "name=""".Length
                        End If
                    End If


                    If lUnhideHidden OrElse (Not CheckIfHiddenGroup(Node) AndAlso Not CheckIfHiddenType(Node)) Then
                        .ISINSERTS.AddISINSERTSRow("BITAG", "<bi:" & Attribute, Attribute, Attribute, indx, 0, innerstring, cursorpos, String.Empty, _
                        Attribute & """", String.Empty, "[a-zA-Z0-9_]*\s+[a-z]+=[^&gt;]*&gt;")
                    End If
                Next

                totalProgress += 1
                tTaskStr = "Generating Web Items and Parameters Groups"
                RaiseEvent Progress(totalProgress, Nothing, tTaskStr)

                ' The closing-tag rows for ITE, CMD and DP items, KYW items and all parameters
                ' share one running Indx starting at 13011. Together they must fit below 15200.
                NodeList = tReferenceMDNode.SelectNodes("./m:mitems/m:it[@ic='ITE' or @ic='CMD' or @ic='DP']", BINamespaceManager.xmlnsmgr)
                Indx = cBITAGEND_IT
                For Each Node In NodeList
                    Indx += 1
                    Attribute = Node.GetAttribute("in")
                    Dim displayy As String = Attribute & ">"
                    Dim posy As Integer = 0

                    If lUnhideHidden OrElse (Not CheckIfHiddenGroup(Node) AndAlso Not CheckIfHiddenType(Node)) Then
                        .ISINSERTS.AddISINSERTSRow("BITAGEND", "</bi:" & Attribute & ">", Attribute, Attribute, Indx, 0, displayy, posy, String.Empty, _
                        Attribute & ">", "[a-zA-Z0-9_]*>", "[a-zA-Z0-9_]*>")
                    End If
                Next


                Log.Push("End of BITAGEND-MItems: " & cBITAGEND_IT.ToString & "-" & Indx.ToString)
                NodeList = tReferenceMDNode.SelectNodes("./m:mitems/m:it[@ic='KYW']", BINamespaceManager.xmlnsmgr)
                For Each Node In NodeList
                    Indx += 1
                    ' Keyword names are lower-cased before use, while item and parameter names
                    ' keep their case.
                    Attribute = Node.GetAttribute("in").ToLower
                    Dim displayy As String = Attribute & ">"
                    Dim posy As Integer = 0

                    If lUnhideHidden OrElse (Not CheckIfHiddenGroup(Node) AndAlso Not CheckIfHiddenType(Node)) Then
                        .ISINSERTS.AddISINSERTSRow("BITAGEND", "</bi:" & Attribute & ">", Attribute, Attribute, Indx, 0, displayy, posy, String.Empty, _
                                                          Attribute & ">", "[a-zA-Z0-9_]*>", "[a-zA-Z0-9_]*>")
                    End If

                Next

                ' Parameters get closing-tag rows here, in the same BITAGEND category as the
                ' items.
                NodeList = tReferenceMDNode.SelectNodes("./m:params/m:pa", BINamespaceManager.xmlnsmgr)
                For Each Node In NodeList
                    Indx += 1
                    Attribute = Node.GetAttribute("pn")
                    Dim displayy As String = Attribute & ">"
                    Dim posy As Integer = 0

                    If lUnhideHidden OrElse (Not CheckIfHiddenGroup(Node) AndAlso Not CheckIfHiddenType(Node)) Then
                        .ISINSERTS.AddISINSERTSRow("BITAGEND", "</bi:" & Attribute & ">", Attribute, Attribute, Indx, 0, displayy, posy, String.Empty, _
                                                           Attribute & ">", "[a-zA-Z0-9_]*>", "[a-zA-Z0-9_]*>")
                    End If

                Next
                Log.Push("End of BITAGEND-KeyWords: " & cBITAGEND_IT.ToString & "-" & Indx.ToString)

                totalProgress += 1
                tTaskStr = "Generating Initial Snippets"
                RaiseEvent Progress(totalProgress, Nothing, tTaskStr)

                Log.Push("End of Items : " & Indx.ToString)
                NodeList = tReferenceMDNode.SelectNodes("./m:mitems/m:it[@ic='ITE']", BINamespaceManager.xmlnsmgr)

                ' Builds the full snippet rows for ITE items. cTaskCounter is reset so the "n of
                ' m" progress count starts again for this phase.
                Indx = cBIITAG
                cTaskCounter = 0

                For Each Node In NodeList
                    Indx += 1
                    cTaskCounter += 1
                    If cTaskCounter Mod cCNTStep = 0 Then
                        totalProgress += 1
                        RaiseEvent Progress(totalProgress, Nothing, tTaskStr & ": " & cTaskCounter.ToString & " of " & NodeList.Count.ToString)
                    End If
                    Attribute = Node.GetAttribute("in")
                    Dim cursorpos As Integer = 0
                    Dim initialinsert As String = ObtainInitialInsertMDItem(Attribute, iTempDownloadPathPrefix)
                    ' Same ?? handling as the BITAG section. The cursor goes to where the marker
                    ' was, and the marker itself is removed.
                    Dim mvitem As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(initialinsert, "name=""(\?\?)""")
                    If mvitem.Success Then
                        cursorpos = mvitem.Groups(1).Index
                        initialinsert = System.Text.RegularExpressions.Regex.Replace(initialinsert, "name=""(\?\?)""", String.Format("name=""{0}""", String.Empty))
                    End If

                    If lUnhideHidden OrElse (Not CheckIfHiddenGroup(Node) AndAlso Not CheckIfHiddenType(Node)) Then
                        .ISINSERTS.AddISINSERTSRow("BIITAG", "<bi:" & Attribute, Attribute, Attribute, Indx, 0, initialinsert, cursorpos, String.Empty, _
                        Attribute, String.Empty, "[a-zA-Z0-9_]*\s+[a-z]+=[^&gt;]*&gt;")

                    End If

                Next
                Log.Push("End of BII : " & cBIITAG.ToString & "-" & Indx.ToString)

                totalProgress += 1
                tTaskStr = "Generating Commands Settings"
                RaiseEvent Progress(totalProgress, Nothing, tTaskStr)

                NodeList = tReferenceMDNode.SelectNodes("./m:mitems/m:it[@ic='CMD']", BINamespaceManager.xmlnsmgr)
                Indx = cBICTAG
                cTaskCounter = 0

                For Each Node In NodeList
                    Indx += 1

                    cTaskCounter += 1
                    If cTaskCounter Mod cCNTStep = 0 Then
                        totalProgress += 1
                        RaiseEvent Progress(totalProgress, Nothing, tTaskStr & ": " & cTaskCounter.ToString & " of " & NodeList.Count.ToString)
                    End If

                    Attribute = Node.GetAttribute("in")
                    Dim cursorpos As Integer = 0
                    ' With class "CMD", the fallback insert has no name attribute, for example
                    ' `SETX></bi:SETX>`.
                    Dim initialinsert As String = ObtainInitialInsertMDItem(Attribute, iTempDownloadPathPrefix, "CMD")
                    Dim mvitem As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(initialinsert, ">")
                    If mvitem.Success Then
                        ' The cursor is placed at the first ">" of the insert. In
                        ' `SETX></bi:SETX>` that is index 4, just before the end of the opening
                        ' tag.
                        cursorpos = mvitem.Index
                    End If
                    If lUnhideHidden OrElse (Not CheckIfHiddenGroup(Node) AndAlso Not CheckIfHiddenType(Node)) Then
                        .ISINSERTS.AddISINSERTSRow("BICTAG", "<bi:" & Attribute, Attribute, Attribute, Indx, 0, initialinsert, cursorpos, String.Empty, _
                        Attribute, String.Empty, "[a-zA-Z0-9_]*\s+[a-z]+=[^&gt;]*&gt;")
                    End If

                Next
                Log.Push("End of BIC : " & cBICTAG.ToString & "-" & Indx.ToString)

                totalProgress += 1
                tTaskStr = "Initializing Value Helps"
                RaiseEvent Progress(totalProgress, Nothing, tTaskStr)
                ' Handles parameters with a fixed value list (f4='LI'). Indx is not reset per
                ' parameter, so all list values of all such parameters share the IDs from 2811 up
                ' to 4510.
                NodeList = tReferenceMDNode.SelectNodes("./m:params/m:pa[@f4='LI']", BINamespaceManager.xmlnsmgr)
                Indx = cPARVHLI

                Dim tPName, tParameterCaption As String

                For Each Node In NodeList

                    tPName = Node.GetAttribute("pn")
                    Dim tListOfPvs As Xml.XmlNodeList = Node.SelectNodes("./m:pvs/m:pv", BINamespaceManager.xmlnsmgr)

                    ' Parameters with no m:pv children add nothing at all, not even a HEADMATCH
                    ' row.
                    If tListOfPvs IsNot Nothing AndAlso tListOfPvs.Count > 0 Then

                        For Each PVvkca As xml.xmlElement In tListOfPvs
                            Dim tPvvk As String = PVvkca.GetAttribute("vk")
                            tParameterCaption = PVvkca.GetAttribute("ca")
                            Indx = Indx + 1
                            If lUnhideHidden OrElse (Not CheckIfHiddenGroup(Node) AndAlso Not CheckIfHiddenType(Node)) Then
                                ' Each value gets its own row in the category "BI__" plus the
                                ' parameter name. That category is what links these rows to the
                                ' HEADMATCH row added below.
                                .ISINSERTS.AddISINSERTSRow("BI__" + tPName, tPvvk & " " & tParameterCaption, tPvvk, tPvvk, Indx, 0, tPvvk, 0, String.Empty, _
                                                           tPvvk & """", "[a-zA-Z0-9_]*""", "[a-zA-Z0-9_]*""")
                            End If
                        Next

                        Dim tHeadString As String = "<bi:" & tPName & " value="""
                        If lUnhideHidden OrElse (Not CheckIfHiddenGroup(Node) AndAlso Not CheckIfHiddenType(Node)) Then
                            ' The HEADMATCH row reuses the Indx of the parameter's last value row,
                            ' since it sits in a different table. For pn="X" with three values
                            ' starting from 2810, the value rows are 2811 to 2813 and the
                            ' HEADMATCH ID is 2813. The head string is `<bi:X value="`, and its
                            ' length is passed along with it.
                            .HEADMATCH.AddHEADMATCHRow(Indx, tHeadString, "BI__" + tPName, tHeadString.Length, 0, 0)
                        End If
                    End If
                Next

                Log.Push("End of BIC : " & cPARVHLI.ToString & "-" & Indx.ToString)

                ' Boolean parameters always get exactly two rows: a blank value for false and "X"
                ' for true. That uses two IDs per parameter from 19011 upward.
                NodeList = tReferenceMDNode.SelectNodes("./m:params/m:pa[@pt='BOOL']", BINamespaceManager.xmlnsmgr)
                Indx = cPARVHBOOL
                For Each Node In NodeList

                    tPName = Node.GetAttribute("pn")
                    ' A single space stands for the false value, so its display text is the space,
                    ' a separator space and "(False/Off)".
                    Dim tPvvk As String = " "
                    tParameterCaption = "(False/Off)"

                    Indx = Indx + 1
                    If lUnhideHidden OrElse (Not CheckIfHiddenGroup(Node) AndAlso Not CheckIfHiddenType(Node)) Then
                        .ISINSERTS.AddISINSERTSRow("BI__" + tPName, tPvvk & " " & tParameterCaption, tPvvk, tPvvk, Indx, 0, tPvvk, 0, String.Empty, _
                                                   tPvvk & """", "[a-zA-Z0-9_]*""", "[a-zA-Z0-9_]*""")
                    End If
                    tPvvk = "X"
                    tParameterCaption = "(True)"

                    Indx = Indx + 1
                    If lUnhideHidden OrElse (Not CheckIfHiddenGroup(Node) AndAlso Not CheckIfHiddenType(Node)) Then
                        .ISINSERTS.AddISINSERTSRow("BI__" + tPName, tPvvk & " " & tParameterCaption, tPvvk, tPvvk, Indx, 0, tPvvk, 0, String.Empty, _
                                                   tPvvk & """", "[a-zA-Z0-9_]*""", "[a-zA-Z0-9_]*""")
                    End If

                    Dim tHeadString As String = "<bi:" & tPName & " value="""
                    If lUnhideHidden OrElse (Not CheckIfHiddenGroup(Node) AndAlso Not CheckIfHiddenType(Node)) Then
                        .HEADMATCH.AddHEADMATCHRow(Indx, tHeadString, "BI__" + tPName, tHeadString.Length, 0, 0)
                    End If
                Next
                Log.Push("End of PARVHBOOL: " & cPARVHBOOL.ToString & "-" & Indx.ToString)

                NodeList = tReferenceMDNode.SelectNodes("./m:params/m:pa[@f4='OD']", BINamespaceManager.xmlnsmgr)
                Indx = cPARVHOD
                Dim DatasourceName As String

                For Each Node In NodeList

                    tPName = Node.GetAttribute("pn")
                    tParameterCaption = Node.GetAttribute("ca") 'plus, for each pvvk we have a caption
                    DatasourceName = Node.GetAttribute("od")
                    LOG.Debug.Assert(DatasourceName <> String.Empty, " Parameter with F4TYPE='OD' has type unspecified ! " & tPName, "")

                    Indx = Indx + 1
                    ' The template keeps $1 and $2 as placeholders instead of concrete value and
                    ' text.
                    Dim tDisplaytextTemplate As String = tPName & """ value=""$1"" text=""$2""/>"
                    'For each od ds an own cat, to later display real ds name in caption
                    If lUnhideHidden OrElse (Not CheckIfHiddenGroup(Node) AndAlso Not CheckIfHiddenType(Node)) Then
                        .ISINSERTS.AddISINSERTSRow("BI__" + tPName, tParameterCaption & "...", "biwad://OD:" & DatasourceName, "ABC", indx, 0, tDisplaytextTemplate, 0, _
                                                   String.Empty, tPName & "...", "[a-zA-Z0-9_]*""", "[a-zA-Z0-9_]*""")
                    End If

                    Dim tHeadString As String = "<bi:" & tPName & " value="""
                    If lUnhideHidden OrElse (Not CheckIfHiddenGroup(Node) AndAlso Not CheckIfHiddenType(Node)) Then
                        .HEADMATCH.AddHEADMATCHRow(Indx, tHeadString, "BI__" + tPName, tHeadString.Length, 0, 0)
                    End If
                Next
                Log.Push("End of PARVHOD: " & cPARVHOD.ToString & "-" & Indx.ToString)

                ' A check that runs only while error tracing is on. It covers ISINSERTS IDs only,
                ' and each duplicate is logged with the text of both colliding rows.
                If BExTrace.TrcApp.TraceError Then
                    Dim CheckHash As Hashtable = New Hashtable()
                    For Each rRow As dtsIS.ISINSERTSRow In .ISINSERTS.Rows
                        Dim tTraceString = "CAT=" & rRow.CAT & vbNewLine
                        If rRow.IsINITIALINSERTNull Then
                            tTraceString &= " INITIALINSERT=(null)"
                            Log.Push("Initial Insert null!? " & tTraceString & rRow.DISPLAYTEXT)
                        Else
                            tTraceString &= " INITIALINSERT=" & rRow.INITIALINSERT
                        End If
                        If CheckHash.ContainsKey(rRow.ID) Then
                            Log.Push("ID Collision:" & vbNewLine & "(A)" & tTraceString & vbNewLine & "(B):" & CheckHash.Item(rRow.ID))
                            Log.Debug.Assert(False, "Index collision = (A)" & tTraceString & vbNewLine & "(B):" & CheckHash.Item(rRow.ID), "")
                        Else
                            CheckHash.Add(rRow.ID, tTraceString)
                        End If
                    Next

                End If

                ' Constraints are suspended between BeginLoadData and EndLoadData. A duplicate ID
                ' in ISINSERTS therefore usually shows up here as the ConstraintException handled
                ' below.
                .ISINSERTS.EndLoadData()
                .EndInit()

            End With
        Catch ConstraintExc As ConstraintException
            ' Only ConstraintException is caught here. Any other exception leaves the method, and
            ' the file write below is then skipped.
            Log.Debug.Exception("$Constraint failed in Intellisense generation (CHECK ID Exhaustion! fix in Metadatageneration) ", ConstraintExc)
            Log.Push("MD:" & tReferenceMDNode.OuterXml)
            Message.MsgBox("FATAL 677: A Fatal Constraint violation occurred when attempting to read the ISDTS, likely cause is: ID Space exhausted. " & vbCrLf & _
                           "Presumably you have been defining/altering custom Items and Parameters." & vbCrLf & _
                           " Please contact SAP supplying a full trace file" & vbCrLf & _
                           " As a temporary workaround, you have to remove some parameters/items", MsgBoxStyle.Critical, "Fatal 677")
        End Try

        ' After a constraint failure, control falls through to this point and the dataset is still
        ' written.
        If iDestFileFN IsNot Nothing Then
            Try
                eDTSIS.WriteXml(iDestFileFN)
            Catch Exc As Exception
                ' A failed write is logged and not passed on to the caller.
                Log.Debug.Exception("Writing IntellisenseDB to " & iDestFileFN & " failed ", Exc)
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Runs the item and parameter snippet rule over the whole metadata document, with both names
    ''' set to FULL and compact output. The result replaces sFullSnippets.
    ''' </summary>
    Private Shared Sub MakeFullSnippet(ByVal iMDDoc As BExXMLDoc, ByVal iRootPRefix As String)
        Dim params As BExXSLTArgumentList = New BExXSLTArgumentList()
        params.AddParam("MDITEMNAME", "FULL")
        params.AddParam("PARAMNAME", "FULL")
        params.AddParam("COMPACT", "true")
        sFullSnippets = iMDDoc.TransformByRule(iRootPrefix & BExFileServices.StripBWURN(rules.RSWADMD2ItemParameterSnippet.Rule), params)
    End Sub


    Private Shared Function CheckIfHiddenGroup(ByVal iNode As XmlElement) As Boolean
        ' Any "gr" value that contains HIDDEN anywhere counts. A missing attribute reads as an
        ' empty string, which gives False.
        If iNode.GetAttribute("gr").IndexOf("HIDDEN") <> -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Shared Function CheckIfHiddenType(ByVal iNode As XmlElement) As Boolean
        ' Unlike the group test, this one needs "pt" to equal HIDDEN exactly, and the comparison
        ' is case-sensitive.
        Dim type = iNode.GetAttribute("pt")
        If type = "HIDDEN" OrElse type.Equals("HIDDEN") Then
            ' is a hidden type for anim
            Return True

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Serializes a node as indented XML with two-space steps. The namespace declaration of the bi
    ''' prefix is removed unless iNamespace is True. iIndent is only checked to be 0 and has no
    ''' other effect.
    ''' </summary>
    Private Shared Function NiceNodeFragmentString(ByVal iNode As XmlNode, ByVal iIndent As Integer, Optional ByVal iNamespace As Boolean = False) As String


        Log.Debug.Assert(iIndent = 0, "No information provided", "")


        Dim sw As New StringWriter
        Dim xw As New XmlTextWriter(sw)
        xw.Indentation = 2
        xw.Namespaces = True
        xw.Formatting = Formatting.Indented

        iNode.WriteTo(xw)

        ' The writer is flushed before the buffer is read, so no buffered text is missing from the
        ' result.
        xw.Flush()
        Dim sTmp = sw.GetStringBuilder().ToString()
        xw.Close()
        If Not iNamespace Then
            sTmp = sTmp.Replace("xmlns:bi=""http://xml.sap.com/2005/01/bi/wad/bisp""", "")
        End If
        Return sTmp
    End Function

    Private Shared Function ObtainInitialInsertParameter(ByVal iParamname As String, ByVal iRootPrefix As String) As String


        ' Finds the INITIALCONTENT element anywhere in the snippet document whose name equals the
        ' parameter name. It needs sFullSnippets to have been built by MakeFullSnippet.
        Dim Node As xmlElement = DirectCast(sFullSnippets.SelectSingleNode("//bi:INITIALCONTENT[@name='" + iParamname + "']", BINamespaceManager.xmlnsmgr), XmlElement)
        ' Content with four characters or fewer of inner XML counts as empty. Only the first child
        ' is serialized, and its first four characters, expected to be "<bi:", are removed.
        If Node IsNot Nothing AndAlso Node.InnerXml.Length > 4 Then
            Dim xstr As String = NiceNodeFragmentString(Node.FirstChild, 0)
            Return xstr.Substring(4) 'remove '<bi:' from start of parameter option
        Else
            ' For iParamname "FOO", this fallback returns `FOO value="" />`, which the caller then
            ' scans to place the cursor between the quotes.
            Return iParamname + " value=""""" + " />"
        End If


    End Function

    Private Shared Function ObtainInitialInsertMDItem(ByVal iMDItemname As String, ByVal iRootPrefix As String, Optional ByVal iMDItemClass As String = "ITE") As String


        ' Uses the same lookup and prefix removal as ObtainInitialInsertParameter, but falls back
        ' to the item's ISN metadata before falling back to a built-in default.
        Dim Node As xmlElement = DirectCast(sFullSnippets.SelectSingleNode("//bi:INITIALCONTENT[@name='" + iMDItemname + "']", BINamespaceManager.xmlnsmgr), XmlElement)
        If Node IsNot Nothing AndAlso Node.InnerXml.Length > 4 Then
            Dim xstr As String = NiceNodeFragmentString(Node.FirstChild, 0)
            Return xstr.Substring(4) 'remove '<bi:' from start of item
        Else
            Dim md As WADcMetadata.MItemDataEntry = WADcMetadata.getItemData(iMDItemname, "ISN")

            Dim r As String
            If md IsNot Nothing Then
                r = md.Data
                ' Leading whitespace is removed before the prefix test, the same way the BITAG
                ' section does it.
                While r <> String.Empty AndAlso Char.IsWhiteSpace(r(0))
                    r = r.Substring(1)
                End While
                If r.StartsWith("<bi:") Then
                    r = r.Substring(4)
                End If
            Else
                ' The ITE default and any unknown class get a name="??" marker for the caller to
                ' turn into a cursor position. The CMD default has no attributes.
                Select Case iMDItemClass
                    Case "ITE"
                        r = iMDItemname & " name=""??"">" & "</bi:" & iMDItemname & ">"
                    Case "CMD"
                        r = iMDItemname & ">" & "</bi:" & iMDItemname & ">"
                    Case Else
                        r = iMDItemname & " name=""??"">" & "</bi:" & iMDItemname & ">"
                End Select
            End If

            Return r

        End If


    End Function

End Class
