''' <summary>
''' Die Klasse der Exception, die geworfen wird, wenn ein Eigenschaftswert außerhalb eines erlaubten
''' Wertebereichs gesetzt wird, z.B. bei numerischen Eigenschaften, die nur positive Zahlen oder
''' Zahlen innerhalb eines definierten Intervalls annehmen können.
''' </summary>
<Serializable()> _
Public Class PropertyOutOfRangeException : Inherits ArgumentOutOfRangeException

    Public Sub New()
        MyBase.new()
    End Sub

    ''' <summary>
    ''' The parameter name is fixed to "value", the implicit setter parameter. The message names
    ''' the property whose value was out of range.
    ''' </summary>
    Public Sub New(ByVal propertyName As String)
        MyBase.New("value", String.Format(Globalization.CultureInfo.CurrentCulture, "{0} liegt außerhalb des gültigen Bereichs.", propertyName))
    End Sub

    Public Sub New(ByVal message As String, ByVal propertyName As String)
        MyBase.New(propertyName, message)
    End Sub

    ''' <summary>
    ''' This overload sets no parameter name.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Security", "CA2122:DoNotIndirectlyExposeMethodsWithLinkDemands")> _
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.new(info, context)
    End Sub

End Class
