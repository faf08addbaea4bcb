Namespace Global.com.sap.bi.et.common

    ''' <summary>Log lines on standard error.</summary>
    Public Class Log

        ''' <summary>
        ''' Push writes the member's name in capitals as the tag; Level.Debug gives "DEBUG".
        ''' </summary>
        Public Enum Level
            Debug
            Info
        End Enum

        Public Shared ReadOnly Debug As New Channel("DEBUG")
        Public Shared ReadOnly Trace As New Channel("TRACE")

        ''' <summary>
        ''' Shorthand for an Info line without an object.
        ''' </summary>
        Public Shared Sub Push(ByVal iText As String)
            Push(Level.Info, iText)
        End Sub

        ''' <summary>
        ''' A given object is appended after a space through its ToString, so Push(Level.Info,
        ''' "Logon", 3) writes the time, then "INFO Logon 3".
        ''' </summary>
        Public Shared Sub Push(ByVal iLevel As Level, ByVal iText As String, Optional ByVal iObject As Object = Nothing)
            Write(iLevel.ToString.ToUpper, iText & If(iObject Is Nothing, "", " " & iObject.ToString))
        End Sub

        ''' <summary>
        ''' Each line is the local time to the millisecond, the tag and the text. It goes to
        ''' standard error, leaving standard output to results such as the one Program prints.
        ''' </summary>
        Private Shared Sub Write(ByVal iTag As String, ByVal iText As String)
            Console.Error.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & iTag & " " & iText)
        End Sub

        ''' <summary>A named channel for failed checks and exceptions.</summary>
        Public Class Channel
            Private ReadOnly mName As String

            Public Sub New(ByVal iName As String)
                mName = iName
            End Sub

            ''' <summary>Logs only when the condition is false.</summary>
            Public Sub Assert(ByVal iCondition As Boolean, ByVal iMessage As String, Optional ByVal iDetail As String = "")
                ' An empty detail still leaves a trailing space after the message.
                If Not iCondition Then Write(mName & " ASSERT", iMessage & " " & iDetail)
            End Sub

            Public Sub Fail(ByVal iMessage As String)
                Write(mName & " FAIL", iMessage)
            End Sub

            ''' <summary>
            ''' An exception's ToString includes its type, message, inner exceptions and stack
            ''' trace, so one entry can span many rows.
            ''' </summary>
            Public Sub Exception(ByVal iEx As System.Exception)
                Write(mName & " EXCEPTION", iEx.ToString)
            End Sub

            Public Sub Exception(ByVal iMessage As String, ByVal iEx As System.Exception)
                Write(mName & " EXCEPTION", iMessage & " " & iEx.ToString)
            End Sub
        End Class

    End Class

End Namespace
