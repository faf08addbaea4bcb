Namespace Global.com.sap.bi.et.common.appl

    Public Class Frontend

        ''' <summary>The revision part of the library assembly's version.</summary>
        Public Shared Function Revision() As Integer
            Return GetType(Frontend).Assembly.GetName().Version.Revision
        End Function

    End Class

    Public Class PubSettings

        Public Class AppSettings

            ''' <summary>Whether hidden items and parameters are offered too.</summary>
            Public Shared ReadOnly Property UnhideHidden As Boolean
                Get
                    Return BExRegistryServices.RegistryGetBool("WAD", "UnhideHidden", False)
                End Get
            End Property

        End Class

    End Class

    Public Class BExTrace

        Public Class TrcApp

            ''' <summary>Whether error tracing is on.</summary>
            Public Shared ReadOnly Property TraceError As Boolean
                Get
                    Return BExRegistryServices.RegistryGetBool("Trace", "TraceError", False)
                End Get
            End Property

        End Class

    End Class

End Namespace
