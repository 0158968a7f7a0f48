''' <summary>
''' Drives the option dialog through the User module: each test passes the dialog call to Answer
''' with steps that inspect the open form, press keys or click controls, then checks the returned
''' index or text. Controls are found by the names the dialog gives them (lblPrompt, LabelN,
''' OptionN, cmdOk), so renaming any of them breaks these tests. Indices count from zero, and the
''' number form returns a Short.
''' </summary>
Public Class AskOptionTests
    Private Shared Function Bullet(ByVal f As Form, ByVal i As Integer) As RadioButton
        Return CType(f.Controls("Option" & i), RadioButton)
    End Function

    ''' <summary>Index of the checked bullet, -1 if none.</summary>
    Private Shared Function Checked(ByVal f As Form) As Integer
        Dim b = f.Controls.OfType(Of RadioButton).FirstOrDefault(Function(r) r.Checked)
        ' Mid counts from 1, so position 7 skips the six letters of "Option": "Option2" gives 2.
        Return If(b Is Nothing, -1, CInt(Mid(b.Name, 7)))
    End Function

    Private Shared Sub Ok(ByVal f As Form)
        CType(f.Controls("cmdOk"), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub A1_AskByNumberShowsTheOptionsAndReturnsTheCheckedIndex()
        Dim shown As String = ""
        Dim number = Answer(Function() AskOption.AskOptionNumber(New Point(40, 50), "Pick", "Which one?", "red", "green", "blue"),
            Sub(f) shown = String.Join("|", f.Location, f.Text, f.Controls("lblPrompt").Text, f.Width,
                                        f.Controls("Label0").Text, f.Controls("Label1").Text, f.Controls("Label2").Text, Checked(f)),
            Sub(f) Press(f, Keys.Down),
            AddressOf Ok)
        ' Width 233 is the shared default and the first bullet starts checked; the Down press then
        ' moves the check to 1, which Ok returns.
        Assert.Equal("{X=40,Y=50}|Pick|Which one?|233|red|green|blue|0", shown)
        Assert.Equal(1S, number)

        Dim bullets As Integer
        ' With no key pressed, Ok returns the first option, which is checked from the start.
        number = Answer(Function() AskOption.AskOptionNumber(New Point(40, 50), "", "", "yes", "no"),
            Sub(f) bullets = f.Controls.OfType(Of RadioButton).Count, AddressOf Ok)
        Assert.Equal(2, bullets)
        Assert.Equal(0S, number)
    End Sub

    <Theory>
    <InlineData(Keys.Enter)>
    <InlineData(Keys.Escape)>
    <InlineData(Keys.None)>
    Public Sub A1_EnterEscAndTheCloseBoxReturnTheCheckedOptionToo(ByVal key As Keys)
        ' Up from the first of three options wraps to the last, so 2 comes back whether the dialog
        ' ends by Enter, Esc or, for Keys.None, by closing the form.
        Dim number = Answer(Function() AskOption.AskOptionNumber(New Point(0, 0), "", "", "a", "b", "c"),
            Sub(f) Press(f, Keys.Up),
            Sub(f) If key = Keys.None Then f.Close() Else PressDialogKey(f, key))
        Assert.Equal(2S, number)
    End Sub

    <Fact>
    Public Sub A2_AskByTextReturnsTheCheckedText()
        Dim text = Answer(Function() AskOption.AskOptionText(New Point(0, 0), "", "", "red", "green", "blue"),
            Sub(f) Press(f, Keys.Down), Sub(f) Press(f, Keys.Down), AddressOf Ok)
        Assert.Equal("blue", text)
    End Sub

    <Fact>
    Public Sub A3_WidthHoldsForLaterCallsAndLongTextWrapsAboveOk()
        Dim longText = String.Join(" ", Enumerable.Repeat("a long line that has to wrap", 4))
        Dim widths As New List(Of Integer)
        Dim fits As Boolean
        Try
            ' Width is shared across calls, so the Finally below restores the 233 the other tests
            ' expect; the second call, made without setting it, must still open 300 wide.
            AskOption.Width = 300
            Answer(Function() AskOption.AskOptionNumber(New Point(0, 0), "", longText, "short", longText, "last"),
                Sub(f)
                    widths.Add(f.Width)
                    Dim prompt = f.Controls("lblPrompt"), short1 = f.Controls("Label0"), long1 = f.Controls("Label1")
                    Dim last = f.Controls("Label2"), okButton = f.Controls("cmdOk")
                    ' A wrapped label is taller than the one-line Label0, each part must start
                    ' below the one before, and Ok must end inside the client area.
                    fits = prompt.Height > short1.Height AndAlso long1.Height > short1.Height AndAlso
                        long1.Top >= short1.Bottom AndAlso last.Top >= long1.Bottom AndAlso
                        okButton.Top >= last.Bottom AndAlso okButton.Bottom <= f.ClientSize.Height
                    Ok(f)
                End Sub)
            Answer(Function() AskOption.AskOptionNumber(New Point(0, 0), "", "", "a"), Sub(f) widths.Add(f.Width), AddressOf Ok)
        Finally
            AskOption.Width = 233
        End Try
        Assert.Equal({300, 300}, widths)
        Assert.True(fits, "the wrapped prompt and options do not all stand above Ok")
    End Sub

    <Fact>
    Public Sub A4_KeysMoveTheCheckWrappingPastEitherEnd()
        Dim seen As New List(Of Integer)
        Dim presses() As Keys = {Keys.Up, Keys.Down, Keys.Right, Keys.Tab, Keys.Tab, Keys.Shift Or Keys.Tab, Keys.Left, Keys.Left}
        Dim steps = presses.Select(Function(k) New Action(Of Form)(Sub(f)
                                                                     Press(f, k)
                                                                     seen.Add(Checked(f))
                                                                 End Sub)).ToList()
        steps.Add(AddressOf Ok)
        Dim number = Answer(Function() AskOption.AskOptionNumber(New Point(0, 0), "", "", "a", "b", "c"), steps.ToArray())
        ' From 0 with three options: Up 2, Down 0, Right 1, Tab 2, Tab 0, Shift+Tab 2, Left 1,
        ' Left 0, so Right and Tab step forward like Down, Left and Shift+Tab step back like Up,
        ' and each wraps at the ends.
        Assert.Equal({2, 0, 1, 2, 0, 2, 1, 0}, seen)
        Assert.Equal(0S, number)
    End Sub

    <Fact>
    Public Sub A5_ClickingALabelOrBulletChecksItsOptionAndTheBackgroundRefocusesIt()
        Dim seen As New List(Of Integer)
        Dim refocused As Boolean
        Dim text = Answer(Function() AskOption.AskOptionText(New Point(0, 0), "", "", "a", "b", "c"),
            Sub(f)
                Click(f.Controls("Label2"))
                seen.Add(Checked(f))
                Bullet(f, 1).PerformClick()
                seen.Add(Checked(f))
                f.Controls("cmdOk").Focus()
                ' Clicking the form itself, with focus moved to Ok, must put the focus back on the
                ' checked bullet.
                Click(f)
                refocused = Bullet(f, 1).Focused
                Ok(f)
            End Sub)
        Assert.Equal({2, 1}, seen)
        Assert.True(refocused, "a click on the background left the focus off the checked option")
        Assert.Equal("b", text)
    End Sub

    <Fact>
    Public Sub A6_EmptyTitleAndPromptKeepTheDefaults()
        Dim shown As String = ""
        Answer(Function() AskOption.AskOptionNumber(New Point(0, 0), "", "", "a"),
            Sub(f) shown = f.Text & "|" & f.Controls("lblPrompt").Text, AddressOf Ok)
        ' Empty title and prompt arguments leave these default texts in place.
        Assert.Equal("Select Option|Please select from one of the following options:", shown)
    End Sub
End Class
