' Keeps a local copy of the designer's metadata in step with the connected server and builds that
' copy when needed. AssureMetadataExistingAndCurrent also runs whenever the main connection
' becomes connected. It walks candidate folders in a fixed order, compares the stored timestamp
' and revision files with the server and the running frontend, and, for a stale but writable
' folder, shows a prompt through DownloadMetaDataToDirectory. DownloadMetadata fetches the
' metadata XML with a remote call, or reads a file when offline, and loads it into the shared
' document sMDNEWSTRINGXDOC. From it, it writes rules, translations, schema, auto-complete data,
' patterns, transforms, item trees and snippets into a temporary tree. It then stamps and merges
' that tree, synchronizes it into the live folder, resets cached resources and deletes the tree,
' reporting progress through RecordProgress and the Progress event.
Option Explicit On

Imports System.Xml
Imports System.Text.RegularExpressions
Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.common.BExFileServices
Imports com.sap.bi.et.common.BExXMLServices
Imports com.sap.bi.et.common.BExData
Imports com.sap.bi.et.common.BExDidYouKnow
Imports com.sap.bi.et.common.BExObjects
Imports com.sap.bi.et.Communication
Imports com.sap.bi.et.Communication.RSWAD
Imports com.sap.bi.et.wad.wadconst
Imports com.sap.bi.et.wad.info
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.wad.WADTokenSearch
Imports com.sap.bi.et.wad.RTFIntellisense
Imports com.sap.bi.et.wad.wadhtmlediting
Imports com.sap.bi.et.wad.WADStyleSheetServices

