' Shows a modal option dialog and returns the user's choice either as a zero-based index or as the
' option text. Each call creates the form if none exists and passes it the shared location and
' width. It then blocks inside the form's ShowDialog. Before that call returns, the form's
' FinalSelection event stores the choice in the shared fields and disposes the form.
Imports System.Drawing

Public Class AskOption

    ''' <summary>
    ''' Recreated on each Ask, because the FinalSelection handler disposes it and sets it to
    ''' Nothing.
    ''' </summary>
    Private Shared WithEvents mdlg As frmAskOption

    Private Shared intChosenOption As Integer
    Private Shared txtChosenOption As String                        'exit text for "AskOptionText" function
    Private Shared Options() As String                              'list of options

    Private Shared loc As Point
    Private Shared intWidth As Integer = 233                        'default form width

    Public Shared Function AskOptionNumber(ByVal location As Point, ByVal Title As String, ByVal Prompt As String, ByVal ParamArray Options() As String) As Short
        loc = location
        Ask(Title, Prompt, Options)
        ' Holds the value stored by mdlg_FinalSelection. SetUpAndShow returns only after the form
        ' has closed, so the value is already set here.
        Return intChosenOption
    End Function
    Public Shared Function AskOptionText(ByVal location As Point, ByVal Title As String, ByVal Prompt As String, ByVal ParamArray Options() As String) As String
        loc = location
        Ask(Title, Prompt, Options)
        Return txtChosenOption
    End Function
    Private Shared Sub Ask(ByVal Title As String, _
        ByVal Prompt As String, ByRef Options() As String)
        '  Modal representation as managed by this procedure.
        If IsNothing(mdlg) Then
            mdlg = New frmAskOption
        End If
        mdlg.SetUpAndShow(loc, Title, Prompt, intWidth, Options)
    End Sub
    Private Shared Sub mdlg_FinalSelection(ByVal ChosenOption As Short, ByVal ChosenText As String) Handles mdlg.FinalSelection
        intChosenOption = ChosenOption
        txtChosenOption = ChosenText
        mdlg.Dispose()
        mdlg = Nothing
    End Sub
    Public Shared Property Width() As Integer
        Get
            Return intWidth
        End Get
        Set(ByVal Value As Integer)
            intWidth = Value
        End Set
    End Property
End Class
