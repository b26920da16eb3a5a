' Text field of 1–255 characters holding a file name, together with a collection of file name
' specifications. The constructors fill that collection with an optional file type and its
' friendly name, then optionally append the all-files filter after it. The collection comes from
' its field initializer, which runs right after MyBase.New, so the constructor bodies can already
' fill it. Callers reach it through FileNameSpecifications.
Namespace FieldTypes

  Public Class FileNameField
    Inherits StringField


    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)

      MyBase.New(name, isNullable, 1, 255)
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal addAllFilesFilter As Boolean)

      MyBase.New(name, isNullable, 1, 255)

      If (addAllFilesFilter) Then myFileNameSpecifications.AppendAllFilesFilter()
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal fileType As String, ByVal friendlyFileType As String)

      MyBase.New(name, isNullable, 1, 255)

      myFileNameSpecifications.Add(fileType, friendlyFileType)
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal fileType As String, ByVal friendlyFileType As String, ByVal addAllFilesFilter As Boolean)

      MyBase.New(name, isNullable, 1, 255)

      myFileNameSpecifications.Add(fileType, friendlyFileType)

      If (addAllFilesFilter) Then myFileNameSpecifications.AppendAllFilesFilter()
    End Sub

#Region "FileNameSpecifications"

    Private myFileNameSpecifications As New FileNameSpecificationCollection(True)

    Public ReadOnly Property FileNameSpecifications() As FileNameSpecificationCollection

      Get
        Return (myFileNameSpecifications)
      End Get
    End Property

#End Region

  End Class

End Namespace
