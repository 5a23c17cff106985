Imports System.Runtime.InteropServices

''' <summary>
''' The COM interface of clsWelvoliaAuthorJob: the members that its Implements clauses name.
''' </summary>
<ComVisible(True)>
Public Interface _clsWelvoliaAuthorJob
    ''' <summary>
    ''' Every property is typed String, so numbers, dates and flags cross as text.
    ''' </summary>
    Property CurrentUserField() As String
    Property Department() As String
    Property JobNotes() As String
    Property PostTypeReview() As String
    Property PreTypeReview() As String
    Property JobPriority() As String
    Property JobType() As String
    ''' <summary>
    ''' FieldNo is an index: "JobUserField 2" reads field 2, and "JobUserField 2 = Smith" passes "2"
    ''' and then "Smith" to the setter.
    ''' </summary>
    Property JobUserField(ByVal FieldNo As Object) As String
    Property TypistId() As String
    Property RequiredBy() As String
    ''' <summary>
    ''' A write-only property has no getter, so a late-bound Get fails; only the "= value" form of
    ''' the example reaches it.
    ''' </summary>
    WriteOnly Property AddAttachment() As String
    WriteOnly Property LockTextField(ByVal FieldName As Object) As String
    Property JobHidden() As String
    ''' <summary>
    ''' HideFields is an index typed String, so "BannerText 1 = Welcome here" passes "1" and then
    ''' "Welcome here".
    ''' </summary>
    WriteOnly Property BannerText(ByVal HideFields As String) As String
    WriteOnly Property BannerBorder() As String
    WriteOnly Property BannerBackgroundColor() As String
    ''' <summary>
    ''' From here to JobState each property is read-only, so setting any of them fails.
    ''' </summary>
    ReadOnly Property CurrentActualUserFieldPosition() As String
    ReadOnly Property CurrentAlphaNumericUserFieldPosition() As String
    ReadOnly Property CurrentSectionPrompt() As String
    ReadOnly Property CurrentSectionType() As String
    ReadOnly Property CurrentSectionValue() As String
    ReadOnly Property CurrentUserFieldMask() As String
    ReadOnly Property CurrentUserFieldMaxLength() As String
    ReadOnly Property CurrentUserFieldPrompt() As String
    ReadOnly Property CurrentUserFieldType() As String
    ReadOnly Property CreatedDate() As String
    ReadOnly Property DepartmentDescription() As String
    ReadOnly Property JobLength() As String
    ReadOnly Property JobNumber() As String
    ReadOnly Property JobtypeDescription() As String
    ReadOnly Property KeyUserField() As String
    ReadOnly Property KeyUserFieldPrompt() As String
    ReadOnly Property Mode() As String
    ReadOnly Property RecordingDone() As String
    ReadOnly Property SRContext() As String
    ReadOnly Property SREngine() As String
    ReadOnly Property SRStatus() As String
    ReadOnly Property SRUserId() As String
    ReadOnly Property JobUserFieldCount() As String
    ReadOnly Property TypistName() As String
    ReadOnly Property AllowedToDeleteJobWhileReviewing() As String
    ReadOnly Property KeyfieldNo() As String
    ''' <summary>
    ''' The field number is the index, in the same way as for JobUserField.
    ''' </summary>
    ReadOnly Property UserFieldType(ByVal FieldNo As Object) As String
    ReadOnly Property UserName() As String
    ReadOnly Property IsGridLoaded() As String
    ReadOnly Property IsJobLoaded() As String
    ReadOnly Property JobState() As String
    ''' <summary>
    ''' These match the error pair of the other interfaces, so the example's check works on this
    ''' class too.
    ''' </summary>
    Function GetErrorDesc() As String
    Function GetError() As Integer
End Interface
