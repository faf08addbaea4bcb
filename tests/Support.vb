Imports com.sap.bi.et.Communication
Imports com.sap.bi.et.wad.wadconst

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Sets things up as the calling application does: the sample system of stubs/, a metadata folder
''' and the logon.
''' </summary>
Module Support

    Public ReadOnly SystemDir As String = FindSystem()

    Private Function FindSystem() As String
        Dim lDir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(lDir, "stubs", "system"))
            lDir = Path.GetDirectoryName(lDir.TrimEnd("/"c))
        Loop
        Return Path.Combine(lDir, "stubs", "system")
    End Function

    ''' <summary>A new empty metadata folder, given to the program and set as the root of the URNs.</summary>
    Public Function NewMetadataDir() As String
        Dim lDir As String = Path.Combine(Path.GetTempPath(), "mdtest" & Guid.NewGuid.ToString("N")) & "/"
        Directory.CreateDirectory(lDir)
        Environment.SetEnvironmentVariable("BEXWAD_METADATADIR", lDir)
        WADDirectories.Version = "070"
        WADDirectories.SetMetadataURN(lDir)
        Return lDir
    End Function

    ''' <summary>Logs on to the sample system (a logon checks the metadata of a new folder).</summary>
    Public Sub Connect()
        Environment.SetEnvironmentVariable("BEXWAD_SYSTEM", SystemDir)
        If Not CommunicationFactory.Connected Then
            NewMetadataDir()
            Assert.True(CommunicationFactory.LogOn(Nothing, False, BExSAPConnection.BExDebugLevel.Init))
        End If
    End Sub

    ''' <summary>Ends the connection, as a closed session does.</summary>
    Public Sub Disconnect()
        GetType(CommunicationFactory).GetField("sProxy", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
    End Sub

    ''' <summary>The file of the live folder below the metadata folder.</summary>
    Public Function Live(ByVal iDir As String, ByVal iName As String) As String
        Return Path.Combine(iDir, "070", "EN", iName)
    End Function

End Module
