Imports com.sap.bi.et.Communication
Imports com.sap.bi.et.wad.WADMetadataGeneration

''' <summary>
''' Plays the calling application's part: it logs on to the BI system and makes sure that the local
''' metadata is there and current, then prints the result (OK, UPDATED or ABORTED).
''' </summary>
Module Program

    <STAThread()> _
    Sub Main()
        CommunicationFactory.LogOn(Nothing, True, BExSAPConnection.BExDebugLevel.Init)
        Console.WriteLine(WADMetadataGeneration.AssureMetadataExistingAndCurrent().ToString)
    End Sub

End Module
