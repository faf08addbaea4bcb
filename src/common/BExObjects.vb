Namespace Global.com.sap.bi.et.common.BExObjects

    ''' <summary>Object types that have a start URL.</summary>
    Public Enum BExObjectType
        ''' <summary>A web template.</summary>
        RSWAD
    End Enum

End Namespace
