Imports System.Runtime.InteropServices
Imports UpgradeHelpers.VB6.Utils

''' <summary>
''' COM clients reach this class only through the _clsWelvoliaAuthorDo interface, because
''' ClassInterfaceType.None generates no class interface. The fixed Guid is the CLSID that
''' registered clients look up, so changing it breaks every existing registration. The instance
''' keeps no state of its own. Each member forwards one numbered command to the running
''' application.
''' </summary>
<ComVisible(True)>
<ClassInterface(ClassInterfaceType.None)>
<ComDefaultInterface(GetType(_clsWelvoliaAuthorDo))>
<Guid("B41C919C-A362-493F-BD00-268186D37B72")>
Public Class clsWelvoliaAuthorDo
    Implements _clsWelvoliaAuthorDo

    '*****************************************************************
    '*AuthorStartDisplay
    '*This method will check to see if the default welvolia program is
    '*running. If it is, it will maximize and bring focus to that
    '*program. Otherwise, it will start Welvolia normally.
    '*
    '*Parameters:
    '*ExePath ItExePath - name of the exe to start
    '*UserId - name of the UserId (if null, not passed to program)
    '*UserPswd - password for UserId (if null, not passed to program)
    '*WindowState - WELVOLIA_WINDOWSTATE_NORMAL  
    '*              WELVOLIA_WINDOWSTATE_MINIMIZED
    '*              WELVOLIA_WINDOWSTATE_MAXIMIZED
    '*              (Default is WELVOLIA_WINDOWSTATE_NORMAL)
    '*
    '*Returns:
    '* WELVOLIA_RC_OK = start was successfull
    '* WELVOLIA_RC_INVALID_ARG = invalid argument was passed
    '* WELVOLIA_RC_START_APPLICATION_FAILED = failed to start winSPEED on your behalf
    '*****************************************************************
    Public Function AuthorStartDisplay(ByVal ExePath As Object, ByVal UserId As Object, ByVal UserPswd As Object, ByVal WindowState As Object) As Integer Implements _clsWelvoliaAuthorDo.AuthorStartDisplay

        ' Any runtime error from here on is skipped, including one inside StartApplication. If
        ' the assignment of the result is skipped, the function returns 0, the Integer
        ' default.
        On Error Resume Next
        Dim strAppName As String
        Dim intWindowState As Integer
        Dim strWindowState As String
        Dim strUserId As String
        Dim strUserPswd As String

        'set the exe path 
        strAppName = ExePath
        ' In VB string comparison Nothing equals "", so a missing and an empty ExePath both
        ' fall back to the default exe.
        If strAppName = "" Then
            strAppName = "welvoliaAuthor.exe"
        End If

        'set the default window state to normal
        'so it can't be something stupid
        strWindowState = WindowState
        ' The check compares the string form, so both numeric 3 and "3" keep state 3, and 0
        ' keeps 0. Anything else becomes 1: Nothing, "", "1", "7" or text. Example: WindowState 9
        ' gives "9", which fails every test, so intWindowState is 1.
        If strWindowState <> "0" And strWindowState <> "2" And strWindowState <> "3" And strWindowState <> "4" And strWindowState <> "5" And strWindowState <> "6" Then
            intWindowState = 1
        Else
            ' This converts the original argument, not strWindowState. The test above
            ' guarantees it reads as 0 or one of 2 to 6, so the conversion succeeds.
            intWindowState = WindowState
        End If

        'build the command line from the UserId and the password;
        'with window state 0 the mode is passed after the password
        'always pass the window state but at the end of the command line
        If intWindowState = 0 Then
            strUserId = ReflectionHelper.GetPrimitiveValue(Of String)(UserId)
            'Need to pass mode so don't start recording or playing
            'on startup, if necessary.
            strUserPswd = ReflectionHelper.GetPrimitiveValue(Of String)(UserPswd) & ",0"

            AuthorStartDisplay = GlobalMethods.StartApplication(strAppName, strUserId, strUserPswd, intWindowState)
        Else
            strUserId = ReflectionHelper.GetPrimitiveValue(Of String)(UserId)
            strUserPswd = ReflectionHelper.GetPrimitiveValue(Of String)(UserPswd)
            AuthorStartDisplay = GlobalMethods.StartApplication(strAppName, strUserId, strUserPswd, intWindowState)
        End If

    End Function

    '*****************************************************************
    '*AuthorStart
    '*This method will start the default welvolia exe based on the exe name 
    '*passed in and pass the userid and userpassword to the program.
    '*
    '*Parameters:
    '*ExePath ItExePath - name of the exe to start
    '*UserId - name of the UserId  (if null, not passed to program)
    '*UserPswd - password for UserId (if null, not passed to program)
    '*
    '*Returns:
    '* WELVOLIA_RC_OK = start was successfull
    '* WELVOLIA_RC_INVALID_ARG = invalid argument was passed
    '* WELVOLIA_RC_START_APPLICATION_FAILED = failed to start winSPEED on your behalf
    '*****************************************************************
    Public Function AuthorStart(ByVal ExePath As Object, ByVal UserId As Object, ByVal UserPswd As Object) As Integer Implements _clsWelvoliaAuthorDo.AuthorStart

        Dim lngProcId As Integer
        Dim strAppName As String
        Dim strUserId As String
        Dim strUserPswd As String
        Dim intWindowState As Integer

        strAppName = ReflectionHelper.GetPrimitiveValue(Of String)(ExePath)
        ' An empty exe name falls back to the same default as AuthorStartDisplay.
        If strAppName = "" Then
            strAppName = "welvoliaAuthor.exe"
        End If

        strUserId = ReflectionHelper.GetPrimitiveValue(Of String)(UserId)
        strUserPswd = ReflectionHelper.GetPrimitiveValue(Of String)(UserPswd)
        'normal window state
        intWindowState = 1
        ' Whatever StartApplication returns is passed straight back as the result, with no
        ' mapping.
        lngProcId = GlobalMethods.StartApplication(strAppName, strUserId, strUserPswd, intWindowState)

        AuthorStart = lngProcId

    End Function

    '*****************************************************************
    '*AuthorClose
    '*This method will close all instances of the author program 
    '*running.  If the program can be closed without saving the user 
    '*will always be asked if they want to save their changes.  
    '*In addition a CloseOption can be passed in.  
    '*
    '*Parameters:
    '*CloseOption-CLOSEOPTION_WAITFORNOTHING
    '            CLOSEOPTION_WAITFORJOBUPLOAD
    '            
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function AuthorClose(ByVal CloseOption As Object) Implements _clsWelvoliaAuthorDo.AuthorClose

        Dim strCloseOption As String

        ' ToUpper makes the option case-insensitive, so "WaitForJobUpload" matches
        ' WAITFORJOBUPLOAD.
        strCloseOption = ReflectionHelper.GetPrimitiveValue(Of String)(CloseOption).ToUpper
        ' An empty option is treated as WAITFORNOTHING rather than rejected.
        If strCloseOption = "" Then
            strCloseOption = "WAITFORNOTHING"
        ElseIf strCloseOption <> "WAITFORNOTHING" And strCloseOption <> "WAITFORJOBUPLOAD" Then
            ' An unrecognised option returns without sending anything. The return value is the
            ' same VariantType.Null as on success, so callers cannot tell that the close was
            ' rejected.
            AuthorClose = VariantType.Null
            Exit Function
        End If

        ' The number picks the command the application carries out, and each method uses its
        ' own fixed number. Changing or reusing one sends a different command, such as a
        ' recording or job action, without any error.
        GlobalMethods.SendCommand("Author", 1, strCloseOption)

        AuthorClose = VariantType.Null

    End Function

    '*****************************************************************
    '*AuthorMaximize
    '*This method will maximize the author program.  If Author is not
    '*running when this is called it will be started.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function AuthorMaximize() Implements _clsWelvoliaAuthorDo.AuthorMaximize

        GlobalMethods.SendCommand("Author", 2, "")

        AuthorMaximize = VariantType.Null

    End Function

    '*****************************************************************
    '*AuthorMinimize
    '*This method will Minimize all open instances of author
    '*program. 
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function AuthorMinimize() Implements _clsWelvoliaAuthorDo.AuthorMinimize

        GlobalMethods.SendCommand("Author", 3, "")

        AuthorMinimize = VariantType.Null

    End Function

    '*****************************************************************
    '*GoOffline
    '*This method will close all online jobs and change the author
    '*instance to offline mode.  This will truly close all jobs.
    '*and a call to AuthorClose is not needed.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function GoOffline() Implements _clsWelvoliaAuthorDo.GoOffline

        GlobalMethods.SendCommand("Author", 4, "")

        GoOffline = VariantType.Null

    End Function

    '*****************************************************************
    '*GoOnline
    '*This method will take the author instance into online mode.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function GoOnline() Implements _clsWelvoliaAuthorDo.GoOnline

        GlobalMethods.SendCommand("Author", 5, "")

        GoOnline = VariantType.Null

    End Function

    '*****************************************************************
    '*JobEnd
    '*Allows you to copy out on that job & delete it from the databse
    '*and have it checked out elsewhere.  (Copy Out does the same thing
    '*and exists only for clarity.
    '*
    '*Parameters:
    '- Option - "COMPLETE" : Save changes, close the job, and remains checked out to you.
    '     - "LEAVEOPEN" : Save your changes and back it up to the server so other users
    '                     may check out a copy of the current audio and meta data, but
    '                     does not stay checked out to you.
    '     - "DELETE" : Delete the job and it's audio from the database and do a leave
    '                  open, so the audio for this job is complete when you finally save
    '                  it again.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function JobEnd(ByVal JobOption As Object) Implements _clsWelvoliaAuthorDo.JobEnd
        Dim strCloseOption As String

        strCloseOption = ReflectionHelper.GetPrimitiveValue(Of String)(JobOption).ToUpper
        ' Only COMPLETE, LEAVEOPEN and DELETE are sent, in any letter case. Any other option,
        ' including an empty one, sends nothing and still returns VariantType.Null.
        If strCloseOption <> "COMPLETE" And strCloseOption <> "LEAVEOPEN" And strCloseOption <> "DELETE" Then
            JobEnd = VariantType.Null
        Else
            GlobalMethods.SendCommand("Author", 6, strCloseOption)

            JobEnd = VariantType.Null
        End If

    End Function

    '*****************************************************************
    '*JobReview
    '*Allows you to view the job details for that job before checkin.
    '*this method not
    '*The presence of JobNo will check out and display that job, the
    '*absence of it will display the details of the current book.
    '*
    '*On each close of the detail form, the system will check the 
    '*ServiceBureau job and delete it if necessary.  This will keep
    '*the table size small and speed access.
    '*
    '*Parameters:
    '*JobNo
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function JobReview(ByVal JobNo As Object) Implements _clsWelvoliaAuthorDo.JobReview

        ' JobNo is forwarded without validation. The application decides what an empty value
        ' means.
        GlobalMethods.SendCommand("Author", 7, ReflectionHelper.GetPrimitiveValue(Of String)(JobNo))

        JobReview = VariantType.Null

    End Function

    '*****************************************************************
    '*JobStatus
    '*Display the work log for the passed in jobnumber.
    '*
    '*Parameters:
    '*JobNo
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function JobStatus(ByVal JobNo As Object) Implements _clsWelvoliaAuthorDo.JobStatus

        ' JobNo is forwarded as text without validation.
        GlobalMethods.SendCommand("Author", 8, ReflectionHelper.GetPrimitiveValue(Of String)(JobNo))

        JobStatus = VariantType.Null

    End Function

    '*****************************************************************
    '*NextField
    '*This method will find the next focusable control on the Author
    '*screen and set the focus to that control.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function NextField() Implements _clsWelvoliaAuthorDo.NextField

        GlobalMethods.SendCommand("Author", 9, "")

        NextField = VariantType.Null

    End Function

    '*****************************************************************
    '*PrevField
    '*This method will find the previous focusable control on the 
    '*Author screen and set the focus to that control.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function PrevField() Implements _clsWelvoliaAuthorDo.PrevField

        GlobalMethods.SendCommand("Author", 10, "")

        PrevField = VariantType.Null

    End Function

    '*****************************************************************
    '*PressEnter
    '*This method will find the button that is the default button for
    '*the current form and "click" it.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function PressEnter() Implements _clsWelvoliaAuthorDo.PressEnter

        GlobalMethods.SendCommand("Author", 11, "")

        PressEnter = VariantType.Null

    End Function

    '*****************************************************************
    '*StartRecording
    '*This method will start recording on the currently selected track.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function StartRecording() Implements _clsWelvoliaAuthorDo.StartRecording

        GlobalMethods.SendCommand("Author", 12, "")

        StartRecording = VariantType.Null

    End Function

    '*****************************************************************
    '*StopRecording
    '*This method will stop recording on the currently selected track
    '*if recording is in progress.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function StopRecording() Implements _clsWelvoliaAuthorDo.StopRecording

        GlobalMethods.SendCommand("Author", 13, "")

        StopRecording = VariantType.Null

    End Function

    '*****************************************************************
    '*StartPlaying
    '*This method will start playing the currently selected track at
    '*the current position if no playing is now in progress.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function StartPlaying() Implements _clsWelvoliaAuthorDo.StartPlaying

        GlobalMethods.SendCommand("Author", 14, "")

        StartPlaying = VariantType.Null

    End Function

    '*****************************************************************
    '*StopPlaying
    '*This method will stop playing the currently playing track.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function StopPlaying() Implements _clsWelvoliaAuthorDo.StopPlaying

        GlobalMethods.SendCommand("Author", 15, "")

        StopPlaying = VariantType.Null

    End Function

    '*****************************************************************
    '*EndOfAudio
    '*This method will place the insert point at the end of audio.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function EndOfAudio() Implements _clsWelvoliaAuthorDo.EndOfAudio

        GlobalMethods.SendCommand("Author", 16, "")

        EndOfAudio = VariantType.Null

    End Function

    '*****************************************************************
    '*StartOfAudio
    '*This method will place the insert point at the start of audio.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function StartOfAudio() Implements _clsWelvoliaAuthorDo.StartOfAudio

        GlobalMethods.SendCommand("Author", 17, "")

        StartOfAudio = VariantType.Null

    End Function

    '*****************************************************************
    '*StartNewJob
    '*This method will start a new job.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function StartNewJob() Implements _clsWelvoliaAuthorDo.StartNewJob

        GlobalMethods.SendCommand("Author", 18, "")

        StartNewJob = VariantType.Null

    End Function

    '*****************************************************************
    '*Forward
    '*This method will start forwarding the current track based on
    '*the value set in the global setup for Author.  If a jump is 
    '*is going to go past the end of audio it will place the insert
    '*point at the end of audio.  Jog Mode must be set to Linear.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function Forward() Implements _clsWelvoliaAuthorDo.Forward

        GlobalMethods.SendCommand("Author", 19, "")

        Forward = VariantType.Null

    End Function

    '*****************************************************************
    '*ForwardStop
    '*This method will stop the forward play of the current track
    '*if it was previously started with a call to Forward.  If Forward
    '*was set to go past the end of audio it will stop at the end 
    '*of audio.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function ForwardStop() Implements _clsWelvoliaAuthorDo.ForwardStop

        GlobalMethods.SendCommand("Author", 20, "")

        ForwardStop = VariantType.Null

    End Function

    '*****************************************************************
    '*Rewind
    '*This method will start rewinding the current track based on
    '*the value set in the global setup for Author.  If a jump is 
    '*is going to go past the beginning of audio it will place the 
    '*insert point at the beginning of audio.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function Rewind() Implements _clsWelvoliaAuthorDo.Rewind

        GlobalMethods.SendCommand("Author", 21, "")

        Rewind = VariantType.Null

    End Function

    '*****************************************************************
    '*RewindStop
    '*This method will stop rewinding the current track if it was
    '*previously started with a call to Rewind.  If Rewind was set 
    '*to go past the beginning of audio it will stop at the beginning
    '*of audio.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function RewindStop() Implements _clsWelvoliaAuthorDo.RewindStop

        GlobalMethods.SendCommand("Author", 22, "")

        RewindStop = VariantType.Null

    End Function

    '*****************************************************************
    '*AuthorStop
    '*This method will stop playing or recording.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function AuthorStop() Implements _clsWelvoliaAuthorDo.AuthorStop

        GlobalMethods.SendCommand("Author", 23, "")

        AuthorStop = VariantType.Null

    End Function

    '*****************************************************************
    '*NextBookmark
    '*This method will move the insert point to the next bookmark
    '*position.  If one is not found the insert point will be moved
    '*to the end of audio on the selected channel.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function NextBookmark() Implements _clsWelvoliaAuthorDo.NextBookmark

        GlobalMethods.SendCommand("Author", 24, "")

        NextBookmark = VariantType.Null

    End Function

    '*****************************************************************
    '*PrevBookmark
    '*This method will move the insert point to the previous bookmark
    '*position.  If one is not found the insert point will be moved
    '*to the start of audio on the selected channel.
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function PrevBookmark() Implements _clsWelvoliaAuthorDo.PrevBookmark

        GlobalMethods.SendCommand("Author", 25, "")

        PrevBookmark = VariantType.Null

    End Function

    '*****************************************************************
    '*Position
    '*This read only property returns the current position of the 
    '*insert point in milliseconds.
    '*
    '*Returns:
    '*String in milliseconds or "0" if there is no audio.
    '*****************************************************************
    Public ReadOnly Property Position() As String Implements _clsWelvoliaAuthorDo.Position
        Get
            Dim strPos As String
            strPos = String.Empty
            ' This uses a request rather than a command because the reply string carries the
            ' position.
            strPos = GlobalMethods.SendRequest("Author", 26, "")
            ' An empty reply is reported as "0". A caller therefore sees the same value for no
            ' audio and for no answer at all.
            If strPos = "" Then
                strPos = "0"
            End If
            Position = strPos
        End Get
    End Property

    '*****************************************************************
    '*Length
    '*This read only property returns the total length of audio for
    '*all channels.  Typically they should all be the same length.
    '*
    '*Returns:
    '*String in milliseconds or "0" if there is no audio.
    '*****************************************************************
    Public ReadOnly Property Length() As String Implements _clsWelvoliaAuthorDo.Length
        Get
            Dim strLen As String
            strLen = String.Empty
            strLen = GlobalMethods.SendRequest("Author", 27, "")
            ' As with Position, "0" covers both an empty reply and no audio.
            If strLen = "" Then
                strLen = "0"
            End If
            Length = strLen
        End Get
    End Property

    '*****************************************************************
    '*SeekTo
    '*This property moves the insert point for all channels to the 
    '*new location passed in.
    '*
    '*Returns:
    '*String returned by the request or "0" if there is none.
    '*****************************************************************
    Public Property SeekTo(ByVal Milliseconds As Object) As String Implements _clsWelvoliaAuthorDo.SeekTo
        Get
            Dim strPos As String
            strPos = String.Empty
            ' Reading this property sends the seek command, so every read moves the insert
            ' point for all channels. Milliseconds is forwarded as text without any range
            ' check.
            strPos = GlobalMethods.SendRequest("Author", 28, ReflectionHelper.GetPrimitiveValue(Of String)(Milliseconds))
            ' An empty reply reads as "0", so "0" cannot be told apart from a seek to the
            ' start.
            If strPos = "" Then
                strPos = "0"
            End If
            SeekTo = strPos
        End Get
        Set(ByVal value As String)
            GlobalMethods.SendRequest("Author", 28, ReflectionHelper.GetPrimitiveValue(Of String)(Milliseconds))
        End Set
    End Property

    '*****************************************************************
    '*TransactionTimeout
    '*Read/Write property that controls DDE timeout.  Default is 10
    '*seconds.  This has a global effect.
    '*
    '*Returns:
    '*Integer value in milliseconds.
    '*****************************************************************
    Public Property TransactionTimeout() As Integer Implements _clsWelvoliaAuthorDo.TransactionTimeout
        Get
            TransactionTimeout = GlobalMethods.DDE_TRANSACTION_TIMEOUT
        End Get
        Set(ByVal Value As Integer)
            ' The timeout lives on GlobalMethods, not on this instance. Setting it changes the
            ' timeout for every object of this class in the process. The value is stored
            ' unchecked, so zero or a negative number goes through as is.
            GlobalMethods.DDE_TRANSACTION_TIMEOUT = Value
        End Set
    End Property

    '*****************************************************************
    '*VisibleMainForm
    '*This method set the visibility of the Author toolbar.
    '*
    '*Parameters:
    '*IsVisible-Boolean
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function VisibleMainForm(ByVal blnVisible As Object) Implements _clsWelvoliaAuthorDo.VisibleMainForm
        ' The Boolean is sent as the flag "1" or "0". Any reply from the request is discarded.
        If ReflectionHelper.GetPrimitiveValue(Of Boolean)(blnVisible) Then
            GlobalMethods.SendRequest("Author", 29, "1")
        Else
            GlobalMethods.SendRequest("Author", 29, "0")
        End If

        VisibleMainForm = VariantType.Null

    End Function

    '*****************************************************************
    '*VisibleJobForm
    '*This method set the visibility of the Author Job Details Form.
    '*
    '*Parameters:
    '*IsVisible-Boolean
    '*
    '*Returns:
    '*Null
    '*****************************************************************
    Public Function VisibleJobForm(ByVal blnVisible As Object) Implements _clsWelvoliaAuthorDo.VisibleJobForm
        ' Same "1"/"0" flag scheme as VisibleMainForm, but command 30 targets the job details
        ' form.
        If ReflectionHelper.GetPrimitiveValue(Of Boolean)(blnVisible) Then
            GlobalMethods.SendRequest("Author", 30, "1")
        Else
            GlobalMethods.SendRequest("Author", 30, "0")
        End If

        VisibleJobForm = VariantType.Null

    End Function

    '- GetErrorDesc
    '*****************************************************************
    '*GetErrorDesc
    '*This method gets error description after error occured
    '*****************************************************************
    Public Function GetErrorDesc() As String Implements _clsWelvoliaAuthorDo.GetErrorDesc
        GetErrorDesc = wsErr.szGetErrorDesc()
    End Function

    '- GetError
    '*****************************************************************
    '*GetError
    '*This method gets error after error occured
    '*****************************************************************
    Public Function GetError() As Integer Implements _clsWelvoliaAuthorDo.GetError
        GetError = wsErr.dwGetError()
    End Function

End Class
