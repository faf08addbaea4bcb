Imports com.sap.bi.et.common
Imports com.sap.bi.et.Communication.RSWAD
Imports com.sap.bi.et.wad.wadconst

Namespace Global.com.sap.bi.et.wad.WADServices

    Public Class WADDialogStarter
        ''' <summary>Shows iForm modally in front of iOwner (Nothing: the active window).</summary>
        Public Shared Function ShowDialog(ByVal iForm As System.Windows.Forms.Form, ByVal iOwner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
            Return iForm.ShowDialog(iOwner)
        End Function
    End Class

    ''' <summary>
    ''' Evaluates the outcome of a server call.
    ''' </summary>
    Public Class WADRFCMessageDisplay

        ''' <summary>
        ''' eValue becomes the number of error messages (type E) and eText the first one's text,
        ''' which is shown; without errors eValue is 0 and eText empty.
        ''' </summary>
        Public Shared Sub processRFCResult(ByVal iMessages As BICS_PROV_T_MESSAGE, ByRef eValue As Integer, ByRef eText As String, ByVal iFunction As String)
            Dim lErrors = iMessages.Where(Function(m) m.MSGTY = "E").ToList()
            eValue = lErrors.Count
            eText = String.Empty
            If eValue = 0 Then Return
            eText = lErrors(0).MESSAGE
            Log.Push(iFunction & ": " & eText)
            Message.Error(WADR3Text.WADText("X20", "Error in &1", iFunction), eText)
        End Sub

        ''' <summary>
        ''' Logs a failed server call and returns iValue, or -1 when iValue is 0.
        ''' </summary>
        Public Shared Function ProcessRFCException(ByVal iEx As Exception, ByVal iValue As Integer, ByVal iFunction As String) As Integer
            Dim lText As String = iFunction & ": " & iEx.Message
            If TypeOf iEx Is TimeoutException OrElse _
               System.Text.RegularExpressions.Regex.IsMatch(iEx.Message, "time[d ]*out", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                lText = WADR3Text.WADText("X21", "&1: the server did not answer in time; check the connection and try again.", iFunction)
            End If
            Log.Debug.Exception(lText, iEx)
            Return If(iValue = 0, -1, iValue)
        End Function

    End Class

End Namespace
