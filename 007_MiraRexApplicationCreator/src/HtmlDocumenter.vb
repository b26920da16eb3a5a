Imports System.Reflection
Imports System.Text

''' <summary>
''' Adds named-object text and reflection-based property listings to the base documenter.
''' </summary>
Public Class HtmlDocumenter
    Inherits MiraRex.Utilities.HtmlDocumenter

#Region " Constructors "
    Public Sub New(ByVal headingLevel As Integer, ByVal myFolder As String, ByVal isContentSubfolder As Boolean)
        MyBase.New(headingLevel, myFolder)
        _IsContentSubfolder = isContentSubfolder
    End Sub

    Public Sub New(ByVal title As String, ByVal myFolder As String, ByVal isContentSubfolder As Boolean)
        MyBase.New(title, True, myFolder)
        _IsContentSubfolder = isContentSubfolder
    End Sub
#End Region

#Region " IsContentSubfolder "
    Public ReadOnly Property IsContentSubfolder As Boolean
#End Region

#Region " Content folder "
    ''' <summary>
    ''' Empty when this documenter already writes inside the content subfolder. Otherwise it is the
    ''' relative path into that folder, ending in a slash so a file name can follow directly.
    ''' </summary>
    Public ReadOnly Property ContentFolderPrefix() As String
        Get
            If IsContentSubfolder Then
                Return String.Empty
            Else
                Return "./content/"
            End If
        End Get
    End Property
#End Region

#Region " NamedObject "
    ''' <summary>
    ''' Example: Name "CustNo" and FriendlyName "Customer number" with friendlyNameFirst give
    ''' "Customer number [CustNo]". The bracket appears only when the two names differ. When
    ''' includeDescription is True, Description must not be Nothing because its Length is read.
    ''' </summary>
    Public Function GetNamedObjectText(ByVal namedObject As INamedObject, ByVal friendlyNameFirst As Boolean, ByVal includeDescription As Boolean) As String
        If namedObject Is Nothing Then Throw New ArgumentNullException("namedObject")

        Dim MyText As New StringBuilder

        ' Insert name/friendly name
        If friendlyNameFirst Then
            MyText.Append(namedObject.FriendlyName)
            If namedObject.FriendlyName <> namedObject.Name Then
                MyText.Append(" [")
                MyText.Append(namedObject.Name)
                MyText.Append("]")
            End If
        Else
            MyText.Append(namedObject.Name)
            If namedObject.FriendlyName <> namedObject.Name Then
                MyText.Append(" [")
                MyText.Append(namedObject.FriendlyName)
                MyText.Append("]")
            End If
        End If

        If includeDescription AndAlso namedObject.Description.Length > 0 Then
            MyText.Append(" - ")
            MyText.Append(namedObject.Description)
        End If

        Return MyText.ToString
    End Function

    Public Sub NamedObject(ByVal named As INamedObject, ByVal friendlyNameFirst As Boolean, ByVal includeDescription As Boolean)
        Text(GetNamedObjectText(named, friendlyNameFirst, includeDescription))
    End Sub
#End Region

