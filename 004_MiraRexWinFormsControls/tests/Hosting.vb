Imports System.Reflection
Imports Xunit

' The controls share one display and one message loop, so the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Puts controls on a shown form, as a program hosts them.</summary>
Friend Module Hosting

    Function Host(ByVal ParamArray controls As Control()) As Form
        Dim f As New Form
        f.Controls.AddRange(controls)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Calls a control's protected On... method, as the window's message would.</summary>
    Sub Raise(ByVal control As Control, ByVal method As String, ByVal e As Object)
        control.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {e.GetType()}, Nothing).Invoke(control, {e})
    End Sub

    Sub Pump(ByVal milliseconds As Integer)
        Dim until As Date = Now.AddMilliseconds(milliseconds)
        Do While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
    End Sub

End Module
