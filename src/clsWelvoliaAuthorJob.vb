' Exposes the author side of a job as string properties that keep no state of their own: each
' getter returns whatever GlobalMethods.SendRequest replies, and each setter builds at most one
' payload for GlobalMethods.SendCommand. Most getters send an empty argument, while the two
' user-field lookups send a one-based field number built from the caller's zero-based index.
' Setters reshape the caller's text before sending by mapping yes/no words to fixed tokens,
' trimming, truncating or converting it to Integer. Error details come from wsErr rather than from
' the request channel. With Option Strict Off, narrowing conversions compile silently, so a bad
' argument type shows up only at run time.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.ControlChars
Imports System.Runtime.InteropServices
Imports UpgradeHelpers.VB6.Utils

''' <summary>
''' COM clients bind only through the _clsWelvoliaAuthorJob interface, because
''' ClassInterfaceType.None exposes no class interface. The Guid identifies the class to registered
''' clients, so it must stay fixed. Every member forwards to GlobalMethods under "Author". Reads use
''' request codes in the 200s and writes use command codes in the 300s, so each code pair has to
''' match the receiver.
''' </summary>
<ComVisible(True), ClassInterface(ClassInterfaceType.None), ComDefaultInterface(GetType(_clsWelvoliaAuthorJob)), Guid("538F1D6B-779C-48A4-AA67-7748D5AFFBD1")> Public Class clsWelvoliaAuthorJob
	Implements _clsWelvoliaAuthorJob
	
	Public Property CurrentUserField() As String Implements _clsWelvoliaAuthorJob.CurrentUserField
		Get
			CurrentUserField = GlobalMethods.SendRequest("Author", 206, "")
		End Get
		Set(ByVal Value As String)
			' Left caps the value at GlobalMethods.USERFIELD_LEN characters and passes shorter
			' values through whole, so the receiver never gets more than that limit.
			Call GlobalMethods.SendCommand("Author", 301, Left(Value, GlobalMethods.USERFIELD_LEN))
		End Set
	End Property
	
	Public Property Department() As String Implements _clsWelvoliaAuthorJob.Department
		Get
			Department = GlobalMethods.SendRequest("Author", 212, "")
		End Get
		Set(ByVal Value As String)
			' CInt turns the text into an Integer before sending and rounds halves to even, so "3"
			' sends 3 and "2.5" sends 2. Non-numeric text raises a cast error, and this setter
			' does not catch it.
			Call GlobalMethods.SendCommand("Author", 302, CInt(Value))
		End Set
	End Property
	
	Public Property JobNotes() As String Implements _clsWelvoliaAuthorJob.JobNotes
		Get
			JobNotes = GlobalMethods.SendRequest("Author", 215, "")
		End Get
		Set(ByVal Value As String)
			' Notes are cut to at most 254 characters before they are sent.
			Call GlobalMethods.SendCommand("Author", 303, Left(Value, 254))
		End Set
	End Property
	
	Public Property PostTypeReview() As String Implements _clsWelvoliaAuthorJob.PostTypeReview
		Get
			PostTypeReview = GlobalMethods.SendRequest("Author", 223, "")
		End Get
		Set(ByVal Value As String)
			Call GlobalMethods.SendCommand("Author", 304, Value)
		End Set
	End Property
	
	Public Property PreTypeReview() As String Implements _clsWelvoliaAuthorJob.PreTypeReview
		Get
			PreTypeReview = GlobalMethods.SendRequest("Author", 224, "")
		End Get
		Set(ByVal Value As String)
			Call GlobalMethods.SendCommand("Author", 305, Value)
		End Set
	End Property
	
	Public Property JobPriority() As String Implements _clsWelvoliaAuthorJob.JobPriority
		Get
			JobPriority = GlobalMethods.SendRequest("Author", 217, "")
		End Get
		Set(ByVal Value As String)
			
			' All but "0" compare case-insensitively, and "0" must match exactly. Any listed word
			' sends "0" and everything else sends "1", so "yes" or "p" gives "0" while "Low", ""
			' or "2" gives "1".
			If Value.ToUpper() = "HIGH" Or Value.ToUpper() = "TRUE" Or Value.ToUpper() = "YES" Or Value = "0" Or Value.ToUpper() = "S" Or Value.ToUpper() = "P" Then
				Call GlobalMethods.SendCommand("Author", 306, "0")
			Else
				Call GlobalMethods.SendCommand("Author", 306, "1")
			End If
		End Set
	End Property
	
	Public Property JobType() As String Implements _clsWelvoliaAuthorJob.JobType
		Get
			JobType = GlobalMethods.SendRequest("Author", 218, "")
		End Get
		Set(ByVal Value As String)
			' Sends the job type as an Integer through the same CInt conversion as Department,
			' with the same rounding and cast-error behaviour.
			Call GlobalMethods.SendCommand("Author", 307, CInt(Value))
		End Set
	End Property
	
	Public Property JobUserField(ByVal FieldNo As Object) As String Implements _clsWelvoliaAuthorJob.JobUserField
		Get
			' Errors raised while converting FieldNo or sending are suppressed here instead of
			' reaching the COM caller.
			On Error Resume Next
			'UPGRADE_WARNING: Couldn't resolve default property of object FieldNo. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			If (Val(FieldNo) >= 0 And Val(FieldNo) <= 4) Then
				' added +1 below (9/16/99 fix)
				'UPGRADE_WARNING: Couldn't resolve default property of object FieldNo. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				JobUserField = GlobalMethods.SendRequest("Author", 230, CStr(CDbl(FieldNo) + 1))
			Else
				' An index outside 0 to 4 returns an empty string without contacting the receiver.
				JobUserField = ""
			End If
		End Get
		Set(ByVal Value As String)
			' Only indexes 0 to 4 are sent, shifted to 1 to 5. The payload is the shifted number
			' followed directly by the value with no separator, so FieldNo 0 with "ABC" sends
			' "1ABC". Out-of-range indexes do nothing, and errors are suppressed.
			On Error Resume Next
			''UPGRADE_WARNING: Couldn't resolve default property of object FieldNo. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			If (Val(FieldNo) >= 0 And Val(FieldNo) <= 4) Then
				'UPGRADE_WARNING: Couldn't resolve default property of object FieldNo. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				Call GlobalMethods.SendCommand("Author", 308, CStr(CDbl(FieldNo) + 1) & Value)
			End If
		End Set
	End Property
	
	Public Property TypistId() As String Implements _clsWelvoliaAuthorJob.TypistId
		Get
			TypistId = GlobalMethods.SendRequest("Author", 232, "")
		End Get
		Set(ByVal Value As String)
			' Leading and trailing whitespace is removed, so " T01 " is sent as "T01".
			Call GlobalMethods.SendCommand("Author", 309, Value.Trim())
		End Set
	End Property
	
	Public Property RequiredBy() As String Implements _clsWelvoliaAuthorJob.RequiredBy
		Get
			RequiredBy = GlobalMethods.SendRequest("Author", 236, "")
		End Get
		Set(ByVal Value As String)
			Call GlobalMethods.SendCommand("Author", 310, Value)
		End Set
	End Property
	
	Public WriteOnly Property AddAttachment() As String Implements _clsWelvoliaAuthorJob.AddAttachment
		Set(ByVal Value As String)
			Call GlobalMethods.SendCommand("Author", 311, ReflectionHelper.GetPrimitiveValue(Of String)(Value))
		End Set
	End Property
	
	Public WriteOnly Property LockTextField(ByVal FieldName As Object) As String Implements _clsWelvoliaAuthorJob.LockTextField
		Set(ByVal Value As String)
			' FieldName is matched case-sensitively. "ALL", "UFA" and "UF1" to "UF5" pass through
			' unchanged, "NOTES" becomes "NOT" and "UF" becomes "UFA". Any other name leaves
			' TextField unset, and because VB treats an unset string as equal to "", the guard
			' below then sends nothing.
			On Error Resume Next
			Dim TextField As String
			Dim CheckBoxField As String
			
			'UPGRADE_WARNING: Couldn't resolve default property of object FieldName. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			Select Case ReflectionHelper.GetPrimitiveValue(Of String)(FieldName)
				Case "ALL"
					'UPGRADE_WARNING: Couldn't resolve default property of object FieldName. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					TextField = ReflectionHelper.GetPrimitiveValue(Of String)(FieldName)
				Case "NOTES"
					TextField = "NOT"
				Case "UF"
					TextField = "UFA"
				Case "UFA"
					'UPGRADE_WARNING: Couldn't resolve default property of object FieldName. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					TextField = ReflectionHelper.GetPrimitiveValue(Of String)(FieldName)
				Case "UF1", "UF2", "UF3", "UF4", "UF5"
					'UPGRADE_WARNING: Couldn't resolve default property of object FieldName. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					TextField = ReflectionHelper.GetPrimitiveValue(Of String)(FieldName)
			End Select
			
			' "true", "yes" (any case) or exactly "1" locks the field. Anything else unlocks it,
			' so CheckBoxField is always "1" or "0" and its half of the guard always passes.
			If Value.ToLower() = "true" Or Value.ToLower() = "yes" Or (Value = "1") Then
				CheckBoxField = "1"
			Else
				CheckBoxField = "0"
			End If
			
			If TextField <> "" And CheckBoxField <> "" Then
				' The field code and the flag are joined with no separator, so FieldName "UF3"
				' with "yes" sends "UF31" and "NOTES" with "no" sends "NOT0".
				Call GlobalMethods.SendCommand("Author", 312, TextField & CheckBoxField)
			End If
			
		End Set
	End Property
	
	Public Property JobHidden() As String Implements _clsWelvoliaAuthorJob.JobHidden
		Get
			JobHidden = GlobalMethods.SendRequest("Author", 242, "")
		End Get
		Set(ByVal Value As String)
			Call GlobalMethods.SendCommand("Author", 313, Value)
		End Set
	End Property
	
	Public WriteOnly Property BannerText(ByVal HideFields As String) As String Implements _clsWelvoliaAuthorJob.BannerText
		Set(ByVal Value As String)
			Dim HideField As String
			
			HideField = ""
			
			' The hide flag is a "1," or "0," prefix ahead of the banner text, so HideFields "Yes"
			' with "Hello" sends "1,Hello". Any other HideFields text, including "", gives "0,".
			If HideFields.ToUpper() = "TRUE" Or HideFields.ToUpper() = "YES" Or HideFields = "1" Then
				HideField = "1,"
			Else
				HideField = "0,"
			End If
			
			Call GlobalMethods.SendCommand("Author", 314, HideField & ReflectionHelper.GetPrimitiveValue(Of String)(Value))
		End Set
	End Property
	
	Public WriteOnly Property BannerBorder() As String Implements _clsWelvoliaAuthorJob.BannerBorder
		Set(ByVal Value As String)
			
			' Unlike the other flags in this class, the border is sent as the literal words "True"
			' or "False" rather than 1/0, and any text other than the three accepted forms turns
			' the border off.
			If Value.ToUpper() = "TRUE" Or Value.ToUpper() = "YES" Or Value = "1" Then
				Call GlobalMethods.SendCommand("Author", 315, "True")
			Else
				Call GlobalMethods.SendCommand("Author", 315, "False")
			End If
			
		End Set
	End Property
	
	Public WriteOnly Property BannerBackgroundColor() As String Implements _clsWelvoliaAuthorJob.BannerBackgroundColor
		Set(ByVal Value As String)
			Call GlobalMethods.SendCommand("Author", 316, ReflectionHelper.GetPrimitiveValue(Of String)(Value))
		End Set
	End Property
	
	''' <summary>
	''' The read-only getters from here on have no command code. Each one makes a fresh request, so
	''' its value reflects the receiver at call time and is never cached.
	''' </summary>
	Public ReadOnly Property CurrentActualUserFieldPosition() As String Implements _clsWelvoliaAuthorJob.CurrentActualUserFieldPosition
		Get
			CurrentActualUserFieldPosition = GlobalMethods.SendRequest("Author", 201, "")
		End Get
	End Property
	
	Public ReadOnly Property CurrentAlphaNumericUserFieldPosition() As String Implements _clsWelvoliaAuthorJob.CurrentAlphaNumericUserFieldPosition
		Get
			CurrentAlphaNumericUserFieldPosition = GlobalMethods.SendRequest("Author", 202, "")
		End Get
	End Property
	
	Public ReadOnly Property CurrentSectionPrompt() As String Implements _clsWelvoliaAuthorJob.CurrentSectionPrompt
		Get
			CurrentSectionPrompt = GlobalMethods.SendRequest("Author", 203, "")
		End Get
	End Property
	
	Public ReadOnly Property CurrentSectionType() As String Implements _clsWelvoliaAuthorJob.CurrentSectionType
		Get
			CurrentSectionType = GlobalMethods.SendRequest("Author", 204, "")
		End Get
	End Property
	
	Public ReadOnly Property CurrentSectionValue() As String Implements _clsWelvoliaAuthorJob.CurrentSectionValue
		Get
			CurrentSectionValue = GlobalMethods.SendRequest("Author", 205, "")
		End Get
	End Property
	
	Public ReadOnly Property CurrentUserFieldMask() As String Implements _clsWelvoliaAuthorJob.CurrentUserFieldMask
		Get
			CurrentUserFieldMask = GlobalMethods.SendRequest("Author", 207, "")
		End Get
	End Property
	
	Public ReadOnly Property CurrentUserFieldMaxLength() As String Implements _clsWelvoliaAuthorJob.CurrentUserFieldMaxLength
		Get
			CurrentUserFieldMaxLength = GlobalMethods.SendRequest("Author", 208, "")
		End Get
	End Property
	
	Public ReadOnly Property CurrentUserFieldPrompt() As String Implements _clsWelvoliaAuthorJob.CurrentUserFieldPrompt
		Get
			CurrentUserFieldPrompt = GlobalMethods.SendRequest("Author", 209, "")
		End Get
	End Property
	
	Public ReadOnly Property CurrentUserFieldType() As String Implements _clsWelvoliaAuthorJob.CurrentUserFieldType
		Get
			CurrentUserFieldType = GlobalMethods.SendRequest("Author", 210, "")
		End Get
	End Property
	
	Public ReadOnly Property CreatedDate() As String Implements _clsWelvoliaAuthorJob.CreatedDate
		Get
			CreatedDate = GlobalMethods.SendRequest("Author", 211, "")
		End Get
	End Property
	
	Public ReadOnly Property DepartmentDescription() As String Implements _clsWelvoliaAuthorJob.DepartmentDescription
		Get
			DepartmentDescription = GlobalMethods.SendRequest("Author", 213, "")
		End Get
	End Property
	
	Public ReadOnly Property JobLength() As String Implements _clsWelvoliaAuthorJob.JobLength
		Get
			JobLength = GlobalMethods.SendRequest("Author", 214, "")
		End Get
	End Property
	
	Public ReadOnly Property JobNumber() As String Implements _clsWelvoliaAuthorJob.JobNumber
		Get
			JobNumber = GlobalMethods.SendRequest("Author", 216, "")
		End Get
	End Property
	
	Public ReadOnly Property JobtypeDescription() As String Implements _clsWelvoliaAuthorJob.JobtypeDescription
		Get
			JobtypeDescription = GlobalMethods.SendRequest("Author", 219, "")
		End Get
	End Property
	
	Public ReadOnly Property KeyUserField() As String Implements _clsWelvoliaAuthorJob.KeyUserField
		Get
			KeyUserField = GlobalMethods.SendRequest("Author", 220, "")
		End Get
	End Property
	
	Public ReadOnly Property KeyUserFieldPrompt() As String Implements _clsWelvoliaAuthorJob.KeyUserFieldPrompt
		Get
			KeyUserFieldPrompt = GlobalMethods.SendRequest("Author", 221, "")
		End Get
	End Property
	
	Public ReadOnly Property Mode() As String Implements _clsWelvoliaAuthorJob.Mode
		Get
			Mode = GlobalMethods.SendRequest("Author", 222, "")
		End Get
	End Property
	
	Public ReadOnly Property RecordingDone() As String Implements _clsWelvoliaAuthorJob.RecordingDone
		Get
			RecordingDone = GlobalMethods.SendRequest("Author", 225, "")
		End Get
	End Property
	
	Public ReadOnly Property SRContext() As String Implements _clsWelvoliaAuthorJob.SRContext
		Get
			SRContext = GlobalMethods.SendRequest("Author", 226, "")
		End Get
	End Property
	
	Public ReadOnly Property SREngine() As String Implements _clsWelvoliaAuthorJob.SREngine
		Get
			SREngine = GlobalMethods.SendRequest("Author", 227, "")
		End Get
	End Property
	
	Public ReadOnly Property SRStatus() As String Implements _clsWelvoliaAuthorJob.SRStatus
		Get
			SRStatus = GlobalMethods.SendRequest("Author", 228, "")
		End Get
	End Property
	
	Public ReadOnly Property SRUserId() As String Implements _clsWelvoliaAuthorJob.SRUserId
		Get
			SRUserId = GlobalMethods.SendRequest("Author", 229, "")
		End Get
	End Property
	
	Public ReadOnly Property JobUserFieldCount() As String Implements _clsWelvoliaAuthorJob.JobUserFieldCount
		Get
			JobUserFieldCount = GlobalMethods.SendRequest("Author", 231, "")
		End Get
	End Property
	
	Public ReadOnly Property TypistName() As String Implements _clsWelvoliaAuthorJob.TypistName
		Get
			TypistName = GlobalMethods.SendRequest("Author", 233, "")
		End Get
	End Property
	
	Public ReadOnly Property AllowedToDeleteJobWhileReviewing() As String Implements _clsWelvoliaAuthorJob.AllowedToDeleteJobWhileReviewing
		Get
			AllowedToDeleteJobWhileReviewing = GlobalMethods.SendRequest("Author", 234, "")
		End Get
	End Property
	
	Public ReadOnly Property KeyfieldNo() As String Implements _clsWelvoliaAuthorJob.KeyfieldNo
		Get
			KeyfieldNo = GlobalMethods.SendRequest("Author", 235, "")
		End Get
	End Property
	
	Public ReadOnly Property UserFieldType(ByVal FieldNo As Object) As String Implements _clsWelvoliaAuthorJob.UserFieldType
		Get
			'UPGRADE_WARNING: Couldn't resolve default property of object FieldNo. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			UserFieldType = GlobalMethods.SendRequest("Author", 237, CStr(ReflectionHelper.GetPrimitiveValue(Of Double)(FieldNo) + 1))
		End Get
	End Property
	
	Public ReadOnly Property UserName() As String Implements _clsWelvoliaAuthorJob.UserName
		Get
			UserName = GlobalMethods.SendRequest("Author", 238, "")
		End Get
	End Property
	
	Public ReadOnly Property IsGridLoaded() As String Implements _clsWelvoliaAuthorJob.IsGridLoaded
		Get
			IsGridLoaded = String.Empty
			IsGridLoaded = GlobalMethods.SendRequest("Author", 239, "")
			' An empty reply is reported as "0", so callers always get a flag value to test.
			If IsGridLoaded = "" Then
				IsGridLoaded = "0"
			End If
		End Get
	End Property
	
	Public ReadOnly Property IsJobLoaded() As String Implements _clsWelvoliaAuthorJob.IsJobLoaded
		Get
			IsJobLoaded = String.Empty
			IsJobLoaded = GlobalMethods.SendRequest("Author", 240, "")
			' An empty reply is reported as "0", matching IsGridLoaded.
			If IsJobLoaded = "" Then
				IsJobLoaded = "0"
			End If
		End Get
	End Property
	
	Public ReadOnly Property JobState() As String Implements _clsWelvoliaAuthorJob.JobState
		Get
			JobState = String.Empty
			JobState = GlobalMethods.SendRequest("Author", 241, "")
			' An empty reply is reported as "CLOSED", so callers never see a blank state.
			If JobState = "" Then
				JobState = "CLOSED"
			End If
		End Get
	End Property
	
	Public Function GetErrorDesc() As String Implements _clsWelvoliaAuthorJob.GetErrorDesc
		' The description comes from wsErr.szGetErrorDesc and pairs with the numeric code that
		' GetError returns.
		GetErrorDesc = wsErr.szGetErrorDesc()
	End Function
	
	Public Function GetError() As Integer Implements _clsWelvoliaAuthorJob.GetError
		' Returns wsErr.dwGetError as the error code, which pairs with the text from GetErrorDesc.
		GetError = wsErr.dwGetError()
	End Function
End Class
