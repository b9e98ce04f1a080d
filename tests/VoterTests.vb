' Talks HTTP to the site that run.sh started and reads the mails that smtp-sink stored.
Public Class VoterTests
    Private Shared ReadOnly Site As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False}) With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}

    Private Shared Function Page(ByVal url As String) As String
        Return Site.GetStringAsync(url).Result
    End Function

    <Fact>
    Sub FormOpens()
        Dim html = Page("add_edit_voters.aspx")
        Assert.Contains("name=""action"" value=""add""", html)
        For Each field In {"voter_user_name", "voter_name", "voter_email_id"}
            Assert.Contains("name=""" & field & """ value=""""", html)
        Next
    End Sub

End Class
