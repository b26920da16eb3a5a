''' <summary>
''' Die Exception, die verwendet wird, wenn ein Wert auf dem Wert "Nothing" anstatt einem Wert geäzt,
''' oder bei der Konstruktion ein leeres Objekt oder Wert übergeben wird, wobei dies nach
''' Implementierung nicht akzeptiert wird.
''' </summary>
<Serializable()> _
Public Class PropertyNullException : Inherits ArgumentNullException

    Public Sub New()
        MyBase.new()
    End Sub

    ''' <summary>
    ''' The parameter name is always "value", because this is thrown from property setters. The
    ''' message names the property.
    ''' </summary>
    Public Sub New(ByVal propertyName As String)
        MyBase.New("value", String.Format(Globalization.CultureInfo.CurrentCulture, "{0} darf nicht leer sein.", propertyName))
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
