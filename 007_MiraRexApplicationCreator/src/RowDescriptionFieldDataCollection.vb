''' <summary>
''' Represents a collection of <see cref="RowDescriptionFieldData" />.
''' </summary>
Public Class RowDescriptionFieldDataCollection
    Inherits Collections.ObjectModel.Collection(Of RowDescriptionFieldData)

#Region "Construction Methods"

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Gets a <see cref="RowDescriptionFieldData" /> by <see cref="Field.Name" />.
    ''' </summary>
    ''' <value>The name of the field to get, or <b>Nothing</b> if the field was not
    ''' found.</value>
    Default Public Overloads ReadOnly Property Item(ByVal fieldName As String) As RowDescriptionFieldData
        Get
            ' Linear search. The first entry with the name wins, and Nothing is returned
            ' instead of an exception when no entry matches. Overloads keeps the base integer
            ' indexer available.
            For Each data As RowDescriptionFieldData In Me
                If data.Field.Name = fieldName Then
                    Return data
                End If
            Next

            Return Nothing
        End Get
    End Property

#End Region
End Class
