' Holds two distinct fields of the same table for validators that relate them. It exposes their
' values in a row and fills a two-placeholder message with their friendly names.
Namespace RowValidatorTypes
    Public MustInherit Class TwoFieldsRowValidatorBase
        Inherits RowValidatorBase

        Private myFirstField As Field
        Private mySecondField As Field

        Protected Sub New( _
            ByVal action As RowValidatorAction, _
            ByVal firstField As Field, _
            ByVal secondField As Field)
            MyBase.New(action)

            If firstField Is Nothing Then
                Throw New ArgumentNullException("firstField")
            End If

            If secondField Is Nothing Then
                Throw New ArgumentNullException("secondField")
            End If

            ' Identical fields and fields of different tables are rejected. Subclasses put both
            ' plain field names into one SQL condition and query one table's view, which needs
            ' both fields in the same table.
            If firstField Is secondField Then
                Throw New ArgumentException("firstField und secondField müssen verschieden sein.")
            End If

            If firstField.Parent Is secondField.Parent Then
                myFirstField = firstField
                mySecondField = secondField
            Else
                Throw New ArgumentException("firstField und secondField müssen dieselbe Parent Table haben.")
            End If
        End Sub

        Public ReadOnly Property FirstField() As Field
            Get
                Return myFirstField
            End Get
        End Property

        Public ReadOnly Property SecondField() As Field
            Get
                Return mySecondField
            End Get
        End Property

        ''' <summary>
        ''' As the default property, this lets subclasses write Me(args) for the first field's
        ''' value. Both value properties go through FieldValue.
        ''' </summary>
        Default Public ReadOnly Property FirstFieldValue(ByVal args As CheckRowArgs) As Object
            Get
                Return Me.FieldValue(args, myFirstField)
            End Get
        End Property

        Public ReadOnly Property SecondFieldValue(ByVal args As CheckRowArgs) As Object
            Get
                Return Me.FieldValue(args, mySecondField)
            End Get
        End Property

        ''' <summary>
        ''' {0} gets the first field's friendly name and {1} gets the second's, which are the
        ''' placeholders the validator message formats expect.
        ''' </summary>
        Protected Function GetErrorMessage(ByVal formatString As String) As String
            Return String.Format(formatString, myFirstField.FriendlyName, mySecondField.FriendlyName)
        End Function
    End Class
End Namespace
