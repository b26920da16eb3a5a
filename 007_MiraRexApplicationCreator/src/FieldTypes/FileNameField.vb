' Describes a string field of 1 to 255 characters that holds a file name, paired with a collection
' of file-type specifications. The constructor overloads optionally add one file type with its
' friendly name and optionally call AppendAllFilesFilter, always in that order.
' FileNameSpecifications exposes the collection.
Namespace FieldTypes
    Public Class FileNameField
        Inherits StringField

        ''' <summary>
        ''' Each instance gets its own collection. Constructors only add to it, calling Add for the
        ''' file type before AppendAllFilesFilter.
        ''' </summary>
        Private myFileNameSpecifications As New FileNameSpecificationCollection(True)

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
            MyBase.New(name, isNullable, 1, 255)
        End Sub

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal addAllFilesFilter As Boolean)
            MyBase.New(name, isNullable, 1, 255)
            If addAllFilesFilter Then
                myFileNameSpecifications.AppendAllFilesFilter()
            End If
        End Sub

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal fileType As String, ByVal friendlyFileType As String)
            MyBase.New(name, isNullable, 1, 255)
            myFileNameSpecifications.Add(fileType, friendlyFileType)
        End Sub

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal fileType As String, ByVal friendlyFileType As String, ByVal addAllFilesFilter As Boolean)
            MyBase.New(name, isNullable, 1, 255)
            myFileNameSpecifications.Add(fileType, friendlyFileType)
            If addAllFilesFilter Then
                myFileNameSpecifications.AppendAllFilesFilter()
            End If
        End Sub

        Public ReadOnly Property FileNameSpecifications As FileNameSpecificationCollection
            Get
                Return myFileNameSpecifications
            End Get
        End Property
    End Class
End Namespace
