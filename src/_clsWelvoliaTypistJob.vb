Imports System.Runtime.InteropServices

''' <summary>
''' The COM interface of clsWelvoliaTypistJob: the members that its Implements clauses name.
''' </summary>
<ComVisible(True)>
Public Interface _clsWelvoliaTypistJob
    Function GetErrorDesc() As String
    Function GetError() As Integer
End Interface
