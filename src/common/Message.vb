Namespace Global.com.sap.bi.et.common

    ''' <summary>Message boxes.</summary>
    Public Class Message

        ''' <summary>The style's button and icon bits match the message box enums.</summary>
        Public Shared Sub MsgBox(ByVal iText As String, ByVal iStyle As MsgBoxStyle, ByVal iTitle As String)
            ' With MsgBoxStyle.YesNo Or MsgBoxStyle.Question, which is 36, 36 And 7 gives 4
            ' (MessageBoxButtons.YesNo) and 36 And &H70 gives 32 (MessageBoxIcon.Question).
            ' Default-button and modality bits are dropped.
            System.Windows.Forms.MessageBox.Show(iText, iTitle, _
                CType(iStyle And 7, System.Windows.Forms.MessageBoxButtons), _
                CType(iStyle And &H70, System.Windows.Forms.MessageBoxIcon))
        End Sub

        Public Shared Sub [Error](ByVal iTitle As String, ByVal iText As String)
            System.Windows.Forms.MessageBox.Show(iText, iTitle, _
                System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Sub

    End Class

    ''' <summary>Marks a running server call: wait cursor and a log line.</summary>
    Public Class State

        ''' <summary>
        ''' Holds only the latest name. After nested calls, each Free logs the innermost name, and a
        ''' Free before any ServerCall logs an empty name.
        ''' </summary>
        Private Shared sCall As String

        Public Shared Sub ServerCall(ByVal iName As String)
            sCall = iName
            Log.Push("Server call " & iName)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        End Sub

        ''' <summary>
        ''' Pair it with each ServerCall, also when the call fails, so the done line matches the
        ''' start line and the default cursor returns.
        ''' </summary>
        Public Shared Sub Free()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Log.Push("Server call " & sCall & " done")
        End Sub

    End Class

End Namespace
