''' <summary>
''' A value stored under an identifier name, such as a procedure parameter value or a requested
''' field value. The identifier name is unique within an IdentifierNameValuePairCollection.
''' </summary>
<Serializable()> _
Public Class IdentifierNameValuePair
    Inherits UniqueStringPropertyBase
    Implements ISerializationPreparation

    Private myValue As Object = DBNull.Value

    Public Sub New()
    End Sub

    Public Sub New(ByVal identifierName As String, ByVal value As Object)
        Me.IdentifierName = identifierName
        myValue = value
    End Sub

    Public Property IdentifierName() As String
        Get
            Return UniquePropertyValue
        End Get
        Set(ByVal value As String)
            SetUniquePropertyValue(value, "IdentifierName")
        End Set
    End Property

    Public Property Value() As Object
        Get
            Return myValue
        End Get
        Set(ByVal value As Object)
            myValue = value
        End Set
    End Property

    ''' <summary>
    ''' A serializer writes no DBNull: Value DBNull becomes Nothing until RecoverFromSerialization.
    ''' </summary>
    Public Overridable Sub PrepareForSerialization() Implements ISerializationPreparation.PrepareForSerialization
        If Convert.IsDBNull(myValue) Then myValue = Nothing
    End Sub

    Public Overridable Sub RecoverFromSerialization() Implements ISerializationPreparation.RecoverFromSerialization
        If myValue Is Nothing Then myValue = DBNull.Value
    End Sub

End Class
