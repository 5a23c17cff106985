' Stand-in code: the loopback line protocol that the stand-in clients serve and ClientAttach (and
' stubs/win32 in C) speak. One request line, one answer line; fields split by a tab; a backslash
' escapes tab, newline and backslash in a field.
Imports System.Net.Sockets
Imports System.Text

Namespace Drabetia.Dictation.Client.Attach

    Public Module Wire

        ''' <summary>
        ''' The folder that holds one port file per served name: $DDE_STUB_DIR, else /tmp/dde-stubs.
        ''' </summary>
        Public Function PortFile(ByVal sName As String) As String
            Dim sDir As String = Environment.GetEnvironmentVariable("DDE_STUB_DIR")
            If String.IsNullOrEmpty(sDir) Then sDir = "/tmp/dde-stubs"
            Return Path.Combine(sDir, sName)
        End Function

        ''' <summary>
        ''' Opens a connection to the stand-in registered under the name; throws when there is none.
        ''' </summary>
        Public Function Connect(ByVal sName As String) As TcpClient
            Return New TcpClient("127.0.0.1", CInt(File.ReadAllText(PortFile(sName)).Trim()))
        End Function

        Public Function JoinFields(ByVal ParamArray fields() As String) As String
            Dim parts As New List(Of String)
            For Each sField As String In fields
                parts.Add(If(sField, "").Replace("\", "\\").Replace(vbTab, "\t").Replace(vbLf, "\n"))
            Next
            Return String.Join(vbTab, parts)
        End Function

        Public Function SplitFields(ByVal sLine As String) As List(Of String)
            Dim fields As New List(Of String)
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            Do While i < sLine.Length
                Dim c As Char = sLine(i)
                If c = "\"c AndAlso i + 1 < sLine.Length Then
                    i += 1
                    Select Case sLine(i)
                        Case "t"c : sb.Append(vbTab)
                        Case "n"c : sb.Append(vbLf)
                        Case Else : sb.Append(sLine(i))
                    End Select
                ElseIf c = vbTab Then
                    fields.Add(sb.ToString())
                    sb.Clear()
                Else
                    sb.Append(c)
                End If
                i += 1
            Loop
            fields.Add(sb.ToString())
            Return fields
        End Function

    End Module

End Namespace
