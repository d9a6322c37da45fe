Imports System.Reflection
Imports Telbebex.Controls

''' <summary>
''' The user's part in the control tests: driving modal dialogs, raising the protected event
''' methods that stand for a mouse or key the test cannot make, pumping the message queue.
''' </summary>
Friend Module Ui

    ''' <summary>
    ''' Runs show while a timer hands the dialog on top (the newest modal form that no step holds)
    ''' to the next step on each tick. A step runs after its tick has returned, as a step that
    ''' opens a message box waits for it and a timer does not tick inside its own handler. A
    ''' dialog still open after the last step, or after a failed step, is closed, so that a
    ''' failing test ends; the failure is thrown then, as is a step that never ran.
    ''' </summary>
    Friend Function Drive(Of T)(ByVal show As Func(Of T), ByVal ParamArray steps() As Action(Of Form)) As T
        Dim ran As Integer, failure As Exception = Nothing, busy As New HashSet(Of Form)
        Using tick As New Timer With {.Interval = 150}
            AddHandler tick.Tick, Sub()
                                      Dim top As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal)
                                      If top Is Nothing OrElse busy.Contains(top) Then Return
                                      If ran = steps.Length OrElse failure IsNot Nothing Then top.Close() : Return
                                      Dim current As Action(Of Form) = steps(ran)
                                      ran += 1
                                      busy.Add(top)
                                      top.BeginInvoke(Sub()
                                                          Try
                                                              current(top)
                                                          Catch ex As Exception
                                                              failure = ex
                                                          End Try
                                                          busy.Remove(top)
                                                      End Sub)
                                  End Sub
            tick.Start()
            Drive = show()
        End Using
        If failure IsNot Nothing Then Throw New InvalidOperationException("A step failed", failure)
        Assert.Equal(steps.Length, ran)
    End Function

    Friend Sub Drive(ByVal body As Action, ByVal ParamArray steps() As Action(Of Form))
        Drive(Function()
                  body()
                  Return 0
              End Function, steps)
    End Sub

    Friend Function Find(ByVal parent As Control, ByVal name As String) As Control
        Return parent.Controls.Find(name, True)(0)
    End Function

    Friend Sub Click(ByVal parent As Control, ByVal name As String)
        CType(Find(parent, name), Button).PerformClick()
    End Sub

    ''' <summary>Notes what the message box says and presses its OK.</summary>
    Friend Function TakeMessage(ByVal box As Form) As String
        Assert.IsType(Of MessageBoxform)(box)
        TakeMessage = Find(box, "lblMessage").Text
        Click(box, "btnOK")
    End Function

    Friend Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
    End Sub

    ''' <summary>
    ''' Raises one of the target's own event methods (OnKeyDown, OnMouseDown, ...), as the window
    ''' does when the user acts, and lets the queue run what it started.
    ''' </summary>
    Friend Sub Raise(ByVal target As Object, ByVal method As String, ByVal e As EventArgs)
        target.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, {e.GetType()}, Nothing).Invoke(target, {e})
        Pump()
    End Sub

End Module
