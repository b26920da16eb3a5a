#Const CODE_ANALYSIS = True

Imports MiraRex.Configuration
Imports MiraRex.Utilities

Public Class OptionCollection
    Inherits FieldCollection

    ' ------------------------- private instance fields -------------------------
    Private myScope As OptionScope
    Private myPersistenceKey As String
    ' only created if values are loaded
    Private myValues As Hashtable
    Private myWritingRoles As New WritingRoleCollection(True)


    Public Sub New(ByVal checkChanges As Boolean, ByVal scope As OptionScope)
        MyBase.New(checkChanges, Nothing)
        ' The default key joins "Options" and the scope name, so two collections with the same
        ' scope read and overwrite the same stored table unless one key is changed.
        Me.myPersistenceKey = ("Options" & scope.ToString)
        Me.myScope = scope
    End Sub

    Public Property PersistenceKey() As String
        Get
            Return myPersistenceKey
        End Get
        Set(ByVal value As String)
            ' An empty key is rejected as well as Nothing, since neither can address a stored
            ' table.
            If value Is Nothing OrElse value.Length = 0 Then Throw New ArgumentNullException("PersistenceKey")
            myPersistenceKey = value
        End Set
    End Property

    Public ReadOnly Property Scope() As OptionScope
        Get
            Return myScope
        End Get
    End Property

    Public ReadOnly Property WritingRoles() As WritingRoleCollection
        Get
            Return myWritingRoles
        End Get
    End Property

    ''' <summary>
    ''' Liefert den aktuell gesetzten <see cref="OptionValue"/> für ein <see cref="Field">Feld</see>
    ''' gleicher Bezeichnung.
    ''' </summary>
    ''' <param name="name">Der Bezeichner des Feldes und der <see cref="OptionValue"/>.</param>
    ''' <remarks>Gibt es noch keinen gesetzen Wert für diese Option, 
    ''' so wird ein neuer leerer <see cref="OptionValue"/> gesetzt.</remarks>
    Default Public Property Value(ByVal name As String) As OptionValue
        Get
            ' Values are loaded lazily on first access, whether that access reads or sets an
            ' option.
            If myValues Is Nothing Then Load()
            If myValues.ContainsKey(name) Then
                ' Wert vorhanden - liefern
                Return CType(myValues.Item(name), OptionValue)
            Else
                ' Wert nicht vorhanden
                ' alle Optionen müssen namentlich bekannt sein (vorgegeben sein)!
                Dim optionField As Field = MyBase.Item(name)
                ' Only names of fields in this collection are accepted; unknown names are
                ' never added to the value table.
                If optionField Is Nothing Then
                    Dim msg As String = String.Format("Es existiert keine Option mit der Bezeichnung '{0}'.", name)
                    Throw New ArgumentException(msg)
                End If
                ' eine neue leere OptionValue erzeugen
                Dim newValue As New OptionValue()
                ' falls das Field einen Defaultwert definiert, wird der übernommen
                ' (der DefaultValue ist niemals DbNull, sodass nur die Prüfung speziell
                ' auf nothing übrig bleibt)
                Dim defaultable As DefaultableField = TryCast(optionField, DefaultableField)
                If Not defaultable Is Nothing AndAlso defaultable.HasDefault Then
                    newValue.Value = defaultable.UntypedDefaultValue
                End If
                ' eintragen und neuen Wert liefern
                myValues.Item(name) = newValue
                Return newValue
            End If
        End Get
        Set(ByVal newValue As OptionValue)
            If newValue Is Nothing Then Throw New ArgumentNullException("Value")
            ' alle Optionen müssen namentlich bekannt sein (vorgegeben sein)!
            If MyBase.Item(name) Is Nothing Then
                Dim msg As String = String.Format("Es existiert keine Option mit der Bezeichnung '{0}'.", name)
                Throw New ArgumentException(msg)
            End If
            ' The name is checked before loading, so an unknown name throws without touching
            ' the configuration store.
            If myValues Is Nothing Then Load()
            myValues.Item(name) = newValue
        End Set
    End Property

    ''' <summary>
    ''' Liefert den aktuell gesetzten Value-Wert eines <see cref="OptionValue"/>-Objektes,
    ''' und, falls keiner vorhanden, den übergebenen Default-Wert.
    ''' </summary>
    ''' <typeparam name="T">Der Datentyp des gewünschten Wertes.</typeparam>
    ''' <param name="name">Der Bezeichner des Wertes (des Feldes).</param>
    ''' <param name="defaultValue">Der Default-Wert, falls kein Wert gesetzt ist.</param>
    Public Function GetValue(Of T)(ByVal name As String, ByVal defaultValue As T) As T
        If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException("name")

        ' Fallback order is stored value, then the field's own default, then defaultValue.
        ' Example: stored DBNull, field default 5 and defaultValue 0 give 5; with no field
        ' default they give 0.
        Dim result As Object = Me(name).Value
        ' auch DBNull ist als ungelesen anzusehen
        If result Is Nothing OrElse Convert.IsDBNull(result) Then
            ' falls das Field einen Defaultwert definiert, wird der übernommen
            Dim defaultable As DefaultableField = TryCast(MyBase.Item(name), DefaultableField)
            If Not defaultable Is Nothing AndAlso defaultable.HasDefault Then
                result = defaultable.UntypedDefaultValue
            End If
        End If
        ' notfalls zurückgereichten Defaultwert ansetzen
        If result Is Nothing OrElse Convert.IsDBNull(result) Then
            result = defaultValue
        End If
        Return CType(result, T)
    End Function

    ''' <summary>
    ''' Liefert den aktuell gesetzten Value-Wert eines <see cref="OptionValue"/>-Objektes.
    ''' </summary>
    ''' <typeparam name="T">Der Datentyp des Wertes.</typeparam>
    ''' <param name="name">Der Bezeichner des Wertes (des Feldes).</param>
    ''' <remarks>Ist der Wert weder im <see cref="OptionValue"/> noch als Defaultwert des
    ''' Feldes gesetzt, und ist das Feld nicht nullable, so wird eine <see cref="OptionNotSetException"/>
    ''' geworfen.</remarks>
    Public Function GetValue(Of T)(ByVal name As String) As T
        ' For reference types an unset option comes back as Nothing here, so the check below
        ' can see it; the exception is only thrown when the field is not nullable.
        Dim result As T = GetValue(Of T)(name, CType(Nothing, T))
        ' Ein nicht gesetzter Wert ist nur zulässig, wenn das Feld nullable ist
        If (result Is Nothing OrElse Convert.IsDBNull(result)) AndAlso Not MyBase.Item(name).IsNullable Then
            Throw New OptionNotSetException("Die Option " & name & " muss erst gesetzt werden.")
        Else
            Return result
        End If
    End Function

    ''' <summary>
    ''' Liefert den aktuell gesetzten Value-Wert eines <see cref="OptionValue"/>-Objektes
    ''' als String.
    ''' </summary>
    ''' <param name="name">Der Bezeichner des Wertes (des Feldes).</param>
    ''' <remarks>Ist weder ein Wert noch ein Defaultwert des Feldes gesetzt,
    ''' so wird ein leerer String geliefert.</remarks>
    Public Function GetString(ByVal name As String) As String
        Return GetValue(Of String)(name, String.Empty)
    End Function

    ''' <summary>
    ''' Liefert den aktuell gesetzten, nicht NULL sein dürfenden Value-Wert eines 
    ''' <see cref="OptionValue"/>-Objektes als String.
    ''' </summary>
    ''' <param name="name">Der Bezeichner des Wertes (des Feldes).</param>
    ''' <remarks>Ist der Wert weder im <see cref="OptionValue"/> noch als Defaultwert des
    ''' Feldes gesetzt, so wird eine <see cref="OptionNotSetException"/> geworfen.</remarks>
    Public Function GetMandatoryString(ByVal name As String) As String
        Dim result As String = GetString(name)
        ' An option stored as an empty string is treated the same as an unset one.
        If result.Length = 0 Then
            Throw New OptionNotSetException("Die Option " & name & " muss erst gesetzt werden.")
        Else
            Return result
        End If
    End Function

    Public Sub Load()
        If Me.Count > 0 Then
            ' The configuration store is only read when fields are defined; with no fields the
            ' values stay an empty table. A stored object that is not a Hashtable makes this
            ' cast throw.
            myValues = CType(ConfigurationManager.Item(PersistenceKey, myScope), Hashtable)
        End If
        ' Covers both the skipped read and a key with nothing stored yet, so after Load
        ' myValues is never Nothing.
        If myValues Is Nothing Then
            myValues = New Hashtable()
        End If
    End Sub

    Public Sub Save(ByVal checker As RoleMembershipCheckerBase)
        ' Nothing is written when there are no fields, or when no value was ever read or set,
        ' because then myValues was never loaded. The whole table replaces what is stored
        ' under PersistenceKey.
        If Me.Count > 0 AndAlso Not myValues Is Nothing Then
            If IsWritable(checker) Then
                ConfigurationManager.Item(PersistenceKey, myScope) = myValues
            Else
                Throw New InvalidOperationException("Diese OptionGroup kann wegen fehlender Berechtigungen nicht gespeichert werden.")
            End If
        End If
    End Sub

    Public Sub Save()
        Save(DefaultObjects.RoleMembershipChecker)
    End Sub

    Public ReadOnly Property IsWritable(ByVal checker As RoleMembershipCheckerBase) As Boolean
        Get
            ' With no writing roles every caller may write; otherwise membership in any single
            ' role is enough.
            If myWritingRoles.Count = 0 Then
                Return True
            Else
                For Each writingRole As Role In myWritingRoles
                    If checker(writingRole) Then
                        Return True
                    End If
                Next
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsWritable() As Boolean
        Get
            Return IsWritable(DefaultObjects.RoleMembershipChecker)
        End Get
    End Property

    Public Sub Document(ByVal doc As HtmlDocumenter, ByVal bookmarkPrefix As String, ByVal heading As String)
        doc.IncreaseHeadingLevel()
        doc.Bookmark(bookmarkPrefix)
        doc.Heading(heading)
        ' With no fields only the heading and "(None)" are written; writing roles are not
        ' documented then.
        If Me.Count = 0 Then
            doc.Paragraph("(None)")
        Else
            doc.IncreaseHeadingLevel()

            ' document writing roles
            Dim WritingRoleCount As Integer = Me.WritingRoles.Count
            doc.Heading(String.Format(Globalization.CultureInfo.InvariantCulture, "Writing Roles ({0})", WritingRoleCount))
            If WritingRoleCount = 0 Then
                doc.Paragraph("No writing roles defined. All roles may write.")
            Else
                doc.ListBegin()
                For Each writingRole As Role In Me.WritingRoles
                    doc.ListEntry(doc.GetNamedObjectText(writingRole, False, False))
                Next
                doc.ListEnd()
            End If

            doc.Heading(String.Format(Globalization.CultureInfo.InvariantCulture, "Fields ({0})", Me.Count))

            ' Document matrix of Option and its properties
            doc.TableBegin()
            doc.TableRowBegin()
            doc.TableCell("Field")
            doc.TableCell("IsNullable")
            doc.TableCell("FieldType")
            doc.TableCell("UserInterface")
            doc.TableRowEnd()
            Dim optionField As Field
            For Each optionField In Me
                ' Called before the row begins, so anything it writes comes ahead of this
                ' field's row.
                HintTypes.FieldGroupingHint.DocumentTextInTableCell(doc, optionField)
                doc.TableRowBegin()
                doc.TableCellBegin()
                ' This link target must match the bookmark written in the details table below;
                ' both are built from bookmarkPrefix, "_" and the field name.
                doc.BookmarkLink(String.Concat(bookmarkPrefix, "_", optionField.Name), doc.GetNamedObjectText(optionField, False, False))
                doc.TableCellEnd()
                doc.TableCell(optionField.IsNullable.ToString)
                doc.TableCell(optionField.GetType.Name)
                doc.TableCell(optionField.UserInterface.ToString)
                doc.TableRowEnd()
            Next
            doc.TableEnd()

            doc.Heading("Field Details")
            doc.TableBegin()
            doc.TableRowBegin()
            doc.TableCell("Name")
            doc.TableCell("Type")
            doc.TableCell("IsNullable")
            doc.TableCell("Settings")
            doc.TableCell("Persistable CHECK expression")
            doc.TableRowEnd()
            For Each optionField In Me
                ' Document the details of the Field object (its Settings property
                ' has documentation)
                doc.TableRowBegin()
                doc.TableCellBegin()
                doc.Bookmark(String.Concat(bookmarkPrefix, "_", optionField.Name))
                doc.Text(doc.GetNamedObjectText(optionField, False, False))
                doc.TableCellEnd()
                doc.TableCell(optionField.GetType.Name)
                doc.TableCell(optionField.IsNullable.ToString)
                doc.TableCellBegin()
                doc.ListBegin()
                optionField.DocumentSettings(doc)
                doc.ListEnd()
                doc.TableCellEnd()
                Dim builder As New ConditionBuilder()

                ' The field name is bracket-quoted as an SQL Server identifier so the
                ' expression refers to the column.
                optionField.AddSqlServerCheckExpression(builder, "[" & optionField.Name & "]")
                doc.TableCell(builder.ToString)
                doc.TableRowEnd()
            Next
            doc.TableEnd()
            ' Balances the second IncreaseHeadingLevel of the non-empty branch; the outer one
            ' is balanced below for both branches.
            doc.DecreaseHeadingLevel()
        End If
        doc.DecreaseHeadingLevel()
    End Sub

End Class
