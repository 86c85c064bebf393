Public Class ProgramTests

    <Fact>
    Public Sub P1_UsageForMissingOrMisorderedParameters()
        Dim Output As String = ""
        Assert.Equal(1, RunProgram("", Output))
        Assert.StartsWith("Incorrect parameters.", Output)
        Assert.Contains("CommandLineSMTP Usage...", Output)

        Assert.Equal(1, RunProgram("/to:a@example.com /smtpserver:localhost /from:b@example.com /subject:S /message:M", Output))
        Assert.StartsWith("Incorrect parameters.", Output)
        Assert.Contains("CommandLineSMTP Usage...", Output)
    End Sub

End Class
