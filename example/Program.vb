' Drives aldaTix as a COM caller does: example <class> <member> [arguments], where a property is
' set with "<member> [arguments] = <value>"; or example listen <clientType> to print client events.
Module Program

    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then
            Console.WriteLine("usage: example <class> <member> [arguments] [= value] | example listen <clientType>")
            Return 2
        End If
        Dim obj As Object = CreateObject("aldaTix." & args(0))
        Dim setAt As Integer = Array.IndexOf(args, "=")
        If setAt > 0 Then
            Dim values As New List(Of Object)(args.Skip(2).Take(setAt - 2))
            values.Add(String.Join(" ", args.Skip(setAt + 1)))
            CallByName(obj, args(1), CallType.Let, values.ToArray())
        Else
            Console.WriteLine(CallByName(obj, args(1), CallType.Get, args.Skip(2).ToArray()))
        End If
        If obj.GetError() <> 0 Then Console.WriteLine("error " & obj.GetError() & ": " & obj.GetErrorDesc())
        Return 0
    End Function

End Module
