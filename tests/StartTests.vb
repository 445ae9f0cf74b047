''' <summary>
''' Checks the start prompt, the exit button and the Winver menu on a form shown through ShowForm.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartAsksFirstAndNoLeavesTheListEmpty()
        Dim caption As String = Nothing
        Using form As Form1 = ShowForm(DialogResult.No, caption)
            Assert.Equal("確認入力", caption)
            Assert.Empty(Lines(form))
            Assert.True(form.MainMenuStrip.Items("mnSyori").Visible)
            Assert.True(form.MainMenuStrip.Items("mnGetOsVersion").Visible)
            ' After No, mnFtpTest stays hidden while mnSyori and mnGetOsVersion show.
            Assert.False(form.MainMenuStrip.Items("mnFtpTest").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ExitClosesTheForm()
        Using form As Form1 = ShowForm(DialogResult.No)
            Click(form, "Button1")
            ' Closing a form shown with Show disposes it; the Using's second Dispose does nothing.
            Assert.True(form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub OsVersionRunsWinverAndTheFormComesBack()
        Using form As Form1 = ShowForm(DialogResult.No)
            Click(form, "mnGetOsVersion")
            Assert.Equal("  Winver 実行しました。", Lines(form).Last())
            Assert.True(form.Visible)
        End Using
    End Sub

End Class
