' Stand-in for the upgrade tool's helper library UpgradeHelpers.VB6.Utils: only the members that
' aldaTix calls.
Imports Microsoft.VisualBasic.CompilerServices

Namespace UpgradeHelpers.VB6.Utils

    Public NotInheritable Class ReflectionHelper

        ''' <summary>
        ''' Converts a Variant-style value with Visual Basic's conversion rules. Nothing becomes the
        ''' type's empty value ("" for String).
        ''' </summary>
        Public Shared Function GetPrimitiveValue(Of T)(ByVal value As Object) As T
            If value Is Nothing Then
                If GetType(T) Is GetType(String) Then Return CType(CObj(String.Empty), T)
                Return Nothing
            End If
            Return CType(Conversions.ChangeType(value, GetType(T)), T)
        End Function

        ''' <summary>
        ''' The value itself: .NET objects have no Visual Basic 6 default property to resolve.
        ''' </summary>
        Public Shared Function GetPrimitiveValue(ByVal value As Object) As Object
            Return value
        End Function

    End Class

    Public NotInheritable Class DateTimeHelper

        ''' <summary>
        ''' The date as Visual Basic 6's CStr gives it.
        ''' </summary>
        Public Overloads Shared Function ToString(ByVal value As Date) As String
            Return CStr(value)
        End Function

    End Class

End Namespace
