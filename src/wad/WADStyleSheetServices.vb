Namespace Global.com.sap.bi.et.wad.WADStyleSheetServices

    ''' <summary>Table styles: table TableStyle keyed by NAME.</summary>
    Public Class DTSTableStyles
        Inherits DataSet

        Public Sub New()
            MyBase.New("DTSTableStyles")
            Dim lTable As DataTable = Tables.Add("TableStyle")
            ' Columns.Add returns the new column, so NAME is created and made the primary key in
            ' one step; a second row with the same NAME throws, and merges match rows on it.
            lTable.PrimaryKey = New DataColumn() {lTable.Columns.Add("NAME")}
            lTable.Columns.Add("CLASS")
            lTable.Columns.Add("DESCRIPTION")
        End Sub
    End Class

    ''' <summary>Mime directories: table MimeDirectory keyed by DIRECTORY.</summary>
    Public Class DTSMimeDirectories
        Inherits DataSet

        Public Sub New()
            MyBase.New("DTSMimeDirectories")
            Dim lTable As DataTable = Tables.Add("MimeDirectory")
            ' DIRECTORY is the key the same way, so each folder appears at most once.
            lTable.PrimaryKey = New DataColumn() {lTable.Columns.Add("DIRECTORY")}
            lTable.Columns.Add("DESCRIPTION")
        End Sub
    End Class

End Namespace
