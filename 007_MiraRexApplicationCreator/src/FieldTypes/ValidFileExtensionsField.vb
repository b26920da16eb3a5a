' Describes a text field holding a semicolon-separated list of file extensions, such as pdf;docx.
' Each entry must pass FileExtension.IsExtensionSyntaxValid and must not appear among the
' DangerousExtensions of the linked FileAttachmentField. A default FileAttachmentField is created
' whenever none is given, so that lookup always has a field. A default value is not checked by the
' constructors but by Check and NotifyAddedToTable, and an invalid default then throws.
Namespace FieldTypes
    Public Class ValidFileExtensionsField
        Inherits StringField

        ''' <summary>
        ''' Never Nothing after construction or after the property setter, because both call
        ''' CheckFileAttachmentField.
        ''' </summary>
        Private myFileAttachmentField As FileAttachmentField

        ''' <summary>
        ''' Uses the private validator rather than the overridable GetValueErrorMessage, so a
        ''' subclass override does not change how the default is judged; the first failure's message
        ''' becomes the ArgumentException text.
        ''' </summary>
        Private Sub CheckDefaultValue()
            If HasDefault Then
                Dim msg As String = GetValueErrorMessageInternal(DefaultValue)
                If msg.Length > 0 Then
                    Throw New ArgumentException(msg, "DefaultValue")
                End If
            End If
        End Sub

        Private Sub CheckFileAttachmentField()
            If myFileAttachmentField Is Nothing Then
                ' The substitute field is named F and is nullable; only its DangerousExtensions
                ' list is used in this class.
                myFileAttachmentField = New FileAttachmentField("F", True)
            End If
        End Sub

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
              ByVal minLength As Integer, ByVal maxLength As Integer)
            MyBase.New(name, isNullable, minLength, maxLength)
            CheckFileAttachmentField()
        End Sub

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
              ByVal minLength As Integer, ByVal maxLength As Integer, ByVal defaultValue As String)
            MyBase.New(name, isNullable, minLength, maxLength, defaultValue)
            CheckFileAttachmentField()
        End Sub

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
              ByVal minLength As Integer, ByVal maxLength As Integer, ByVal fileAttachmentField As FileAttachmentField)
            MyBase.New(name, isNullable, minLength, maxLength)

            myFileAttachmentField = fileAttachmentField
            CheckFileAttachmentField()
        End Sub

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
              ByVal minLength As Integer, ByVal maxLength As Integer, ByVal defaultValue As String, _
              ByVal fileAttachmentField As FileAttachmentField)
            MyBase.New(name, isNullable, minLength, maxLength, defaultValue)

            myFileAttachmentField = fileAttachmentField
            CheckFileAttachmentField()
        End Sub

        ''' <summary>
        ''' Overloads without lengths allow 1 up to SqlScriptCreator.MaxNvarcharLength characters,
        ''' which keeps the column an NVARCHAR.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal defaultValue As String)
            MyBase.New(name, isNullable, 1, SqlServer.SqlScriptCreator.MaxNvarcharLength, defaultValue)
            CheckFileAttachmentField()
        End Sub

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal fileAttachmentField As FileAttachmentField)
            MyBase.New(name, isNullable, 1, SqlServer.SqlScriptCreator.MaxNvarcharLength)

            myFileAttachmentField = fileAttachmentField
            CheckFileAttachmentField()
        End Sub

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal defaultValue As String, _
              ByVal fileAttachmentField As FileAttachmentField)
            MyBase.New(name, isNullable, 1, SqlServer.SqlScriptCreator.MaxNvarcharLength, defaultValue)

            myFileAttachmentField = fileAttachmentField
            CheckFileAttachmentField()
        End Sub

        Public Overrides Sub Check()
            MyBase.Check()
            CheckDefaultValue()
        End Sub

        Public Overrides Sub NotifyAddedToTable()
            MyBase.NotifyAddedToTable()
            CheckDefaultValue()
        End Sub

        Public Property FileAttachmentField() As FileAttachmentField
            Get
                Return myFileAttachmentField
            End Get
            Set(ByVal value As FileAttachmentField)
                ' Assigning Nothing installs a fresh default field rather than removing the
                ' dangerous-extension check.
                myFileAttachmentField = value
                CheckFileAttachmentField()
            End Set
        End Property

        Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
            Return GetValueErrorMessageInternal(value)
        End Function

        Private Function GetValueErrorMessageInternal(ByVal value As Object) As String
            Dim messageBase As String = MyBase.GetValueErrorMessage(value)
            If messageBase.Length = 0 AndAlso Not Convert.IsDBNull(value) Then
                ' The base check has already rejected non-String values, so DirectCast cannot fail
                ' here. Split keeps empty entries, so a trailing ; yields an empty extension that
                ' is checked like any other. The first invalid entry ends the loop, and dangerous
                ' extensions are looked up in lower case, e.g. EXE as exe.
                Dim extensions() As String = DirectCast(value, String).Split(New Char() {";"c})
                For Each extension As String In extensions
                    If Not FileExtension.IsExtensionSyntaxValid(extension) Then
                        ' The rule itself lives in FileExtension.IsExtensionSyntaxValid.
                        Return String.Format("Die Dateiendung '{0}' im Feld {1} ist nicht gültig. Sie muss aus 1 - {2} " _
                                             & "Buchstaben a - z, A - Z oder Ziffern 0 - 9 bestehen.", _
                                             extension, FriendlyName, FileExtension.MaxExtensionLength)
                    Else
                        If myFileAttachmentField IsNot Nothing AndAlso _
                              myFileAttachmentField.DangerousExtensions(extension.ToLower()) IsNot Nothing Then
                            Return String.Format("Die Dateiendung '{0}' im Feld {1} ist nicht gültig, weil sie von " _
                                                 & "Dateien mit ausführbahrem Code oder anderen potentiell " _
                                                 & "gefährlichen Dateien verwendet wird.", _
                                                 extension, FriendlyName)
                        End If
                    End If
                Next
            End If
            Return messageBase
        End Function
    End Class
End Namespace
