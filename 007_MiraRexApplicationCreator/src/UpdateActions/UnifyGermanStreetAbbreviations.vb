' Normalizes street abbreviations in a string column of one table. A
' ReplaceGermanStreetAbbreviations field-based rule is added for values saved later. One direct
' SQL UPDATE per replacement pair is queued to rewrite the rows that already exist.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions
    ''' -----------------------------------------------------------------------------
    ''' Project	 : MiraRex.ApplicationCreator
    ''' Class	 : UpdateActions.UnifyGermanStreetAbbreviations
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Replace alternative German street abbreviations with generally used abbreviations.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Class UnifyGermanStreetAbbreviations
        Inherits RecursiveUpdateActionBase

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Define replacements as strings to be parsed. First element of split results will be searched for and replaced by second element.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Sub New(ByVal table As Table, ByVal streetFieldName As String)
            MyBase.New(table.Parent.Parent)

            If String.IsNullOrEmpty(streetFieldName) Then Throw New ArgumentNullException("streetFieldName")
            ' The field is looked up by name and must be a StringField. Any other type, or a
            ' missing field, throws ArgumentException.
            Dim streetField As StringField = TryCast(table.Fields(streetFieldName), StringField)
            If streetField Is Nothing Then Throw New ArgumentException("streetFieldName must be a StringField in table.", "streetFieldName")

            table.FieldBasedBusinessRules.Add(New FieldBasedBusinessRuleTypes.ReplaceGermanStreetAbbreviations(streetField))

            ' Each entry is split on "=" into a search text and a replacement. For example, "
            ' Str.= Straße" replaces " Str." with " Straße". Trailing spaces are part of the
            ' texts. The UPDATEs run in list order, so later pairs act on earlier results: "
            ' strasse" becomes " straße" and then " Straße".
            Dim replacements As String() = _
                New String() {" Str.= Straße", " Str = Straße ", "-Str.=-Straße", "-Str =-Straße ", "str.=straße", "str =straße ", "strasse=straße", "-straße=-Straße", " straße= Straße"}
            Dim replacementArray As String()

            For Each replacement As String In replacements
                replacementArray = replacement.Split("="c)

                ' Rows whose replaced value would be too long are left unchanged. DATALENGTH
                ' counts bytes, and the limit is MaxLength * 2. With MaxLength 50, a result longer
                ' than 100 bytes, which is 50 two-byte characters, skips that row. Null values are
                ' excluded.
                SubActions.Add(New DirectSql(table.Parent.Parent, _
                    String.Format("UPDATE {0} SET {1} = REPLACE({1}, {2}, {3}) WHERE {1} IS NOT NULL AND DATALENGTH(REPLACE({1}, {2}, {3})) <= {4};", _
                        SqlServer.SqlScriptCreator.GetNativeTableName(table), streetField.Name, streetField.FormatValueForSqlServer(replacementArray(0)), _
                        streetField.FormatValueForSqlServer(replacementArray(1)), streetField.MaxLength * 2)))
            Next
        End Sub

    End Class
End Namespace
