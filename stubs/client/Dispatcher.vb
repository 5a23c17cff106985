' Stand-in code: the state of the stand-in Author or Typist, computed from the commands and
' requests it is sent, by DDE and attach alike.
Public Class Dispatcher

    ' The 2xx request that reads back what each 3xx command writes.
    Private Shared ReadOnly AuthorReads As New Dictionary(Of Integer, Integer) From {
        {301, 206}, {302, 212}, {303, 215}, {304, 223}, {305, 224}, {306, 217}, {307, 218},
        {308, 230}, {309, 232}, {310, 236}, {313, 242}}
    Private Shared ReadOnly TypistReads As New Dictionary(Of Integer, Integer) From {
        {301, 207}, {302, 212}, {303, 216}, {304, 218}, {305, 220}, {306, 221}, {307, 222},
        {308, 223}, {309, 224}, {310, 225}, {311, 226}, {312, 227}, {313, 228}, {314, 232},
        {316, 238}, {318, 239}, {319, 240}, {320, 241}, {321, 242}}
    ' Writes that carry the user field number as their first character.
    Private Shared ReadOnly NumberedWrites As New List(Of Integer) From {308, 314}

    Private ReadOnly m_bAuthor As Boolean
    Private ReadOnly m_Fields As New Dictionary(Of String, String)
    Private m_lLength As Long
    Private m_lPosition As Long
    Private m_dtRecording As Date?
    ' Typist: the two queues, the place of each queue's find first/next, the job in hand and the
    ' status flags 139 to 143.
    Private ReadOnly m_General As New List(Of String)
    Private ReadOnly m_Personal As New List(Of String)
    Private ReadOnly m_Found As New Dictionary(Of List(Of String), Integer)
    Private m_sCurrentJob As String = ""
    Private ReadOnly m_Flags As New Dictionary(Of Integer, Boolean)

    ''' <summary>
    ''' args: "userId,password" (a user id is a logon), then "general=<job>,<job>..." and
    ''' "personal=<job>,..." for the Typist's queues.
    ''' </summary>
    Public Sub New(ByVal sRole As String, ByVal args() As String)
        m_bAuthor = sRole = "Author"
        For lFlag As Integer = 139 To 143
            m_Flags(lFlag) = False
        Next
        For Each sArg As String In args
            If sArg.StartsWith("general=") Then m_General.AddRange(sArg.Substring(8).Split(","c))
            If sArg.StartsWith("personal=") Then m_Personal.AddRange(sArg.Substring(9).Split(","c))
        Next
        m_Flags(143) = args.Length > 0 AndAlso args(0).Split(","c)(0).Trim() <> ""
    End Sub

    Public Function Dispatch(ByVal lId As Integer, ByVal sInfo As String) As String
        Dim reads As Dictionary(Of Integer, Integer) = If(m_bAuthor, AuthorReads, TypistReads)
        If reads.ContainsKey(lId) Then
            If NumberedWrites.Contains(lId) Then
                m_Fields(reads(lId) & ":" & Left(sInfo, 1)) = Mid(sInfo, 2)
            Else
                m_Fields(reads(lId) & ":") = sInfo
            End If
            Return ""
        End If
        If lId >= 200 And lId < 300 Then
            Dim sKey As String = lId & ":" & If(lId = 230 Or lId = 232, sInfo.Trim(), "")
            Return If(m_Fields.ContainsKey(sKey), m_Fields(sKey), "")
        End If
        Return If(m_bAuthor, Author(lId, sInfo), Typist(lId, sInfo))
    End Function

    Private Function Author(ByVal lId As Integer, ByVal sInfo As String) As String
        Select Case lId
            Case 12
                If m_dtRecording Is Nothing Then m_dtRecording = Date.Now
            Case 13, 23
                ' Recording appends at the end, so the insert point ends there.
                If m_dtRecording IsNot Nothing Then
                    m_lLength += CLng((Date.Now - m_dtRecording.Value).TotalMilliseconds)
                    m_dtRecording = Nothing
                    m_lPosition = m_lLength
                End If
            Case 16
                m_lPosition = m_lLength
            Case 17
                m_lPosition = 0
            Case 26
                Return CStr(m_lPosition)
            Case 27
                Return CStr(m_lLength)
            Case 28
                Return Seek(sInfo)
        End Select
        Return ""
    End Function

    Private Function Typist(ByVal lId As Integer, ByVal sInfo As String) As String
        Dim sJob As String = sInfo.Trim()
        Select Case lId
            Case 6, 16
                StartNext()
            Case 7
                If Take(sJob) Then Start(sJob)
            Case 8
                If m_General.Remove(sJob) Then m_Personal.Add(sJob)
            Case 9
                If m_Personal.Remove(sJob) Then m_General.Add(sJob)
            Case 17
                EndJob(sInfo.Trim().ToUpper())
            Case 19
                Return If(m_Personal.Contains(sJob), sJob, "")
            Case 20
                Return If(m_General.Contains(sJob), sJob, "")
            Case 21
                Return Find(m_Personal, 0)
            Case 22
                Return Find(m_Personal, 1)
            Case 23
                Return Find(m_General, 0)
            Case 24
                Return Find(m_General, 1)
            Case 30
                m_lPosition = 0
            Case 31
                m_lPosition = m_lLength
            Case 34
                Return CStr(m_lPosition)
            Case 35
                Return CStr(m_lLength)
            Case 36
                Return Seek(sInfo)
            Case 37
                m_Flags(139) = True
            Case 38
                m_Flags(140) = True
            Case 139 To 143
                Return If(m_Flags(lId), "true", "false")
        End Select
        Return ""
    End Function

    ' Moves the insert point, kept within the audio, and answers where it landed.
    Private Function Seek(ByVal sMilliseconds As String) As String
        m_lPosition = Math.Max(0, Math.Min(m_lLength, CLng(Val(sMilliseconds))))
        Return CStr(m_lPosition)
    End Function

    ' Find first (step 0) or next (step 1) job of a queue; "" past its end.
    Private Function Find(ByVal queue As List(Of String), ByVal lStep As Integer) As String
        Dim lIndex As Integer = If(lStep = 0, 0, If(m_Found.ContainsKey(queue), m_Found(queue), -1) + 1)
        m_Found(queue) = lIndex
        Return If(lIndex < queue.Count, queue(lIndex), "")
    End Function

    Private Function Take(ByVal sJob As String) As Boolean
        Return m_Personal.Remove(sJob) Or m_General.Remove(sJob)
    End Function

    Private Sub StartNext()
        Dim queue As List(Of String) = If(m_Personal.Count > 0, m_Personal, m_General)
        If queue.Count = 0 Then Exit Sub
        Dim sJob As String = queue(0)
        queue.RemoveAt(0)
        Start(sJob)
    End Sub

    Private Sub Start(ByVal sJob As String)
        m_sCurrentJob = sJob
        m_Flags(142) = True
        m_Flags(141) = False
    End Sub

    ' LEAVEOPEN puts the job back at the head of the personal queue; COMPLETEANDSTARTNEXT starts
    ' the next one. The complete-job flag reports the end, also when a next job has started.
    Private Sub EndJob(ByVal sOption As String)
        If m_sCurrentJob = "" Then Exit Sub
        If sOption = "LEAVEOPEN" Then m_Personal.Insert(0, m_sCurrentJob)
        m_sCurrentJob = ""
        m_Flags(142) = False
        If sOption = "COMPLETEANDSTARTNEXT" Then StartNext()
        m_Flags(141) = True
    End Sub

End Class