#Region " DocumentPublicProperties "
    Public Sub DocumentPublicProperties(ByVal obj As Object)
        DocumentPublicProperties(obj, False)
    End Sub

    Public Sub DocumentPublicProperties(ByVal obj As Object, ByVal excludeTypeName As Boolean)
        If obj Is Nothing Then Throw New ArgumentNullException("obj")

        ' Write the object's full Type name, if ExcludeFullTypeNameFromDocumentation() returns False.
        Dim MyObject As IExcludePropertyFromDocumentation = TryCast(obj, IExcludePropertyFromDocumentation)
        ' The Type line is written only when the object does not opt out and the caller does not
        ' exclude it.
        If (MyObject Is Nothing OrElse MyObject.ExcludeFullTypeNameFromDocumentation = False) AndAlso excludeTypeName = False Then
            ListEntry("Type = " & obj.GetType.FullName)
        End If

        ' Iterate over all public readable instance properties (with no parameters) for which ExcludePropertyFromDocumentation yields False,
        ' sort them by name, and write them.
        Dim objType As Type = obj.GetType
        ' Indexed properties are filtered out because GetValue with no index arguments would throw
        ' for them. Sorting by name keeps the output order stable between runs.
        Dim objProperties As PropertyInfo() = objType.GetProperties
        For Each objProperty As PropertyInfo In From p As PropertyInfo In objProperties Where p.CanRead AndAlso (MyObject Is Nothing OrElse MyObject.ExcludePropertyFromDocumentation(p.Name) = False) AndAlso p.GetIndexParameters.Length = 0 Order By p.Name
            ' An exception thrown by a property getter propagates and ends the whole listing.
            Dim Value As Object = objProperty.GetValue(obj, Nothing)
            If Value Is Nothing Then
                ' Display a null value.
                ListEntry(objProperty.Name & ": empty")
                Continue For
            End If

            ' Can the property value do its own documentation?
            Dim Doc As IDocumentAsProperty = TryCast(Value, IDocumentAsProperty)
            ' Self-documenting values take precedence over the string and enumerable handling
            ' below.
            If Doc IsNot Nothing Then
                Doc.DocumentAsProperty(objProperty.Name, Me)
                Continue For
            End If

            ' The property value is not an IDocumentAsProperty. Have to determine if it is a simple type or a string.
            ' Strings have to be considered "simple", even though they are no value types!
            Dim StringValue As String = TryCast(Value, String)
            ' Strings must be handled before IEnumerable, because String implements IEnumerable(Of
            ' Char) and would otherwise be listed character by character.
            If StringValue IsNot Nothing Then
                ' Display a string value.
                SettingListEntry(objProperty.Name, StringValue)
                Continue For
            End If

            ' If the property is enumerable, write all values.
            Dim ListValue As IEnumerable = TryCast(Value, IEnumerable)
            If ListValue IsNot Nothing Then
                ' This starts an enumeration just to look at the first item. The listing below
                ' enumerates the value again from the start.
                If Not ListValue.Cast(Of Object)().Any() Then
                    ' An IEnumerator was returned, but there are no items in it.
                    ListEntry(objProperty.Name & ": none")
                ElseIf (TypeOf Value Is System.Collections.IList OrElse TypeOf Value Is System.Collections.ICollection) _
                    AndAlso (TypeOf Value Is FieldTypes.EnumerationField.Entry()) = False AndAlso (TypeOf Value Is FieldTypes.EnumerationField.EntryCollection) = False Then
                    ' If the enumerable is an array, indexer or any other collection, enumerate it with indices.

                    ' Write the sub list starting with the property name without indices
                    ListEntry(objProperty.Name & ":")
                    ' Write a sub list
                    ListBegin()
                    ' Iterate over all items
                    Dim ListIndex As Integer = 0
                    ' Indices count items in enumeration order, so [0] is the first item yielded.
                    ' EnumerationField entry arrays and entry collections skip this branch and are
                    ' listed without indices.
                    For Each item As Object In ListValue
                        ' Write the list index and the Type's name with e.g. "[0]: MyObject", or "[1]: [empty]"
                        Dim Prefix As String = "[" & ListIndex.ToString & "]"
                        If item Is Nothing Then
                            ListEntry(Prefix & ": [empty]")
                        Else
                            ' Can the item do its own documentation?
                            Dim SubDoc As IDocumentAsProperty = TryCast(item, IDocumentAsProperty)
                            If SubDoc Is Nothing Then
                                ' The item is no IDocumentAsProperty.
                                ListEntry(Prefix & ": " & item.GetType.Name)
                                ' If it is not a string, append an additional sub list with public properties.
                                If Not TypeOf item Is String AndAlso item.GetType.GetProperties.Length > 0 Then
                                    ' The recursive call passes excludeTypeName False, so each
                                    ' nested item gets its own Type line unless it opts out.
                                    ListBegin()
                                    DocumentPublicProperties(item)
                                    ListEnd()
                                End If
                            Else
                                ' The item is an IDocumentAsProperty.
                                SubDoc.DocumentAsProperty(Prefix, Me)
                            End If
                        End If
                        ' The index advances for null items too, so every index matches the item's
                        ' position.
                        ListIndex += 1
                    Next item
                    ' End sub list
                    ListEnd()
                Else
                    ' If the enumerable is none of the above, then don't write list indices.

                    ' Write the sub list starting with the property name without indices
                    ListEntry(objProperty.Name & ":")
                    ' Write a sub list
                    ListBegin()
                    ' Iterate over all items
                    For Each item As Object In ListValue
                        If item Is Nothing Then
                            ListEntry("[empty]")
                        Else
                            ' Can the item do its own documentation?
                            Dim SubDoc As IDocumentAsProperty = TryCast(item, IDocumentAsProperty)
                            ' Without indices, the item's ToString serves as its label instead of
                            ' its type name.
                            If SubDoc Is Nothing Then
                                ' The item is no IDocumentAsProperty.
                                ListEntry(item.ToString)
                                ' If it is not a string, append an additional sub list with public properties.
                                If Not TypeOf item Is String AndAlso item.GetType.GetProperties.Length > 0 Then
                                    ListBegin()
                                    DocumentPublicProperties(item)
                                    ListEnd()
                                End If
                            Else
                                ' The item is an IDocumentAsProperty.
                                SubDoc.DocumentAsProperty(objProperty.Name, Me)
                            End If
                        End If
                    Next item
                    ' End sub list
                    ListEnd()
                End If
            Else
                ' Display a non-string, non-enumerable, non-IDocumentAsProperty, non-null value.
                SettingListEntry(objProperty.Name, Value)
            End If
        Next objProperty
    End Sub
#End Region
End Class
