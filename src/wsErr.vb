''' <summary>
''' The one error object of the library, which every class's GetError and GetErrorDesc read.
''' </summary>
Friend Module wsErrGlobal

    Public ReadOnly wsErr As New clsWsErr

End Module

''' <summary>
''' Keeps the last error raised through Raise.
''' </summary>
Friend Class clsWsErr

    Private m_lError As Integer
    Private m_sErrorDesc As String = ""

    ''' <summary>
    ''' Records the error as the last one and raises it as a Visual Basic error.
    ''' </summary>
    Public Sub Raise(ByVal lNumber As Integer, ByVal sDescription As String, ByVal sSource As String, ByVal sHelpFile As String, ByVal sClassName As String, ByVal sMemberName As String)
        m_lError = lNumber
        m_sErrorDesc = sDescription
        Err.Raise(lNumber, sSource, sDescription, sHelpFile)
    End Sub

    Public Function dwGetError() As Integer
        Return m_lError
    End Function

    Public Function szGetErrorDesc() As String
        Return m_sErrorDesc
    End Function

End Class
