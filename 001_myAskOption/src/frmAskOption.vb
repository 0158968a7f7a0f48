' Builds a vertical list of radio buttons with wrapped labels, one per option, under a prompt, and
' shows it as a modal dialog. SetUpAndShow sizes the form and clones Option0 and Label0 for every
' further option. Each clone is named "Option" or "Label" plus its index and wired to the shared
' handlers. Selection, keyboard navigation and label clicks all map control names back to that
' index, keeping CurrentSelection and CurrentText in step. Closing the form by any route raises
' FinalSelection with the last selection.
Option Explicit On 

Imports System.Drawing
Imports System.Windows.Forms

Friend Class frmAskOption

    Private CurrentSelection As Short       ' the current option selected (0 based)
    Private CurrentText As String           ' current chosen text
    ''' <summary>
    ''' Index of the last option, which is the upper bound of the options array; three options give
    ''' 2.
    ''' </summary>
    Private LastItem As Integer

    Public Event FinalSelection(ByVal CurrentSelection As Short, ByVal CurrentText As String)

    ''' <summary>
    ''' Gap is the vertical spacing in pixels between stacked controls. Offset places each radio
    ''' button two pixels above its label's top.
    ''' </summary>
    Private Const Gap As Integer = 3
    Private Const Offset = 2
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Me.Close()
    End Sub
    Private Sub frmAskOption_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Raised on every close, including the close box, so the caller always receives a result.
        ' If the user never changes the choice, that result is option 0 with the first label's
        ' text.
        RaiseEvent FinalSelection(CurrentSelection, CurrentText)
    End Sub

    Private Sub SelectionChange(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option0.CheckedChanged
        ' Parses the index from the control name after the six characters of "Option", so
        ' "Option12" gives 12. The matching label is then found by the same index.
        If eventSender.Checked And eventSender.name <> "" Then
            'store selected text
            CurrentSelection = CType(Mid(eventSender.name, 7), Short)
            CurrentText = Me.Controls("Label" & CurrentSelection).Text
        End If
    End Sub
    Private Sub ProcessKeys(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Option0.KeyDown, Me.KeyDown
        Dim Selected As RadioButton
        ' move focus based on cursor/tab keys
        Select Case e.KeyData
            ' Shift+Tab, Up and Left step backwards, while Tab, Down and Right step forwards,
            ' wrapping at both ends. With three options, Tab from 2 goes to 0 and Up from 0 goes
            ' to 2.
            Case Keys.Shift Or Keys.Tab
                Debug.Print("Reverse tab")
                If CurrentSelection = 0 Then
                    CurrentSelection = LastItem
                    Debug.Print("  from 0 to " & CurrentSelection)
                Else
                    CurrentSelection -= 1
                    Debug.Print("  from " & CurrentSelection + 1 & " to " & CurrentSelection)
                End If
            Case Keys.Tab
                Debug.Print("Tab")
                If CurrentSelection <> LastItem Then
                    CurrentSelection += 1
                    Debug.Print("  from " & CurrentSelection - 1 & " to " & CurrentSelection)
                Else
                    CurrentSelection = 0
                    Debug.Print("  from " & LastItem & " to " & CurrentSelection)
                End If
            Case Keys.Down, Keys.Right
                If CurrentSelection <> LastItem Then
                    CurrentSelection += 1
                    Debug.Print("  from " & CurrentSelection - 1 & " to " & CurrentSelection)
                Else
                    CurrentSelection = 0
                    Debug.Print("  from " & LastItem & " to " & CurrentSelection)
                End If
            Case Keys.Up, Keys.Left
                If CurrentSelection = 0 Then
                    CurrentSelection = LastItem
                    Debug.Print("  from 0 to " & CurrentSelection)
                Else
                    CurrentSelection -= 1
                    Debug.Print("  from " & CurrentSelection + 1 & " to " & CurrentSelection)
                End If
            Case Else
                ' Other keys keep their default handling and skip the refocus below.
                Exit Sub
        End Select

        'avoid the tab being written to the option knob
        e.SuppressKeyPress = True
        'position on the selected option
        Selected = Controls("Option" & CurrentSelection)
        ' PerformClick checks the button, which raises CheckedChanged, so SelectionChange
        ' refreshes CurrentText for the new index.
        Selected.Focus()
        Selected.PerformClick()
    End Sub
    Friend Sub SetUpAndShow(ByVal loc As Point, ByVal Title As String, ByVal Prompt As String, ByVal Width As Integer, ByVal Options() As String)
        Dim OldRB As RadioButton
        Dim OldLBL As Label
        Dim NewRB As RadioButton
        Dim NewLBL As Label
        Dim i As Short

        ' At least one option is required: an empty list gives -1 and Options(0) below fails.
        LastItem = Options.GetUpperBound(0)
        ' Widths are set before any text, so the label heights used in the layout below reflect
        ' the final width.
        SetWidth(Width)
        If Title <> "" Then Me.Text = Title                         'set the dialog title
        If Prompt <> "" Then Me.lblPrompt.Text = Prompt
        lblPrompt.Top = 3
        ' Label0.Top is 3 plus the prompt height plus Gap. The client height is then set to fit
        ' one option and the OK button with Gap margins, and each cloned label adds its own height
        ' plus Gap.
        Label0.Top = lblPrompt.Top + lblPrompt.Height + Gap

        Option0.Top = Label0.Top - Offset
        Label0.Text = Options(0)
        'adjust height
        Me.ClientSize = New Size(Me.ClientSize.Width, Label0.Top + Label0.Height + Gap + cmdOk.Height + Gap)

        OldRB = Option0
        OldLBL = Label0
        ' Each pass copies layout from the previous label and button, so option i sits Gap below
        ' option i-1. Handlers are attached with AddHandler because Handles clauses only cover the
        ' designer's WithEvents controls.
        For i = 1 To LastItem
            'Set the text for the label and make it visible.
            'create new controls
            NewLBL = New Label
            NewLBL.Name = "Label" & i
            NewLBL.Dock = OldLBL.Dock
            NewLBL.AutoSize = OldLBL.AutoSize
            NewLBL.Font = OldLBL.Font
            NewLBL.Left = OldLBL.Left
            NewLBL.Width = OldLBL.Width
            NewLBL.MinimumSize = OldLBL.MinimumSize
            NewLBL.MaximumSize = OldLBL.MaximumSize
            NewLBL.Margin = OldLBL.Margin

            NewLBL.Top = OldLBL.Top + OldLBL.Height + Gap
            NewLBL.Text = Options(i)
            Me.Controls.Add(NewLBL)
            NewLBL.Visible = True
            ' Grows the form by the space the new label takes.
            Me.Height = Me.Height + NewLBL.Height + Gap
            AddHandler NewLBL.Click, New EventHandler(AddressOf LabelClick)

            OldLBL = NewLBL

            NewRB = New RadioButton
            NewRB.Name = "Option" & i
            NewRB.Font = OldRB.Font
            NewRB.Left = OldRB.Left
            NewRB.Width = OldRB.Width
            NewRB.Height = OldRB.Height
            NewRB.Margin = OldRB.Margin
            NewRB.Top = OldLBL.Top - Offset
            NewRB.Text = OldRB.Text
            Me.Controls.Add(NewRB)
            NewRB.Visible = True
            AddHandler NewRB.CheckedChanged, New EventHandler(AddressOf SelectionChange)
            AddHandler NewRB.KeyDown, New KeyEventHandler(AddressOf ProcessKeys)
            AddHandler NewRB.PreviewKeyDown, New PreviewKeyDownEventHandler(AddressOf OptionsPreviewKeyDown)
            OldRB = NewRB
        Next

        'Set the initial option
        CurrentSelection = 0
        ' Starts at option 0, so a close without any selection still reports a valid choice.
        CurrentText = Label0.Text
        'position focus on the 0'th option
        Me.Controls("Option0").Focus()

        Me.SetDesktopLocation(loc.X, loc.Y)
        Debug.Print("Finished SetUpAndShow X:" & loc.X & " Y:" & loc.Y)
        ' Blocks until the form closes; FinalSelection has already fired by the time this returns.
        Me.ShowDialog()

    End Sub
    ''' <summary>
    ''' Fixes the prompt to the client width and Label0 to the client width minus its left edge. A
    ''' maximum height of 0 leaves the height unlimited, so long text wraps onto more lines; the
    ''' clones copy these limits.
    ''' </summary>
    Private Sub SetWidth(ByVal newWidth As Integer)
        ' Set the width of the dialog, the prompt and the first option label.

        Dim intWidth As Integer

        Me.Width = newWidth
        'set the width values based on clientsize
        intWidth = Me.ClientSize.Width
        lblPrompt.Width = intWidth
        lblPrompt.MinimumSize = New Size(intWidth, 0)
        lblPrompt.MaximumSize = New Size(intWidth, 0)

        intWidth -= Label0.Left
        Label0.Width = intWidth
        Label0.MinimumSize = New Size(intWidth, 0)
        Label0.MaximumSize = New Size(intWidth, 0)

    End Sub
    ''' <summary>
    ''' Marking these keys as input keys makes them reach ProcessKeys through KeyDown, instead of
    ''' being used by the form to move focus between controls.
    ''' </summary>
    Private Sub OptionsPreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Option0.PreviewKeyDown
        ' catch dialog keys and suppress tabbing over options with tabs
        Select Case e.KeyCode
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Tab, Keys.Tab Or Keys.Shift
                Debug.Print("Key preview")
                e.IsInputKey = True
        End Select
    End Sub
    Private Sub LabelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label0.Click
        'allows the labels to select the appropriate bullet
        'and to launch the click procedure of the radio button
        Dim Selected As RadioButton

        ' Takes the index after the five characters of "Label", so "Label3" selects "Option3" and
        ' updates the selection just like a direct click on the button.
        Selected = Controls("Option" & Mid(sender.name, 6))
        Selected.Focus()
        Selected.PerformClick()
    End Sub

    ''' <summary>
    ''' Clicking empty form area returns focus to the selected option, which keeps keyboard
    ''' navigation on the options.
    ''' </summary>
    Private Sub frmAskOption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Click
        ' Positions the focus at the current option
        Me.Controls.Item("Option" & CurrentSelection).Focus()
    End Sub
End Class
