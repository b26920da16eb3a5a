Option Strict On
Option Explicit On

#Region "Usings"
Imports System.Text
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.TableTypes
#End Region

Namespace RuntimeCalculatorTypes
	''' <summary>
	''' Shows the changed values of fields in a ui table within a table with link table design.
	''' </summary>
	Public Class ChangedFieldValueDisplay
		Inherits QueryBasedRuntimeCalculatorBase

#Region "Fields"
		''' <summary>The <see cref="RowChangeLogLinkTable"/> that contains the values.</summary>
		Private myLinkTable As RowChangeLogLinkTable
#End Region

#Region "Construcors"

		''' <summary>
		''' Initializes a new <see cref ="ChangedFieldValueDisplay"/> that will display the values of the given
		''' <paramref name="linkTable"/>.
		''' </summary>
		''' <param name="linkTable">The <see cref="RowChangeLogLinkTable"/> whose values to display.</param>
		''' <exception cref="ArgumentNullException">
		'''		<paramref name="linkTable"/> is Nothing.
		''' </exception>
		Friend Sub New(ByVal linkTable As RowChangeLogLinkTable)
			' This is the only output field, so ResultField and index 0 always refer to it.
			MyBase.New(New StringField("FieldValueChanges", True, 1, 4000) With {.FriendlyName = "Änderungen"})

			If linkTable Is Nothing Then
				Throw New ArgumentNullException("linkTable")
			End If

			Me.myLinkTable = linkTable
		End Sub

#End Region

#Region "Properties"

		''' <summary>
		''' Gets the <see cref="StringField"/> with the result.
		''' </summary>
		''' <value>
		''' A <see cref="StringField"/> which can be used as input field for
		''' a <see cref="TextBoxInputSetup(Of TProperty)">TextBoxInputSetup</see>
		''' </value>
		Public ReadOnly Property ResultField() As StringField
			Get
				Return CType(MyBase.OutputFields(0), StringField)
			End Get
		End Property

#End Region

#Region "Protected Methods"

		''' <summary>
		''' Creates a the query that is used to calculate the result.
		''' </summary>
		''' <param name="args">The arguments of the invocation.</param>
		''' <returns>
		''' A <see cref="QueryDefinition"/> to show the logged field value changes of the
		''' invoking row.
		''' </returns>
		Protected Overrides Function CreateQuery(ByVal args As RuntimeCalculatorInvocationArgs) As QueryDefinition
			Dim changesQuery As New QueryDefinition(Me.myLinkTable, False)

			changesQuery.AllowAllFields = True

			Dim root As RootTableNode = changesQuery.Root
			' Add condition to primart key field.
			root.FieldInfos.Add(Me.myLinkTable.PrimaryKeyField).Conditions.Add( _
				New EqualsCondition(args.InvokingPrimaryKey))

			' The reference's master table must be a RowChangeLogTable; CType throws
			' InvalidCastException otherwise.
			Dim logValueTable As RowChangeLogFieldValueTable = CType(Me.myLinkTable.RowChangeLogField.MasterTable, RowChangeLogTable).FieldValueTable

			' We need to add the field's and update's friendlynames.
			With root.Nodes.Add(Me.myLinkTable.RowChangeLogField).Nodes.Add(logValueTable).FieldInfos
				' Sort by field index
				.Add(logValueTable.FieldIndexField).SortDirection = FieldInfo.SortDirectionType.Ascending
				' Add Caption(FriendlyName) field
				With .Add(logValueTable.FieldFriendlyNameField)
					.DisplayValue = True
					' ProcessResult reads the columns "Caption", "OldValue" and "NewValue" by
					' these aliases, so the names must stay in step.
					.AliasName = "Caption"
				End With
				' Add OldValue field
				With .Add(logValueTable.OldValueTextField)
					.DisplayValue = True
					.AliasName = "OldValue"
				End With
				' Add NewValue field
				With .Add(logValueTable.NewValueTextField)
					.DisplayValue = True
					.AliasName = "NewValue"
				End With
			End With

			Return changesQuery
		End Function

		''' <summary>
		''' Populates the <see cref="StringField.Value">value</see> of the 
		''' <see cref="ResultField">result field</see> with the logged values.
		''' </summary>
		''' <remarks>
		''' Concatenates for each row the <see cref="Field.FriendlyName">field name</see>
		''' and the old and new value.
		''' </remarks>
		Protected Overrides Sub ProcessResult(ByVal args As RuntimeCalculatorInvocationArgs, _
																					ByVal result As DataTable)
			If result Is Nothing OrElse result.Rows.Count = 0 Then
				Me.ResetOutputFieldValues(args.Accessor)
				Return
			End If

			' The text is written to the accessor's first calculated value; if the accessor holds
			' none, nothing is written.
			If args.Accessor.RuntimeCalculatedValues.Count > 0 Then
				Dim valueBuilder As New StringBuilder
				For Each row As DataRow In result.Rows
					If valueBuilder.Length > 0 Then
						valueBuilder.Append(Environment.NewLine)
					End If
					' Caption must be a string; DirectCast fails on DBNull. Old and new values go
					' through ToString, so DBNull shows as empty text. One row gives "Price: ", a
					' line break, a tab, "Vorher: 10", a line break, a tab, and "Nachher: 12".
					valueBuilder.Append(DirectCast(row("Caption"), String))
					valueBuilder.Append(": ")
					valueBuilder.Append(Environment.NewLine)
					valueBuilder.Append(ControlChars.Tab)
					valueBuilder.Append("Vorher: ")
					valueBuilder.Append(row("OldValue").ToString())
					valueBuilder.Append(Environment.NewLine)
					valueBuilder.Append(ControlChars.Tab)
					valueBuilder.Append("Nachher: ")
					valueBuilder.Append(row("NewValue").ToString())
				Next
				' The joined text for all rows goes through the result field's TrimToMaxLength
				' before it is stored.
				args.Accessor.RuntimeCalculatedValues(0).Value = Me.ResultField.TrimToMaxLength(valueBuilder.ToString())
			End If
		End Sub

#End Region
	End Class
End Namespace
