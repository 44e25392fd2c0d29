''' <summary>
''' Splits a five-part registration code across five text boxes, filtering keystrokes, moving focus
''' and reading or writing the whole code through one string property. Every box sends its KeyPress
''' to a shared filter that lets through only letters, digits, backspace and tab. On TextChanged,
''' each box moves focus to the next box once its text reaches MaxLength. On Enter, a box selects
''' its whole text so new typing replaces it. RegistrationCode joins the five texts with dashes on
''' read and splits a dashed string back into them on write.
''' </summary>
Public Class RegistrationCodeTextBox

#Region "Event handlers"

    Private Sub txtCode1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode1.KeyPress
        HandleKeyPress(e)
    End Sub

    Private Sub txtCode2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode2.KeyPress
        HandleKeyPress(e)
    End Sub

    Private Sub txtCode3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode3.KeyPress
        HandleKeyPress(e)
    End Sub

    Private Sub txtCode4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode4.KeyPress
        HandleKeyPress(e)
    End Sub

    Private Sub txtCode5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtcode5.KeyPress
        HandleKeyPress(e)
    End Sub

    Private Sub txtCode1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCode1.TextChanged
        ' Each box names its successor here; the fifth passes Nothing, so focus stops at the last
        ' box.
        HandleTextChange(sender, txtCode2)
    End Sub

    Private Sub txtCode2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode2.TextChanged
        HandleTextChange(sender, txtCode3)
    End Sub

    Private Sub txtCode3_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode3.TextChanged
        HandleTextChange(sender, txtCode4)
    End Sub

    Private Sub txtCode4_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode4.TextChanged
        HandleTextChange(sender, txtcode5)
    End Sub

    Private Sub txtCode5_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcode5.TextChanged
        HandleTextChange(sender, Nothing)
    End Sub

#End Region

#Region "Event handlers implementatin"

    'Handle key presses in textboxes
    Private Sub HandleKeyPress(ByRef e As System.Windows.Forms.KeyPressEventArgs)

        Dim s As Char
        s = e.KeyChar

        ' Leaving Handled False lets the character reach the box, while anything outside these
        ' ranges, including a typed dash, is swallowed, so dashes never enter a box by typing.
        Select Case s
            Case "A"c To "Z"c           'Accept upper case letters
                e.Handled = False
                'Also accept lower case letters, as they will be automatically converted to upper case
            Case "a"c To "z"c, "0"c To "9"c, vbBack, vbTab
                e.Handled = False
            Case Else
                e.Handled = True        'Do not forward the invalid character to the control
        End Select

    End Sub

    ' Handle changes in the textboxes
    ' Once a code textbox contains 4 characters, pass the focus to the next one
    Private Sub HandleTextChange(ByVal ctl As TextBox, ByVal NextCtl As TextBox)
        If (NextCtl IsNot Nothing) Then
            ' The check only fires when the length equals MaxLength, so a shorter text leaves
            ' focus where it is.
            If (ctl.Text.Length = ctl.MaxLength) Then
                NextCtl.Focus()
            End If
        End If
    End Sub

    'Handle entering textboxes - Select All text in the textbox
    Private Sub HandleGotFocus(ByVal ctl As TextBox)
        ' Selecting everything on entry means a box reached by an automatic focus move has its old
        ' part replaced rather than extended.
        ctl.SelectAll()
    End Sub

    Private Sub txtCode1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode1.Enter
        HandleGotFocus(sender)
    End Sub

    Private Sub txtCode2_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode2.Enter
        HandleGotFocus(sender)
    End Sub

    Private Sub txtCode3_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode3.Enter
        HandleGotFocus(sender)
    End Sub

    Private Sub txtCode4_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode4.Enter
        HandleGotFocus(sender)
    End Sub

    Private Sub txtCode5_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcode5.Enter
        HandleGotFocus(sender)
    End Sub

#End Region

    'Set focus on the first textbox
    Public Sub SetFocus()
        txtCode1.Focus()
    End Sub

    ' Registration Code property
    Public Property RegistrationCode() As String
        Get
            Dim sRetVal As String = ""
            Dim s() As String = New String() {txtCode1.Text, "-", txtCode2.Text, "-", txtCode3.Text, "-", txtCode4.Text, "-", txtcode5.Text}
            sRetVal = String.Concat(s)
            ' With all five boxes empty the join yields just the four separators, which is
            ' reported as an empty code; a partly filled code, such as only AB12 in the first box,
            ' still returns "AB12----".
            If sRetVal.Equals("----") Then sRetVal = ""
            Return sRetVal
        End Get
        Set(ByVal value As String)
            ' Appending four dashes guarantees at least five split parts, so indexes 0 to 4 never
            ' go out of range: "AB12-CD34" gives AB12, CD34 and empty strings for boxes 3 to 5,
            ' and Nothing becomes four dashes that clear every box; parts after the fifth are
            ' dropped.
            Dim sTemp As String = value & "----"
            Dim sArr As String()
            sArr = sTemp.Split(New Char() {"-"c})
            ' Each assignment raises TextChanged, so a part that fills its box to MaxLength moves
            ' focus on to the next box during the set.
            txtCode1.Text = sArr(0)
            txtCode2.Text = sArr(1)
            txtCode3.Text = sArr(2)
            txtCode4.Text = sArr(3)
            txtcode5.Text = sArr(4)

        End Set
    End Property


End Class
