Imports com.sap.bi.et.common
Imports com.sap.bi.et.wad.WADMetadataGeneration

''' <summary>Generation without a connection, from the metadata file named by -fmd.</summary>
Public Class OfflineTests

    <Fact>
    Public Sub MetadataFileIsGeneratedFromAndNamesLeavingTheRootAreSkipped()
        Connect()
        ' Dropping the connection makes the generation run with no server, from the file named by
        ' -fmd.
        Disconnect()
        Try
            Dim lDir As String = NewMetadataDir()
            Dim lDownload As String = Path.GetTempPath() & "bw/tmpDOWNLOAD/"
            BExFileServices.SynchronizeDirectoriesFN(Path.Combine(SystemDir, "files"), lDownload, True, False, Nothing)
            ' The sample metadata gets an extra item named OFFLINE, which proves the output came
            ' from this file, and three entries whose names climb out of the root with ..\
            ' segments.
            Dim lMD As String = File.ReadAllText(Path.Combine(SystemDir, "metadata.xml")).Replace("<m:mitems>", _
                "<m:mitems><m:it in=""OFFLINE"" ic=""ITE""/>").Replace("</m:mitemdata>", _
                "<m:id dt=""DVA"" in=""..\..\..\..\escaped"" en=""1"" da=""x""/>" & _
                "<m:id dt=""IDA"" in=""..\..\..\..\escaped"" en=""1"" da=""x""/>" & _
                "<m:id dt=""FIX"" in=""A\..\..\..\..\..\escaped"" en=""1"" da=""x""/></m:mitemdata>")
            Dim lFN As String = lDir & "offline.xml"
            File.WriteAllText(lFN, lMD)
            ' The real arguments and the connection are restored in Finally, so later tests are
            ' not affected.
            BExEnvironment.Commandline.Args = {"wad", "-fmd", lFN}

            Call New WADMetadataGeneration().DownloadMetadata()

            Assert.Contains("name=""OFFLINE""", File.ReadAllText(Live(lDir, "schema/taglist.xml")))
            ' Neither the temp folder nor its bw folder may hold an entry starting with escaped,
            ' so none of the three names was written outside the root.
            For Each lOutside As String In {Path.GetTempPath(), Path.GetTempPath() & "bw"}
                Assert.Empty(Directory.GetFileSystemEntries(lOutside, "escaped*"))
            Next
        Finally
            BExEnvironment.Commandline.Args = Environment.GetCommandLineArgs()
            Connect()
        End Try
    End Sub

End Class
