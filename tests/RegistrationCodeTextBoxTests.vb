Imports Code = RegistrationCodeTextBox.RegistrationCodeTextBox

''' <summary>
''' NUnit runs these tests on a single-threaded apartment thread, needed for focus and window
''' messages.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class RegistrationCodeTextBoxTests

    Private m_Form As Form
    Private m_Code As Code

    <SetUp>
    Public Sub OpenForm()
        m_Form = New Form
        m_Code = New Code
        m_Form.Controls.Add(m_Code)
        m_Form.Show()
        Application.DoEvents()
    End Sub

    <TearDown>
    Public Sub CloseForm()
        m_Form.Close()
        m_Form.Dispose()
    End Sub

    Private Function Box(ByVal index As Integer) As TextBox
        ' The fifth box's name is written as "txtcode5" and the others as "txtCode1" to
        ' "txtCode4". Find searches direct children only and takes the first match.
        Return CType(m_Code.Controls.Find(If(index = 5, "txtcode5", "txtCode" & index), False)(0), TextBox)
    End Function

    ' Xvfb runs no window manager, so the form is never the active X window that SendKeys
    ' types into: each character goes to the focused box as the WM_CHAR a keyboard would send.
    Private Sub Type(ByVal keys As String)
        Dim wndProc As Reflection.MethodInfo = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each c As Char In keys
            ' The active control is read again for every character, because focus moves to the
            ' next box after the fourth one.
            Dim target As Control = m_Code.ActiveControl
            ' The message's WParam carries the character code; LParam stays zero.
            wndProc.Invoke(target, New Object() {Message.Create(target.Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero)})
            ' DoEvents processes the focus change before the next character is sent.
            Application.DoEvents()
        Next
    End Sub

    <Test>
    Public Sub TypingFillsTheBoxesAndMovesTheFocus()
        m_Code.SetFocus()
        Type("ab12cd34")
        Assert.AreEqual("AB12", Box(1).Text)
        Assert.AreEqual("CD34", Box(2).Text)
        Assert.IsTrue(Box(3).Focused)
        ' Letters are upper-cased and each box holds four characters. The five groups are joined
        ' with four dashes, so the three empty boxes leave "---" at the end.
        Assert.AreEqual("AB12-CD34---", m_Code.RegistrationCode)
    End Sub

    <Test>
    Public Sub RegistrationCodeWrittenIsReadBack()
        m_Code.RegistrationCode = "AB12-CD34-EF56-GH78-IJ90"
        Assert.AreEqual("IJ90", Box(5).Text)
        Assert.AreEqual("AB12-CD34-EF56-GH78-IJ90", m_Code.RegistrationCode)
    End Sub

    <Test>
    Public Sub SetFocusPutsTheFocusInTheFirstBox()
        Box(4).Focus()
        m_Code.SetFocus()
        Assert.IsTrue(Box(1).Focused)
    End Sub

    <Test>
    Public Sub OnlyLettersDigitsAndBackspaceGetThrough()
        m_Code.SetFocus()
        ' The characters "-", "!", " " and "." are dropped. Backspace deletes "b", which leaves A,
        ' C, D. Three characters do not move the focus.
        Type("a-b!" & vbBack & "c d.")
        Assert.AreEqual("ACD", Box(1).Text)
        Assert.IsTrue(Box(1).Focused)
    End Sub

    <Test>
    Public Sub FocusMovesOnTheFourthCharacterButNotFromTheFifthBox()
        m_Code.SetFocus()
        Type("abc")
        Assert.IsTrue(Box(1).Focused)
        Box(5).Focus()
        Type("wxyz")
        Assert.AreEqual("WXYZ", Box(5).Text)
        Assert.IsTrue(Box(5).Focused)
    End Sub

    <Test>
    Public Sub EnteringABoxSelectsItsText()
        ' The text is set before Focus, so entering the box is expected to select both characters.
        Box(2).Text = "XY"
        Box(2).Focus()
        Assert.AreEqual(2, Box(2).SelectionLength)
    End Sub

    <Test>
    Public Sub CodesOfOtherLengthsAreSplitIntoFiveGroups()
        ' With every box empty, the code is "" rather than four dashes.
        Assert.AreEqual("", m_Code.RegistrationCode)
        m_Code.RegistrationCode = "AB12-CD34"
        Assert.AreEqual("", Box(3).Text)
        Assert.AreEqual("AB12-CD34---", m_Code.RegistrationCode)
        ' Six groups are given; only the first five are kept, and "F" is dropped.
        m_Code.RegistrationCode = "A-B-C-D-E-F"
        Assert.AreEqual("A-B-C-D-E", m_Code.RegistrationCode)
    End Sub
End Class
