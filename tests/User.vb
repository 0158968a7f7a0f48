<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Acts as the user of a modal dialog: a Timer started before the call does one step a tick on
''' the open form, as a person would, and fails the test if the form is still open after them.
''' </summary>
Friend Module User
    Function Answer(Of T)(ByVal ask As Func(Of T), ByVal ParamArray steps() As Action(Of Form)) As T
        Dim timer As New Timer With {.Interval = 50}
        Dim done As Integer = 0
        Dim leftOpen As Boolean = False
        AddHandler timer.Tick, Sub()
                                   If Application.OpenForms.Count = 0 Then Exit Sub
                                   Dim f As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                   If done < steps.Length Then
                                       done += 1
                                       steps(done - 1)(f)
                                   Else
                                       leftOpen = True
                                       f.Close()
                                   End If
                               End Sub
        timer.Start()
        Try
            Return ask()
        Finally
            timer.Dispose()
            Assert.False(leftOpen, "the dialog stayed open after the user's last step")
        End Try
    End Function

    ''' <summary>A key as the control's own KeyDown handling receives it.</summary>
    Sub Press(ByVal c As Control, ByVal key As Keys)
        CallProtected(c, "OnKeyDown", New KeyEventArgs(key))
    End Sub

    ''' <summary>Enter or Esc, as the form's dialog keys.</summary>
    Sub PressDialogKey(ByVal f As Form, ByVal key As Keys)
        CallProtected(f, "ProcessDialogKey", key)
    End Sub

    Sub Click(ByVal c As Control)
        CallProtected(c, "OnClick", EventArgs.Empty)
    End Sub

    Private Sub CallProtected(ByVal c As Control, ByVal name As String, ByVal e As Object)
        GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {e})
    End Sub
End Module
