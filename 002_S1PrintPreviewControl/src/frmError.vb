Friend Class frmError

    ''' <summary>
    ''' Shows the stage at which the error happened, the error's message and its details, modally.
    ''' </summary>
    Friend Sub ShowError(ByVal e As Exception, ByVal stage As String)
        lblStage.Text = stage
        txtMessage.Text = e.Message
        txtDetails.Text = e.ToString
        Me.ShowDialog()
    End Sub

End Class
