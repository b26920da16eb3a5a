Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities.DatabaseUtilities
Imports MiraRex.Configuration.ApplicationConfiguration
Imports MiraRex.Utilities.ErrorHandling
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Validation

Namespace DataAccessorTypes
  ''' <summary>
  ''' Provides an accessor class for typical import scenarios.
  ''' </summary>
  ''' <remarks>The view used by the accessor is the table's view ordered by importkey, which makes the object very useful to access imported data.</remarks>
  Public Class ImportAccessor
    Inherits DataAccessor

#Region "Constructors"
    ''' <summary>
    ''' Creates a new ImportAccessor for processing ordered by importkey.
    ''' </summary>
    ''' <param name="table">The table to access.</param>
    ''' <remarks>
    ''' <para>The accessor will be loaded with the table's view ordered by the importkey.
    ''' The accessor will use the ImportByImportIndex data access style.</para>
    ''' </remarks>
    Public Sub New(ByVal table As Table)
      ' GetByImportKeyView is read inside the constructor argument, so a Nothing table throws
      ' NullReferenceException before the base constructor runs.
      MyBase.New(DefaultObjects.DBFactory, table.GetByImportKeyView, DataAccessorImportStyle.ImportByImportIndex)
    End Sub

    ''' <summary>
    ''' Creates a new ImportAccessor for processing ordered by importkey for the table with the given name.
    ''' </summary>
    ''' <param name="tableName">The name of the table to access.</param>
    ''' <remarks>
    ''' <para>The accessor will be loaded with the table's view ordered by the importkey.
    ''' The accessor will use the ImportByImportIndex data access style.</para>
    ''' </remarks>
    Public Sub New(ByVal tableName As String)
      ' The name is resolved in the current application description at construction time. Both
      ' overloads hand the base the importkey-ordered view, not the EditView, so records are read
      ' in importkey order.
      MyBase.New(DefaultObjects.DBFactory, DefaultObjects.ApplicationDescription.Database.Tables(tableName).GetByImportKeyView, DataAccessorImportStyle.ImportByImportIndex)
    End Sub
#End Region

  End Class
End Namespace