''' <summary>
''' Shared members serve the connection check and the folder selection, while instance members run
''' one download and raise events to whoever listens.
''' </summary>
Public Class WADMetadataGeneration

    'Attempts to create download folders in a valid directory if present.
    'Counter to keep track of the number of attempts made to create metadata folders.
    Private Shared sNoDownloadFolderAttempts As Integer = 0

    'prefix for the downloads
    Private Shared cTMPPrefix As String = "tmpDOWNLOAD\"
    Private m_LANG As String

    ''' <summary>
    ''' Position in the candidate list used by ResolveNextPossibleLocalDownloadDirectory: 1 is the
    ''' environment-variable folder, 2 to 5 are system folders and 6 yields no folder. The returns
    ''' inside AssureMetadataExistingAndCurrent's Try set it back to 0, so the next check starts
    ''' again at the first candidate.
    ''' </summary>
    Private Shared cDownloadAttempNumber As Integer = 0

    ''' <summary>
    ''' Language folder of the metadata, resolved inside the temporary download tree rather than in
    ''' the live folder.
    ''' </summary>
    Private Shared ReadOnly Property PREPLANGDIRFN() As String
        Get
            Return ResolveFilename(cTMPPrefix & StripBWURN(WADDirectories.WADMDLANG))
        End Get
    End Property
    ''' <summary>
    ''' Fixed language segment used in m_Mime_Path.
    ''' </summary>
    Private ReadOnly Property m_lang2() As String
        Get
            Return "EN"
        End Get
    End Property

    ''' <summary>
    ''' Example: if GetTempPathFN returns X, the result is X &amp; "WADMD/EN/MIMES/", written with
    ''' forward slashes. ReplaceMimepath puts this text in place of [MIMEPATH].
    ''' </summary>
    Private ReadOnly Property m_Mime_Path() As String
        Get
            Return GetTempPathFN() & "WADMD/" & m_lang2 & "/MIMES/"
        End Get
    End Property

    ''' <summary>
    ''' Root of the temporary download tree: the temp folder, then bw\, then cTMPPrefix.
    ''' DownloadMetadata deletes and recreates it when connected and removes it at the end.
    ''' </summary>
    Private Shared ReadOnly Property FEROOTDIRFN() As String
        Get
            Return GetTempPathFN() & "bw\" & cTMPPrefix
        End Get
    End Property

    ''' <summary>
    ''' Broad file classes: binary images, XML or XSL documents, and other text.
    ''' </summary>
    Private Enum EnumFileType
        Binary = 1
        XSLXML = 2
        OtherText = 3
    End Enum
    ''' <summary>
    ''' Classifies a file by extension with case-sensitive EndsWith, so "A.GIF" matches nothing.
    ''' ".xslt" needs its own check because it does not end in ".xsl". Any other ending reaches End
    ''' Function and yields the enum's default 0, which is none of the named members.
    ''' </summary>
    Private Function FileType(ByVal source As String) As EnumFileType
        If source.EndsWith(".gif") Then Return EnumFileType.Binary
        If source.EndsWith(".bmp") Then Return EnumFileType.Binary
        If source.EndsWith(".xsl") Then Return EnumFileType.XSLXML
        If source.EndsWith(".xml") Then Return EnumFileType.XSLXML
        If source.EndsWith(".txt") Then Return EnumFileType.OtherText
        If source.EndsWith(".html") Then Return EnumFileType.OtherText
        If source.EndsWith(".htm") Then Return EnumFileType.OtherText
        If source.EndsWith(".xslt") Then Return EnumFileType.XSLXML
    End Function

    '''<summary> probably no good idea to parse large texts with RegEx
    ''' but developer needs to make sure that the code in WAD works. 
    ''' </summary>
    ''' <param name="sourceFN"></param>
    ''' <remarks></remarks>
    Private Sub TranslateFileTXT(ByVal sourceFN As String)
        ' Reads the whole file, replaces each bi:text tag in memory, and writes the result back
        ' over the same file.
        Dim s As String = FileToStringFN(sourceFN)
        ' Matches a self-closing tag with REPORTNAME and KEY in that order, plus an optional
        ' double-quoted text attribute. For <bi:text REPORTNAME="R1" KEY="K1" text="Hi"/>, group 1
        ' is R1 and group 2 is text="Hi", attribute name included. Without a text attribute group
        ' 2 is empty. KEY's value is matched but not captured, so it never reaches BWTextReport.
        Dim l_regex As New System.Text.RegularExpressions.Regex( _
           "<bi:text\s+REPORTNAME=[""']([^""']*)[""']" & "\s+KEY=[""'][^""']*[""']" & "\s+(text=" & ControlChars.Quote & "[^""]*" & ControlChars.Quote & ")?/>")
        Dim l_match As System.Text.RegularExpressions.Match
        l_match = l_regex.Match(s)
        ' Each pass searches again from the start of the string, so the loop ends only when no
        ' matching tag remains anywhere in the text.
        Do
            l_match = l_regex.Match(s)
            If l_match.Success Then
                Dim reportname As String = l_match.Groups(1).Value
                Dim textreport As String = l_match.Groups(2).Value
                Dim result As String = BExTextPool.BWTextReport(reportname, textreport)
                ' Splices the report text in place of the whole tag. Example: a tag at index 10
                ' with length 40 gives characters 0 to 9, then result, then the text from index 50
                ' on.
                s = s.Substring(0, l_match.Index) & result & s.Substring(l_match.Index + l_match.Length)
                l_match = l_regex.Match(s, l_match.Index + result.Length)
            End If
        Loop While l_match.Success
        StringToFileFN(sourceFN, s)
    End Sub

    ''' <summary>
    ''' Does the same tag replacement as TranslateFileTXT, but first runs WADR3TextMergeTask on the
    ''' same file. The generic pass re-reads the file from disk, so it sees the merge task's output.
    ''' iPathPrefix only reaches the merge task.
    ''' </summary>
    Private Sub TranslateFile(ByVal sourceFN As String, ByVal iPathPrefix As String)
        'first execute the specialized feature of R3-texts in Metadata XML
        Dim ltask As New WADR3TextMergeTask(iPathPrefix)
        ltask.TranslateFile(sourceFN)

        'then execute the generic tasks
        Dim s As String = FileToStringFN(sourceFN)
        Dim l_regex As New System.Text.RegularExpressions.Regex( _
           "<bi:text\s+REPORTNAME=[""']([^""']*)[""']" & "\s+KEY=[""'][^""']*[""']" & "\s+(text=" & ControlChars.Quote & "[^""]*" & ControlChars.Quote & ")?/>")
        Dim l_match As System.Text.RegularExpressions.Match
        l_match = l_regex.Match(s)
        Do
            l_match = l_regex.Match(s)
            If l_match.Success Then
                Dim reportname As String = l_match.Groups(1).Value
                Dim textreport As String = l_match.Groups(2).Value
                Dim result As String = BExTextPool.BWTextReport(reportname, textreport)
                s = s.Substring(0, l_match.Index) & result & s.Substring(l_match.Index + l_match.Length)
                l_match = l_regex.Match(s, l_match.Index + result.Length)
            End If
        Loop While l_match.Success
        StringToFileFN(sourceFN, s)
    End Sub

    ''' <summary>
    ''' Rewrites the file so every literal [MIMEPATH] placeholder becomes m_Mime_Path. A file
    ''' without the placeholder is written back unchanged.
    ''' </summary>
    Private Sub ReplaceMimepath(ByVal source As String)
        Dim lContents As String = FileToStringFN(source)
        lContents = lContents.Replace("[MIMEPATH]", m_Mime_Path)

        StringToFileFN(source, lContents)
    End Sub

    ''' <summary>
    ''' Writes two files under the temporary tree. The first is the schema produced by transforming
    ''' the shared metadata with the schema rule. The second is a TAGLIST document built by string
    ''' concatenation and parsed back before saving. iRootPrefix, cTMPPrefix when called from
    ''' DownloadMetadata, is put in front of each stripped path.
    ''' </summary>
    Private Sub GenerateXMLSchema( _
         ByVal iRootDirFN As String, _
         ByVal iRootPrefix As String)

        Dim lDoc As BExXMLDoc = _
   sMDNEWSTRINGXDOC.TransformByRule( _
   iRootPrefix & StripBWURN(rules.RSWADMD2Schema))

        ' new for now to consider as schema export single bi tags and all combinations of
        ' bi tags items in hte appropriate export type and new nodes in the old export path
        AssurePathExists(ExtractPath(iRootPrefix & StripBWURN(Resources.RSWADMDSchemaExplicit)))
        lDoc.ToFile(iRootPrefix & StripBWURN(Resources.RSWADMDSchemaExplicit), True)

        Dim lSP As New System.IO.StringWriter(New System.Text.StringBuilder(10000))
        ' Values from the metadata are inserted between double quotes without escaping. A quote, <
        ' or & in any in or pn attribute would therefore make LoadXml below throw.
        lSP.Write("<bi:TAGLIST xmlns:bi=" & ControlChars.Quote & "http://xml.sap.com/2005/01/bi/wad/bisp" & ControlChars.Quote & ">")
        ' Keyword entries (ic='KYW') among the non-main items become METATAG elements with their
        ' lower-cased name.
        Dim l_xnll As XmlNodeList = sMDNEWSTRINGXDOC.SelectNodes("m:biwadmd/m:nonmitems/m:it[@ic='KYW']", BINamespaceManager.xmlnsmgr)
        Dim lel_ As XmlElement
        For Each lel_ In l_xnll
            'use language-independent lower case operation
            Dim L_increator As New System.Globalization.CultureInfo("en-US")
            Dim L_instring As String = lel_.GetAttribute("in")
            L_instring = L_instring.ToLower(L_increator)
            lSP.Write("<bi:METATAG name=" & ControlChars.Quote & L_instring & ControlChars.Quote & " />")
        Next

        ' Main items map by class: DP to data_provider, ITE to item, CMD to command, and any other
        ' class adds no tag. Example: in='CHART' with ic='ITE' yields <bi:TAG genericname="item"
        ' name="CHART" genericattrname="type" />.
        l_xnll = sMDNEWSTRINGXDOC.SelectNodes("m:biwadmd/m:mitems/m:it", BINamespaceManager.xmlnsmgr)
        For Each lel_ In l_xnll
            Select Case lel_.GetAttribute("ic")
                Case "DP"
                    lSP.Write("<bi:TAG genericname=" & ControlChars.Quote & "data_provider" & ControlChars.Quote & _
                   " name=" & ControlChars.Quote & lel_.GetAttribute("in") & ControlChars.Quote & _
                   " genericattrname=" & ControlChars.Quote & "type" & ControlChars.Quote & " />")

                Case "ITE"
                    lSP.Write("<bi:TAG genericname=" & ControlChars.Quote & "item" & ControlChars.Quote & _
                    " name=" & ControlChars.Quote & lel_.GetAttribute("in") & ControlChars.Quote & _
                    " genericattrname=" & ControlChars.Quote & "type" & ControlChars.Quote & " />")
                Case "CMD"
                    lSP.Write("<bi:TAG genericname=" & ControlChars.Quote & "command" & ControlChars.Quote & _
                    " name=" & ControlChars.Quote & lel_.GetAttribute("in") & ControlChars.Quote & _
                    " genericattrname=" & ControlChars.Quote & "type" & ControlChars.Quote & " />")
            End Select
        Next

        ' Each parameter becomes a TAG with genericname param and genericattrname name, keyed by
        ' its pn attribute, which is not lower-cased.
        l_xnll = sMDNEWSTRINGXDOC.SelectNodes("m:biwadmd/m:params/m:pa", BINamespaceManager.xmlnsmgr)
        For Each lel_ In l_xnll
            Dim L_instring As String = lel_.GetAttribute("pn")
            lSP.Write("<bi:TAG genericname=" & ControlChars.Quote & "param" & ControlChars.Quote & _
                    " name=" & ControlChars.Quote & L_instring & ControlChars.Quote & _
                    " genericattrname=" & ControlChars.Quote & "name" & ControlChars.Quote & " />")
        Next

        lSP.Write("</bi:TAGLIST>")

        'TagList CustomSchema
        '####################
        lSP.Flush()
        ' Parsing the built string checks that it is well-formed and gives ToFile a document to
        ' write.
        Dim lTemporaryDoc As New BExXMLDoc
        lTemporaryDoc.LoadXml(lSP.GetStringBuilder.ToString)

        AssurePathExists(ExtractPath(iRootPrefix & StripBWURN(Resources.TagListFile.TagListFileLocation)))
        lTemporaryDoc.ToFile(iRootPrefix & StripBWURN(Resources.TagListFile.TagListFileLocation), True)
    End Sub

    ''' <summary>
    ''' Builds the auto-complete data from the shared metadata into the DTSIS file under iRootDirFN.
    ''' Progress from the generator is routed through RecordProgress.
    ''' </summary>
    Private Sub GenerateIntellisenseDB( _
          ByVal iRootDirFN As String, _
          ByVal iRootPrefix As String)
        Log.Push("GenerateIntellisenseDB:Start")
        ' The handler is attached only for this call. The Finally below detaches it even when
        ' generation throws, so a later run does not add a second handler and report each step
        ' twice.
        AddHandler WADRTFIsGenerateDB.Progress, AddressOf RecordProgress
        Try
            WADRTFIsGenerateDB.GenerateIntellisenseDTS( _
            sMDNEWSTRINGXDOC, iRootPrefix, _
            iRootDirFN & StripBWURN(Resources.DTSIS))

        Finally
            RemoveHandler WADRTFIsGenerateDB.Progress, AddressOf RecordProgress
        End Try
        Log.Push("GenerateIntellisenseDB:End")
    End Sub

    ''' <summary>
    ''' Counts RecordProgress calls on this instance for the log only. It is never reset, so a
    ''' second download on the same instance continues the count.
    ''' </summary>
    Private mStepNr As Integer = 0

    ''' <summary>
    ''' Logs each progress report and forwards it through the Progress event. Negative step numbers
    ''' are made positive before raising: -40 is raised as 40, while the log line keeps -40.
    ''' </summary>
    Private Sub RecordProgress(ByVal iNr As Integer, ByVal iTask As String, ByVal iSubTask As String)
        mStepNr += 1
        Log.Push("--PROGRESS: " & mStepNr.ToString & "/" & iNr.ToString & "/" & iTask & "/" & iSubTask)
        If iNr >= 0 Then
            RaiseEvent Progress(iNr, iTask, iSubTask)
        Else
            RaiseEvent Progress(-iNr, iTask, iSubTask)
        End If
    End Sub

    ''' <summary>
    ''' Raised only from RecordProgress and always with a non-negative step. DownloadMetadata's own
    ''' calls use values from 5 to 100.
    ''' </summary>
    Friend Event Progress(ByVal iStepNr As Integer, ByVal iTask As String, ByVal iSubTask As String)
    ''' <summary>
    ''' Raised once per connected download, and only when a processor named RSWADDIDYOUKNOW exists,
    ''' handing it to the listener for display during the wait.
    ''' </summary>
    Friend Event SetDidYouKnow(ByVal iDTA As BExDidYouKnowProcessor)


    ''' <summary>
    ''' Parsed server metadata shared by every generation step. DownloadMetadata replaces it before
    ''' calling any of them, and each step queries it through the m: prefix of
    ''' BINamespaceManager.xmlnsmgr.
    ''' </summary>
    Friend Shared sMDNEWSTRINGXDOC As BExXMLDoc

    ''' <summary>
    ''' Writes per-item transforms and the combined validation template from the shared metadata.
    ''' Each FIX item becomes its own .xsl file. VAL items are joined, placed into a template,
    ''' translated, transformed with a rule and saved as TEMPLATE_VALIDATION.xsl under the temporary
    ''' tree's rules folder. The second CopyRules in DownloadMetadata then carries that file on.
    ''' </summary>
    Private Sub ExtractTransforms( _
                        ByVal iRootDirFN As String, _
                        ByVal iRootPrefix As String)
        '
        'Split the documen
        '
        Log.Push("Extract Transforms:Start")
        ' Items with dt='FIX' carry a complete transform in their da attribute.
        Dim l_xnlfix As XmlNodeList = sMDNEWSTRINGXDOC.SelectNodes("m:biwadmd/m:mitemdata/m:id[@dt='FIX']", BINamespaceManager.xmlnsmgr)
        For Each lel_ As XmlElement In l_xnlfix
            Dim linnam As String = lel_.GetAttribute("in")
            Dim lnsp As String = GetNsp(lel_)
            Dim lcontent As String = lel_.GetAttribute("da")
            ' en must hold an integer. If it is missing or not numeric, Integer.Parse throws, the
            ' rest of ExtractTransforms is skipped, and the exception ends DownloadMetadata in its
            ' Catch.
            Dim lLanguage As Integer = Integer.Parse(lel_.GetAttribute("en"))
            ' Skips entries without namespace, name or content, and entries whose name starts with
            ' something other than a letter or digit. The first-character rule also keeps names
            ' beginning with a dot or separator out of the file name.
            If lnsp <> String.Empty AndAlso _
                linnam <> String.Empty AndAlso _
                Char.IsLetterOrDigit(linnam.Chars(0)) AndAlso _
                lcontent <> String.Empty _
            Then

                AssurePathExistsFN( _
                 iRootDirFN & StripBWURN(WADDirectories.WADFIXTRANSFORM))

                ' Example: with nsp absent (so BI), in='TABLE' and en='3', the file is
                ' BI__TABLE__VAL__3.xsl in the FIX transform folder.
                Dim lFN As String = iRootDirFN & StripBWURN(WADDirectories.WADFIXTRANSFORM) _
                    & lnsp & "__" & linnam & "__VAL__" & lLanguage.ToString & ".xsl"
                ' Ignores files whose full path leaves the root, and keeps an existing file rather
                ' than overwriting it.
                If IsPathInsideFolder(iRootDirFN, lFN) AndAlso Not System.IO.File.Exists(lFN) Then
                    StringToFileFN(lFN, lcontent)
                End If

            End If
        Next

        ' VAL entries are not written one by one; their contents are gathered into lValidation.
        l_xnlfix = sMDNEWSTRINGXDOC.SelectNodes("m:biwadmd/m:mitemdata/m:id[@dt='VAL']", BINamespaceManager.xmlnsmgr)
        Dim lValidation As String = ""
        For Each lel_ As XmlElement In l_xnlfix
            Dim linnam As String = lel_.GetAttribute("in")
            Dim lnsp As String = GetNsp(lel_)
            Dim lcontent As String = lel_.GetAttribute("da")
            Dim lLanguage As Integer = Integer.Parse(lel_.GetAttribute("en"))
            If lnsp <> String.Empty AndAlso _
                 linnam <> String.Empty AndAlso _
                 Char.IsLetterOrDigit(linnam.Chars(0)) AndAlso _
                 lcontent <> String.Empty _
                    Then
                ' Each entry is prefixed with an XML comment naming it, such as <!-- BI:TABLE 3
                ' --> followed by its content, so the pieces stay identifiable in the joined text.
                lValidation &= "<!-- " & lnsp & ":" & linnam & " " & lLanguage.ToString & " -->" & lcontent
            End If
        Next

        AssurePathExistsFN( _
            iRootDirFN & StripBWURN(WADDirectories.WADVALIDATION))
        ' The template text must contain INSERTHERE, where all collected entries are inserted at
        ' once.
        Dim lPTTemplate As String = FileToStringFN(iRootDirFN & StripBWURN(Resources.PT_VALIDATION_RULES_T))

        Dim lFN2 As String = iRootDirFN & StripBWURN(Resources.VALIDATION_TEMPLATE_XML)
        ' The filled template is written only when this file is new. When the file already exists,
        ' lValidation still holds just the joined entries.
        If Not System.IO.File.Exists(lFN2) Then
            lValidation = lPTTemplate.Replace("INSERTHERE", lValidation)
            StringToFileFN(lFN2, lValidation)
        End If
        ' Creates the second file from lValidation and runs it through TranslateFile with
        ' cTMPPrefix. Whether it was created now or earlier, its content is read back, so the
        ' transform below works on the file's text.
        lFN2 = iRootDirFN & StripBWURN(Resources.VALIDATION_TEMPLATE_XMLT)
        If Not System.IO.File.Exists(lFN2) Then
            System.IO.File.Delete(lFN2)
            StringToFileFN(lFN2, lValidation)
            TranslateFile(lFN2, cTMPPrefix)
        End If
        lValidation = FileToStringFN(lFN2)

        Dim lDoct As New BExXMLDoc
        lDoct.LoadXml(lValidation)
        ' Transforms the loaded document in place with the prepare-validation rule, found through
        ' iRootPrefix.
        lDoct.TransformInplaceByRule(iRootPrefix & StripBWURN(rules.Template2Errors.Prepare_Template_Validation))


        'Experimentierfunktion!!!!

        lFN2 = iRootDirFN & StripBWURN(WADDirectories.WADMDLANG & "transform\rules\template2errors\TEMPLATE_VALIDATION.xsl")
        ' The forced removal lets the indented result replace any earlier file, unlike the FIX
        ' files above, which are kept once written.
        RemoveFileForcedFN(lFN2)
        StringToFileFN(lFN2, lDoct.ToIndentString)

        Log.Push("Exit Extract Transforms")
    End Sub


    ''' <summary>
    ''' Combines the user's table styles and mime directories with the system defaults and writes
    ''' the results back as the user files in the temporary tree. DownloadMetadata first copies the
    ''' live user configuration into that tree, so existing user settings take part in the merge.
    ''' </summary>
    Private Sub MergeUserConfigDataSets(ByVal i_rootdirFN As String, _
                                               ByVal iRootPrefix As String)


        Dim ldtsTS As New DTSTableStyles

        ' A missing or unreadable user file is ignored, so the merge then starts from an empty
        ' user set.
        Try
            ldtsTS.ReadXml(i_rootdirFN & StripBWURN(Resources.DTSTableStylesUSER))
        Catch lex As Exception

        End Try

        ldtsTS = CType(BExCommonData.MergeDataSet(ldtsTS, _
                 i_rootdirFN & StripBWURN(Resources.DTSTableStylesSYSTEM), _
                 EnumDataSetMergingOptions.TableStyles_Merge _
                 ), DTSTableStyles)
        ' The user folder may not exist yet in a fresh tree, so it is created before WriteXml.
        AssurePathExistsFN(ExtractPathFull( _
            i_rootdirFN & StripBWURN(Resources.DTSTableStylesUSER)))
        ldtsTS.WriteXml(i_rootdirFN & StripBWURN(Resources.DTSTableStylesUSER))

        'mimes
        '############
        Dim ldtsMD As New WADStyleSheetServices.DTSMimeDirectories

        Try
            ldtsMD.ReadXml(i_rootdirFN & StripBWURN(Resources.DTSMimeDirectoriesUSER))
        Catch lex As Exception

        End Try
        ' Runs the same read, merge and write sequence for mime directories, also with the
        ' TableStyles merge option, and writes the merged set straight back.
        BExCommonData.MergeDataSet(ldtsMD, _
                 i_rootdirFN & StripBWURN(Resources.DTSMimeDirectoriesSYSTEM), _
                EnumDataSetMergingOptions.TableStyles_Merge _
                 ).WriteXml( _
                   i_rootdirFN & StripBWURN(Resources.DTSMimeDirectoriesUSER))

    End Sub

    ''' <summary>
    ''' Clears the cached tag list and reinitialises token search so they reload from the newly
    ''' synchronized metadata. DownloadMetadata calls it only after the copy to the live folder.
    ''' </summary>
    Private Sub ResetResources()
        Resources.TagListFile.ResetResources()
        WADsTokenSearch.Init()
    End Sub
    'Return the metadata-version of the Folder
    Private Shared Function GetNsp(ByVal iEL As XmlElement) As String
        ' An item without an nsp attribute, or with an empty one, counts as BI, so generated file
        ' names always get a namespace part.
        Dim lnsp As String = iEL.GetAttribute("nsp")
        If lnsp = String.Empty Then lnsp = "BI"
        Return lnsp
    End Function

    'Returns whether the file lies within the given folder
    Private Shared Function IsPathInsideFolder(ByVal iBaseDirFN As String, ByVal iFileFN As String) As Boolean
        ' Compares full, normalized paths, so segments like ..\ cannot escape the base. Example:
        ' base C:\md and file C:\md\..\x.xsl resolve to C:\md\ and C:\x.xsl, giving False. The
        ' trailing separator stops C:\mdX\a.xsl from counting as inside C:\md. An empty base
        ' stands for the current directory, and any path error returns False.
        Try
            Dim lBase As String
            If String.IsNullOrEmpty(iBaseDirFN) Then
                lBase = System.IO.Path.GetFullPath(".")
            Else
                lBase = System.IO.Path.GetFullPath(iBaseDirFN)
            End If
            If Not lBase.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString) Then
                lBase &= System.IO.Path.DirectorySeparatorChar
            End If
            ' The prefix check ignores case, matching the case-insensitive file system of the
            ' platform.
            Return System.IO.Path.GetFullPath(iFileFN).StartsWith(lBase, StringComparison.OrdinalIgnoreCase)
        Catch lex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes dialog-tree configuration files from two transform rules, then one file per DLP, PTT,
    ''' DVA and IDA item from its da content. Each per-item file is written only if its path stays
    ''' under the root and the file does not exist yet.
    ''' </summary>
    Private Sub GeneratePatternData( _
                       ByVal i_rootdirFN As String, _
                       ByVal iRootPrefix As String)

        ' These two rule paths get no iRootPrefix, unlike the transforms in the other Generate
        ' methods.
        sMDNEWSTRINGXDOC.TransformByRule(rules.Metadata2NewDialogTree, Nothing) _
                        .ToFileFN(i_rootdirFN & StripBWURN(Resources.DialogConfigNewFile), True)

        sMDNEWSTRINGXDOC.TransformByRule(rules.Metadata2CommandDialogTree, Nothing) _
                       .ToFileFN(i_rootdirFN & StripBWURN(Resources.DialogConfigCommandFile), True)

        Dim l_xnldlp As XmlNodeList = sMDNEWSTRINGXDOC.SelectNodes("m:biwadmd/m:mitemdata/m:id[@dt='DLP']", BINamespaceManager.xmlnsmgr)
        For Each lel_ As XmlElement In l_xnldlp
            Dim linnam As String = lel_.GetAttribute("in")
            Dim lcontent As String = lel_.GetAttribute("da")
            ' Resources.DialogPath maps the item name to a relative dialog path, which is then
            ' made absolute under the root.
            Dim lDialogFN As String = i_rootdirFN & StripBWURN(Resources.DialogPath(linnam))
            If IsPathInsideFolder(i_rootdirFN, lDialogFN) AndAlso _
               Not System.IO.File.Exists(lDialogFN) Then
                StringToFileFN(lDialogFN, lcontent)
            End If
        Next

        Dim l_xnlPtt As XmlNodeList = sMDNEWSTRINGXDOC.SelectNodes("m:biwadmd/m:mitemdata/m:id[@dt='PTT']", BINamespaceManager.xmlnsmgr)
        For Each lel_ As XmlElement In l_xnlPtt
            Dim linnam As String = lel_.GetAttribute("in")
            Dim lcontent As String = lel_.GetAttribute("da")
            Dim lPatternFN As String = i_rootdirFN & StripBWURN(Resources.PatternStyle(linnam))
            If IsPathInsideFolder(i_rootdirFN, lPatternFN) AndAlso _
               Not System.IO.File.Exists(lPatternFN) Then
                StringToFileFN(lPatternFN, lcontent)
            End If
        Next

        'helping digging as we have some error in exported files will be cleaned in Favs
        Dim l_xnlDVA As XmlNodeList = sMDNEWSTRINGXDOC.SelectNodes("m:biwadmd/m:mitemdata/m:id[@dt='DVA']", BINamespaceManager.xmlnsmgr)
        For Each lel_ As XmlElement In l_xnlDVA
            Dim lnsp As String = GetNsp(lel_)
            Dim linnam As String = lel_.GetAttribute("in")
            ' en must parse as an integer here, or the exception ends the download. The IDA loop
            ' below uses it as text unchanged.
            Dim l_idx As Integer = Integer.Parse(lel_.GetAttribute("en"))
            Dim lcontent As String = lel_.GetAttribute("da")


            ' Example: with nsp absent, in='CHART' and en='2', the path is the item folder, then
            ' CHART\BI__CHART__DVA__2.xml, giving one subfolder per item name.
            Dim lDvaFN As String = i_rootdirFN & StripBWURN(WADDirectories.WADMDLANGMDITEM) _
                            & linnam & "\" & lnsp & "__" & linnam & "__DVA__" & l_idx & _
                             ".xml"
            If IsPathInsideFolder(i_rootdirFN, lDvaFN) AndAlso _
               Not System.IO.File.Exists(lDvaFN) Then
                StringToFileFN(lDvaFN, lcontent)
            End If
        Next

        'helping digging as we have some error in exported files will be cleaned in Favs
        l_xnlDVA = sMDNEWSTRINGXDOC.SelectNodes("m:biwadmd/m:mitemdata/m:id[@dt='IDA']", BINamespaceManager.xmlnsmgr)
        For Each lel_ As XmlElement In l_xnlDVA
            Dim lnsp As String = GetNsp(lel_)
            Dim linnam As String = lel_.GetAttribute("in")
            Dim len As String = lel_.GetAttribute("en")
            Dim lcontent As String = lel_.GetAttribute("da")


            ' Uses the same naming as DVA but with IDA, and en goes in verbatim; an empty en
            ' yields a name ending in __IDA__.xml.
            Dim lIdaFN As String = i_rootdirFN & StripBWURN(WADDirectories.WADMDLANGMDITEM) _
                             & linnam & "\" & lnsp & "__" & linnam & "__IDA__" & len & _
                             ".xml"
            If IsPathInsideFolder(i_rootdirFN, lIdaFN) AndAlso _
               Not System.IO.File.Exists(lIdaFN) Then
                StringToFileFN(lIdaFN, lcontent)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Creates the base item tree XML from the shared metadata with the item-tab rule, only when
    ''' neither ItemTree0 nor its XML form exists yet. Existing files are left as they are.
    ''' </summary>
    Private Sub GenerateItemTrees( _
           ByVal i_rootdirFN As String, _
            ByVal iRootPrefix As String)
        ' An empty argument list is passed to the transform.
        Dim lAddSt As New BExXSLTArgumentList

        If Not System.IO.File.Exists( _
                   i_rootdirFN & StripBWURN(Resources.ItemTree0) _
                   ) Then
            If Not System.IO.File.Exists( _
                     i_rootdirFN & StripBWURN(Resources.ItemTree0xml)) Then
                Dim ltree0 As BExXMLDoc = _
                    sMDNEWSTRINGXDOC.TransformByRule( _
                        iRootPrefix & StripBWURN(rules.ItemTree.RSWADMD2ItemTab), lAddSt)
                AssurePathExistsFN(ExtractPathFull( _
                    i_rootdirFN & StripBWURN(Resources.ItemTree0xml)))
                ltree0.Save(i_rootdirFN & StripBWURN(Resources.ItemTree0xml))
            Else
                Dim ltree0 As New BExXMLDoc
                ltree0.Load(i_rootdirFN & StripBWURN(Resources.ItemTree0xml))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds clipboard snippets for insertable items in three formats, HTML, RTF and plain text.
    ''' Each format is written to its own file only if that file is absent.
    ''' </summary>
    Private Sub GenerateItemSnippets(ByVal i_rootdir As String, ByVal iRootPrefix As String)
        ' The shared metadata must already be loaded, since every query below reads it.
        Log.Debug.Assert(Not sMDNEWSTRINGXDOC Is Nothing, "No information provided")

        Dim l_xnlisn As XmlNodeList = sMDNEWSTRINGXDOC.SelectNodes("m:biwadmd/m:mitemdata/m:id[@dt='ISN']", BINamespaceManager.xmlnsmgr)
        Dim lClipBoardContent As String, lClipBoardContentRtf As String, LClipBoardContentText As String
        For Each lel_ As XmlElement In l_xnlisn
            ' Only ISN entries whose in names a main item of class ITE, DP or IAL, or a non-main
            ' IAL item, produce a snippet. The name goes inside a single-quoted XPath literal, so
            ' a name containing an apostrophe makes SelectSingleNode throw.
            Dim lItem As String = lel_.GetAttribute("in")
            'Search for a ITE in Main Items
            If (sMDNEWSTRINGXDOC.SelectSingleNode("m:biwadmd/m:mitems/m:it[@in='" & lItem & "' and ( @ic='ITE' or @ic='DP' or @ic='IAL' )]", BINamespaceManager.xmlnsmgr) IsNot Nothing Or _
                  sMDNEWSTRINGXDOC.SelectSingleNode("m:biwadmd/m:nonmitems/m:it[@in='" & lItem & "' and  @ic='IAL' ]", BINamespaceManager.xmlnsmgr) IsNot Nothing) Then

                Dim ldainput As String = lel_.GetAttribute("da")
                ' Entries with an empty da are skipped entirely.
                If ldainput <> String.Empty Then
                    'Find out the type of ITE for generating the correct Initial dialog
                    Dim lMatch As Match = Regex.Match(ldainput, "^\s*<bi:item\s*(name=""[^""]*"")?\s*type=""([^""]+)""")
                    Dim litemtype As String = ""
                    If lMatch.Success Then
                        litemtype = lMatch.Groups(2).Value
                    Else
                        litemtype = lItem
                    End If

                    ' Width comes from the first designwidth attribute anywhere in da and is
                    ' clamped to 2..1000, so 1500 becomes 1000 and 1 becomes 2. Without the
                    ' attribute the width is 400. A digit run too long for Integer makes
                    ' Integer.Parse throw.
                    lMatch = System.Text.RegularExpressions.Regex.Match(ldainput, "designwidth=""([0-9]+)""")
                    Dim ldesignwidth As Integer
                    If lMatch.Success Then
                        ldesignwidth = Integer.Parse(lMatch.Groups(1).Value)
                        Log.Debug.Assert(ldesignwidth > 2 AndAlso ldesignwidth < 1000, "No information provided")
                        ldesignwidth = Math.Min(1000, Math.Max(2, ldesignwidth))
                    Else
                        ldesignwidth = 400
                    End If

                    ' Height follows the same rule and clamp as width, with 300 when the attribute
                    ' is absent.
                    lMatch = System.Text.RegularExpressions.Regex.Match(ldainput, "designheight=""([0-9]+)""")
                    Dim ldesignheight As Integer
                    If lMatch.Success Then
                        ldesignheight = Integer.Parse(lMatch.Groups(1).Value)
                        Log.Debug.Assert(ldesignheight > 2 AndAlso ldesignheight < 1000, "No information provided")
                        ldesignheight = Math.Min(1000, Math.Max(2, ldesignheight))
                    Else
                        ldesignheight = 300
                    End If

                    ' Before the data object is built, the type is replaced by the initial-preview
                    ' path that Resources.WADImages returns for it.
                    litemtype = Resources.WADImages.WADMDItemInitialPreviewPath(litemtype)
                    Dim dataObj As System.Windows.Forms.DataObject = _
                        WADsClipBoardGeneration.GetDataObject( _
                        ldainput, WADsClipBoardGeneration.EnumCBTypes.cmIS, _
                            litemtype, ldesignwidth, ldesignheight)
                    ' Each snippet is framed as a TYPE=<item name> line, the content in that
                    ' format, and a --ENDSNIPPET-- line. The three strings start as Nothing, which
                    ' & treats as empty.
                    lClipBoardContent &= "TYPE=" & lItem & ControlChars.NewLine & CStr(dataObj.GetData( _
                System.Windows.Forms.DataFormats.Html)) & ControlChars.NewLine & _
                "--ENDSNIPPET--" & ControlChars.NewLine

                    lClipBoardContentRtf &= "TYPE=" & lItem & ControlChars.NewLine & CStr(dataObj.GetData( _
                    System.Windows.Forms.DataFormats.Rtf)) & ControlChars.NewLine & _
                    "--ENDSNIPPET--" & ControlChars.NewLine

                    LClipBoardContentText &= "TYPE=" & lItem & ControlChars.NewLine & CStr(dataObj.GetData( _
                    System.Windows.Forms.DataFormats.Text)) & ControlChars.NewLine & _
                    "--ENDSNIPPET--" & ControlChars.NewLine


                End If
            End If
        Next

        ' Existing snippet files are kept. Because a connected download recreates the temporary
        ' tree first, they are normally new there.
        If Not System.IO.File.Exists( _
       i_rootdir & StripBWURN(rules.ClipboardContent.txtHTML)) Then
            StringToFileFN( _
           i_rootdir & StripBWURN(rules.ClipboardContent.txtHTML), lClipBoardContent)
        End If
        If Not System.IO.File.Exists( _
      i_rootdir & StripBWURN(rules.ClipboardContent.txtRTF)) Then
            StringToFileFN( _
                i_rootdir & StripBWURN(rules.ClipboardContent.txtRTF), _
                lClipBoardContentRtf)
        End If
        If Not System.IO.File.Exists( _
     i_rootdir & StripBWURN(rules.ClipboardContent.txtTXT)) Then

            StringToFileFN( _
                i_rootdir & StripBWURN(rules.ClipboardContent.txtTXT), _
                LClipBoardContentText)
        End If
    End Sub

    ''' <summary>
    ''' Type initializer: the first use of the class subscribes ConnectionChanged to main-connection
    ''' changes, and this class never detaches it.
    ''' </summary>
    Shared Sub New()
        AddHandler CommunicationFactory.MainConnectionChanged, AddressOf ConnectionChanged
    End Sub

    ''' <summary>
    ''' On any connection change that leaves the factory connected, runs the full metadata check and
    ''' discards its result.
    ''' </summary>
    Private Shared Sub ConnectionChanged(ByVal iArgs As BExCommunicationEventArgs)
        If CommunicationFactory.Connected Then
            AssureMetadataExistingAndCurrent()
        End If
    End Sub

    ''' <summary>
    ''' Inside the folder loop, INITIAL also means "try the next folder", and ABORTED ends the loop.
    ''' </summary>
    Public Enum EnumMetaDataSyncResult
        INITIAL = -2
        ABORTED = -1
        OK = 0
        UPDATED = 1
    End Enum
    ''' <summary>
    ''' OK means the local data is current and NotActuall means a download is needed. RevBigger
    ''' means the folder holds a higher revision than this frontend and is passed over.
    ''' </summary>
    Private Enum eCheckMDFolder
        OK = 0
        NotActuall = 1
        RevBigger = 2
    End Enum

    ''' <summary>
    ''' Returns OK when a candidate folder already holds current data. Returns UPDATED or ABORTED
    ''' from the download prompt, and ABORTED when no candidate works or an exception occurs. The
    ''' server's version and timestamp are fetched once, before the folder loop.
    ''' </summary>
    Public Shared Function AssureMetadataExistingAndCurrent(
        ) As EnumMetaDataSyncResult
        Try
            Dim lTargetDir As String = String.Empty
            Dim lResult As EnumMetaDataSyncResult = EnumMetaDataSyncResult.INITIAL
            ' Get Current Metadata Date and Current Target Directory
            '##################################################################################################

            Dim lVersion As String = "070"
            Dim lTimeStamp As String = ""

            ' Fills lVersion and lTimeStamp by reference from the server; lVersion starts at, and
            ' falls back to, "070".
            GetServerMetaDataInformation(lVersion, lTimeStamp)

            ' Each pass asks for the next candidate folder. A failure to create or use it leaves
            ' lResult at INITIAL, and the loop moves on. After the last candidate an empty folder
            ' comes back, the user is told the download cannot be done, and ABORTED is returned.
            Do
                lTargetDir = ResolveNextPossibleLocalDownloadDirectory()
                Log.Push("MetaData Download: Directory Check: " & lTargetDir)

                If lTargetDir = String.Empty Then
                    Log.Trace.Fail("Out of Luck: Meta Data Directory cannot be found.")
                    Message.MsgBox(WADR3Text.WADText("673", "The Metadata could not be downloaded because of insufficient folder permissions on this PC.") & vbCrLf _
                           & WADR3Text.WADText("674", "Please contact an administrator."), MsgBoxStyle.Critical, _
                       WADR3Text.WADText("330", "BEx Web Application Designer Metadata Download"))
                    lResult = EnumMetaDataSyncResult.ABORTED
                    cDownloadAttempNumber = 0
                    Return lResult

                ElseIf Not lTargetDir = String.Empty Then
                    Try
                        ' A folder that cannot be created is treated as unusable by blanking
                        ' lTargetDir.
                        If Not System.IO.Directory.Exists(lTargetDir) _
                         Then
                            Log.Push("Attempting to create directory")
                            Try
                                System.IO.Directory.CreateDirectory(lTargetDir)
                            Catch lex As Exception

                                lTargetDir = String.Empty
                            End Try
                        End If
                    Catch lex As Exception
                        lTargetDir = String.Empty
                    End Try

                    If Not lTargetDir = String.Empty Then
                        ' Check If Current Repository is Up To Date
                        '##########################################

                        WADDirectories.Version = lVersion
                        ' Version and target folder are set for each candidate before its language
                        ' folder is resolved and its stored files are checked.
                        WADDirectories.SetMetadataURN(lTargetDir)

                        Try
                            If Not System.IO.Directory.Exists(ResolveBWURN(WADDirectories.WADMDLANG) _
                         ) Then
                                Log.Push("Attempting to Metadata create directory")
                                Try
                                    System.IO.Directory.CreateDirectory(ResolveBWURN(WADDirectories.WADMDLANG))
                                Catch lex As Exception

                                    lTargetDir = String.Empty
                                End Try
                            End If
                        Catch lex As Exception

                            lResult = EnumMetaDataSyncResult.INITIAL
                        End Try

                        ' Compares the stored timestamp and revision with the server values and
                        ' this frontend.
                        Dim lResCheckLocal As eCheckMDFolder = _
                          CheckMetaDataIsUptoDateInDirectory(lVersion, lTimeStamp)

                        Log.Push("MetaData Download: Result: " & lResCheckLocal.ToString)
                        If lResCheckLocal = eCheckMDFolder.OK Then
                            'Nothing to do Mail Dialogtree is complete GUI complete and uptodate
                            lResult = EnumMetaDataSyncResult.OK
                            cDownloadAttempNumber = 0
                            Return lResult
                        ElseIf lResCheckLocal = eCheckMDFolder.RevBigger Then
                            'Code is not uptodate - 
                            ' we have to stop to avoid problems
                            lResult = EnumMetaDataSyncResult.INITIAL
                        Else
                            ' A stale folder is downloaded into only if the write, append, read
                            ' and delete test succeeds. Otherwise the next candidate is tried.
                            If AttemptToCreateTestFile(lTargetDir) Then
                                lResult = DownloadMetaDataToDirectory(lTargetDir)
                                cDownloadAttempNumber = 0
                                Return lResult
                            Else
                                lResult = EnumMetaDataSyncResult.INITIAL
                            End If
                        End If
                    Else
                        lResult = EnumMetaDataSyncResult.INITIAL
                    End If
                End If
            Loop Until (lResult = EnumMetaDataSyncResult.ABORTED)
            cDownloadAttempNumber = 0
            Return lResult
        Catch e As Exception
            Log.Trace.Exception(e)
            Return EnumMetaDataSyncResult.ABORTED
        End Try
    End Function

    'Various Ways to Obtain Directory
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Shared Function ResolveNextPossibleLocalDownloadDirectory() As String
        ' Each call advances cDownloadAttempNumber and returns the folder for that step. The steps
        ' are the BEXWAD_METADATADIR variable, then common application data, roaming and local
        ' application data, then the temp folder, each with the same MD subpath. The sixth call
        ' returns an empty string.
        Dim tmp_Dir As String
        cDownloadAttempNumber += 1
        Select Case cDownloadAttempNumber

            'First attempt: Look for a Custom Metadata Directory
            'This is a Custom Option that can be set by an administrator for targeting custom generated metadata files.
            Case 1
                ' GetEnvironmentVariable gives Nothing for an unset variable, and VB's = treats
                ' Nothing as equal to String.Empty, so an unset or empty variable skips to step 2
                ' by recursion. Example: C:\md becomes C:\md\, while a value ending in / is kept
                ' as is.
                If Not System.Environment.GetEnvironmentVariable("BEXWAD_METADATADIR") = String.Empty Then

                    Dim customDir As String = System.Environment.GetEnvironmentVariable("BEXWAD_METADATADIR")
                    If Not (customDir.EndsWith("\") Or customDir.EndsWith("/")) Then customDir += "\"
                    Return customDir
                Else

                    Return ResolveNextPossibleLocalDownloadDirectory()
                End If

            Case 2
                tmp_Dir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\SAP\BEx\WAD\MD\"
            Case 3
                tmp_Dir = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\SAP\BEx\WAD\MD\"
            Case 4
                tmp_Dir = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\SAP\BEx\WAD\MD\"
            Case 5
                tmp_Dir = GetTempPathFN() & "SAP\BEx\WAD\MD\"
            Case 6
                tmp_Dir = String.Empty
            Case Else
        End Select
        Return tmp_Dir


    End Function

    ''' <summary>
    ''' Reads the timestamp and revision files of the current metadata folder; if either cannot be
    ''' read, a download is needed. On the default system the folder is accepted without comparing.
    ''' Otherwise the stored revision is compared with Frontend.Revision, then the server timestamp
    ''' with the stored one, and a registry flag can force a reload.
    ''' </summary>
    Private Shared Function CheckMetaDataIsUptoDateInDirectory(ByVal iVersion As String, _
                                                               ByVal iTimeStamp As String) _
                                                                    As eCheckMDFolder
        Dim lsTS As String
        Try
            lsTS = FileToStringFN(ResolveFilename(Resources.TimeStampFile))
        Catch
            Return eCheckMDFolder.NotActuall
        End Try

        Dim lRev As String

        Try
            lRev = FileToStringFN(ResolveFilename(Resources.RevisionFile))
        Catch
            Return eCheckMDFolder.NotActuall
        End Try

        If WADDirectories.isDefaultSystem Then
            Log.Push("MetaData Download: Is Default System = TRUE")
            Return eCheckMDFolder.OK
        Else

            Dim LiRev As Integer
            Try
                ' If the revision text is not an integer, the failure is only traced, and LiRev
                ' keeps 0 for the comparison.
                LiRev = Integer.Parse(lRev)
            Catch
                Log.Trace.Fail("Revision is not Integer?")
            End Try

            ' Example with frontend revision 12: a stored 10 means NotActuall and 12 goes on to
            ' the timestamp check. A stored 15 means RevBigger, unless the revision file lies
            ' under the temp path, in which case the folder is simply refreshed.
            If LiRev < Frontend.Revision() Then
                Return eCheckMDFolder.NotActuall
            ElseIf LiRev > Frontend.Revision() Then
                If ResolveFilename(Resources.RevisionFile).StartsWith( _
                GetTempPathFN) Then
                    Return eCheckMDFolder.NotActuall
                Else
                    Return eCheckMDFolder.RevBigger
                End If
            End If


            'The version of the Metadata confirms the version of code that is asked for.
            'we have to check Time stamp with current frontend revision

            'IMPORTANT FOR DETECTION M2
            'Needs to be formated in a international manor to be able to compare them
            lsTS = lsTS.Trim
            iTimeStamp = iTimeStamp.Trim
            ' Trimmed timestamps are compared as strings, which orders equal-length digit strings
            ' as numbers. Example: server 0200 against stored 0100 counts as newer and triggers a
            ' download.
            If iTimeStamp > lsTS Then
                Return eCheckMDFolder.NotActuall
            ElseIf BExRegistryServices.RegistryGetBool("WAD", "ReloadMetaDataOnStartUp", False) Then
                Return eCheckMDFolder.NotActuall
            End If
        End If

        Return eCheckMDFolder.OK
    End Function

    'Obtains the Database Version and Timestamp on the Server
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Shared Sub GetServerMetaDataInformation(ByRef iVersion As String, ByRef iTimeStamp As String)
        ' Calls the server's static metadata function only to learn the current timestamp and
        ' version. These come back in iTimeStamp and iVersion, which are passed straight into the
        ' call, while all other outputs are discarded.
        Dim lOREPX() As Byte
        Dim lMIMES As New RSZWMD_TX_MIME
        Dim livalue As Integer
        ' The upper bound 9999999 makes a buffer of 10,000,000 bytes for the call.
        Dim lIREPx(9999999) As Byte
        Dim lREPXMD As String = ""
        Dim lIREPMIMEX As String = ""
        Dim lIPACKAGE As String = ""
        Dim lILANGU As String = WADDirectories.customizeLangPrefix
        Dim lITYPE As String = "CMP"
        Dim lBINFO As String = ""
        Dim liTYPE4096TT4 As New TBL4096Table
        Dim liTRFCFIXVAL As New RRXW1_FIXVALTable
        Dim liTERROR As New BAPIRET2Table
        Dim lIHTML As New RRXW3THTML
        Dim lOMIMES As New RSZWMD_TX_MIME
        Dim lOBLOBDATA As New RSZW_T_BLOBDATA
        Dim lOMIMESADD As New RSZWMD_TX_MIME
        Dim lMESSAGEX As New BICS_PROV_T_MESSAGE
        ' State.ServerCall and State.Free bracket the remote call. Free comes after the Try, so it
        ' runs whether the call succeeds or fails.
        State.ServerCall("RSWAD.RSWAD_STATIC_METADATA_IO")
        Dim msgtest As String
        Dim msgid As Integer
        Try
            'Call to the static meta data server call function
            CommunicationFactory.RSWAD.RSWAD_STATIC_METADATA_IO(lREPXMD, lILANGU, lOREPX, lITYPE, "", "070", "", msgtest, lIREPx, _
                                livalue, lIREPMIMEX, lIPACKAGE, lBINFO, msgid, iTimeStamp, iVersion, liTYPE4096TT4, liTRFCFIXVAL, lMESSAGEX, _
                                lMIMES, liTERROR, lIHTML, lOMIMES, lOBLOBDATA, lOMIMESADD)

            ' Message results go to the display helper. Exceptions are handled by
            ' ProcessRFCException and not rethrown, so if the call fails the ByRef values keep
            ' whatever they held.
            WADRFCMessageDisplay.processRFCResult( _
               lMESSAGEX, msgid, msgtest, _
               "RSWAD_STATIC_METADATA_IO")


        Catch e As Exception
            'Improving errormessage on timeout
            msgid = WADRFCMessageDisplay.ProcessRFCException(e, msgid, "RSWAD_STATIC_METADATA_IO")
        End Try

        State.Free()

        ' Trim with an empty character array trims white space. A missing, blank or "000" version
        ' is replaced by "070", the value AssureMetadataExistingAndCurrent starts with.
        If iVersion Is Nothing OrElse iVersion.Trim(New Char(0) {}) = "" OrElse iVersion = "000" Then
            iVersion = "070"
        End If


    End Sub

    ''' <summary>
    ''' Probes write access by creating the download temp file, appending to it, logging its
    ''' contents and deleting it. If the dummy file from an earlier download exists, it is reopened
    ''' with FileMode.Create, which empties it. It is then checked for read, seek and write support,
    ''' locked and unlocked, and refilled with EMPTY. Any exception or missing capability gives
    ''' False.
    ''' </summary>
    Private Shared Function AttemptToCreateTestFile(ByVal iTargetDirFN As String) As Boolean
        Dim l_fn As String = ResolveBWURN(Resources.DownloadTempFile)
        Try

            If System.IO.File.Exists(l_fn) Then
                System.IO.File.Delete(l_fn)
            End If

            ' Create or open a file for writing
            Dim fs As System.IO.FileStream = System.IO.File.Create(l_fn, 1)

            ' Write data to the file.
            Dim title As Byte() = New System.Text.UTF8Encoding(True).GetBytes("This is text in the file.")
            Dim Lcontent As Byte() = New System.Text.UTF8Encoding(True).GetBytes("Appending Info.")
            fs.Write(title, 0, title.Length)
            fs.Close()

            '' Write more data to the file.
            Dim fs2 As System.IO.FileStream = System.IO.File.OpenWrite(l_fn)
            ' Seeking to the current length makes the second write append after the first text
            ' instead of overwriting it.
            fs2.Seek(fs2.Length, System.IO.SeekOrigin.Begin)
            fs2.Write(Lcontent, 0, Lcontent.Length)
            fs2.Close()

            ''Read back from the file 
            Dim ls As System.IO.StreamReader = System.IO.File.OpenText(l_fn)
            Log.Push(ls.ReadToEnd())
            ls.Close()
            System.IO.File.Delete(l_fn)

            l_fn = ResolveBWURN(Resources.DownloadDumyFile)

            If System.IO.File.Exists(l_fn) Then
                Dim fsd As System.IO.FileStream = System.IO.File.Open(l_fn, System.IO.FileMode.Create)
                If Not fsd.CanRead Then
                    Return False
                End If
                If Not fsd.CanSeek Then
                    Return False
                End If
                If Not fsd.CanWrite Then
                    Return False
                End If
                ' After FileMode.Create the length is 0, so Lock and Unlock cover an empty range.
                fsd.Lock(0, fsd.Length)
                fsd.Unlock(0, fsd.Length)
                fsd.Write(New System.Text.UTF8Encoding(True).GetBytes("EMPTY"), 0, "EMPTY".Length)
                fsd.Close()
            End If
        Catch lex As Exception
            Return False
        End Try

        Return True
    End Function

    Private Shared Function AttemptToObtainReadAccessOnExistingFile() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Shows the metadata prompt dialog and maps its result. OK means UPDATED, while Abort, Cancel
    ''' and any other value mean ABORTED, and an unexpected value is also traced.
    ''' </summary>
    Public Shared Function DownloadMetaDataToDirectory(ByVal iTargetDirectory As String) As EnumMetaDataSyncResult

        'Starting Copied over code from older standard
        Dim lResult As Integer

        Dim lform As System.Windows.Forms.Form = New WADMetaDataGenerationPrompt

        lResult = _
            WADDialogStarter.ShowDialog(lform, Nothing)

        Select Case lResult
            Case System.Windows.Forms.DialogResult.Abort
                Return EnumMetaDataSyncResult.ABORTED
            Case System.Windows.Forms.DialogResult.OK
                Return EnumMetaDataSyncResult.UPDATED
            Case System.Windows.Forms.DialogResult.Cancel
                Return EnumMetaDataSyncResult.ABORTED
            Case Else
                Log.Trace.Fail("Unknown return type " & lResult & " from dialog Update Metadata")
                Return EnumMetaDataSyncResult.ABORTED
        End Select
    End Function
    ''' <summary>
    ''' Hands the mime table and the blob data from the download call to the client buffer writer.
    ''' </summary>
    Private Shared Sub DumpData(ByVal iMimes As RSZWMD_TX_MIME, ByVal iData As RSZW_T_BLOBDATA)

        BExCAServices.WriteClientBuffer(iMimes, iData)
    End Sub

    ''' <summary>
    ''' Replaces the live rules folder with the one from the download tree. The target is deleted,
    ''' with a failure only logged so the copy proceeds over what remains. It is then recreated and
    ''' synchronized from the source.
    ''' </summary>
    Private Sub CopyRules(ByVal i_fedir_root As String)

        Dim lptarget As String = ResolveFilename(WADDirectories.WADMDLANG & _
         "transform\rules\")
        If System.IO.Directory.Exists(lptarget) Then
            Try
                RemoveDirForcedFN(lptarget)
            Catch lex As Exception
                Log.Debug.Fail("Unable to delete" & lptarget)
                Log.Debug.Exception("Unable to delete " & lptarget, lex)
            End Try
        End If

        Log.Push(Log.Level.Debug, "$ Copy Initial (rules) ...")
        CreatePathFN(lptarget)

        Dim lpsource As String = i_fedir_root & _
            StripBWURN(WADDirectories.WADMDLANG & _
         "transform\rules\")
        SynchronizeDirectoriesFN( _
                lpsource, lptarget, True, False, Nothing)
    End Sub

    ''' <summary>
    ''' Runs the whole download and generation, reporting progress from 5 to 100, and the steps
    ''' depend on their order. The shared document must be loaded and WADcMetadata initialised
    ''' before rules are copied and files translated, since generation reads sMDNEWSTRINGXDOC.
    ''' Timestamp and revision are written just before synchronization. Any exception is traced and
    ''' ends the run without rethrowing, leaving whatever was already copied.
    ''' </summary>
    Public Sub DownloadMetadata()
        Try
            Dim lMimes As New RSZWMD_TX_MIME

            Dim lpsource As String = FEROOTDIRFN
            ' cTMPPrefix doubles as the root prefix handed to every Generate step.
            Dim lpnamInxsl As String = cTMPPrefix
            Dim lspOut As String = ""
            Dim lzwebfolder As String = ""
            Dim lplang As String = WADDirectories.customizeLangPrefix
            Dim lbgtvi As String = "TDV"
            Dim lbgtli As String = ""
            Dim lBINFO As String = ""
            Dim lNROUTXML As Integer
            Dim lOREPX() As Byte

            Dim liTYPE4096TT4 As New TBL4096Table
            Dim liTRFCFIXVAL As New RRXW1_FIXVALTable
            Dim liTERROR As New BAPIRET2Table
            Dim lIHTML As New RRXW3THTML
            Dim lOMIMES As New RSZWMD_TX_MIME
            Dim lOBLOBDATA As New RSZW_T_BLOBDATA
            Dim lOMIMESADD As New RSZWMD_TX_MIME

            ' When connected, a leftover tree from an earlier run is deleted and recreated, so the
            ' steps that keep existing files start with none. A failed delete is only logged.
            If CommunicationFactory.Connected Then
                If System.IO.Directory.Exists(lpsource) Then
                    Try
                        System.IO.Directory.Delete(lpsource, True)
                    Catch lex As Exception
                        Log.Debug.Exception("Failed to delete " & lpsource, lex)
                    End Try
                End If

                CreatePathFN(lpsource)
            End If

            'Start Receiver currently
            Dim lIREPx(9999999) As Byte

            Log.Push(Log.Level.Debug, "Pre RFC STATIC_METADATA_GET ...")

            If CommunicationFactory.Connected Then
                Dim lDTA As BExDidYouKnowProcessor = BExDidYouKnowProcessor.getProcessor("RSWADDIDYOUKNOW")
                If Not lDTA Is Nothing Then
                    RaiseEvent SetDidYouKnow(lDTA)
                End If
                RecordProgress(5, WADR3Text.WADText("882", "Connecting to BI System"), "Depending on the connection it can take a while. Please be patient...")

                Dim lMESSAGEX As New BICS_PROV_T_MESSAGE
                Dim lMsgText As String
                Dim lValue As Integer
                Dim lLaengeFixen As Integer

                Try
                    ' lbgtli sits in the argument position that GetServerMetaDataInformation uses
                    ' for the timestamp and is later written to the timestamp file. lBINFO
                    ' receives the metadata XML, and lOBLOBDATA with lOMIMESADD carry the content
                    ' handed to DumpData.
                    CommunicationFactory.RSWAD.RSWAD_STATIC_METADATA_IO(lpsource, lplang, lOREPX, lbgtvi, "", "070", "", lMsgText, lIREPx, lLaengeFixen, lspOut, lzwebfolder, lBINFO, lNROUTXML, lbgtli, "", liTYPE4096TT4, liTRFCFIXVAL, lMESSAGEX, lMimes, liTERROR, lIHTML, lOMIMES, lOBLOBDATA, lOMIMESADD)

                    WADRFCMessageDisplay.processRFCResult( _
                        lMESSAGEX, lValue, lMsgText, _
                        "RSWAD_STATIC_METADATA_IO")
                Catch lex As Exception
                    lValue = WADRFCMessageDisplay.ProcessRFCException(lex, lValue, "RSWAD_STATIC_METADATA_IO")
                End Try

                ' A non-zero message value is only reported to the debug log, and processing
                ' continues.
                If Not lValue = 0 Then
                    Log.Debug.Fail("and what?")
                End If

                lBINFO = ForceUTF8EncodingDeclarationinXML(lBINFO)
                lspOut = ForceUTF8EncodingDeclarationinXML(lspOut)

                '###############################################################
                'Now all the Information gathered in PRE should be stuffed into
                'a file
                Log.Push(Log.Level.Debug, "$ Post RFC RSWAD_STATIC_METADATA_GET")

                DumpData(lOMIMESADD, lOBLOBDATA)

                Log.Push(Log.Level.Debug, "$ Post RFC RSWAD_STATIC_METADATA_GET")

            Else
                Log.Push(Log.Level.Debug, "$ Not connected, Attempt to load static metadata...")
                ' Offline, the metadata XML comes from the file named by the -fmd command-line
                ' argument, with a built-in fallback path.
                lBINFO = FileToStringFN(BExEnvironment.Commandline.ArgValue("-fmd", "c:\temp\wadmd\wad_40metadata_all.xml"))
            End If
            RecordProgress(12, WADR3Text.WADText("883", "Cleaning Temporary Folder"), Nothing)
            '
            AssurePathExistsFN(ExtractPath(lpsource & StripBWURN(Resources.MDFile)))
            sMDNEWSTRINGXDOC = New BExXMLDoc
            ' Rewrites any XML 1.0 declaration that names an encoding to declare utf-8, so the
            ' file saved below always carries the same declaration. Example:
            ' encoding="windows-1252" becomes encoding="utf-8".
            lBINFO = System.Text.RegularExpressions.Regex.Replace(lBINFO, "<\?xml version=""1.0""\s+encoding=""[^""]*""\?>", "<?xml version=""1.0"" encoding=""utf-8""?>")

            sMDNEWSTRINGXDOC.LoadXml(lBINFO)
            sMDNEWSTRINGXDOC.Save(lpsource & StripBWURN(Resources.MDFile))

            'wichtig fr weitere Initialisierung in Resources und Co
            WADcMetadata.Init(lpsource & StripBWURN(Resources.MDFile))
            ' First of two rule copies, made right after the metadata is initialised.
            CopyRules(lpsource)

            Dim ltask As New WADR3TextMergeTask(cTMPPrefix)

            RecordProgress(26, WADR3Text.WADText("884", "Running the Translation"), Nothing)
            Log.Push(Log.Level.Debug, "$ Translate ...")
            ' Translates every *.xml file in the tree in place with the text merge task.
            ltask.TranslateDirectory(lpsource, New String() {"*.xml"}, Nothing)

            '########Preparation
            '##################
            RecordProgress(33, WADR3Text.WADText("885", "Preparing Schema"), Nothing)
            Log.Push(Log.Level.Debug, "$ Prepare Schema ...")

            'Schema based on new Detaitem
            Log.Push(Log.Level.Debug, "$ Generate Schema ...")
            GenerateXMLSchema(lpsource, lpnamInxsl)

            RecordProgress(35, WADR3Text.WADText("886", "Generating Auto Complete for BI-Terms"), Nothing)

            Log.Push(Log.Level.Debug, "$ Generate Auto Complete DB ...")
            GenerateIntellisenseDB(lpsource, lpnamInxsl)

            Log.Push(Log.Level.Debug, "$ Generate ISDB Done; Generate Item Trees...")

            RecordProgress(60, WADR3Text.WADText("887", "Generating Pattern Data"), Nothing)
            Log.Push(Log.Level.Debug, "$ Generate Patern data ...")

            GeneratePatternData(lpsource, lpnamInxsl)

            RecordProgress(68, WADR3Text.WADText("888", "Extracting Transforations"), Nothing)
            Log.Push(Log.Level.Debug, "$ Extract Transforms ...")

            ExtractTransforms(lpsource, lpnamInxsl)

            RecordProgress(74, WADR3Text.WADText("889", "Saving Metadata"), Nothing)
            Log.Push(Log.Level.Debug, "$ save Metadata ...")
            Log.Push("Copying Root")

            RecordProgress(74, WADR3Text.WADText("890", "Copying the Rules"), Nothing)
            ' The second copy also carries what the tree's rules folder gained since the first,
            ' such as the TEMPLATE_VALIDATION.xsl written by ExtractTransforms.
            CopyRules(lpsource)

            'Web-Item-Trees: This should be something that decides from available items
            'to a bunch of web item trees

            RecordProgress(75, WADR3Text.WADText("891", "Generating Web Item Trees"), Nothing)
            Log.Push(Log.Level.Debug, "$ Generate Item Trees ...")
            GenerateItemTrees(lpsource, lpnamInxsl)

            'now item snippets and new HEADER
            RecordProgress(76, WADR3Text.WADText("892", "Generating Web Item Snippets"), Nothing)
            Log.Push(Log.Level.Debug, "$ Generate Item Snippets ...")
            GenerateItemSnippets(lpsource, lpnamInxsl)

            'Take information from the server and create all needed in temp directory
            RecordProgress(84, WADR3Text.WADText("893", "Saving Current User-Configuration"), Nothing)

            Log.Push("Synchronizing Folders")
            ' Copies the live user configuration into the tree, so MergeUserConfigDataSets merges
            ' it and the later sync writes it back.
            SynchronizeDirectoriesFN(ResolveFilename(WADDirectories.WADMDLANG & _
            "CONFIG\USER\"), _
            lpsource & StripBWURN(WADDirectories.WADMDLANG & _
                    "CONFIG\USER\"), True, False, Nothing)

            Log.Push("Merge DTS")
            MergeUserConfigDataSets(lpsource, lpnamInxsl)

            RecordProgress(87, WADR3Text.WADText("894", "Copying Temporary Folders to the Destination"), Nothing)

            'Must be above all temporary survival (because of timestamp missing)
            If lbgtli = String.Empty Then
                ' A fixed fallback is used when the server sends no timestamp, so the timestamp
                ' file is never empty.
                lbgtli = "19991231120000"
            End If
            StringToFileFN(lpsource & StripBWURN(Resources.TimeStampFile), lbgtli)
            ' Records Frontend.Revision so that a later check can tell whether the folder came
            ' from another frontend revision.
            StringToFileFN(lpsource & StripBWURN(Resources.RevisionFile), Frontend.Revision().ToString)


            'movement in another part of the world
            Log.Push(Log.Level.Debug, "$ Copy Directory ...")

            Dim l_afs As String = ResolveFilename(WADDirectories.WADMDLANG)
            Dim larray As New ArrayList

            ' Synchronizes the tree's language folder into the live folder, collecting each
            ' problem as a line in larray.
            SynchronizeDirectoriesFN(lpsource & StripBWURN(WADDirectories.WADMDLANG), _
                              l_afs, True, False, larray)
            If larray.Count > 0 Then
                Dim lText As String = ""
                lText += WADR3Text.WADText("X16", "Following &1 problems occured on the update of the metadata folder.", larray.Count.ToString) & " " _
                      & WADR3Text.WADText("X17", "This leads to incomaptibilities in Metadata.") & vbNewLine _
                      & WADR3Text.WADText("X18", "Try to close all instances of WAD and restart the metadata download one more time.") & vbNewLine

                For Each lst As String In larray
                    lText &= lst & vbNewLine
                Next
                ' Cuts the message to 2500 characters plus a marker. Example: 200 problem lines of
                ' 30 characters exceed this, so the tail is dropped.
                If lText.Length > 2500 Then
                    lText = lText.Substring(0, 2500) & WADR3Text.WADText("X15", " ... [truncated] ...")
                End If
                Message.Error(WADR3Text.WADText("X14", "Error on Metadata upload"), lText)
            End If

            '########################################################
            ' Reset Of All Ressources

            RecordProgress(96, WADR3Text.WADText("895", "Resetting the Resources"), Nothing)
            Log.Push(Log.Level.Debug, "$ Reset Resources ...")
            ResetResources()

            RecordProgress(97, WADR3Text.WADText("896", "Removing Temporary Folder"), Nothing)
            Log.Push(Log.Level.Debug, "$ Remove Temp Directory ...")
            '###################################################################################################
            ' Remove All temporary Elements
            RemoveDirForcedFN(lpsource)
            ' Writes a description of the connection, versions and download time to the download
            ' user file. If reading any of these values throws, the file gets only the Windows
            ' domain and user name.
            Try
                StringToFile(Resources.DownloadUserFile, _
                  "System: " & CommunicationFactory.SAPConnection.BWSystem.ToString & ControlChars.CrLf & _
                  "Client: " & CommunicationFactory.SAPConnection.BWClient.ToString & ControlChars.CrLf & _
                  "BWLanguage: " & CommunicationFactory.SAPConnection.BWLanguage.ToString & ControlChars.CrLf & _
                  "Log System Name: " & CommunicationFactory.SAPConnection.BWLogSystemName.ToString & ControlChars.CrLf & _
                  "Server Version: " & CommunicationFactory.SAPConnection.ServerVersion.ToString & ControlChars.CrLf & _
                  "WAD Version: " & FileVersionInfo.GetVersionInfo( _
                  System.Reflection.Assembly.GetEntryAssembly.Location).FilePrivatePart & ControlChars.CrLf & _
                  "Is Unicode ABAP: " & CommunicationFactory.SAPConnection.isUnicodeABAPStack.ToString & ControlChars.CrLf & _
                  "Is NW 70 or higher: " & CommunicationFactory.SAPConnection.IsNW70ServerOrHigher.ToString & ControlChars.CrLf & _
                  "Is Content System: " & CommunicationFactory.SAPConnection.BWIsContentSystem.ToString & ControlChars.CrLf & _
                  "Is Customer System: " & CommunicationFactory.SAPConnection.BWIsCustomerSystem.ToString & ControlChars.CrLf & _
                  "Is SAP System: " & CommunicationFactory.SAPConnection.BWIsSAPSystem.ToString & ControlChars.CrLf & _
                  "Is RTL Language: " & CommunicationFactory.SAPConnection.BWisRTLLanguage.ToString & ControlChars.CrLf & _
                  "BW Codepage Appl: " & CommunicationFactory.SAPConnection.BWCodepageAppl.ToString & ControlChars.CrLf & _
                  "BW Codepage DB: " & CommunicationFactory.SAPConnection.BWCodepageDB.ToString & ControlChars.CrLf & _
                  "Default Portal: " & BExURLServices.ConstructStartURL(BExObjectType.RSWAD, "DUMMY") & ControlChars.CrLf & _
                  "Download Time Stamp (utc): " & DateTime.UtcNow.ToLongDateString & " " & DateTime.UtcNow.ToLongTimeString & ControlChars.CrLf & _
                  "Download Time Stamp (local): " & DateTime.Now.ToLocalTime.ToLongDateString & " " & DateTime.Now.ToLocalTime.ToLongTimeString)
            Catch lex As Exception
                StringToFile(Resources.DownloadUserFile, _
                   "Windows User: " & System.Environment.UserDomainName & "/" & System.Environment.UserName)
            End Try

            ' Recreates the dummy file that AttemptToCreateTestFile reopens during the next check.
            StringToFile(Resources.DownloadDumyFile, "EMPTY")

            RecordProgress(100, WADR3Text.WADText("897", "Metadata Initialization Done"), Nothing)
        Catch e As Exception
            Log.Trace.Exception(e)
        End Try
    End Sub

    End Class
