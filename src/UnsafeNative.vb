Imports System.Runtime.InteropServices

Namespace UnsafeNative

    ''' <summary>
    ''' The DDEML callback that DdeInitialize takes.
    ''' </summary>
    Friend Delegate Function PFNCALLBACK(ByVal uType As Integer, ByVal uFmt As Integer, ByVal hConv As Integer, ByVal hsz1 As Integer, ByVal hsz2 As Integer, ByVal hData As Integer, ByVal dwData1 As Integer, ByVal dwData2 As Integer) As Integer

    ''' <summary>
    ''' The user32 calls the library makes. A ByVal String comes back filled, as in Visual Basic 6;
    ''' the IntPtr and Integer forms pass a null pointer.
    ''' </summary>
    Friend Module user32
        ''' <summary>
        ''' The A entry point makes an ANSI instance, which is why the string handles below also use
        ''' the A form.
        ''' </summary>
        Declare Function DdeInitialize Lib "user32" Alias "DdeInitializeA" (ByRef pidInst As Integer, ByVal pfnCallback As PFNCALLBACK, ByVal afCmd As Integer, ByVal ulRes As Integer) As Integer
        ''' <summary>
        ''' This call takes no string, so it needs no A or W alias.
        ''' </summary>
        Declare Function DdeUninitialize Lib "user32" (ByVal idInst As Integer) As Integer
        Declare Function DdeCreateStringHandle Lib "user32" Alias "DdeCreateStringHandleA" (ByVal idInst As Integer, ByVal psz As String, ByVal iCodePage As Integer) As Integer
        Declare Function DdeFreeStringHandle Lib "user32" (ByVal idInst As Integer, ByVal hsz As Integer) As Integer
        Declare Function DdeConnect Lib "user32" (ByVal idInst As Integer, ByVal hszService As Integer, ByVal hszTopic As Integer, ByRef pCC As Structures.CONVCONTEXT) As Integer
        ''' <summary>
        ''' The two overloads differ only in pData, so the argument's type picks the native
        ''' marshalling: text, or a raw address.
        ''' </summary>
        Declare Function DdeClientTransaction Lib "user32" (ByVal pData As String, ByVal cbData As Integer, ByVal hConv As Integer, ByVal hszItem As Integer, ByVal wFmt As Integer, ByVal wType As Integer, ByVal dwTimeout As Integer, ByRef pdwResult As Integer) As Integer
        Declare Function DdeClientTransaction Lib "user32" (ByVal pData As IntPtr, ByVal cbData As Integer, ByVal hConv As Integer, ByVal hszItem As Integer, ByVal wFmt As Integer, ByVal wType As Integer, ByVal dwTimeout As Integer, ByRef pdwResult As Integer) As Integer
        ''' <summary>
        ''' The same choice applies here: a String buffer for the data, or IntPtr.Zero to ask only
        ''' for the size.
        ''' </summary>
        Declare Function DdeGetData Lib "user32" (ByVal hData As Integer, ByVal pDst As String, ByVal cbMax As Integer, ByVal cbOff As Integer) As Integer
        Declare Function DdeGetData Lib "user32" (ByVal hData As Integer, ByVal pDst As IntPtr, ByVal cbMax As Integer, ByVal cbOff As Integer) As Integer
        Declare Function DdeFreeDataHandle Lib "user32" (ByVal hData As Integer) As Integer
        Declare Function DdeGetLastError Lib "user32" (ByVal idInst As Integer) As Integer
        ''' <summary>
        ''' The ANSI form matches the single-byte strings the other A calls use.
        ''' </summary>
        Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
        Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hwnd As Integer, ByRef lpdwProcessId As Integer) As Integer
        Declare Function GetDesktopWindow Lib "user32" () As Integer
        Declare Function GetWindow Lib "user32" (ByVal hwnd As Integer, ByVal wCmd As Integer) As Integer
        ''' <summary>
        ''' cch counts the terminating null, so a buffer of cch characters receives at most cch - 1
        ''' characters of text.
        ''' </summary>
        Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
        Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hwnd As Integer, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
    End Module

    Friend Module kernel32
        ''' <summary>
        ''' The Sub form fits Sleep's void return.
        ''' </summary>
        Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    End Module

    Namespace Structures

        ''' <summary>
        ''' Sequential layout keeps the native field order: two 4-byte fields and two 1-byte
        ''' BOOLEANs, which are padded to 12 bytes.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Friend Structure SECURITY_QUALITY_OF_SERVICE
            Public Length As Integer
            Public ImpersonationLevel As Integer
            Public ContextTrackingMode As Byte
            Public EffectiveOnly As Byte
        End Structure

        ''' <summary>
        ''' The conversation context that DdeConnect takes; cb holds its size.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Friend Structure CONVCONTEXT
            ''' <summary>
            ''' The size is 6 × 4 + 12 = 36 bytes, which Marshal.SizeOf(GetType(CONVCONTEXT))
            ''' reports.
            ''' </summary>
            Public cb As Integer
            Public wFlags As Integer
            Public wCountryID As Integer
            Public iCodePage As Integer
            Public dwLangID As Integer
            Public dwSecurity As Integer
            ''' <summary>
            ''' The nested structure is laid out inline, which is what makes up the last 12 of the
            ''' 36 bytes.
            ''' </summary>
            Public qos As SECURITY_QUALITY_OF_SERVICE

            ''' <summary>
            ''' Every field, cb included, is zero; the caller sets cb before passing the structure.
            ''' </summary>
            Public Shared Function CreateInstance() As CONVCONTEXT
                Return New CONVCONTEXT()
            End Function
        End Structure

    End Namespace

End Namespace
