Namespace Global.com.sap.bi.et.wad.wadconst

    ''' <summary>
    ''' Language dependent texts of the designer: the default text with its placeholders filled in.
    ''' </summary>
    Public Class WADR3Text

        Public Shared ReadOnly cCANCEL As String = WADText("337", "Cancel")

        ''' <summary>
        ''' Returns iDefault with &amp;1, &amp;2, ... replaced by the given values (highest first,
        ''' so &amp;10 is not taken for &amp;1).
        ''' </summary>
        Public Shared Function WADText(ByVal iId As String, ByVal iDefault As String, ByVal ParamArray iParams() As Object) As String
            Dim lText As String = iDefault
            For li As Integer = iParams.Length To 1 Step -1
                lText = lText.Replace("&" & li, CStr(iParams(li - 1)))
            Next
            Return lText
        End Function

    End Class

    Public Class GlobalConst
        Public Class Fonts
            ''' <summary>The dialogs' sizes are laid out for this family's metrics.</summary>
            Public Const EnhancedFontFamily As String = "Arial"
        End Class
    End Class

End Namespace
