Imports System.Runtime.InteropServices

''' <summary>
''' The COM interface of clsWelvoliaTypistDo: the members that its Implements clauses name.
''' </summary>
<ComVisible(True)>
Public Interface _clsWelvoliaTypistDo
    ''' <summary>
    ''' A parameter without an As clause is Object, so any Variant is accepted and the
    ''' implementation does the conversion.
    ''' </summary>
    Function TypistStartDisplay(ByVal ExePath, ByVal UserId, ByVal UserPswd, ByVal WindowState) As Integer
    Function TypistStart(ByVal ExePath, ByVal UserId, ByVal UserPswd) As Integer
    Function TypistClose(ByVal CloseOption) As Object
    Function TypistMaximise() As Object
    Function TypistMinimise() As Object
    Function TypistOffline() As Object
    Function TypistOnline() As Object
    Function TypistJobStartNext(ByVal JobNo) As Object
    ''' <summary>
    ''' The Async forms take ExecuteAsync and a wait limit and return Boolean; "JobStartNextAsync
    ''' True 5000" reaches them with "True" and "5000", which the late binder converts.
    ''' </summary>
    Function TypistJobStartNextAsync(ByVal ExecuteAsync As Boolean, ByVal sMaxWaitTime As Integer) As Boolean
    Function TypistJobStartSelected(ByVal JobNo) As Object
    ''' <summary>
    ''' JobNumber is typed Integer here, while the non-Async form takes an untyped JobNo.
    ''' </summary>
    Function TypistJobStartSelectedAsync(ByVal JobNumber As Integer, ByVal ExecuteAsync As Boolean, ByVal sMaxWaitTime As Integer) As Boolean
    Function JobMoveToPersonalQueue(ByVal JobNo) As Object
    Function JobMoveToGeneralQueue(ByVal JobNo) As Object
    Function PressEnter() As Object
    Function StartPlay() As Object
    Function StopPlay() As Object
    Function JobStartNext() As Object
    Function JobStartNextAsync(ByVal ExecuteAsync As Boolean, ByVal sMaxWaitTime As Integer) As Boolean
    Function JobEnd(ByVal JobOption) As Object
    Function JobEndSpeechRecognition(ByVal JobOption) As Object
    ''' <summary>
    ''' txtSearch is an index, so "JobFindLocal smith" reads the property with "smith".
    ''' </summary>
    ReadOnly Property JobFindLocal(ByVal txtSearch) As String
    ReadOnly Property JobFindServer(ByVal txtSearch) As String
    ReadOnly Property JobFindFirstPersonalQueue() As String
    ReadOnly Property JobFindNextPersonalQueue() As String
    ReadOnly Property JobFindFirstGeneralQueue() As String
    ReadOnly Property JobFindNextGeneralQueue() As String
    ReadOnly Property Position() As String
    ReadOnly Property Length() As String
    Property SeekTo(ByVal Milliseconds) As String
    ReadOnly Property TypistStatus() As String
    ReadOnly Property RejectedJobs() As String
    ''' <summary>
    ''' These flags are Boolean, so the example prints True or False.
    ''' </summary>
    ReadOnly Property IsServerQueueRefreshed() As Boolean
    ReadOnly Property IsPersonalQueueRefreshed() As Boolean
    ReadOnly Property IsCompleteJobRequestComplete() As Boolean
    ReadOnly Property HasJobStarted() As Boolean
    ReadOnly Property IsLogonAttemptSuccessful() As Boolean
    ''' <summary>
    ''' "TransactionTimeout = 30000" gives setAt 2, so no index values are taken and only "30000" is
    ''' passed.
    ''' </summary>
    Property TransactionTimeout() As Integer
    Function Forward() As Object
    Function ForwardStop() As Object
    Function Rewind() As Object
    Function RewindStop() As Object
    Function TypistStop() As Object
    Function StartOfAudio() As Object
    Function EndOfAudio() As Object
    Function NextBookmark() As Object
    Function PrevBookmark() As Object
    ''' <summary>
    ''' QueueIndex chooses the queue to refresh; the Boolean result follows the same pattern as the
    ''' other Async calls.
    ''' </summary>
    Function RefreshQueue(ByVal QueueIndex As Integer, ByVal ExecuteAsync As Boolean, ByVal sMaxWaitTime As Integer) As Boolean
    Function VisibleMainForm(ByVal blnVisible) As Object
    Function VisibleJobForm(ByVal blnVisible) As Object
    ''' <summary>
    ''' CloseOption is typed Integer, while JobEnd takes an untyped JobOption.
    ''' </summary>
    Function JobEndAsync(ByVal CloseOption As Integer, ByVal ExecuteAsync As Boolean, ByVal sMaxWaitTime As Integer) As Boolean
    ''' <summary>
    ''' This is the same error pair that every other interface declares.
    ''' </summary>
    Function GetErrorDesc() As String
    Function GetError() As Integer
End Interface
