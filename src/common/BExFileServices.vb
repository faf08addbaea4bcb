Namespace Global.com.sap.bi.et.common

    ''' <summary>
    ''' Path and file helpers. Names ending in FN take file system paths; the others take names that
    ''' ResolveFilename turns into paths (bw:\ URNs or names relative to the temp area).
    ''' </summary>
    Public Class BExFileServices

        Private Const cURN As String = "bw:\"

        ''' <summary>The folder that bw:\ URNs resolve under (set by WADDirectories.SetMetadataURN).</summary>
        Public Shared Property MetadataRoot As String = ""

        Public Shared Function StripBWURN(ByVal iName As String) As String
            If iName.StartsWith(cURN) Then Return iName.Substring(cURN.Length)
            Return iName
        End Function

        Public Shared Function ResolveFilename(ByVal iName As String) As String
            Return ResolveBWURN(iName)
        End Function

        ''' <summary>URN: under the metadata root; rooted path: unchanged; else under the temp "bw\" folder.</summary>
        Public Shared Function ResolveBWURN(ByVal iName As String) As String
            If iName.StartsWith(cURN) Then Return MetadataRoot & StripBWURN(iName)
            If Path.IsPathRooted(iName) Then Return iName
            Return GetTempPathFN() & "bw\" & iName
        End Function

        ''' <summary>The system temp folder with a trailing separator.</summary>
        Public Shared Function GetTempPathFN() As String
            Dim lTemp As String = Path.GetTempPath()
            If Not lTemp.EndsWith(Path.DirectorySeparatorChar) Then lTemp &= Path.DirectorySeparatorChar
            Return lTemp
        End Function

        ''' <summary>Reads the whole file; throws when it is missing.</summary>
        Public Shared Function FileToStringFN(ByVal iFN As String) As String
            Return File.ReadAllText(iFN)
        End Function

        ''' <summary>Writes the text (UTF-8), creating missing folders.</summary>
        Public Shared Sub StringToFileFN(ByVal iFN As String, ByVal iText As String)
            AssurePathExistsFN(ExtractPath(iFN))
            File.WriteAllText(iFN, iText)
        End Sub

        Public Shared Sub StringToFile(ByVal iName As String, ByVal iText As String)
            StringToFileFN(ResolveFilename(iName), iText)
        End Sub

        Public Shared Sub AssurePathExists(ByVal iName As String)
            AssurePathExistsFN(ResolveFilename(iName))
        End Sub

        Public Shared Sub AssurePathExistsFN(ByVal iDirFN As String)
            If Not Directory.Exists(iDirFN) Then CreatePathFN(iDirFN)
        End Sub

        ''' <summary>Creates the folder and its missing parents.</summary>
        Public Shared Sub CreatePathFN(ByVal iDirFN As String)
            Directory.CreateDirectory(iDirFN)
        End Sub

        ''' <summary>The folder part of a name, with its trailing separator ("" when none).</summary>
        Public Shared Function ExtractPath(ByVal iName As String) As String
            Return iName.Substring(0, iName.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
        End Function

        ''' <summary>The folder part of a name, resolved to a path.</summary>
        Public Shared Function ExtractPathFull(ByVal iName As String) As String
            Return ResolveFilename(ExtractPath(iName))
        End Function

        ''' <summary>Deletes the folder tree, read-only files included; nothing when absent.</summary>
        Public Shared Sub RemoveDirForcedFN(ByVal iDirFN As String)
            If Not Directory.Exists(iDirFN) Then Return
            For Each lFile As String In Directory.GetFiles(iDirFN, "*", SearchOption.AllDirectories)
                File.SetAttributes(lFile, FileAttributes.Normal)
            Next
            Directory.Delete(iDirFN, True)
        End Sub

        ''' <summary>Deletes the file, also when read-only; nothing when absent.</summary>
        Public Shared Sub RemoveFileForcedFN(ByVal iFN As String)
            If Not File.Exists(iFN) Then Return
            File.SetAttributes(iFN, FileAttributes.Normal)
            File.Delete(iFN)
        End Sub

        ''' <summary>
        ''' Copies the source tree over the target (nothing when the source is missing). A file that
        ''' fails is added to eProblems when given, else the error is thrown. Every caller passes
        ''' iFlag False, which is the only behaviour.
        ''' </summary>
        Public Shared Sub SynchronizeDirectoriesFN(ByVal iSourceFN As String, ByVal iTargetFN As String, _
                ByVal iRecursive As Boolean, ByVal iFlag As Boolean, ByVal eProblems As ArrayList)
            If Not Directory.Exists(iSourceFN) Then Return
            CreatePathFN(iTargetFN)
            For Each lFile As String In Directory.GetFiles(iSourceFN)
                Dim lDest As String = Path.Combine(iTargetFN, Path.GetFileName(lFile))
                Try
                    If File.Exists(lDest) Then File.SetAttributes(lDest, FileAttributes.Normal)
                    File.Copy(lFile, lDest, True)
                Catch lex As Exception
                    If eProblems Is Nothing Then Throw
                    eProblems.Add(lDest & ": " & lex.Message)
                End Try
            Next
            If iRecursive Then
                For Each lDir As String In Directory.GetDirectories(iSourceFN)
                    SynchronizeDirectoriesFN(lDir, Path.Combine(iTargetFN, Path.GetFileName(lDir)), True, iFlag, eProblems)
                Next
            End If
        End Sub

    End Class

End Namespace
