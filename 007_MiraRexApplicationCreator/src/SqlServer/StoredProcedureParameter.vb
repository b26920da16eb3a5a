' Describes one stored procedure parameter, either for a field with a naming style or for an
' arbitrary restriction backed by a GuidField named after it. Name is computed on each read from
' the current field, style and qualification flag.
Imports System.Text

Namespace SqlServer

    ''' <summary>
    ''' Beschreibt einen Parameter einer Store Procedure.
    ''' </summary>
    Public Class StoredProcedureParameter

#Region "Private Members"

        Private myField As Field
        Private myStyle As FieldParameterNameStyle
        Private myFullyQualified As Boolean
        Private myArbitraryRestriction As ArbitraryRestriction

#End Region 'Private Members

#Region "Constructor"

        Public Sub New(ByVal field As Field, ByVal style As FieldParameterNameStyle, ByVal fullyQualified As Boolean)
            If field Is Nothing Then
                Throw New ArgumentNullException("field")
            End If
            myField = field
            myStyle = style
            myFullyQualified = fullyQualified
        End Sub

        ''' <summary>
        ''' Always an unqualified SimpleInput, so Name is "@" plus the restriction's name.
        ''' </summary>
        Public Sub New(ByVal restriction As ArbitraryRestriction)
            If restriction Is Nothing Then
                Throw New ArgumentNullException("restriction")
            End If
            myField = New MiraRex.ApplicationCreator.FieldTypes.GuidField(restriction.Name, True)
            myStyle = FieldParameterNameStyle.SimpleInput
            myFullyQualified = False
            myArbitraryRestriction = restriction
        End Sub


#End Region 'Constructor

#Region "Public properties"

        Public ReadOnly Property Field() As Field
            Get
                Return myField
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Dim ReturnValue As New StringBuilder("@")
                If myFullyQualified Then
                    ' With qualification on, the field must have a Parent.
                    ReturnValue.Append(myField.Parent.Name)
                End If
                ReturnValue.Append(myField.Name)
                Select Case myStyle
                    Case FieldParameterNameStyle.MinimumSelectionInput : ReturnValue.Append("Minimum")
                    Case FieldParameterNameStyle.MaximumSelectionInput : ReturnValue.Append("Maximum")
                    Case FieldParameterNameStyle.LikeSelectionInput : ReturnValue.Append("Like")
                End Select
                Return ReturnValue.ToString
            End Get
        End Property

        Public ReadOnly Property Style() As FieldParameterNameStyle
            Get
                Return myStyle
            End Get
        End Property

        ''' <summary>
        ''' Changing this after the parameter was added to a StoredProcedureParameterCollection
        ''' changes Name, but not that collection's MaxNameLength.
        ''' </summary>
        Public Property FullyQualified() As Boolean
            Get
                Return myFullyQualified
            End Get
            Set(ByVal Value As Boolean)
                myFullyQualified = Value
            End Set
        End Property

        Public ReadOnly Property ArbitraryRestriction() As ArbitraryRestriction
            Get
                Return myArbitraryRestriction
            End Get
        End Property

#End Region 'Public properties

    End Class

End Namespace
