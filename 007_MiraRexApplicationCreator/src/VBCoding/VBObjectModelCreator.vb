Imports System.Text

Namespace VBCoding
    ''' <summary>
    ''' Creates Visual Basic class code for all tables of an application description.
    ''' </summary>
    Public Class VBObjectModelCreator
        Implements IObjectModelCreator

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Emits one class per table, with one public field line per field and a blank line between
        ''' classes. For example, a table Orders with a field Count whose VbTypeName is Integer and
        ''' which has no default yields "Public Class Orders", "    Public Count As Integer", "End
        ''' Class". An empty table list yields an empty string.
        ''' </summary>
        Public Function GetObjectModelCode(ByVal description As ApplicationDescription) As String Implements IObjectModelCreator.GetObjectModelCode
            Dim code As New CodeBuilder
            With description.Database
                Dim t As Table
                For Each t In .Tables
                    code.Intro("Public Class " & t.Name)
                    For Each f As Field In t.Fields
                        ' Append writes no indentation, so each field line is indented explicitly
                        ' with the current indent string, four spaces inside a class.
                        code.Indent()
                        code.Append("Public ")
                        code.Append(f.Name)
                        code.Append(" As ")
                        code.Append(f.VbTypeName)
                        ' Only a DefaultableField that reports HasDefault gets an initializer,
                        ' formatted by FormatValueForVb.
                        If TypeOf f Is DefaultableField Then
                            With DirectCast(f, DefaultableField)
                                If .HasDefault Then
                                    code.Append(" = ")
                                    code.Append(.FormatValueForVb(.UntypedDefaultValue))
                                End If
                            End With
                        End If
                        code.EndLine()
                    Next
                    ' Finish lowers the indent before writing, so End Class lines up with Public
                    ' Class.
                    code.Finish("End Class")
                Next
            End With
            Return code.ToString
        End Function

        ''' <summary>
        ''' Collects code lines and keeps track of the indentation.
        ''' </summary>
        Private Class CodeBuilder
            ''' <summary>
            ''' sb collects the output; AlterIndent rebuilds indentString whenever indentLevel
            ''' changes, so the two stay in step.
            ''' </summary>
            Private sb As StringBuilder
            Private indentLevel As Integer
            Private indentString As String

            Public Sub New()
                sb = New StringBuilder
                indentLevel = 0
                indentString = String.Empty
            End Sub

            Private Sub AlterIndent(ByVal levelOffset As Integer)
                indentLevel += levelOffset
                ' Four spaces per level, e.g. level 2 gives 8. A Finish without a matching Intro
                ' would make the level negative, and the String constructor would throw.
                indentString = New String(" "c, indentLevel * 4)
            End Sub

            Public Sub Intro(ByVal s As String)
                ' Adds a blank line before each class except the first, since the buffer is empty
                ' only at that point.
                If sb.Length > 0 Then EndLine()
                Line(s)
                AlterIndent(1)
            End Sub

            Public Sub EndLine()
                Append(vbCrLf)
            End Sub

            Public Sub Indent()
                Append(indentString)
            End Sub

            Public Sub Append(ByVal s As String)
                sb.Append(s)
            End Sub

            Public Sub Line(ByVal s As String)
                Indent()
                Append(s)
                EndLine()
            End Sub

            Public Sub Finish(ByVal s As String)
                AlterIndent(-1)
                Line(s)
            End Sub

            Public Overrides Function ToString() As String
                Return sb.ToString
            End Function
        End Class
    End Class
End Namespace
