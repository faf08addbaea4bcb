Namespace Global.com.sap.bi.et.Communication

    ''' <summary>
    ''' The details of a BI system. Before logon it holds the system and language that logon will use.
    ''' </summary>
    Public Class BExSAPConnection

        ''' <summary>
        ''' LogOn writes the chosen level's name into its log line, so Init appears there as "Init".
        ''' </summary>
        Public Enum BExDebugLevel
            None = 0
            Init = 1
        End Enum

        Public Property BWSystem As String
        ''' <summary>
        ''' TakeSettings never assigns BWLanguage, so the language set before logon stays after it;
        ''' LogOn logs it together with BWSystem before it opens the proxy.
        ''' </summary>
        Public Property BWLanguage As String = "EN"
        Public Property BWClient As String = ""
        Public Property BWLogSystemName As String = ""
        Public Property ServerVersion As String = ""
        Public Property WebAddress As String = ""
        Public Property BWCodepageAppl As String = ""
        Public Property BWCodepageDB As String = ""
        Public Property isUnicodeABAPStack As Boolean
        Public Property IsNW70ServerOrHigher As Boolean
        Public Property BWIsContentSystem As Boolean
        Public Property BWIsCustomerSystem As Boolean
        Public Property BWIsSAPSystem As Boolean
        Public Property BWisRTLLanguage As Boolean

        ''' <summary>
        ''' Reads the saved settings before any logon. When ReadSettings returns Nothing, BWSystem
        ''' stays Nothing. A dictionary without a SYSTEM key throws KeyNotFoundException.
        ''' </summary>
        Public Sub New()
            Dim lSettings As Dictionary(Of String, String) = Global.com.sap.bi.et.Communication.RSWAD.RSWADProxy.ReadSettings()
            If lSettings IsNot Nothing Then BWSystem = lSettings("SYSTEM")
        End Sub

        ''' <summary>
        ''' Takes the details that the connected system reports; flags are set by "X".
        ''' </summary>
        Friend Sub TakeSettings(ByVal iSettings As Dictionary(Of String, String))
            ' Every key read here must be present. A missing one throws KeyNotFoundException and
            ' leaves the properties assigned before it already changed.
            BWSystem = iSettings("SYSTEM")
            BWClient = iSettings("CLIENT")
            BWLogSystemName = iSettings("LOGSYS")
            ServerVersion = iSettings("SERVERVERSION")
            WebAddress = iSettings("URL")
            BWCodepageAppl = iSettings("CODEPAGE_APPL")
            BWCodepageDB = iSettings("CODEPAGE_DB")
            ' A flag is True only for exactly "X"; "x", "" or any other value gives False.
            isUnicodeABAPStack = iSettings("UNICODE") = "X"
            IsNW70ServerOrHigher = iSettings("NW70") = "X"
            BWIsContentSystem = iSettings("CONTENT") = "X"
            BWIsCustomerSystem = iSettings("CUSTOMER") = "X"
            BWIsSAPSystem = iSettings("SAP") = "X"
            BWisRTLLanguage = iSettings("RTL") = "X"
        End Sub

    End Class

End Namespace
