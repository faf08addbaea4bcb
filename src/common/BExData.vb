Namespace Global.com.sap.bi.et.common.BExData

    Public Enum EnumDataSetMergingOptions
        TableStyles_Merge
    End Enum

    Public Class BExCommonData

        ''' <summary>
        ''' Reads the system file into a copy of the set's schema and adds each system row whose
        ''' primary key the user set lacks; user rows win. Returns the user set.
        ''' </summary>
        Public Shared Function MergeDataSet(ByVal iDS As DataSet, ByVal iSystemFN As String, ByVal iOption As EnumDataSetMergingOptions) As DataSet
            Dim lSystem As DataSet = iDS.Clone()
            lSystem.ReadXml(iSystemFN)
            For Each lTable As DataTable In lSystem.Tables
                Dim lUser As DataTable = iDS.Tables(lTable.TableName)
                For Each lRow As DataRow In lTable.Rows
                    Dim lKey As Object() = lTable.PrimaryKey.Select(Function(c) lRow(c)).ToArray()
                    If lUser.Rows.Find(lKey) Is Nothing Then lUser.ImportRow(lRow)
                Next
            Next
            Return iDS
        End Function

    End Class

End Namespace
