' Stand-in for the third-party button library that is not available here.
Namespace Syncfusion.Windows.Forms

    Public Enum ButtonAppearance
        [Default]
        Office2003
    End Enum

    ''' <summary>A plain button keeping the look settings the designer file sets.</summary>
    Public Class ButtonAdv
        Inherits System.Windows.Forms.Button

        Public Property Appearance As ButtonAppearance
        Public Property ComboEditBackColor As System.Drawing.Color

        Public Property UseVisualStyle As Boolean
            Get
                Return UseVisualStyleBackColor
            End Get
            Set(ByVal value As Boolean)
                UseVisualStyleBackColor = value
            End Set
        End Property
    End Class

End Namespace
