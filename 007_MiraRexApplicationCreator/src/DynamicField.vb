Imports MiraRex.Utilities.Collections


''' <summary>
''' An extra field in a view that is not part of the table itself, but rather a joined or
''' static value.
''' </summary>
Public Class DynamicField
    Implements IUniqueProperty(Of String)

#Region " Constructor & Properties "

    ''' <summary>
    ''' Instantiates a DynamicField.
    ''' </summary>
    Public Sub New(ByVal field As Field, ByVal sqlExpression As String)
        ' The field is required and the SQL expression must be non-empty. An empty string is
        ' rejected like Nothing.
        If field Is Nothing Then Throw New ArgumentNullException("field")
        If String.IsNullOrEmpty(sqlExpression) Then Throw New ArgumentNullException("sqlExpression")

        myField = field
        mySqlExpression = sqlExpression
    End Sub


    Private myField As Field
    ''' <summary>
    ''' The field this dynamic field represents.
    ''' </summary>
    Public ReadOnly Property Field() As Field
        Get
            Return myField
        End Get
    End Property


    Private mySqlExpression As String
    ''' <summary>
    ''' The underlying SQL expression e.g. "SELECT ... FROM ..."
    ''' </summary>
    Public ReadOnly Property SqlExpression() As String
        Get
            Return mySqlExpression
        End Get
    End Property

#End Region


    ''' <summary>
    ''' The collection key is the field name. Item(Field) in the collection matches by reference
    ''' instead.
    ''' </summary>
    Public ReadOnly Property UniquePropertyValue() As String Implements IUniqueProperty(Of String).UniquePropertyValue
        Get
            Return Field.Name
        End Get
    End Property

    Public Event UniquePropertyChanging(ByVal sender As Object, ByVal e As UniquePropertyChangingEventArgs(Of String)) Implements IUniqueProperty(Of String).UniquePropertyChanging
    ''' <summary>
    ''' Field is fixed at construction, so this class never raises a key-change notification.
    ''' Any call throws.
    ''' </summary>
    Protected Sub OnUniquePropertyChanging(ByVal e As UniquePropertyChangingEventArgs(Of String)) Implements IUniqueProperty(Of String).OnUniquePropertyChanging
        Throw New InvalidOperationException()
    End Sub

    Public Event UniquePropertyChanged(ByVal sender As Object, ByVal e As EventArgs) Implements IUniqueProperty(Of String).UniquePropertyChanged
    Protected Sub OnUniquePropertyChanged(ByVal e As EventArgs) Implements IUniqueProperty(Of String).OnUniquePropertyChanged
        Throw New InvalidOperationException()
    End Sub
End Class


''' <summary>
''' DynamicField with attached data of generic type T.
''' </summary>
Public Class TaggedDynamicField(Of T)
    Inherits DynamicField

#Region " Constructor & Properties "

    ''' <summary>
    ''' Instantiates a TaggedDynamicField.
    ''' </summary>
    Public Sub New(ByVal field As Field, ByVal sqlExpression As String, ByVal tag As T)
        MyBase.New(field, sqlExpression)
        myTag = tag
    End Sub


    Private myTag As T
    ''' <summary>
    ''' Additional data attached to this field.
    ''' </summary>
    Public ReadOnly Property Tag() As T
        Get
            Return myTag
        End Get
    End Property

#End Region

End Class


''' <summary>
''' DynamicField with a Guid as Tag.
''' </summary>
Public Class GuidTaggedDynamicField
    Inherits TaggedDynamicField(Of Guid)

    Public Sub New(ByVal field As Field, ByVal sqlExpression As String, ByVal tag As Guid)
        MyBase.New(field, sqlExpression, tag)
    End Sub
End Class


''' <summary>
''' A string-indexed collection of DynamicFields.
''' </summary>
Public Class DynamicFieldCollection
    Inherits UniquePropertyItemsCollection(Of String, DynamicField)


    ''' <summary>
    ''' Uses the same base constructor flag as DynamicFieldSupplementCollection.
    ''' </summary>
    Public Sub New()
        MyBase.New(False)
    End Sub


    ''' <summary>
    ''' Gets the DynamicField directly based on a field.
    ''' </summary>
    Public ReadOnly Default Overloads Property Item(ByVal [field] As Field) As DynamicField
        Get
            ' This is a linear scan that compares Field by reference, not by name. It returns
            ' Nothing when no entry matches.
            Return Me.Where(Function(df) df.Field Is [field]).FirstOrDefault()
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the specified field is a dynamic field.
    ''' </summary>
    Public Function Contains(ByVal [field] As Field) As Boolean
        ' Uses the same reference test as Item. A different Field object with an equal name is
        ' not found.
        Return (Me([field]) IsNot Nothing)
    End Function
End Class


''' <summary>
''' A specialized DynamicFieldSupplement can attach joined fields to certain views.
''' </summary>
Public MustInherit Class DynamicFieldSupplementBase
    Inherits NamedObject


    ''' <summary>
    ''' Creates the dynamic fields from the leading field or the parent table in the database
    ''' if possible (required for refresh operations, and empty fieldsets in general).
    ''' </summary>
    Protected MustOverride Function CreateDynamicFields(ByVal transaction As IDbTransaction) As IEnumerable(Of DynamicField)


    Public Shared Function GuidToName(ByVal guid As Guid) As String
        ' Guid.ToString gives the hyphenated lowercase form. For example,
        ' 12ab34cd-56ef-7890-abcd-ef1234567890 becomes "G12AB34CD56EF7890ABCDEF1234567890" (33
        ' chars). The "G" makes the name always start with a letter.
        Return "G" & guid.ToString.Replace("-", String.Empty).ToUpperInvariant()
    End Function


    Public Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub


