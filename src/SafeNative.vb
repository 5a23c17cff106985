Namespace SafeNative

    ''' <summary>
    ''' The user32 calls in the form the library makes them. A String argument that the call fills is
    ''' ByRef here, so the caller's variable receives the text; Nothing asks DdeGetData for the size.
    ''' </summary>
    Friend NotInheritable Class user32
        ''' <summary>
        ''' The instance id that DDEML assigns comes back through pidInst; the delegate must stay
        ''' referenced while the instance lives, because DDEML keeps calling it.
        ''' </summary>
        Public Shared Function DdeInitialize(ByRef pidInst As Integer, ByVal pfnCallback As UnsafeNative.PFNCALLBACK, ByVal afCmd As Integer, ByVal ulRes As Integer) As Integer
            Return UnsafeNative.user32.DdeInitialize(pidInst, pfnCallback, afCmd, ulRes)
        End Function
        Public Shared Function DdeUninitialize(ByVal idInst As Integer) As Integer
            Return UnsafeNative.user32.DdeUninitialize(idInst)
        End Function
        ''' <summary>
        ''' The handle belongs to idInst and is released with DdeFreeStringHandle on that same
        ''' instance.
        ''' </summary>
        Public Shared Function DdeCreateStringHandle(ByVal idInst As Integer, ByVal psz As String, ByVal iCodePage As Integer) As Integer
            Return UnsafeNative.user32.DdeCreateStringHandle(idInst, psz, iCodePage)
        End Function
        Public Shared Function DdeFreeStringHandle(ByVal idInst As Integer, ByVal hsz As Integer) As Integer
            Return UnsafeNative.user32.DdeFreeStringHandle(idInst, hsz)
        End Function
        Public Shared Function DdeConnect(ByVal idInst As Integer, ByVal hszService As Integer, ByVal hszTopic As Integer, ByRef pCC As UnsafeNative.Structures.CONVCONTEXT) As Integer
            Return UnsafeNative.user32.DdeConnect(idInst, hszService, hszTopic, pCC)
        End Function
        ''' <summary>
        ''' pdwResult is taken ByVal here, so the value the native call writes back stays in this
        ''' wrapper's copy.
        ''' </summary>
        Public Shared Function DdeClientTransaction(ByVal pData As String, ByVal cbData As Integer, ByVal hConv As Integer, ByVal hszItem As Integer, ByVal wFmt As Integer, ByVal wType As Integer, ByVal dwTimeout As Integer, ByVal pdwResult As Integer) As Integer
            Return UnsafeNative.user32.DdeClientTransaction(pData, cbData, hConv, hszItem, wFmt, wType, dwTimeout, pdwResult)
        End Function
        ''' <summary>
        ''' The Integer is wrapped as an address, so passing 0 sends a null pointer, as for a
        ''' transaction that sends no data.
        ''' </summary>
        Public Shared Function DdeClientTransaction(ByVal pData As Integer, ByVal cbData As Integer, ByVal hConv As Integer, ByVal hszItem As Integer, ByVal wFmt As Integer, ByVal wType As Integer, ByVal dwTimeout As Integer, ByVal pdwResult As Integer) As Integer
            Return UnsafeNative.user32.DdeClientTransaction(New IntPtr(pData), cbData, hConv, hszItem, wFmt, wType, dwTimeout, pdwResult)
        End Function
        ''' <summary>
        ''' Passing Nothing takes the IntPtr path, which returns the data size; otherwise pDst must
        ''' already hold cbMax characters, for example Space(cbMax), because the call writes into
        ''' it.
        ''' </summary>
        Public Shared Function DdeGetData(ByVal hData As Integer, ByRef pDst As String, ByVal cbMax As Integer, ByVal cbOff As Integer) As Integer
            If pDst Is Nothing Then Return UnsafeNative.user32.DdeGetData(hData, IntPtr.Zero, cbMax, cbOff)
            Return UnsafeNative.user32.DdeGetData(hData, pDst, cbMax, cbOff)
        End Function
        ''' <summary>
        ''' This frees a data handle that a transaction returned, after DdeGetData has copied the
        ''' data out.
        ''' </summary>
        Public Shared Function DdeFreeDataHandle(ByVal hData As Integer) As Integer
            Return UnsafeNative.user32.DdeFreeDataHandle(hData)
        End Function
        Public Shared Function DdeGetLastError(ByVal idInst As Integer) As Integer
            Return UnsafeNative.user32.DdeGetLastError(idInst)
        End Function
        ''' <summary>
        ''' Nothing for either argument matches any class or caption; the result is 0 when no window
        ''' matches.
        ''' </summary>
        Public Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
            Return UnsafeNative.user32.FindWindow(lpClassName, lpWindowName)
        End Function
        ''' <summary>
        ''' The thread id is the return value, and the process id arrives through lpdwProcessId.
        ''' </summary>
        Public Shared Function GetWindowThreadProcessId(ByVal hwnd As Integer, ByRef lpdwProcessId As Integer) As Integer
            Return UnsafeNative.user32.GetWindowThreadProcessId(hwnd, lpdwProcessId)
        End Function
        Public Shared Function GetDesktopWindow() As Integer
            Return UnsafeNative.user32.GetDesktopWindow()
        End Function
        ''' <summary>
        ''' A walk over top-level windows can start at GetWindow(GetDesktopWindow(), 5) (GW_CHILD)
        ''' and step with 2 (GW_HWNDNEXT) until 0 is returned.
        ''' </summary>
        Public Shared Function GetWindow(ByVal hwnd As Integer, ByVal wCmd As Integer) As Integer
            Return UnsafeNative.user32.GetWindow(hwnd, wCmd)
        End Function
        ''' <summary>
        ''' lpString must be pre-sized to cch characters; the result is the count copied, so
        ''' Space(256) with caption "Author" returns 6 and Left(lpString, 6) is the text.
        ''' </summary>
        Public Shared Function GetWindowText(ByVal hwnd As Integer, ByRef lpString As String, ByVal cch As Integer) As Integer
            Return UnsafeNative.user32.GetWindowText(hwnd, lpString, cch)
        End Function
        ''' <summary>
        ''' Like GetWindowText, this fills a pre-sized buffer and returns the length of the class
        ''' name.
        ''' </summary>
        Public Shared Function GetClassName(ByVal hwnd As Integer, ByRef lpClassName As String, ByVal nMaxCount As Integer) As Integer
            Return UnsafeNative.user32.GetClassName(hwnd, lpClassName, nMaxCount)
        End Function
    End Class

    Friend NotInheritable Class kernel32
        ''' <summary>
        ''' The calling thread blocks, so no window messages are handled during the pause.
        ''' </summary>
        Public Shared Sub Sleep(ByVal dwMilliseconds As Integer)
            UnsafeNative.kernel32.Sleep(dwMilliseconds)
        End Sub
    End Class

End Namespace
