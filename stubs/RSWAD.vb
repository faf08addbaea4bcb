' Stand-in for the BI server's metadata function, answering from the system folder named by BEXWAD_SYSTEM.
Namespace com.sap.bi.et.Communication.RSWAD

    Public Class RSZWMD_S_MIME
        Public Property FILENAME As String
        Public Property OFFSET As Integer
        Public Property LENGTH As Integer
    End Class
    ''' <summary>File list: each entry is a slice of the concatenated blob.</summary>
    Public Class RSZWMD_TX_MIME
        Inherits List(Of RSZWMD_S_MIME)
    End Class

    Public Class RSZW_S_BLOBDATA
        Public Property LINE As Byte()
    End Class
    ''' <summary>File bytes in lines of 1024 bytes (the last may be shorter).</summary>
    Public Class RSZW_T_BLOBDATA
        Inherits List(Of RSZW_S_BLOBDATA)
    End Class

    Public Class BICS_PROV_S_MESSAGE
        ''' <summary>"E", "W" or "I".</summary>
        Public Property MSGTY As String
        Public Property MESSAGE As String
    End Class
    Public Class BICS_PROV_T_MESSAGE
        Inherits List(Of BICS_PROV_S_MESSAGE)
    End Class

    Public Class TBL4096Table
        Inherits List(Of String)
    End Class
    Public Class RRXW1_FIXVALTable
        Inherits List(Of String)
    End Class
    Public Class BAPIRET2Table
        Inherits List(Of String)
    End Class
    Public Class RRXW3THTML
        Inherits List(Of String)
    End Class

    ''' <summary>The function proxy of a logged-on system.</summary>
    Public Class RSWADProxy
        ''' <summary>KEY=VALUE lines of settings.txt; Nothing when the folder or the file is missing.</summary>
        Public Shared Function ReadSettings() As Dictionary(Of String, String)
            Dim lDir As String = Environment.GetEnvironmentVariable("BEXWAD_SYSTEM")
            If String.IsNullOrEmpty(lDir) OrElse Not File.Exists(Path.Combine(lDir, "settings.txt")) Then Return Nothing
            Dim lSet As New Dictionary(Of String, String)
            For Each lLine As String In File.ReadAllLines(Path.Combine(lDir, "settings.txt"))
                Dim lPos As Integer = lLine.IndexOf("="c)
                If lPos > 0 Then lSet(lLine.Substring(0, lPos).Trim) = lLine.Substring(lPos + 1).Trim
            Next
            Return lSet
        End Function

        ''' <summary>Logs on; refused when the system folder is missing.</summary>
        Public Sub New()
            If ReadSettings() Is Nothing Then Throw New IOException("Logon refused: no system folder at BEXWAD_SYSTEM")
        End Sub

        ''' <summary>
        ''' CMP returns time stamp (15) and version (16); TDV also the metadata document (13) and
        ''' every file under files\ (24 bytes, 25 list, names prefixed with 1). An unknown language
        ''' (2) gives one error message (19) only. The other positions stay as they are.
        ''' </summary>
        Public Sub RSWAD_STATIC_METADATA_IO(ByRef iClientFolder As String, ByRef iLanguage As String, ByRef p3 As Byte(), _
            ByRef iType As String, ByRef p5 As String, ByRef p6 As String, ByRef p7 As String, ByRef p8 As String, _
            ByRef p9 As Byte(), ByRef p10 As Integer, ByRef p11 As String, ByRef p12 As String, ByRef eMetadata As String, _
            ByRef p14 As Integer, ByRef eTimeStamp As String, ByRef eVersion As String, ByRef p17 As TBL4096Table, _
            ByRef p18 As RRXW1_FIXVALTable, ByRef eMessages As BICS_PROV_T_MESSAGE, ByRef p20 As RSZWMD_TX_MIME, _
            ByRef p21 As BAPIRET2Table, ByRef p22 As RRXW3THTML, ByRef p23 As RSZWMD_TX_MIME, _
            ByRef eBlob As RSZW_T_BLOBDATA, ByRef eFiles As RSZWMD_TX_MIME)
            Dim lSet As Dictionary(Of String, String) = ReadSettings()
            If lSet Is Nothing Then Throw New IOException("Connection lost: no system folder at BEXWAD_SYSTEM")
            If Array.IndexOf(lSet("LANGUAGES").Split(","c), iLanguage) < 0 Then
                eMessages.Add(New BICS_PROV_S_MESSAGE With {.MSGTY = "E", .MESSAGE = "Language " & iLanguage & " is not installed in system " & lSet("SYSTEM")})
                Return
            End If
            eTimeStamp = lSet("TIMESTAMP")
            eVersion = lSet("VERSION")
            If iType <> "TDV" Then Return

            Dim lDir As String = Environment.GetEnvironmentVariable("BEXWAD_SYSTEM")
            eMetadata = File.ReadAllText(Path.Combine(lDir, "metadata.xml"))
            Dim lRoot As String = Path.Combine(lDir, "files")
            Dim lAll As New List(Of Byte)
            For Each lFN As String In Directory.GetFiles(lRoot, "*", SearchOption.AllDirectories)
                Dim lData As Byte() = File.ReadAllBytes(lFN)
                eFiles.Add(New RSZWMD_S_MIME With {.FILENAME = iClientFolder & lFN.Substring(lRoot.Length + 1).Replace("/"c, "\"c), _
                    .OFFSET = lAll.Count, .LENGTH = lData.Length})
                lAll.AddRange(lData)
            Next
            For lPos As Integer = 0 To lAll.Count - 1 Step 1024
                eBlob.Add(New RSZW_S_BLOBDATA With {.LINE = lAll.GetRange(lPos, Math.Min(1024, lAll.Count - lPos)).ToArray})
            Next
        End Sub
    End Class

End Namespace
