Namespace Global.com.sap.bi.et.wad.ui.Forms

    ''' <summary>The designer's own control classes, so that their look can be set in one place.</summary>
    Public Class Form
        Inherits System.Windows.Forms.Form
    End Class

    Public Class Label
        Inherits System.Windows.Forms.Label
    End Class

    Public Class Panel
        Inherits System.Windows.Forms.Panel
    End Class

    Public Class PictureBox
        Inherits System.Windows.Forms.PictureBox
    End Class

    Public Class Button
        Inherits Syncfusion.Windows.Forms.ButtonAdv
    End Class

End Namespace
