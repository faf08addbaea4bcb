Imports com.sap.bi.et.common.BExFileServices
Imports com.sap.bi.et.wad.wadconst

Namespace Global.com.sap.bi.et.wad.info

    ''' <summary>
    ''' Replaces the text references {R3TEXT:&lt;id&gt;:&lt;default&gt;} in files by their texts.
    ''' </summary>
    Public Class WADR3TextMergeTask

        Private mPrefix As String

        ''' <param name="iPrefix">Put before URNs (without bw:\) to find their files.</param>
        Public Sub New(ByVal iPrefix As String)
            mPrefix = iPrefix
        End Sub

        ''' <summary>Translates the file iName (a URN or a file name); it is written only when changed.</summary>
        Public Sub TranslateFile(ByVal iName As String)
            Dim lFN As String = iName
            If StripBWURN(iName) <> iName Then lFN = ResolveFilename(mPrefix & StripBWURN(iName))
            Dim lText As String = FileToStringFN(lFN)
            Dim lNew As String = System.Text.RegularExpressions.Regex.Replace(lText, "\{R3TEXT:(\w+):([^}]*)\}", _
                Function(m) WADR3Text.WADText(m.Groups(1).Value, m.Groups(2).Value))
            If lNew <> lText Then StringToFileFN(lFN, lNew)
        End Sub

        ''' <summary>Translates each file below iDir matching iPatterns, but for the file names in iExclude.</summary>
        Public Sub TranslateDirectory(ByVal iDir As String, ByVal iPatterns As String(), ByVal iExclude As String())
            For Each lPattern As String In iPatterns
                For Each lFN As String In Directory.GetFiles(iDir, lPattern, SearchOption.AllDirectories)
                    If iExclude Is Nothing OrElse Array.IndexOf(iExclude, Path.GetFileName(lFN)) < 0 Then TranslateFile(lFN)
                Next
            Next
        End Sub

    End Class

End Namespace
