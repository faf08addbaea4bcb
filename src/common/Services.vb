Imports com.sap.bi.et.common.BExObjects
Imports com.sap.bi.et.Communication
Imports com.sap.bi.et.Communication.RSWAD

Namespace Global.com.sap.bi.et.common

    Public Class BExRegistryServices

        ''' <summary>The value under the user's key Software\BEx\&lt;section&gt;, or the default when absent.</summary>
        Public Shared Function RegistryGetBool(ByVal iSection As String, ByVal iKey As String, ByVal iDefault As Boolean) As Boolean
            Using lKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\BEx\" & iSection)
                If lKey Is Nothing Then Return iDefault
                Return CBool(lKey.GetValue(iKey, iDefault))
            End Using
        End Function

    End Class

    Public Class BExEnvironment

        Public Class Commandline

            ''' <summary>The command-line arguments (settable for tests).</summary>
            Public Shared Args As String() = Environment.GetCommandLineArgs()

            ''' <summary>The argument after iName, or the default when there is none.</summary>
            Public Shared Function ArgValue(ByVal iName As String, ByVal iDefault As String) As String
                Dim lIdx As Integer = Array.IndexOf(Args, iName)
                If lIdx < 0 OrElse lIdx + 1 >= Args.Length Then Return iDefault
                Return Args(lIdx + 1)
            End Function

        End Class

    End Class

    Public Class BExURLServices

        ''' <summary>The connected system's web address with the object as a query parameter.</summary>
        Public Shared Function ConstructStartURL(ByVal iType As BExObjectType, ByVal iName As String) As String
            Dim lParam As String = Nothing
            Select Case iType
                Case BExObjectType.RSWAD
                    lParam = "TEMPLATE"
            End Select
            Return CommunicationFactory.SAPConnection.WebAddress & "?" & lParam & "=" & Uri.EscapeDataString(iName)
        End Function

    End Class

    Public Class BExCAServices

        ''' <summary>
        ''' Joins the blob lines and writes each mime row's OFFSET/LENGTH slice to
        ''' ResolveFilename(FILENAME), creating folders.
        ''' </summary>
        Public Shared Sub WriteClientBuffer(ByVal iMimes As RSZWMD_TX_MIME, ByVal iBlob As RSZW_T_BLOBDATA)
            Dim lAll As New MemoryStream
            For Each lLine As RSZW_S_BLOBDATA In iBlob
                lAll.Write(lLine.LINE, 0, lLine.LINE.Length)
            Next
            Dim lBytes As Byte() = lAll.ToArray()
            For Each lMime As RSZWMD_S_MIME In iMimes
                Dim lFN As String = BExFileServices.ResolveFilename(lMime.FILENAME)
                BExFileServices.AssurePathExistsFN(BExFileServices.ExtractPath(lFN))
                Using lOut As FileStream = File.Create(lFN)
                    lOut.Write(lBytes, lMime.OFFSET, lMime.LENGTH)
                End Using
            Next
        End Sub

    End Class

    Public Class BExTextPool

        ''' <summary>The value of the given text="…" attribute; empty when there is none.</summary>
        Public Shared Function BWTextReport(ByVal iReport As String, ByVal iTextAttr As String) As String
            Dim lStart As Integer = iTextAttr.IndexOf(""""c)
            If lStart < 0 Then Return String.Empty
            Return iTextAttr.Substring(lStart + 1, iTextAttr.LastIndexOf(""""c) - lStart - 1)
        End Function

    End Class

End Namespace
