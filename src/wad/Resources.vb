Namespace Global.com.sap.bi.et.wad.wadconst

    ''' <summary>
    ''' The files of the metadata folder, as URNs below WADDirectories.WADMDLANG.
    ''' </summary>
    Public Class Resources

        ''' <summary>
        ''' This is plain concatenation with no separator added, so WADDirectories.WADMDLANG must
        ''' end with one. It is read on every call, so the properties below follow any change to it,
        ''' except the cached tag list location. The result still goes through
        ''' BExFileServices.ResolveFilename: a bw:\ name goes under MetadataRoot, a rooted path
        ''' stays as it is, and any other name goes under the temp bw\ folder.
        ''' </summary>
        Private Shared Function InLanguageFolder(ByVal iName As String) As String
            Return WADDirectories.WADMDLANG & iName
        End Function

        Public Shared ReadOnly Property MDFile() As String
            Get
                Return InLanguageFolder("metadata\wadmetadata.xml")
            End Get
        End Property

        ''' <summary>
        ''' Schema files sit in the schema subfolder, the same one that holds the tag list.
        ''' </summary>
        Public Shared ReadOnly Property RSWADMDSchemaExplicit() As String
            Get
                Return InLanguageFolder("schema\bi_explicit.xsd")
            End Get
        End Property

        ''' <summary>
        ''' The two dtsIS files share CONFIG\SYSTEM and differ only by the _handcrafted suffix.
        ''' </summary>
        Public Shared ReadOnly Property DTSIS() As String
            Get
                Return InLanguageFolder("CONFIG\SYSTEM\dtsIS.xml")
            End Get
        End Property

        Public Shared ReadOnly Property DTSISHandcrafted() As String
            Get
                Return InLanguageFolder("CONFIG\SYSTEM\dtsIS_handcrafted.xml")
            End Get
        End Property

        ''' <summary>
        ''' Each SYSTEM file here has a USER counterpart with the same file name in CONFIG\USER.
        ''' BExCommonData.MergeDataSet can read a system file into a user set, keeping the user row
        ''' wherever a primary key matches.
        ''' </summary>
        Public Shared ReadOnly Property DTSTableStylesSYSTEM() As String
            Get
                Return InLanguageFolder("CONFIG\SYSTEM\TableStyles.xml")
            End Get
        End Property

        Public Shared ReadOnly Property DTSTableStylesUSER() As String
            Get
                Return InLanguageFolder("CONFIG\USER\TableStyles.xml")
            End Get
        End Property

        Public Shared ReadOnly Property DTSMimeDirectoriesSYSTEM() As String
            Get
                Return InLanguageFolder("CONFIG\SYSTEM\MimeDirectories.xml")
            End Get
        End Property

        Public Shared ReadOnly Property DTSMimeDirectoriesUSER() As String
            Get
                Return InLanguageFolder("CONFIG\USER\MimeDirectories.xml")
            End Get
        End Property

        ''' <summary>
        ''' Unlike the validation template below, this file is in the language folder's templates
        ''' subfolder.
        ''' </summary>
        Public Shared ReadOnly Property PT_VALIDATION_RULES_T() As String
            Get
                Return InLanguageFolder("templates\PT_VALIDATION_RULES_T.xml")
            End Get
        End Property

        ''' <summary>
        ''' The validation files are built from WADDirectories.WADVALIDATION, not from the language
        ''' folder, so they move independently of it. The two differ only in the extension, .xml
        ''' versus .xmlt.
        ''' </summary>
        Public Shared ReadOnly Property VALIDATION_TEMPLATE_XML() As String
            Get
                Return WADDirectories.WADVALIDATION & "VALIDATION_TEMPLATE.xml"
            End Get
        End Property

        Public Shared ReadOnly Property VALIDATION_TEMPLATE_XMLT() As String
            Get
                Return WADDirectories.WADVALIDATION & "VALIDATION_TEMPLATE.xmlt"
            End Get
        End Property

        Public Shared ReadOnly Property DialogConfigNewFile() As String
            Get
                Return InLanguageFolder("dialogs\DialogConfigNew.xml")
            End Get
        End Property

        Public Shared ReadOnly Property DialogConfigCommandFile() As String
            Get
                Return InLanguageFolder("dialogs\DialogConfigCommand.xml")
            End Get
        End Property

        ''' <summary>
        ''' The item name becomes a folder below WADDirectories.WADMDLANGMDITEM, so DialogPath("X")
        ''' gives that prefix followed by X\dialog.xml. PatternStyle follows the same scheme with
        ''' pattern.xml.
        ''' </summary>
        Public Shared Function DialogPath(ByVal iItem As String) As String
            Return WADDirectories.WADMDLANGMDITEM & iItem & "\dialog.xml"
        End Function

        Public Shared Function PatternStyle(ByVal iItem As String) As String
            Return WADDirectories.WADMDLANGMDITEM & iItem & "\pattern.xml"
        End Function

        ''' <summary>
        ''' The .dat and .xml item trees share the name ItemTree0 and differ only in extension.
        ''' </summary>
        Public Shared ReadOnly Property ItemTree0() As String
            Get
                Return InLanguageFolder("itemtree\ItemTree0.dat")
            End Get
        End Property

        Public Shared ReadOnly Property ItemTree0xml() As String
            Get
                Return InLanguageFolder("itemtree\ItemTree0.xml")
            End Get
        End Property

        ''' <summary>
        ''' The text files from here through DownloadTempFile sit directly in the language folder,
        ''' not in a subfolder.
        ''' </summary>
        Public Shared ReadOnly Property TimeStampFile() As String
            Get
                Return InLanguageFolder("timestamp.txt")
            End Get
        End Property

        Public Shared ReadOnly Property RevisionFile() As String
            Get
                Return InLanguageFolder("revision.txt")
            End Get
        End Property

        Public Shared ReadOnly Property DownloadUserFile() As String
            Get
                Return InLanguageFolder("download_report.txt")
            End Get
        End Property

        Public Shared ReadOnly Property DownloadDumyFile() As String
            Get
                Return InLanguageFolder("download_dummy.txt")
            End Get
        End Property

        Public Shared ReadOnly Property DownloadTempFile() As String
            Get
                Return InLanguageFolder("download_test.tmp")
            End Get
        End Property

        ''' <summary>
        ''' The tag list: its location is kept until ResetResources (or a new metadata root).
        ''' </summary>
        Public Class TagListFile
            ''' <summary>
            ''' Nothing until the first read. It is then filled once from the language folder of
            ''' that moment and returned unchanged, even after WADDirectories.WADMDLANG changes,
            ''' until ResetResources clears it.
            ''' </summary>
            Private Shared sLocation As String

            Public Shared ReadOnly Property TagListFileLocation() As String
                Get
                    If sLocation Is Nothing Then sLocation = InLanguageFolder("schema\taglist.xml")
                    Return sLocation
                End Get
            End Property

            ''' <summary>
            ''' The next read of TagListFileLocation then recomputes the location from the current
            ''' language folder.
            ''' </summary>
            Public Shared Sub ResetResources()
                sLocation = Nothing
            End Sub
        End Class

        Public Class WADImages
            ''' <summary>
            ''' The preview name is the type plus .gif, so type Chart gives mime\preview\Chart.gif
            ''' below the language folder. The type is used as given, with no escaping.
            ''' </summary>
            Public Shared Function WADMDItemInitialPreviewPath(ByVal iType As String) As String
                Return InLanguageFolder("mime\preview\" & iType & ".gif")
            End Function
        End Class

    End Class

    ''' <summary>
    ''' The XSLT rules and snippet files, as URNs below WADDirectories.WADMDLANG.
    ''' </summary>
    Public Class rules

        ''' <summary>
        ''' Every rule lives in transform\rules\ below the language folder, and a name with a
        ''' backslash, as in Template2Errors, reaches a subfolder there. A rule name passed to
        ''' BExXMLDoc.TransformByRule is resolved there and loaded as an XSLT file.
        ''' </summary>
        Private Shared Function RuleFile(ByVal iFile As String) As String
            Return WADDirectories.WADMDLANG & "transform\rules\" & iFile
        End Function

        Public Shared ReadOnly Property RSWADMD2Schema() As String
            Get
                Return RuleFile("RSWADMD2Schema.xsl")
            End Get
        End Property

        Public Shared ReadOnly Property Metadata2NewDialogTree() As String
            Get
                Return RuleFile("Metadata2NewDialogTree.xsl")
            End Get
        End Property

        Public Shared ReadOnly Property Metadata2CommandDialogTree() As String
            Get
                Return RuleFile("Metadata2CommandDialogTree.xsl")
            End Get
        End Property

        Public Class ItemTree
            Public Shared ReadOnly Property RSWADMD2ItemTab() As String
                Get
                    Return RuleFile("RSWADMD2ItemTab.xsl")
                End Get
            End Property
        End Class

        Public Class Generic2Compact
            Public Shared ReadOnly Property Rule() As String
                Get
                    Return RuleFile("Generic2Compact.xsl")
                End Get
            End Property
        End Class

        Public Class RSWADMD2ItemParameterSnippet
            Public Shared ReadOnly Property Rule() As String
                Get
                    Return RuleFile("RSWADMD2ItemParameterSnippet.xsl")
                End Get
            End Property
        End Class

        Public Class Template2Errors
            Public Shared ReadOnly Property Prepare_Template_Validation() As String
                Get
                    Return RuleFile("template2errors\Prepare_Template_Validation.xsl")
                End Get
            End Property
        End Class

        ''' <summary>
        ''' These three build their path without InLanguageFolder. The result is the same prefix
        ''' concatenation, in the snippets subfolder.
        ''' </summary>
        Public Class ClipboardContent
            Public Shared ReadOnly Property txtHTML() As String
                Get
                    Return WADDirectories.WADMDLANG & "snippets\snippets_html.txt"
                End Get
            End Property

            Public Shared ReadOnly Property txtRTF() As String
                Get
                    Return WADDirectories.WADMDLANG & "snippets\snippets_rtf.txt"
                End Get
            End Property

            Public Shared ReadOnly Property txtTXT() As String
                Get
                    Return WADDirectories.WADMDLANG & "snippets\snippets_txt.txt"
                End Get
            End Property
        End Class

    End Class

End Namespace
