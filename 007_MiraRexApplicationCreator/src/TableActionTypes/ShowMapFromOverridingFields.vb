' Builds the address text for a map from fields that can sit in tables reached through references
' of the given table, and loads the invoking record with an ad hoc query. The constructor only
' stores the table and the strings. EnsureQuery builds the query on first use, and later calls
' reuse it. It adds an ID equality condition, one OutputField per string holding its prioritized
' FieldInfos, and a left-joined node for each reference. For each output field,
' GetCommaSeparatedAddressText sets the key on the shared condition, loads the row and keeps the
' first field with non-empty text. A latitude and longitude pair wins over the joined address.
Imports MiraRex.Utilities.Collections

Namespace TableActionTypes


Public Class ShowMapFromOverridingFields
    Inherits ShowMapBase

    Private myTable As Table
    ''' <summary>
    ''' Each entry is one address part. Commas separate alternatives in priority order, and dots
    ''' separate reference names that end in a field name, as in "Address.City,City".
    ''' </summary>
    Private myCommaSeparatedDottedFieldNames() As String

    Private myQuery As AdHocAnalysis.QueryDefinition
    Private myOutputFields As New OutputFieldCollection()
    ''' <summary>
    ''' This is the query's only filter condition, and its value is replaced on every call.
    ''' </summary>
    Private myPrimaryKeyCondition As AdHocAnalysis.EqualsCondition


    Public Sub New(ByVal table As Table, ByVal ParamArray commaSeparatedDottedFieldNames() As String)

        MyBase.New("ShowMapFromOverridingFields", True)

        If table Is Nothing Then
            Throw New ArgumentNullException("table")
        End If

        If commaSeparatedDottedFieldNames Is Nothing OrElse commaSeparatedDottedFieldNames.Length = 0 Then
            Throw New ArgumentNullException("commaSeparatedDottedFieldNames")
        End If

        myTable = table

        ' Not doing anymore validation of comma separated dotted field name here.
        ' Doing this in EnsureQuery, because an exception here would ruin the application.

        myCommaSeparatedDottedFieldNames = commaSeparatedDottedFieldNames
    End Sub

    Private Sub EnsureQuery()

        If myQuery Is Nothing Then
          Try

            myQuery = New AdHocAnalysis.QueryDefinition(myTable, False)

            myPrimaryKeyCondition = New AdHocAnalysis.EqualsCondition()
            ' Filters the root table on its "ID" field, using the key value set in
            ' GetCommaSeparatedAddressText.
            myQuery.Root.FieldInfos.Add("ID").Conditions.Add(myPrimaryKeyCondition)

            For Each commaSeparatedDottedFieldName As String In myCommaSeparatedDottedFieldNames

                If String.IsNullOrEmpty(commaSeparatedDottedFieldName) Then
                    Throw New ArgumentException("commaSeparatedDottedFieldNames must only contain nonempty strings.")
                End If

                ' Note: the field name are comma separated because we have (in the renderer) a variant that supports fieldname priorities.
                ' This are split apart here and each one will be put into the query. If a field with the same output alias is in a later
                '  comma separated field name, it will only be used, if the first one was not present in the data.
                Dim outputField As OutputField = myOutputFields.Add(New OutputField())
                Dim dottedFieldNames() As String = commaSeparatedDottedFieldName.Split(","c)
                For Each dottedFieldName As String In dottedFieldNames
                    If String.IsNullOrEmpty(dottedFieldName) Then
                        Throw New ArgumentException("Each dottedFieldName must be a nonempty string.")
                    End If

                    Dim parentNode As AdHocAnalysis.TableNodeBase = myQuery.Root
                    ' For "Customer.Address.City", Customer and Address are followed as
                    ' references, and City is added as a field on the last node.
                    Dim fieldOrReferenceNames() As String = dottedFieldName.Split("."c)
                    Dim lastIndex As Integer = fieldOrReferenceNames.Length - 1
                    For index As Integer = 0 To lastIndex
                        Dim fieldOrReferncename As String = fieldOrReferenceNames(index)

                        If index = lastIndex Then
                            ' This is a field name.

                            Dim fieldInfo As AdHocAnalysis.FieldInfo = parentNode.FieldInfos(fieldOrReferncename)
                            If fieldInfo Is Nothing Then
                                fieldInfo = parentNode.FieldInfos.Add(fieldOrReferncename)
                            End If
                            fieldInfo.DisplayValue = True
                            outputField.PrioritizedFields.Add(fieldInfo)

                        Else
                            ' This is a reference name.

                            Dim reference As AdHocAnalysis.ValidReference = parentNode.Nodes.ValidReferences(fieldOrReferncename)
                            If reference Is Nothing Then
                                Throw New ArgumentException("Reference " & fieldOrReferncename & " is invalid.")
                            End If

                            ' An existing reference node is reused, so that two paths through the
                            ' same reference share one join.
                            Dim referenceNode As AdHocAnalysis.ReferenceNodeBase = parentNode.Nodes(reference)
                            If referenceNode Is Nothing Then
                                referenceNode = parentNode.Nodes.Add(reference)
                                ' A left join keeps the row when the referenced record is missing,
                                ' and its fields then come back as null.
                                referenceNode.JoinType = AdHocAnalysis.ReferenceNodeJoinType.LeftJoin
                            End If

                            parentNode = referenceNode

                        End If

                    Next index
                Next dottedFieldName
            Next commaSeparatedDottedFieldName

          Catch
            ' A partly built query is discarded so that the next call builds it again.
            myQuery = Nothing
            ' The output fields are cleared as well, because a retry would otherwise add to the
            ' stale entries.
            myOutputFields = New OutputFieldCollection()
            Throw
          End Try
        End If

    End Sub


    Protected Overrides Function GetCommaSeparatedAddressText(ByVal args As TableActionArgs) As String

        EnsureQuery()
        ' The shared condition changes on every call, so the load has to follow it directly.
        myPrimaryKeyCondition.Value = args.InvokingPrimaryKey

        Dim tbl As DataTable = myQuery.LoadData()
        ' When no row or several rows come back, the result is empty text.
        If tbl.Rows.Count = 1 Then

            Dim row As DataRow = tbl.Rows(0)

            Dim sb As New Text.StringBuilder()
            Dim longitudeText As String = Nothing
            Dim latitudeText As String = Nothing

            For Each outputField As OutputField In myOutputFields

                For Each fieldInfo As AdHocAnalysis.FieldInfo In outputField.PrioritizedFields
                    ' The value is read from the column named by the field's alias.
                    Dim fieldText As String = fieldInfo.Field.FormatValue(row(fieldInfo.AliasName))

                    If fieldText.Length > 0 Then

                        ' Only the first non-empty latitude and the first non-empty longitude are
                        ' kept. A later one goes into the address text instead.
                        If latitudeText Is Nothing AndAlso TypeOf fieldInfo.Field Is FieldTypes.GeographicalLatitudeField Then
                            ' This is a latitude field and no latitude is already assigned

                            latitudeText = fieldText.Replace(",", ".")

                        ElseIf longitudeText Is Nothing AndAlso TypeOf fieldInfo.Field Is FieldTypes.GeographicalLongitudeField Then
                            ' This is a longitude field and no longitude is already assigned

                            longitudeText = fieldText.Replace(",", ".")

                        Else
                            If sb.Length > 0 Then
                                sb.Append(",")
                            End If
                            sb.Append(fieldText)
                        End If

                        ' Stops at the first field with non-empty text, so lower-priority
                        ' alternatives are not used.
                        Exit For
                    End If

                Next fieldInfo
            Next outputField

            ' Both coordinates must be found. For example, "47,5" and "8,7" give "47.5,8.7". If
            ' only one is found, it is dropped and the address text is returned.
            If (latitudeText IsNot Nothing AndAlso longitudeText IsNot Nothing) Then
                Return latitudeText & "," & longitudeText
            End If
            Return sb.ToString()

        Else
            Return String.Empty
        End If

    End Function


    Private Class PrioritizedFieldCollection
        Inherits UniqueReferenceItemsCollection(Of AdHocAnalysis.FieldInfo)
    End Class

    ''' <summary>
    ''' One address part whose fields are tried in order until one gives non-empty text.
    ''' </summary>
    Private Class OutputField

        Private myPrioritizedFields As New PrioritizedFieldCollection()

        Public ReadOnly Property PrioritizedFields() As PrioritizedFieldCollection
            Get
                Return myPrioritizedFields
            End Get
        End Property

    End Class

    Private Class OutputFieldCollection
        Inherits UniqueReferenceItemsCollection(Of OutputField)
    End Class


End Class


End Namespace
