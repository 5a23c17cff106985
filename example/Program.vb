' Drives aldaTix as a COM caller does: example <class> <member> [arguments], where a property is
' set with "<member> [arguments] = <value>"; or example listen <clientType> to print client events
' until Enter.
Imports System.Threading
Imports System.Windows.Forms

Module Program

    ''' <summary>
    ''' Returns 2 when fewer than two arguments are given and 0 after any member call that returns,
    ''' even when GetError then reports a nonzero code; an exception from CreateObject or CallByName
    ''' is not caught.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then
            Console.WriteLine("usage: example <class> <member> [arguments] [= value] | example listen <clientType>")
            Return 2
        End If
        ' The client type must be numeric, since CInt throws on text such as "author".
        If args(0) = "listen" Then Return Listen(CInt(args(1)))
        Dim obj As Object = CreateObject("aldaTix." & args(0))
        ' The first "=" splits index arguments from the value: for "clsWelvoliaAuthorJob
        ' JobUserField 3 = two words", setAt is 3, values gets "3" and then "two words".
        Dim setAt As Integer = Array.IndexOf(args, "=")
        If setAt > 0 Then
            Dim values As New List(Of Object)(args.Skip(2).Take(setAt - 2))
            ' The words after "=" are joined with one space each, so "= a  b" sets "a b", and a
            ' bare trailing "=" sets "".
            values.Add(String.Join(" ", args.Skip(setAt + 1)))
            CallByName(obj, args(1), CallType.Let, values.ToArray())
        Else
            ' Every argument after the member name is passed as a string, and the late binder
            ' converts it to the parameter type.
            Console.WriteLine(CallByName(obj, args(1), CallType.Get, args.Skip(2).ToArray()))
        End If
        ' GetError is late bound, so it works for any class whose interface declares GetError and
        ' GetErrorDesc.
        If obj.GetError() <> 0 Then Console.WriteLine("error " & obj.GetError() & ": " & obj.GetErrorDesc())
        Return 0
    End Function

    ' Events reach the listener on this thread, so it pumps Windows Forms messages while it waits.
    Private Function Listen(ByVal lClientType As Integer) As Integer
        ' Every handler is attached before StartListenForEvents, so an event raised as soon as
        ' listening starts is still printed.
        Dim events As New aldaTix.clsWelvoliaEvents()
        AddHandler events.AuthorEventsStarted, Sub(sTime) Console.WriteLine("AuthorEventsStarted " & sTime)
        AddHandler events.AuthorEventsStopped, Sub(sTime) Console.WriteLine("AuthorEventsStopped " & sTime)
        AddHandler events.TypistEventsStarted, Sub(sTime) Console.WriteLine("TypistEventsStarted " & sTime)
        AddHandler events.TypistEventsStopped, Sub(sTime) Console.WriteLine("TypistEventsStopped " & sTime)
        AddHandler events.AuthorJobStatusWindowOpened, Sub(Arg) Console.WriteLine("AuthorJobStatusWindowOpened " & Arg)
        AddHandler events.AuthorJobStatusWindowClosed, Sub(Arg) Console.WriteLine("AuthorJobStatusWindowClosed " & Arg)
        AddHandler events.AuthorJobWindowOpened, Sub(Arg) Console.WriteLine("AuthorJobWindowOpened " & Arg)
        AddHandler events.AuthorJobWindowClosed, Sub(Arg) Console.WriteLine("AuthorJobWindowClosed " & Arg)
        AddHandler events.AuthorTypistWindowOpened, Sub(Arg) Console.WriteLine("AuthorTypistWindowOpened " & Arg)
        AddHandler events.AuthorTypistWindowClosed, Sub(Arg) Console.WriteLine("AuthorTypistWindowClosed " & Arg)
        Dim lResult As Integer = events.StartListenForEvents(lClientType)
        Console.WriteLine("listening for client type " & lClientType & ": " & lResult & "; Enter stops")
        Dim bEnter As Boolean = False
        Dim reader As New Thread(Sub()
                                     Console.ReadLine()
                                     bEnter = True
                                 End Sub) With {.IsBackground = True}
        reader.Start()
        ' Polling every 20 ms lets DoEvents run queued calls and sees Enter within about one
        ' pause.
        Do Until bEnter
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        ' Listening is stopped before returning, and the result of the start call becomes the exit
        ' code.
        events.StopListenForEvents()
        Return lResult
    End Function

End Module
