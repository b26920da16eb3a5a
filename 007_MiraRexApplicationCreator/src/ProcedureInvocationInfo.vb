Imports System.Xml.Serialization

''' <summary>
''' A procedure call to be run later: the procedure's name, its parameter values and an optional
''' file name. ProcedureInvocationInfoField stores it as XML; it calls PrepareForSerialization
''' before and RecoverFromSerialization after the XmlSerializer.
''' </summary>
<Serializable()> _
Public Class ProcedureInvocationInfo

    Private myProcedureName As String = String.Empty
    Private myFileName As String = String.Empty
    Private myParameterValues As New IdentifierNameValuePairCollection(True)
    Private mySerializedParameterValues As IdentifierNameValuePair()

    Public Property ProcedureName() As String
        Get
            Return myProcedureName
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then Throw New ArgumentNullException("ProcedureName")
            myProcedureName = value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return myFileName
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = String.Empty
            myFileName = value
        End Set
    End Property

    ''' <summary>
    ''' The parameter values by parameter name.
    ''' </summary>
    <XmlIgnore()> _
    Public ReadOnly Property ParameterValues() As IdentifierNameValuePairCollection
        Get
            Return myParameterValues
        End Get
    End Property

    ''' <summary>
    ''' The form of ParameterValues that the XmlSerializer reads and writes; DBNull stands as
    ''' Nothing in it.
    ''' </summary>
    Public Property SerializedParameterValues() As IdentifierNameValuePair()
        Get
            Return mySerializedParameterValues
        End Get
        Set(ByVal value As IdentifierNameValuePair())
            mySerializedParameterValues = value
        End Set
    End Property

    ''' <summary>
    ''' Copies ParameterValues into SerializedParameterValues, DBNull as Nothing.
    ''' </summary>
    Public Sub PrepareForSerialization()
        Dim values As New List(Of IdentifierNameValuePair)
        For Each pair As IdentifierNameValuePair In myParameterValues
            values.Add(New IdentifierNameValuePair(pair.IdentifierName, If(Convert.IsDBNull(pair.Value), Nothing, pair.Value)))
        Next
        mySerializedParameterValues = values.ToArray()
    End Sub

    ''' <summary>
    ''' Rebuilds ParameterValues from SerializedParameterValues, Nothing as DBNull, and clears
    ''' SerializedParameterValues.
    ''' </summary>
    Public Sub RecoverFromSerialization()
        If mySerializedParameterValues IsNot Nothing Then
            myParameterValues.Clear()
            For Each pair As IdentifierNameValuePair In mySerializedParameterValues
                myParameterValues.Add(pair.IdentifierName, If(pair.Value Is Nothing, DBNull.Value, pair.Value))
            Next
            mySerializedParameterValues = Nothing
        End If
    End Sub

End Class
