Imports AntiHacker

Public Class LicenceTests
    Inherits UiTest

    <Fact>
    Public Sub KeyWithoutServerShowsConnectionErrorWhoseRetryChecksAgain()
        Dim errors As New List(Of String)
        WhenShown(Of connectionError)(Sub(f)
                                          errors.Add(f.lblErrorType.Text)
                                          Click(f.cmdRetry)
                                      End Sub)
        WhenShown(Of connectionError)(Sub(f)
                                          errors.Add(f.lblErrorType.Text)
                                          Click(f.cmdExit)
                                      End Sub)
        Dim form As New key()
        form.Show()
        form.txtKey.Text = "ABCD-1234"
        Click(form.cmdOK)
        Assert.Equal({"DNS Resolve Failed", "DNS Resolve Failed"}, errors)
        Assert.True(myAPI.DemoMode)
        Assert.Equal("", myAppSettings.getValue("ProductKey"))
    End Sub

End Class
