' A modal dialog logs on to the backend if needed, then downloads BI metadata on a background
' thread and closes itself with OK when the download ends or Abort when cancelled. Loading the
' form fills its texts and runs the logon handler at once. That handler creates the generator,
' subscribes to its Progress and SetDidYouKnow events, starts the thread and then Timer1. Events
' raised on the worker thread are marshalled to the UI thread with Invoke, while Timer1 polls the
' thread and closes the form once it has ended.
Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.Communication
Imports com.sap.bi.et.wad.ui.Forms
Imports com.sap.bi.et.wad.wadconst
Imports com.sap.bi.et.common.BExDidYouKnow

Public Class WADMetaDataGenerationPrompt
    Inherits com.sap.bi.et.wad.ui.Forms.Form

    ''' <summary>
    ''' Stays Nothing until a logon succeeds, which is how the cancel handler tells whether a
    ''' download must be stopped.
    ''' </summary>
    Private mThread As Threading.Thread = Nothing
    Private mMDGenerator As WADMetadataGeneration = Nothing
    ''' <summary>
    ''' Hold the values passed by the latest SetDidYouKnow event.
    ''' </summary>
    Private mDTAHeaped As BExDidYouKnowProcessor
    Private mDelegHeaped As DelegOnSetDidYouKnowInthread

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Abort
        ' An abort during the download stops its thread and timer and detaches the generator.
        If Not mThread Is Nothing Then
            Timer1.Stop()
            ' The timer is stopped first so its Elapsed handler cannot find the dead thread and
            ' overwrite the Abort result with OK.
            mThread.Abort()
            RemoveHandler mMDGenerator.Progress, AddressOf OnProgress
            RemoveHandler mMDGenerator.SetDidYouKnow, AddressOf OnSetDidYouKnow
        End If
        Me.Close()
    End Sub

    Private Sub btnLogon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogon.Click
        ' Both buttons stay disabled during the blocking logon; a failed logon re-enables them so
        ' the user can retry or cancel.
        btnCancel.Enabled = False
        btnLogon.Enabled = False
        Log.Push(Log.Level.Info, "$Pre Logon ...", Nothing)
        ' The second Connected check catches both a failed and a declined logon.
        If Not CommunicationFactory.Connected Then CommunicationFactory.LogOn(Me, True, BExSAPConnection.BExDebugLevel.Init)
        If Not CommunicationFactory.Connected Then
            btnLogon.Enabled = True
            btnCancel.Enabled = True
            Log.Push(Log.Level.Info, "Logon failed", Nothing)
            Return
        End If
        Log.Push(Log.Level.Info, "$Init Textpool ...", Nothing)
        Log.Push(Log.Level.Info, "$Obtain Language", Nothing)
        Log.Push(Log.Level.Info, "$Post Obtain Info", Nothing)

        btnCancel.Enabled = False
        btnLogon.Enabled = False
        lblDownload.Refresh()
        System.Windows.Forms.Application.DoEvents()

        ' Now obtain Metadata...
        mMDGenerator = New WADMetadataGeneration
        AddHandler mMDGenerator.Progress, AddressOf OnProgress
        AddHandler mMDGenerator.SetDidYouKnow, AddressOf OnSetDidYouKnow
        ProgressBar1.Visible = True
        ' Starting at 5 shows movement before the first Progress event arrives.
        ProgressBar1.Value = 5
        ProgressBar1.Refresh()
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()

        ' Wel moeten we de updates wel van files schrijven want in de thread gaat dit op de verkeerde plaats...
        mThread = New Threading.Thread(AddressOf mMDGenerator.DownloadMetadata)
        ' A background thread does not keep the process alive if the application exits during the
        ' download.
        mThread.IsBackground = True
        mThread.Start()
        Timer1.Start()

        btnLogon.Enabled = False
        ' From here the cancel button aborts the running download rather than just closing.
        btnCancel.Enabled = True
        btnCancel.Text = WADR3Text.WADText("336", "Abort Download!")

    End Sub
    Private Sub OnSetDidYouKnow(ByVal iDTA As BExDidYouKnowProcessor)
        mDelegHeaped = AddressOf OnSetDidYouKnowInthread
        mDTAHeaped = iDTA
        System.Windows.Forms.Application.DoEvents()
        Try
            ' Invoke runs the refresh on the UI thread and blocks the worker until it finishes;
            ' exceptions are ignored, such as those raised once the form's handle is gone.
            Invoke(mDelegHeaped)
        Catch ex As Exception
        End Try
    End Sub
    Public Delegate Sub DelegOnSetDidYouKnowInthread()

    Public Delegate Sub DelegOnProgressInthread(ByVal iNr As Integer, ByVal iTask As String, ByVal iSubTask As String)

    Private Sub OnSetDidYouKnowInthread()
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Private Sub OnProgress(ByVal iNr As Integer, ByVal iTask As String, ByVal iSubTask As String)
        Dim delegHeaped As New DelegOnProgressInthread(AddressOf OnProgressInthread)
        Try
            Invoke(delegHeaped, iNr, iTask, iSubTask)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub OnProgressInthread(ByVal iNr As Integer, ByVal iTask As String, ByVal iSubTask As String)
        ' A Nothing task leaves the task text and the bar unchanged, while a Nothing subtask
        ' clears the subtask box.
        If Not iTask Is Nothing Then txtTask.Text = iTask
        If Not iSubTask Is Nothing Then
            txtSubTask.Text = iSubTask
        Else : txtSubTask.Text = ""
        End If
        If Not iTask Is Nothing Then
            ' Mod 101 keeps a non-negative value within 0 to 100, so 150 is shown as 49.
            ProgressBar1.Value = iNr Mod 101
            Me.Refresh()
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
    Private Sub Timer1_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        ' Disabling the timer while checking prevents overlapping Elapsed calls; it is re-enabled
        ' while the thread lives, so polling repeats until the thread ends.
        Timer1.Enabled = False
        If mThread.IsAlive Then
            Timer1.Enabled = True 'nog eens proberen
        Else

            Log.Debug.Assert(mThread.ThreadState = Threading.ThreadState.Stopped, "No information provided", "")

            DialogResult = System.Windows.Forms.DialogResult.OK
            RemoveHandler mMDGenerator.Progress, AddressOf OnProgress
            RemoveHandler mMDGenerator.SetDidYouKnow, AddressOf OnSetDidYouKnow
            Me.Close()
        End If
    End Sub
    Private Sub WADMetaDataGenerationPrompt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.btnCancel.Text = WADR3Text.cCANCEL
        Me.btnLogon.Text = WADR3Text.WADText("334", "Start download")
        Me.lblDownload.Text = WADR3Text.WADText("331", "BI metadata for system &1 in language &2 is outdated or not yet installed.", CommunicationFactory.SAPConnection.BWSystem, CommunicationFactory.SAPConnection.BWLanguage) & " " & _
                               WADR3Text.WADText("332", "The download is started automatically to the directory:") & vbCrLf & _
                              BExFileServices.ResolveFilename(WADDirectories.WADMDLANG)
        Me.lblDownload.TextAlign = Drawing.ContentAlignment.TopLeft
        Me.Text = WADR3Text.WADText("330", "BEx Web Application Designer Metadata Download")
        ' Calling the handler directly starts the download as soon as the form loads; the button
        ' is then only needed to retry after a failed logon.
        btnLogon_Click(Nothing, Nothing)
    End Sub

End Class