#Region " Dynamic Field Management "

    Private myDynamicFields As DynamicFieldCollection


    Public Sub RefreshDynamicFields(ByVal transaction As IDbTransaction)
        ' After InvalidateDynamicFieldCache this starts empty, so every created field counts
        ' as new.
        If myDynamicFields Is Nothing Then myDynamicFields = New DynamicFieldCollection()

        ' Works on a copy so matched entries can be removed without touching the collection
        ' during enumeration.
        Dim oldFields = New List(Of DynamicField)(myDynamicFields)
        Dim newFields = New List(Of DynamicField)()

        ' Gather information about newly created fields
        For Each createdField In CreateDynamicFields(transaction)
            ' An old instance is reused only if name, nullability, field class, SQL Server
            ' type and expression all match. Any difference replaces it with the new object,
            ' so references to the old Field no longer find it via Item(Field).
            Dim oldField As DynamicField = oldFields _
                .Where(Function(df) df.Field.Name = createdField.Field.Name _
                    AndAlso df.Field.IsNullable = createdField.Field.IsNullable _
                    AndAlso df.Field.GetType().FullName = createdField.Field.GetType.FullName _
                    AndAlso df.Field.SqlServerTypeName = createdField.Field.SqlServerTypeName _
                    AndAlso df.SqlExpression = createdField.SqlExpression) _
                .FirstOrDefault()

            If oldField Is Nothing Then
                ' Newly detected dynamic fields get to the new collection.
                newFields.Add(createdField)
            Else
                ' Update friendly name and (potentially) changed hints.
                oldField.Field.FriendlyName = createdField.Field.FriendlyName
                oldField.Field.Description = createdField.Field.Description
                ' Hints are replaced as a whole, not merged.
                oldField.Field.Hints.Clear()
                oldField.Field.Hints.AddRange(createdField.Field.Hints)

                newFields.Add(oldField)
                ' Removing the match ensures one old field is never reused for two created
                ' fields.
                oldFields.Remove(oldField)
            End If
        Next

        ' Finally, apply list.
        myDynamicFields.Clear()
        ' Unmatched old fields are dropped. The order follows CreateDynamicFields.
        myDynamicFields.AddRange(newFields)
    End Sub

    Public Sub InvalidateDynamicFieldCache()
        ' The next GetDynamicFields rebuilds without a transaction, and all fields become new
        ' instances.
        myDynamicFields = Nothing
    End Sub

    ''' <summary>
    ''' Returns the dynamic fields known to this supplement. Use RefreshDynamicFields
    ''' before if you need up-to-date information.
    ''' </summary>
    Public Function GetDynamicFields() As DynamicFieldCollection
        ' A lazy first load runs with a Nothing transaction.
        If myDynamicFields Is Nothing Then RefreshDynamicFields(Nothing)
        Return myDynamicFields
    End Function

#End Region

End Class

''' <summary>
''' Collection of supplements attaching fields to the table.
''' </summary>
Public Class DynamicFieldSupplementCollection
    Inherits UniquePropertyItemsCollection(Of String, DynamicFieldSupplementBase)


    Public Sub New()
        MyBase.New(False)
    End Sub


    Public Sub InvalidateDynamicFieldCaches()
        For Each supplement In Me
            supplement.InvalidateDynamicFieldCache()
        Next
    End Sub

    Public Sub RefreshDynamicFields(ByVal transaction As IDbTransaction)
        For Each supplement In Me
            supplement.RefreshDynamicFields(transaction)
        Next
    End Sub
End Class
