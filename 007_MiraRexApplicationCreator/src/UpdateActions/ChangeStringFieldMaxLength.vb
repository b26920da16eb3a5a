Imports System.Globalization
Imports System.Text
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer

Namespace UpdateActions


  ''' <summary>
  '''   Changes the <em>MaxLength</em> of a string field an makes an
  '''   additional adaption of the check constraint on that field.
  ''' </summary>
  Public Class ChangeStringFieldMaxLength
    Inherits CheckConstraintChangingActionBase

#Region "Construction and Destruction"

    ''' <summary>
    '''   Initializes a new instance and changes the <em>MaxLength</em>
    '''   of <paramref name="field"/> to <paramref name="newMaxLength"/>.
    ''' </summary>
    ''' <param name="field">
    '''   The field whose maximum length gets changed.
    ''' </param>
    ''' <param name="newMaxLength">
    '''   The new maximum length for <paramref name="field"/>. Must not be
    '''   equal to <c>field.MaxLength</c>.
    ''' </param>
    ''' <exception cref="ArgumentException">
    '''   <paramref name="newMaxLength"/> is equal to <c>field.MaxLength</c>.
    ''' </exception>
    Public Sub New(ByVal field As StringField, ByVal newMaxLength As Integer)
      ' The base receives field.Parent.Parent.Parent, so field must belong to a table inside a
      ' full model.
      MyBase.New(field.Parent.Parent.Parent)

      If newMaxLength = field.MaxLength Then
        Throw New ArgumentException("newMaxLength has the same value as field.MaxLength", "newMaxLength")
      End If

      myField = field
      ' This is computed before the next line overwrites MaxLength, because the old length is not
      ' kept anywhere else.
      myWillGetSmaller = newMaxLength < field.MaxLength

      ' Update in-memory component model extension.
      field.MaxLength = newMaxLength
    End Sub


#End Region

#Region "Methods"

    ''' <summary>
    '''   Overrides <see cref="UpdateActionBase.GetSqlServerVersioningUpdateStatements"/>.
    ''' </summary>
    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
      ' ALTER COLUMN redefines the whole column, so the current nullability is stated again to
      ' keep it.
      Dim nullability As String
      If myField.IsNullable Then
        nullability = "NULL"
      Else
        nullability = "NOT NULL"
      End If

      Dim stb As New StringBuilder()

      ' The check is dropped first because SQL Server rejects ALTER COLUMN while a constraint
      ' depends on the column.
      stb.Append(GetRemoveCheckScript(myField))

      If myWillGetSmaller Then
        ' myField.MaxLength already holds the new length. DATALENGTH counts bytes, and the
        ' doubling assumes two bytes per character. For a new length of 20, values over 40 bytes
        ' are cut to their first 20 characters, so the narrower ALTER does not fail on existing
        ' data.
        stb.Append(String.Format(CultureInfo.InvariantCulture, "UPDATE {0} SET {1} = SUBSTRING({1}, 1, {2}) WHERE DATALENGTH({1}) > {3};{4}", _
            SqlScriptCreator.GetNativeTableName(myField.Parent), myField.Name, myField.MaxLength, myField.MaxLength * 2, System.Environment.NewLine) _
        )
      End If

      stb.Append(String.Format("ALTER TABLE {0} ALTER COLUMN {1} {2} {3};{4}", _
          SqlScriptCreator.GetNativeTableName(myField.Parent), myField.Name, myField.SqlServerTypeName, nullability, System.Environment.NewLine) _
      )

      ' The check is recreated after the ALTER, from the field that now carries the new length.
      stb.Append(GetCreateCheckScript(myField))

      Return stb.ToString
    End Function

#End Region

#Region "Fields"

    Private myField As StringField
    Private myWillGetSmaller As Boolean

#End Region

  End Class

End Namespace
