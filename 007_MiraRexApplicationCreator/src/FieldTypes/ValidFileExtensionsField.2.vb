' Stores a semicolon-separated list of file extensions. Each entry is checked for valid syntax and
' against the dangerous-extension list of an associated FileAttachmentField. Every constructor and
' the property setter make sure an attachment field exists, creating a nullable one when none is
' given. The default value is checked with the same rules when Check runs and when the field is
' added to a table, and an ArgumentException is thrown on failure.
Namespace FieldTypes

  Public Class ValidFileExtensionsField
    Inherits StringField


    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minLength As Integer, ByVal maxLength As Integer)

      MyBase.New(name, isNullable, minLength, maxLength)

      Me.CheckFileAttachmentField()
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minLength As Integer, ByVal maxLength As Integer, ByVal defaultValue As String)

      MyBase.New(name, isNullable, minLength, maxLength, defaultValue)

      Me.CheckFileAttachmentField()
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minLength As Integer, ByVal maxLength As Integer, ByVal fileAttachmentField As FileAttachmentField)

      MyBase.New(name, isNullable, minLength, maxLength)

      Me.myFileAttachmentField = fileAttachmentField

      Me.CheckFileAttachmentField()
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minLength As Integer, ByVal maxLength As Integer, ByVal defaultValue As String, ByVal fileAttachmentField As FileAttachmentField)

      MyBase.New(name, isNullable, minLength, maxLength, defaultValue)

      Me.myFileAttachmentField = fileAttachmentField

      Me.CheckFileAttachmentField()
    End Sub

    ''' <summary>
    ''' Without explicit lengths the range is 1–4000, the largest range that StringField still maps
    ''' to NVARCHAR.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal defaultValue As String)

      MyBase.New(name, isNullable, 1, 4000, defaultValue)

      Me.CheckFileAttachmentField()
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal fileAttachmentField As FileAttachmentField)

      MyBase.New(name, isNullable, 1, 4000)

      Me.myFileAttachmentField = fileAttachmentField

      Me.CheckFileAttachmentField()
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal defaultValue As String, ByVal fileAttachmentField As FileAttachmentField)

      MyBase.New(name, isNullable, 1, 4000, defaultValue)

      Me.myFileAttachmentField = fileAttachmentField

      Me.CheckFileAttachmentField()
    End Sub


    ''' <summary>
    ''' Calls the private validation directly, so a derived override of GetValueErrorMessage cannot
    ''' change how the default is checked.
    ''' </summary>
    Private Sub CheckDefaultValue()

      If (Me.HasDefault) Then
        Dim result As String = Me.GetValueErrorMessageInternal(Me.DefaultValue)

        If (result.Length > 0) Then Throw (New ArgumentException(result, "DefaultValue"))
      End If
    End Sub

    Public Overrides Sub Check()

      MyBase.Check()

      CheckDefaultValue()
    End Sub

    Public Overrides Sub NotifyAddedToTable()

      MyBase.NotifyAddedToTable()

      CheckDefaultValue()
    End Sub


    Private myFileAttachmentField As FileAttachmentField

    ''' <summary>
    ''' Guarantees a non-Nothing attachment field. FileAttachmentField("F", True) serves as the
    ''' fallback source of dangerous extensions.
    ''' </summary>
    Private Sub CheckFileAttachmentField()

      If (myFileAttachmentField Is Nothing) Then
        myFileAttachmentField = New FileAttachmentField("F", True)
      End If
    End Sub

    Public Property FileAttachmentField() As FileAttachmentField

      Get
        Return (myFileAttachmentField)
      End Get
      Set(ByVal value As FileAttachmentField)

        ' Assigning Nothing replaces the field with a new fallback instead of leaving it empty.
        myFileAttachmentField = value

        Me.CheckFileAttachmentField()
      End Set
    End Property


#Region "GetValueErrorMessage"

    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String

      Return (Me.GetValueErrorMessageInternal(value))
    End Function

    Private Function GetValueErrorMessageInternal(ByVal value As Object) As String

      Dim errorMessage As String

      errorMessage = MyBase.GetValueErrorMessage(value)

      If ((errorMessage.Length = 0) AndAlso (Not (Convert.IsDBNull(value)))) Then
        Dim stringValue As String = DirectCast(value, String)
        ' "pdf;DOC" is checked as "pdf" and "DOC". An empty entry, as in "pdf;", is passed to the
        ' syntax check as "".
        Dim extensions As String() = stringValue.Split(";"c)

        For Each extension As String In extensions
          If FileExtension.IsExtensionSyntaxValid(extension) = False Then
            Return (String.Format("Die Dateiendung '{0}' im Feld {1} ist nicht gültig. Sie muss aus 1 - {2} Buchstaben a - z, A - Z oder Ziffern 0 - 9 bestehen.", extension, Me.FriendlyName, 64))
          End If

          ' The lookup uses the lower-cased extension, so "DOC" and "doc" hit the same entry. The
          ' first failing entry ends validation.
          If (Not (myFileAttachmentField Is Nothing)) AndAlso (Not (myFileAttachmentField.DangerousExtensions(extension.ToLower()) Is Nothing)) Then
            Return (String.Format("Die Dateiendung '{0}' im Feld {1} ist nicht gültig, weil sie von Dateien mit ausführbahrem Code oder anderen potentiell gefährlichen Dateien verwendet wird.", extension, Me.FriendlyName))
          End If
        Next
      End If

      Return (errorMessage)
    End Function

#End Region

  End Class

End Namespace
