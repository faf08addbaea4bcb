Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.Communication
Imports com.sap.bi.et.wad.WADMetadataGeneration
Imports Result = com.sap.bi.et.wad.WADMetadataGeneration.WADMetadataGeneration.EnumMetaDataSyncResult

Public Class MetadataCheckTests

    <Fact>
    Public Sub EmptyFolderIsDownloadedThenFoundCurrent()
        Connect()
        Dim lDir As String = NewMetadataDir()
        ' A fresh folder with no metadata must report UPDATED and fill its live folder (070/EN
        ' below it), while a second check with nothing changed reports OK.
        Assert.Equal(Result.UPDATED, WADMetadataGeneration.AssureMetadataExistingAndCurrent())
        Assert.True(File.Exists(Live(lDir, "schema/taglist.xml")))
        Assert.Equal(Result.OK, WADMetadataGeneration.AssureMetadataExistingAndCurrent())
    End Sub

    <Fact>
    Public Sub LowerRevisionOrNewerServerStampDownloadsAgain()
        Connect()
        Dim lDir As String = NewMetadataDir()
        Assert.Equal(Result.UPDATED, WADMetadataGeneration.AssureMetadataExistingAndCurrent())

        ' A stored revision one below the frontend's makes the metadata stale, so the check
        ' downloads again and rewrites revision.txt with the current revision.
        File.WriteAllText(Live(lDir, "revision.txt"), (Frontend.Revision() - 1).ToString)
        Assert.Equal(Result.UPDATED, WADMetadataGeneration.AssureMetadataExistingAndCurrent())
        Assert.Equal(Frontend.Revision().ToString, File.ReadAllText(Live(lDir, "revision.txt")))

        ' A stamp older than the server's also forces a download, after which timestamp.txt holds
        ' the server's value asserted below.
        File.WriteAllText(Live(lDir, "timestamp.txt"), "20240115092959")
        Assert.Equal(Result.UPDATED, WADMetadataGeneration.AssureMetadataExistingAndCurrent())
        Assert.Equal("20240115093000", File.ReadAllText(Live(lDir, "timestamp.txt")))
    End Sub

    <Fact>
    Public Sub AbortStopsTheDownloadBeforeItPublishes()
        Connect()
        Dim lDir As String = NewMetadataDir()
        ' The prompt's private thread field is read by reflection, so the test can tell when the
        ' download worker has started.
        Dim lThread As Reflection.FieldInfo = GetType(WADMetaDataGenerationPrompt).GetField("mThread", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim lPrompt As WADMetaDataGenerationPrompt = Nothing
        ' A Windows Forms timer ticks only through the message loop, so this relies on the check
        ' keeping the prompt shown while the call below is still running.
        Dim lTimer As New System.Windows.Forms.Timer With {.Interval = 20}
        AddHandler lTimer.Tick, Sub()
                                    lPrompt = System.Windows.Forms.Application.OpenForms.OfType(Of WADMetaDataGenerationPrompt)().FirstOrDefault()
                                    ' Until the prompt and its thread both exist, the tick returns
                                    ' and the timer keeps polling every 20 ms.
                                    If lPrompt Is Nothing OrElse lThread.GetValue(lPrompt) Is Nothing Then Return
                                    lTimer.Stop()
                                    CType(lPrompt.Controls.Find("btnCancel", True)(0), System.Windows.Forms.Button).PerformClick()
                                End Sub
        lTimer.Start()
        Assert.Equal(Result.ABORTED, WADMetadataGeneration.AssureMetadataExistingAndCurrent())
        ' Waiting up to ten seconds for the worker to end makes sure it has stopped before the
        ' folder is inspected.
        Assert.True(CType(lThread.GetValue(lPrompt), Threading.Thread).Join(10000))
        Assert.False(File.Exists(Live(lDir, "timestamp.txt")))
    End Sub

    <Fact>
    Public Sub LogonToAMissingSystemIsRefused()
        Connect()
        Disconnect()
        Try
            ' Pointing the system variable at a folder that does not exist must make the logon
            ' fail and leave no connection.
            Environment.SetEnvironmentVariable("BEXWAD_SYSTEM", Path.Combine(SystemDir, "missing"))
            Assert.False(CommunicationFactory.LogOn(Nothing, False, BExSAPConnection.BExDebugLevel.Init))
            Assert.False(CommunicationFactory.Connected)
        Finally
            ' Connect sets the variable back to the sample system and logs on again for the later
            ' tests.
            Connect()
        End Try
    End Sub

End Class
