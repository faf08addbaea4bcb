Namespace Global.com.sap.bi.et.common.BExDidYouKnow

    ''' <summary>One processor per name.</summary>
    Public Class BExDidYouKnowProcessor

        ''' <summary>
        ''' Shared by the whole program. Keys use the default case-sensitive comparer, so "A" and
        ''' "a" get different processors.
        ''' </summary>
        Private Shared sProcessors As New Dictionary(Of String, BExDidYouKnowProcessor)

        Public ReadOnly Name As String

        Private Sub New(ByVal iName As String)
            Name = iName
        End Sub

        ''' <summary>
        ''' The private constructor makes this the only way to get one. Repeated calls with the same
        ''' name return that same instance.
        ''' </summary>
        Public Shared Function getProcessor(ByVal iName As String) As BExDidYouKnowProcessor
            If Not sProcessors.ContainsKey(iName) Then sProcessors.Add(iName, New BExDidYouKnowProcessor(iName))
            Return sProcessors(iName)
        End Function

    End Class

    ''' <summary>The panel the prompt shows the hints in.</summary>
    Public Class BExDidYouKnowControl
        Inherits System.Windows.Forms.UserControl
    End Class

End Namespace
