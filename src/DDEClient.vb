''' <summary>
''' The DDE state shared by every send in GlobalMethods: the DDEML instance, the open conversation
''' and the string handles of the current service, topic and item.
''' </summary>
Friend Module DDEClient

    Public g_lInstID As Integer
    Public g_hDDEConv As Integer
    Public g_hService As Integer
    Public g_hTopic As Integer
    Public g_hItem As Integer

    ''' <summary>
    ''' The DDEML callback handed to DdeInitialize. The library is a client only and handles no
    ''' transaction, so every call returns 0.
    ''' </summary>
    Public Function DDECallback(ByVal uType As Integer, ByVal uFmt As Integer, ByVal hConv As Integer, ByVal hsz1 As Integer, ByVal hsz2 As Integer, ByVal hData As Integer, ByVal dwData1 As Integer, ByVal dwData2 As Integer) As Integer
        Return 0
    End Function

End Module
