' Talks HTTP to the site that run.sh started and reads the mails that smtp-sink stored.
Public Class VoterTests
    ''' <summary>
    ''' Redirects are not followed, so a test sees the 302 response and its Location header, which
    ''' AssertRedirect checks.
    ''' </summary>
    Private Shared ReadOnly Site As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False}) With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}

    Private Shared Function Page(ByVal url As String) As String
        ' Blocks on the task, and GetStringAsync throws on a non-success status, so a page error
        ' fails the calling test.
        Return Site.GetStringAsync(url).Result
    End Function

    Private Shared Function Post(ByVal url As String, ByVal action As String, ByVal user As String, ByVal name As String, ByVal email As String) As HttpResponseMessage
        Dim form As New Dictionary(Of String, String) From {{"action", action}, {"voter_user_name", user}, {"voter_name", name}, {"voter_email_id", email}}
        Return Site.PostAsync(url, New FormUrlEncodedContent(form)).Result
    End Function

    ' adds a voter with a user name new to this run
    Private Shared Function Add(ByRef user As String) As HttpResponseMessage
        ' ByRef hands the generated name back to the caller. Passing a name that was already used
        ' repeats it, which is how the duplicate case is produced. Example: the first 10 hex
        ' digits of a GUID, prefixed with "v".
        If user Is Nothing Then user = "v" & Guid.NewGuid().ToString("N").Substring(0, 10)
        Return Post("add_edit_voters.aspx", "add", user, "Ann Lee", user & "@example.com")
    End Function

    Private Shared Sub AssertRedirect(ByVal response As HttpResponseMessage, ByVal msg As String)
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        Assert.EndsWith("manage_voters.aspx?msg=" & msg, response.Headers.Location.ToString())
    End Sub

    <Fact>
    Sub FormOpens()
        Dim html = Page("add_edit_voters.aspx")
        Assert.Contains("name=""action"" value=""add""", html)
        For Each field In {"voter_user_name", "voter_name", "voter_email_id"}
            Assert.Contains("name=""" & field & """ value=""""", html)
        Next
    End Sub

    <Fact>
    Sub AddedVoterIsListedAndATakenUserNameIsRefused()
        Dim user As String = Nothing
        AssertRedirect(Add(user), "radd")
        ' The second add reuses the same name, so the page answers with the refusal text instead
        ' of a redirect.
        Assert.Contains("User Name is aleady present.please enter another name.", Add(user).Content.ReadAsStringAsync().Result)
        Dim list = Page("manage_voters.aspx?msg=radd")
        Assert.Contains("Voter added", list)
        ' Exactly one match shows that the refused duplicate was not stored as a second row.
        Assert.Single(Regex.Matches(list, ">" & user & "<"))
    End Sub

    Private Shared Function MailsTo(ByVal user As String) As String()
        ' Each stored mail names its recipient in an X-Rcpt-Args line, so the filter keeps only
        ' the mails for this run's user.
        Return Directory.GetFiles(Environment.GetEnvironmentVariable("MAIL_DIR")).Select(AddressOf File.ReadAllText).Where(Function(m) m.Contains("X-Rcpt-Args: <" & user & "@example.com>")).ToArray()
    End Function

    Private Shared Sub Sqlite(ByVal sql As String)
        ' Runs the sqlite3 command-line tool on the site's database file and waits for it to
        ' finish. Its exit code is not checked.
        Process.Start("sqlite3", {Environment.GetEnvironmentVariable("DB_FILE"), sql}).WaitForExit()
    End Sub

    <Fact>
    Sub AddedVoterIsMailedALoginAndAnUnstoredOneIsNot()
        Dim user As String = Nothing
        Add(user)
        Dim mails = MailsTo(user)
        Assert.Single(mails)
        Assert.Contains("Subject: Login Information", mails(0))
        Assert.Contains("User Name : <b>" & user & "</b>", mails(0))
        ' The mailed password must be exactly six word characters.
        Assert.Matches("Password : <b>\w{6}</b>", mails(0))
        ' Clears the name so that Add generates a new user who was never stored.
        user = Nothing
        ' The trigger aborts every insert into voter_master, so the add fails. The page then
        ' answers 200 rather than redirecting, and no mail may follow.
        Sqlite("create trigger refuse before insert on voter_master begin select raise(abort, 'locked'); end")
        Try
            Assert.Equal(HttpStatusCode.OK, Add(user).StatusCode)
        Finally
            ' Runs even when the assert fails, so later tests can still insert voters.
            Sqlite("drop trigger refuse")
        End Try
        Assert.Empty(MailsTo(user))
    End Sub

    <Fact>
    Sub EditedVoterKeepsTheChanges()
        Dim user As String = Nothing
        Add(user)
        ' Takes the voter_id from the list link whose text is this user. If nothing matches, the
        ' id is empty.
        Dim url = "add_edit_voters.aspx?action=edit&voter_id=" & Regex.Match(Page("manage_voters.aspx"), "voter_id=(\d+)"">" & user & "<").Groups(1).Value
        Dim form = Page(url)
        Assert.Contains("name=""action"" value=""edit""", form)
        Assert.Contains("value=""Ann Lee""", form)
        ' The ampersand in the name checks the round trip: it is sent form-encoded and must come
        ' back HTML-escaped as &amp;.
        AssertRedirect(Post(url, "edit", user, "Bo & Ray", "bo@example.com"), "redit")
        form = Page(url)
        Assert.Contains("value=""Bo &amp; Ray""", form)
        Assert.Contains("value=""bo@example.com""", form)
        Assert.Contains("Voter updated", Page("manage_voters.aspx?msg=redit"))
        ' An id with no stored voter makes the page fall back to a blank add form.
        Assert.Contains("name=""action"" value=""add""", Page("add_edit_voters.aspx?action=edit&voter_id=0"))
    End Sub
End Class
