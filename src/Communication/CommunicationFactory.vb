Imports com.sap.bi.et.common

Namespace Global.com.sap.bi.et.Communication

    ''' <summary>
    ''' Holds the one connection to the BI system. SAPConnection names the system and language that
    ''' logon uses; after logon it holds the system's details.
    ''' </summary>
    Public Class CommunicationFactory

        Private Shared sProxy As Global.com.sap.bi.et.Communication.RSWAD.RSWADProxy
        Private Shared sSAPConnection As New BExSAPConnection

        Public Shared Event MainConnectionChanged(ByVal iArgs As BExCommunicationEventArgs)

        Public Shared ReadOnly Property Connected() As Boolean
            Get
                Return sProxy IsNot Nothing
            End Get
        End Property

        Public Shared ReadOnly Property SAPConnection() As BExSAPConnection
            Get
                Return sSAPConnection
            End Get
        End Property

        ''' <summary>
        ''' The function proxy of the connected system.
        ''' </summary>
        Public Shared ReadOnly Property RSWAD() As Global.com.sap.bi.et.Communication.RSWAD.RSWADProxy
            Get
                If sProxy Is Nothing Then Throw New InvalidOperationException("No connection to a BI system")
                Return sProxy
            End Get
        End Property

        ''' <summary>
        ''' Opens the connection. A refused logon is logged and leaves Connected false; a successful
        ''' one takes the system's details into SAPConnection and raises MainConnectionChanged.
        ''' </summary>
        Public Shared Function LogOn(ByVal iOwner As System.Windows.Forms.IWin32Window, ByVal iShowDialog As Boolean, _
                                     ByVal iLevel As BExSAPConnection.BExDebugLevel) As Boolean
            Log.Push(Log.Level.Info, "Logon to " & sSAPConnection.BWSystem & " in " & sSAPConnection.BWLanguage & " (" & iLevel.ToString & ")", Nothing)
            Try
                sProxy = New Global.com.sap.bi.et.Communication.RSWAD.RSWADProxy()
            Catch lex As Exception
                Log.Trace.Exception("Logon refused", lex)
                Return False
            End Try
            sSAPConnection.TakeSettings(Global.com.sap.bi.et.Communication.RSWAD.RSWADProxy.ReadSettings())
            RaiseEvent MainConnectionChanged(New BExCommunicationEventArgs(True))
            Return True
        End Function

    End Class

    Public Class BExCommunicationEventArgs
        Inherits EventArgs

        Public ReadOnly Connected As Boolean

        Public Sub New(ByVal iConnected As Boolean)
            Connected = iConnected
        End Sub
    End Class

End Namespace
