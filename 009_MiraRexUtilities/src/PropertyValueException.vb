Imports System.Globalization

''' <summary>
''' Die Exceptionklasse, die geworfen wird, wenn ein Eigenschaftswert gesetzt wird, der vom Format her
''' akzeptabel, aber vom Konzept oder Zweck her nicht anwendbar ist, z.B. weil das referenzierte Objekt
''' in einem fremden Folder liegt, während ein gleichnamiges Objekt in diesem Folder schon existiert, auf
''' das der Wert gesetzt werden soll.
''' </summary>
<Serializable()> _
Public Class PropertyValueException : Inherits ArgumentException

    Public Sub New()
        MyBase.new()
    End Sub

    Public Sub New(ByVal propertyName As String)
        MyBase.New(String.Format(Globalization.CultureInfo.CurrentCulture, "{0} kann nicht auf diesen Wert gesetzt werden.", propertyName), "value")
    End Sub

    ''' <summary>
    ''' The message comes first and the property name is reported as ParamName. The
    ''' CurrentWorksheet setter uses this overload.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal propertyName As String)
        MyBase.New(message, propertyName)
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
