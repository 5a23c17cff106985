' Wraps one typist job as a set of string properties that COM callers read and write one field at
' a time. Each accessor chooses between the SendRequest/SendCommand calls and GetOrSetData, which
' forwards to frmRemote.DefInstance.GetTypistData. Job fields target "Typist", while the playback
' members use SendRequest2/SendCommand2 against "Client". Most setters clip or normalise their
' value before sending, and a few reject out-of-range input without reporting it. The constructor
' calls the remote form before any property is touched. Failures in the helpers are logged or kept
' in wsErr, which callers read through GetError and GetErrorDesc.
Imports UpgradeHelpers.VB6.Utils

''' <summary>
''' COM clients create this class through the fixed GUID and bind through _clsWelvoliaTypistJob,
''' because ClassInterfaceType.None generates no class interface. Changing the GUID breaks clients
''' that are already registered. Every member sends its request to the running typist application
''' when g_blnIswsiTypist is set, and otherwise to the local remote form. Reads use request ids in
''' the 2xx range and writes use ids in the 3xx range.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> <System.Runtime.InteropServices.ComDefaultInterface(GetType(_clsWelvoliaTypistJob))> <System.Runtime.InteropServices.Guid("6651F604-41F7-4EC8-A57E-1D7C7CEAB7F5")> Public Class clsWelvoliaTypistJob
    Implements _clsWelvoliaTypistJob
    ''' <summary>
    ''' Passed to Log as the source name in every error handler of this class.
    ''' </summary>
    Const cls As String = "clsWelvoliaTypistJob"
    ''' <summary>
    ''' Reads return the raw reply. Writes keep only the first 254 characters, so a 300-character
    ''' note sends characters 1–254 and a shorter note goes through unchanged.
    ''' </summary>
    Public Property AuthorNotes() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 207, "")
            Else
                Return GetOrSetData(207)
            End If
        End Get
        Set(ByVal Val As String)
            If g_blnIswsiTypist Then
                SendCommand("Typist", 301, Left(Val, 254))
            Else
                GetOrSetData(301, Left(Val, 254))
            End If
        End Set
    End Property
    ''' <summary>
    ''' The setter clips the macro name to its first 36 characters on both paths.
    ''' </summary>
    Public Property DeptJobTypeMacro() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 212, "")
            Else
                Return GetOrSetData(212)
            End If
        End Get
        Set(ByVal Val As String)
            If g_blnIswsiTypist Then
                SendCommand("Typist", 302, Left(Val, 36))
            Else
                GetOrSetData(302, Left(Val, 36))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Writes are clipped to 254 characters, the same limit as AuthorNotes.
    ''' </summary>
    Public Property JobNotes() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 216, "")
            Else
                Return GetOrSetData(216)
            End If
        End Get
        Set(ByVal Val As String)
            If g_blnIswsiTypist Then
                SendCommand("Typist", 303, Left(Val, 254))
            Else
                GetOrSetData(303, Left(Val, 254))
            End If
        End Set
    End Property
    Public Property JobOnHold() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 218, "")
            Else
                Return GetOrSetData(218)
            End If
        End Get
        Set(ByVal Val As String)
            ' The incoming text is reduced to a "1"/"0" flag before it is sent, so the receiver
            ' only ever sees those two values.
            Dim t As String
            ' Matching ignores case for "true" and "yes" but needs an exact "1". For example "Yes"
            ' becomes "1", while "on" or "2" becomes "0".
            If Val.ToUpper() = "TRUE" Or Val.ToUpper() = "YES" Or Val = "1" Then
                t = "1"
            Else
                t = "0"
            End If
            If g_blnIswsiTypist Then
                SendCommand("Typist", 304, t)
            Else
                Call GetOrSetData(304, t)
            End If
        End Set
    End Property
    Public Property JobPriority() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 220, "")
            Else
                Return GetOrSetData(220)
            End If
        End Get
        Set(ByVal Val As String)
            ' Any of high/true/yes/s/p in any case, or exactly "0", is sent as "0", and everything
            ' else as "1". So "P" gives "0", while "Low", "1" or "" give "1". High-like input
            ' therefore maps to the value "0".
            If Val.ToUpper() = "HIGH" Or Val.ToUpper() = "TRUE" Or Val.ToUpper() = "YES" Or Val = "0" Or Val.ToUpper() = "S" Or Val.ToUpper() = "P" Then
                If g_blnIswsiTypist Then
                    SendCommand("Typist", 305, "0")
                Else
                    GetOrSetData(305, "0")
                End If
            Else
                If g_blnIswsiTypist Then
                    SendCommand("Typist", 305, "1")
                Else
                    GetOrSetData(305, "1")
                End If
            End If
        End Set
    End Property
    Public Property JobReadyDate() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 221, "")
            Else
                Return GetOrSetData(221)
            End If
        End Get
        Set(ByVal Val As String)
            ' The date string is forwarded as given, with no parsing or format check on either
            ' path.
            If g_blnIswsiTypist Then
                SendCommand("Typist", 306, Val)
            Else
                GetOrSetData(306, Val)
            End If
        End Set
    End Property
    Public Property JobReview() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 222, "")
            Else
                Return GetOrSetData(222)
            End If
        End Get
        Set(ByVal Val As String)
            ' Review text is clipped to 256 characters, two more than the notes fields allow.
            If g_blnIswsiTypist Then
                SendCommand("Typist", 307, Left(Val, 256))
            Else
                GetOrSetData(307, Left(Val, 256))
            End If
        End Set
    End Property
    Public Property JobSRCheckComplete() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 223, "")
            Else
                Return GetOrSetData(223)
            End If
        End Get
        Set(ByVal Val As String)
            ' CInt must parse the value, so non-numeric text such as "done" throws to the caller.
            ' A numeric value other than 0 or 1 is dropped silently, with nothing sent and no
            ' error recorded.
            If CInt(Val) = 0 Or CInt(Val) = 1 Then
                If g_blnIswsiTypist Then
                    SendCommand("Typist", 308, Val)
                Else
                    GetOrSetData(308, Val)
                End If
            End If
        End Set
    End Property
    Public Property JobSRCorrectedText() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 224, "")
            Else
                Return GetOrSetData(224)
            End If
        End Get
        Set(ByVal Val As String)
            ' Corrected text is sent with no length limit, unlike the notes fields.
            If g_blnIswsiTypist Then
                SendCommand("Typist", 309, Val)
            Else
                GetOrSetData(309, Val)
            End If
        End Set
    End Property
    Public Property JobSRStatus() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 225, "")
            Else
                Return GetOrSetData(225)
            End If
        End Get
        Set(ByVal Val As String)
            ' Only values 1 through 9 are sent. For example "10" or "0" is ignored without error,
            ' and non-numeric text throws from CInt.
            If CInt(Val) > 0 And CInt(Val) < 10 Then
                If g_blnIswsiTypist Then
                    SendCommand("Typist", 310, Val)
                Else
                    GetOrSetData(310, Val)
                End If
            End If
        End Set
    End Property
    Public Property JobSRText() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 226, "")
            Else
                Return GetOrSetData(226)
            End If
        End Get
        Set(ByVal Val As String)
            If g_blnIswsiTypist Then
                SendCommand("Typist", 311, Val)
            Else
                GetOrSetData(311, Val)
            End If
        End Set
    End Property
    Public Property JobStatus() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 227, "")
            Else
                Return GetOrSetData(227)
            End If
        End Get
        Set(ByVal Val As String)
            ' The accepted range is 1 through 11, wider than JobSRStatus. For example "11" is sent
            ' and "12" is ignored.
            If CInt(Val) > 0 And CInt(Val) < 12 Then
                If g_blnIswsiTypist Then
                    SendCommand("Typist", 312, Val)
                Else
                    GetOrSetData(312, Val)
                End If
            End If
        End Set
    End Property
    Public Property JobTargetDate() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 228, "")
            Else
                Return GetOrSetData(228)
            End If
        End Get
        Set(ByVal Val As String)
            If g_blnIswsiTypist Then
                SendCommand("Typist", 313, Val)
            Else
                Call GetOrSetData(313, Val)
            End If
        End Set
    End Property
    ''' <summary>
    ''' FieldNo is untyped and is parsed with Val, so "3" or 3 both select field 3. Reads and writes
    ''' accept only indexes 0 through 4.
    ''' </summary>
    Public Property JobUserField(ByVal FieldNo) As String
        Get
            If Val(FieldNo) >= 0 And Val(FieldNo) <= 4 Then
                If g_blnIswsiTypist Then
                    Return SendRequest("Typist", 232, FieldNo)
                Else
                    Return GetOrSetData(232, FieldNo)
                End If
            End If
            ' An out-of-range index returns an empty string, which looks the same as an empty
            ' field.
            Return String.Empty
        End Get
        Set(ByVal Value As String)
            If Val(FieldNo) >= 0 And Val(FieldNo) <= 4 Then
                If g_blnIswsiTypist Then
                    ' The field number and the value, clipped to USERFIELD_LEN, are joined with no
                    ' separator. Field 2 with "abc" sends "2abc".
                    SendCommand("Typist", 314, FieldNo & Left(Value, USERFIELD_LEN))
                Else
                    GetOrSetData(314, FieldNo & Left(Value, USERFIELD_LEN))
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Write-only. The value goes through GetPrimitiveValue(Of String) before it is sent, on both
    ''' paths.
    ''' </summary>
    Public WriteOnly Property AddAttachment() As String
        Set(ByVal Val As String)
            If g_blnIswsiTypist Then
                SendCommand("Typist", 315, ReflectionHelper.GetPrimitiveValue(Of String)(Val))
            Else
                Call GetOrSetData(315, ReflectionHelper.GetPrimitiveValue(Of String)(Val))
            End If
        End Set
    End Property
    Public Property Department() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 238, "")
            Else
                Return GetOrSetData(238)
            End If
        End Get
        Set(ByVal Val As String)
            If g_blnIswsiTypist Then
                ' Only the typist path normalises the number. CStr(CInt("07")) sends "7", and text
                ' that is not a number throws. The local path forwards Val untouched.
                SendCommand("Typist", 316, CStr(CInt(Val)))
            Else
                GetOrSetData(316, Val)
            End If
        End Set
    End Property
    Public WriteOnly Property JobType() As String
        Set(ByVal Val As String)
            If g_blnIswsiTypist Then
                ' Write-only. The value is turned into an Integer and back into text on both
                ' paths, so "05" is sent as "5".
                SendCommand("Typist", 317, CStr(ReflectionHelper.GetPrimitiveValue(Of Integer)(Val)))
            Else
                GetOrSetData(317, CStr(ReflectionHelper.GetPrimitiveValue(Of Integer)(Val)))
            End If
        End Set
    End Property
    Public Property PlaybackSliderPosition() As Integer
        Get
            ' Errors jump to the handler below, which is reached only on failure because the
            ' normal path returns first.
            On Error GoTo ePlaybackSliderPosition
            Dim sSlider As String = ""
            If g_blnIswsiTypist Then
                sSlider = SendRequest2("Client", 239, "")
            Else
                sSlider = GetOrSetData(239)
            End If
            ' An empty reply is flagged as error 2006. Even so, CInt("") would throw, so an empty
            ' reply always ends in the handler. A Nothing reply from GetOrSetData ends there too,
            ' through sSlider.Length.
            If sSlider.Length = 0 Then wsErr.Raise(2006, "Failed to get the Playback slider position", "", "", "", "")
            Return CInt(sSlider)
ePlaybackSliderPosition:
            ' Logs at level 3 and returns -1 as the failure value, so callers must treat -1 as
            ' "unknown" and not as a position.
            Log(Err.Number & ":" & Err.Description, cls, "PlaybackSliderPosition", 3, 0)
            Return -1
        End Get
        Set(ByVal Val As Integer)
            ' Write errors jump to an empty label, so a failed slider write returns silently with
            ' nothing logged.
            On Error GoTo ePlaybackSliderPosition
            If g_blnIswsiTypist Then
                SendCommand2("Client", 318, CStr(Val))
            Else
                GetOrSetData(318, CStr(Val))
            End If
ePlaybackSliderPosition:
        End Set
    End Property
    Public Property PlaybackTimeCaption() As String
        Get
            ' Same read pattern as the slider, except that failure is reported as the text "-1".
            On Error GoTo ePlaybackTimeCaption
            If g_blnIswsiTypist Then
                Return SendRequest2("Client", 240, "")
            Else
                Return GetOrSetData(240)
            End If
ePlaybackTimeCaption:
            ' There is no empty-reply check here, so an empty caption is returned as is. Only a
            ' thrown error produces "-1".
            Log(Err.Number & ":" & Err.Description, cls, "PlaybackTimeCaption", 3, 0)
            Return "-1"
        End Get
        Set(ByVal Val As String)
            ' As with the slider, a failed caption write is swallowed without logging.
            On Error GoTo ePlaybackTimeCaption
            If g_blnIswsiTypist Then
                SendCommand2("Client", 319, Val)
            Else
                GetOrSetData(319, Val)
            End If
ePlaybackTimeCaption:
        End Set
    End Property
    Public Property PlaybuttonImage() As Integer
        Get
            On Error GoTo ePlaybuttonImage
            Dim sImage As String = ""
            If g_blnIswsiTypist Then
                sImage = SendRequest2("Client", 241, "")
            Else
                sImage = GetOrSetData(241)
            End If
            ' Logs every raw reply at level 0 with empty source names, before any validation.
            Log("img:" & sImage, "", "", 0, 0)
            If sImage.Length = 0 Then wsErr.Raise(2006, "Failed to get the playbutton image", "", "", "", "")
            ' Abs makes the result non-negative, so a reply of "-3" returns 3. A negative return
            ' is therefore only the -1 failure marker.
            Return System.Math.Abs(CInt(sImage))
ePlaybuttonImage:
            Log(Err.Number & ":" & Err.Description, cls, "PlayButtonImage", 3, 0)
            Return -1
        End Get
        Set(ByVal Val As Integer)
            ' Failed image writes are swallowed by the empty label below.
            On Error GoTo ePlaybuttonImage
            If g_blnIswsiTypist Then
                SendCommand2("Client", 320, CStr(Val))
            Else
                GetOrSetData(320, CStr(Val))
            End If
ePlaybuttonImage:
        End Set
    End Property
    Public Property JobHidden() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 242, "")
            Else
                Return GetOrSetData(242)
            End If
        End Get
        Set(ByVal Val As String)
            ' The value is forwarded unchanged, with no flag normalisation, unlike JobOnHold.
            If g_blnIswsiTypist Then
                SendCommand("Typist", 321, Val)
            Else
                GetOrSetData(321, Val)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The read-only properties below share one pattern. Each has its own 2xx request id and no
    ''' input, and returns the reply unchanged, including an empty or Nothing reply.
    ''' </summary>
    ReadOnly Property AuthorDepartment() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 201, "")
            Else
                Return GetOrSetData(201)
            End If
        End Get
    End Property
    ReadOnly Property AuthorEmail() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 202, "")
            Else
                Return GetOrSetData(202)
            End If
        End Get
    End Property
    ReadOnly Property AuthorFax() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 203, "")
            Else
                Return GetOrSetData(203)
            End If
        End Get
    End Property
    ReadOnly Property AuthorId() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 204, "")
            Else
                Return GetOrSetData(204)
            End If
        End Get
    End Property
    ReadOnly Property AuthorMobile() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 205, "")
            Else
                Return GetOrSetData(205)
            End If
        End Get
    End Property
    ReadOnly Property AuthorName() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 206, "")
            Else
                Return GetOrSetData(206)
            End If
        End Get
    End Property
    ReadOnly Property AuthorPager() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 208, "")
            Else
                Return GetOrSetData(208)
            End If
        End Get
    End Property
    ReadOnly Property AuthorPhone() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 209, "")
            Else
                Return GetOrSetData(209)
            End If
        End Get
    End Property
    ReadOnly Property AuthorTitle() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 210, "")
            Else
                Return GetOrSetData(210)
            End If
        End Get
    End Property
    ''' <summary>
    ''' The reply is returned as text, and callers convert it themselves if they need a number.
    ''' </summary>
    ReadOnly Property JobCurPos() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 211, "")
            Else
                Return GetOrSetData(211)
            End If
        End Get
    End Property
    ReadOnly Property JobDownloadStatus() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 213, "")
            Else
                Return GetOrSetData(213)
            End If
        End Get
    End Property
    ReadOnly Property JobLastUpdated() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 214, "")
            Else
                Return GetOrSetData(214)
            End If
        End Get
    End Property
    ReadOnly Property JobLength() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 215, "")
            Else
                Return GetOrSetData(215)
            End If
        End Get
    End Property
    ReadOnly Property JobNumber() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 217, "")
            Else
                Return GetOrSetData(217)
            End If
        End Get
    End Property
    ReadOnly Property JobPrimaryKey() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 219, "")
            Else
                Return GetOrSetData(219)
            End If
        End Get
    End Property
    ReadOnly Property JobTypeDesc() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 229, "")
            Else
                Return GetOrSetData(229)
            End If
        End Get
    End Property
    ReadOnly Property JobTypeId() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 230, "")
            Else
                Return GetOrSetData(230)
            End If
        End Get
    End Property
    ReadOnly Property JobTypingTime() As String
        Get
            If g_blnIswsiTypist Then
                Return SendRequest("Typist", 231, "")
            Else
                Return GetOrSetData(231)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The description lookup accepts indexes 0 through 9, a wider range than the 0 to 4 that
    ''' JobUserField allows.
    ''' </summary>
    ReadOnly Property JobUserFieldDesc(ByVal FieldNo) As String
        Get
            ' FieldNo is converted to a String first, and that same string is what gets sent. Val
            ' parses only the leading number of that string.
            If Val(ReflectionHelper.GetPrimitiveValue(Of String)(FieldNo)) >= 0 And Val(ReflectionHelper.GetPrimitiveValue(Of String)(FieldNo)) <= 9 Then
                If g_blnIswsiTypist Then
                    Return SendRequest("Typist", 233, ReflectionHelper.GetPrimitiveValue(Of String)(FieldNo))
                Else
                    Return GetOrSetData(233, ReflectionHelper.GetPrimitiveValue(Of String)(FieldNo))
                End If
            End If
            Return String.Empty
        End Get
    End Property
    ''' <summary>
    ''' Uses the same 0 to 9 range and the same conversion as JobUserFieldDesc.
    ''' </summary>
    ReadOnly Property JobUserFieldType(ByVal FieldNo) As String
        Get
            If Val(ReflectionHelper.GetPrimitiveValue(Of String)(FieldNo)) >= 0 And Val(ReflectionHelper.GetPrimitiveValue(Of String)(FieldNo)) <= 9 Then
                If g_blnIswsiTypist Then
                    Return SendRequest("Typist", 234, ReflectionHelper.GetPrimitiveValue(Of String)(FieldNo))
                Else
                    Return GetOrSetData(234, ReflectionHelper.GetPrimitiveValue(Of String)(FieldNo))
                End If
            End If
            Return String.Empty
        End Get
    End Property
    ReadOnly Property JobState() As String
        Get
            Dim sResult As String = String.Empty
            If g_blnIswsiTypist Then
                sResult = SendRequest("Typist", 235, "")
            Else
                sResult = GetOrSetData(235)
            End If
            ' An empty reply is reported as "CLOSED". A Nothing reply also equals "" in VB string
            ' comparison, so this getter never returns an empty value.
            If sResult = "" Then sResult = "CLOSED"
            Return sResult
        End Get
    End Property
    ReadOnly Property IsGridLoaded() As String
        Get
            Dim sResult As String = String.Empty
            If g_blnIswsiTypist Then
                sResult = SendRequest("Typist", 236, "")
            Else
                sResult = GetOrSetData(236)
            End If
            ' An empty or Nothing reply is treated as "0", meaning not loaded.
            If sResult = "" Then sResult = "0"
            Return sResult
        End Get
    End Property
    ReadOnly Property IsJobLoaded() As String
        Get
            Dim sResult As String = String.Empty
            If g_blnIswsiTypist Then
                sResult = SendRequest("Typist", 237, "")
            Else
                sResult = GetOrSetData(237)
            End If
            ' Uses the same "0" default as IsGridLoaded, so callers can compare against "0"
            ' without checking for empty.
            If sResult = "" Then sResult = "0"
            Return sResult
        End Get
    End Property

    ''' <summary>
    ''' This is the only route to the local form. Reads leave info as "", and writes pass the value
    ''' or index in it.
    ''' </summary>
    Private Function GetOrSetData(ByVal requestId As Integer, Optional ByVal info As String = "") As String
        On Error GoTo eGetData
        Return frmRemote.DefInstance.GetTypistData(requestId, info)
' Logs under the name "GetData" and then falls off the end, returning Nothing. JobState turns that
' into "CLOSED", and the playback getters hit the error path and return -1.
eGetData:
        Log(Err.Number & ":" & Err.Description, cls, "GetData", 3, 0)
    End Function
    ''' <summary>
    ''' Returns the description that wsErr currently holds, for example the 2006 text raised by the
    ''' playback getters.
    ''' </summary>
    Public Function GetErrorDesc() As String Implements _clsWelvoliaTypistJob.GetErrorDesc
        Return wsErr.szGetErrorDesc()
    End Function
    ''' <summary>
    ''' Returns the numeric code from wsErr. Pair it with GetErrorDesc to read one failure.
    ''' </summary>
    Public Function GetError() As Integer Implements _clsWelvoliaTypistJob.GetError
        Return wsErr.dwGetError()
    End Function
    Public Sub New()
        ' Runs on every construction, before any property call reaches frmRemote.DefInstance.
        frmRemote.DefInstance.WindowCaptionA()
    End Sub
End Class
