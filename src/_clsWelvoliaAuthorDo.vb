Imports System.Runtime.InteropServices

''' <summary>
''' The COM interface of clsWelvoliaAuthorDo: the members that its Implements clauses name.
''' </summary>
<ComVisible(True)>
Public Interface _clsWelvoliaAuthorDo
    ''' <summary>
    ''' The Object parameters accept any Variant; the Display form adds WindowState to what
    ''' AuthorStart takes.
    ''' </summary>
    Function AuthorStartDisplay(ByVal ExePath As Object, ByVal UserId As Object, ByVal UserPswd As Object, ByVal WindowState As Object) As Integer
    Function AuthorStart(ByVal ExePath As Object, ByVal UserId As Object, ByVal UserPswd As Object) As Integer
    ''' <summary>
    ''' A Function with no As clause returns Object, which reaches COM callers as a Variant.
    ''' </summary>
    Function AuthorClose(ByVal CloseOption As Object)
    Function AuthorMaximize()
    Function AuthorMinimize()
    Function GoOffline()
    Function GoOnline()
    Function JobEnd(ByVal JobOption As Object)
    Function JobReview(ByVal JobNo As Object)
    Function JobStatus(ByVal JobNo As Object)
    Function NextField()
    Function PrevField()
    Function PressEnter()
    Function StartRecording()
    Function StopRecording()
    Function StartPlaying()
    Function StopPlaying()
    Function EndOfAudio()
    Function StartOfAudio()
    Function StartNewJob()
    Function Forward()
    Function ForwardStop()
    Function Rewind()
    Function RewindStop()
    Function AuthorStop()
    Function NextBookmark()
    Function PrevBookmark()
    ReadOnly Property Position() As String
    ReadOnly Property Length() As String
    ''' <summary>
    ''' Milliseconds is an index, so "SeekTo 1500 = x" in the example calls the setter with "1500"
    ''' and then "x".
    ''' </summary>
    Property SeekTo(ByVal Milliseconds As Object) As String
    Property TransactionTimeout() As Integer
    Function VisibleMainForm(ByVal blnVisible As Object)
    Function VisibleJobForm(ByVal blnVisible As Object)
    ''' <summary>
    ''' Callers read these after each call, as the example does, to learn whether the call failed.
    ''' </summary>
    Function GetErrorDesc() As String
    Function GetError() As Integer
End Interface
