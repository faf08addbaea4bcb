Imports com.sap.bi.et.common
Imports com.sap.bi.et.Communication

Namespace Global.com.sap.bi.et.wad.wadconst

    ''' <summary>
    ''' The metadata folders as URNs; they follow Version and the logon language on each read.
    ''' </summary>
    Public Class WADDirectories

        Public Shared Property Version As String = "070"

        Public Shared ReadOnly Property customizeLangPrefix() As String
            Get
                Return CommunicationFactory.SAPConnection.BWLanguage
            End Get
        End Property

        Public Shared ReadOnly Property WADMDLANG() As String
            Get
                Return "bw:\" & Version & "\" & customizeLangPrefix & "\"
            End Get
        End Property

        Public Shared ReadOnly Property WADMDLANGMDITEM() As String
            Get
                Return WADMDLANG & "mditem\"
            End Get
        End Property

        Public Shared ReadOnly Property WADFIXTRANSFORM() As String
            Get
                Return WADMDLANG & "transform\fix\"
            End Get
        End Property

        Public Shared ReadOnly Property WADVALIDATION() As String
            Get
                Return WADMDLANG & "validation\"
            End Get
        End Property

        Public Shared ReadOnly Property isDefaultSystem() As Boolean
            Get
                Return Not CommunicationFactory.Connected
            End Get
        End Property

        ''' <summary>
        ''' URNs resolve below iDir from now on; the cached tag list location is dropped.
        ''' </summary>
        Public Shared Sub SetMetadataURN(ByVal iDir As String)
            BExFileServices.MetadataRoot = iDir
            Resources.TagListFile.ResetResources()
        End Sub

    End Class

End Namespace
