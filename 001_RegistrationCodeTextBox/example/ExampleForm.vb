' A host for RegistrationCodeTextBox: type a code, press the button, and the code shows in the title.
Public Class ExampleForm
    Inherits Form

    Private WithEvents btnShow As New Button
    Private m_Code As New RegistrationCodeTextBox.RegistrationCodeTextBox

    Public Sub New()
        Text = "Registration code"
        ClientSize = New Size(300, 70)
        m_Code.Location = New Point(8, 8)
        btnShow.Text = "Show code"
        btnShow.Location = New Point(8, 38)
        Controls.Add(m_Code)
        Controls.Add(btnShow)
    End Sub

    Private Sub btnShow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnShow.Click
        Text = m_Code.RegistrationCode
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        m_Code.SetFocus()
    End Sub

    <STAThread>
    Public Shared Sub Main()
        Application.Run(New ExampleForm)
    End Sub
End Class
