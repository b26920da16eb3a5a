Namespace VBCoding
  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' This interface formats a value of its underlying type compatible to
  ''' Microsoft Visual Basic syntax rules.
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Interface IVbFormattable
    ''' <summary>
    ''' Formats <paramref name="value"/> such that it is recognized as literal
    ''' of the field's data type in the Microsoft Visual Basic code.
    ''' </summary>
    ''' <param name="value">Object to be converted (<c>Nothing</c> is allowed).</param>
    ''' <returns><paramref name="value"/> formatted for use in Visual Basic code.</returns>
    ''' <remarks>
    ''' If the value is <see cref="System.DBNull.Value"/> or <c>Nothing</c>, the null literal of
    ''' the Visual basic syntax is returned.
    ''' </remarks>
    Function FormatValueForVb(ByVal value As Object) As String
    Property FormatString() As String
    ReadOnly Property MicrosoftOfficeFormatString() As String
  End Interface
End Namespace
