Friend Module wString

    ''' <summary>
    ''' Puts the five values in place of {0} to {4} in sFormat.
    ''' </summary>
    Public Function sFormat2(ByVal sFormat As String, ByVal s0 As Object, ByVal s1 As Object, ByVal s2 As Object, ByVal s3 As Object, ByVal s4 As Object) As String
        Return String.Format(sFormat, s0, s1, s2, s3, s4)
    End Function

End Module
