' Runs against the site and database that "./run.sh test" starts, as a browser would use the page.
Public Class PageTests

    Const Url As String = "http://127.0.0.1:8406/add.aspx"
    Shared ReadOnly WebConfig As String = IO.Path.Combine(AppContext.BaseDirectory, "../../../../src/web.config")
    ''' <summary>
    ''' Reads the connection string named Database from the site's own web.config, found four
    ''' folders above the test output folder, so the tests use the same database as the site.
    ''' </summary>
    Shared ReadOnly ConnectionString As String = XDocument.Load(WebConfig).Descendants("add").First(Function(a) a.@name = "Database").@connectionString

    Shared Function Sql(query As String, ParamArray values() As Object) As Object
        Using conn As New MySqlConnection(ConnectionString)
            conn.Open()
            Dim cmd As New MySqlCommand(query, conn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            ' ExecuteScalar gives the first column of the first row, and Nothing for a statement
            ' with no result set, such as a DELETE.
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Shared Function AddScript(name As String, type As String, body As String) As Integer
        ' Both statements run in one batch on one connection, so LAST_INSERT_ID returns the ID of
        ' this insert.
        Return CInt(Sql("INSERT INTO PowerShellScripts (ScriptName, ScriptDescription, ScriptType, Script) VALUES (@p0, 'test', @p1, @p2); SELECT LAST_INSERT_ID()", name, type, body))
    End Function

    Shared Function NewBrowser() As HttpClient
        ' Redirects are not followed, so tests can read the Location header of the redirect
        ' itself.
        Return New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})
    End Function

    ' Opens the page, then posts it back with its hidden fields and the given form values.
    Shared Function PostBack(browser As HttpClient, target As String, scripts As Object, Optional name As String = "", Optional description As String = "") As HttpResponseMessage
        Dim page = browser.GetStringAsync(Url).Result
        ' Collects the double-underscore hidden fields, such as __VIEWSTATE, from the page just
        ' fetched, so the post carries back the state that page sent out.
        Dim form = Regex.Matches(page, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""").ToDictionary(Function(m) m.Groups(1).Value, Function(m) m.Groups(2).Value)
        ' __EVENTTARGET names the control whose postback event ASP.NET raises: "Scripts" for a
        ' change of choice, "SaveButton" or "CancelButton" for a click.
        form("__EVENTTARGET") = target
        form("Scripts") = scripts.ToString()
        form("ScriptName") = name
        form("ScriptDescription") = description
        ' The same client posts, so the session cookie from the GET is sent along.
        Return browser.PostAsync(Url, New FormUrlEncodedContent(form)).Result
    End Function

    <Fact>
    Sub OpeningListsResetAndValidationScriptsSortedWithBlankSelected()
        ' The GUID makes the names unique, so the assertion and the cleanup touch only this test's
        ' rows.
        Dim tag = Guid.NewGuid().ToString()
        Dim ids = {AddScript("reset " & tag, "Password Reset", ""), AddScript("discovery " & tag, "Account Discovery", ""), AddScript("validation " & tag, "Password Validation", "")}
        Try
            Dim page = NewBrowser().GetStringAsync(Url).Result
            ' Each option becomes its text, with "*" in front when it is selected; the discovery
            ' script must be absent, and ordinal order puts "SSH" before lowercase "reset".
            Dim items = Regex.Matches(page, "<option (selected=""selected"" )?value=""[^""]*""[^>]*>([^<]*)<").Select(Function(m) If(m.Groups(1).Success, "*", "") & m.Groups(2).Value)
            Assert.Equal({"*-- Create Blank Script --", "SSH Template - Remote Commands", "SSH Template - Remote Shell", "reset " & tag, "validation " & tag}, items)
        Finally
            ' Runs even when the assertion fails, so the rows never outlive the test.
            Sql("DELETE FROM PowerShellScripts WHERE ScriptID IN (@p0, @p1, @p2)", ids(0), ids(1), ids(2))
        End Try
    End Sub

    <Fact>
    Sub UserWithoutRoleIsRedirected()
        ' Removing every holder of the role leaves the signed-in user without it.
        Sql("DELETE FROM SecurityAdminRoles WHERE RoleName = 'PS PowerShell Scripts'")
        Try
            Dim response = NewBrowser().GetAsync(Url).Result
            Assert.Equal("/error/nonsecurityadmin.aspx", response.Headers.Location.ToString())
            Assert.DoesNotContain("<option", response.Content.ReadAsStringAsync().Result)
        Finally
            ' Grants the role back to 'admin', which the other tests need.
            Sql("INSERT INTO SecurityAdminRoles VALUES ('admin', 'PS PowerShell Scripts')")
        End Try
    End Sub

    <Fact>
    Sub PassiveNodeDisablesSave()
        Dim original = IO.File.ReadAllText(WebConfig)
        ' The replacement only matches the exact text "PassiveNode" value="false"; with other
        ' spacing or quoting, the file is written unchanged.
        IO.File.WriteAllText(WebConfig, original.Replace("""PassiveNode"" value=""false""", """PassiveNode"" value=""true"""))
        Try
            ' PassiveNode is read into the session only when it has no user, so the check needs
            ' new sessions, which PageOnceRestarted opens with a fresh client on each try.
            Assert.Matches("<a id=""SaveButton"" class=""aspNetDisabled stLink2_Disabled"">", PageOnceRestarted(True))
        Finally
            IO.File.WriteAllText(WebConfig, original)
            ' Waits until pages are no longer passive, so later tests don't run into the restart.
            PageOnceRestarted(False)
        End Try
    End Sub

    ' The site restarts when web.config changes, and Mono can leave a request that arrives during
    ' the restart unanswered; waits until new sessions see the passive setting.
    Shared Function PageOnceRestarted(passive As Boolean) As String
        Dim page = ""
        ' Up to 50 tries with 200 ms pauses; when the condition is never met, the last page is
        ' returned and the caller's assertion fails on it.
        For tries = 1 To 50
            Try
                Dim browser = NewBrowser()
                ' A request left unanswered during the restart fails after 3 seconds as an
                ' AggregateException from Result, which the empty Catch swallows before the next
                ' try.
                browser.Timeout = TimeSpan.FromSeconds(3)
                page = browser.GetStringAsync(Url).Result
                If page.Contains("stLink2_Disabled") = passive Then Exit For
            Catch ex As AggregateException
            End Try
            Threading.Thread.Sleep(200)
        Next
        Return page
    End Function

    <Fact>
    Sub ChoosingScriptShowsItsAlert()
        Dim id = AddScript("Reset Linux Password", "Password Reset", "")
        Try
            Dim browser = NewBrowser()
            ' Both posts use one client and so one session; the second post changes the choice
            ' that the first one made.
            Dim page = PostBack(browser, "Scripts", id).Content.ReadAsStringAsync().Result
            Assert.Contains("id=""ChilkatAlert""", page)
            Assert.DoesNotContain("id=""TemplateAlert""", page)
            page = PostBack(browser, "Scripts", -1).Content.ReadAsStringAsync().Result
            Assert.Contains("id=""TemplateAlert""", page)
            Assert.DoesNotContain("id=""ChilkatAlert""", page)
        Finally
            Sql("DELETE FROM PowerShellScripts WHERE ScriptID = @p0", id)
        End Try
    End Sub

    <Fact>
    Sub SaveStoresResetScriptWithCopiedBody()
        Dim tag = Guid.NewGuid().ToString()
        Dim id = AddScript("source " & tag, "Password Validation", "Write-Output " & tag)
        Try
            ' A stored validation script, SSHTemplates entry -2 and 0 are each paired with the
            ' body its copy must get, and every copy must be stored as Password Reset.
            Dim sources = {id, -2, 0}
            Dim bodies = {"Write-Output " & tag, Sql("SELECT Script FROM SSHTemplates WHERE TemplateID = -2"), ""}
            For i As Integer = 0 To 2
                ' Each save gets its own client, and the index in the name keeps the three copies
                ' apart.
                Dim response = PostBack(NewBrowser(), "SaveButton", sources(i), "copy " & i & tag, "description")
                Assert.Equal("/default.aspx", response.Headers.Location.ToString())
                Assert.Equal(bodies(i), Sql("SELECT Script FROM PowerShellScripts WHERE ScriptName = @p0 AND ScriptType = 'Password Reset'", "copy " & i & tag))
            Next
        Finally
            ' Every name made here ends with the tag, so this removes the source and all copies.
            Sql("DELETE FROM PowerShellScripts WHERE ScriptName LIKE @p0", "%" & tag)
        End Try
    End Sub

    <Fact>
    Sub CancelStoresNothing()
        Dim count = Sql("SELECT COUNT(*) FROM PowerShellScripts")
        ' Posts choice 0 with an empty name and description, then checks the redirect and that the
        ' row count is unchanged.
        Dim response = PostBack(NewBrowser(), "CancelButton", 0)
        Assert.Equal("/default.aspx", response.Headers.Location.ToString())
        Assert.Equal(count, Sql("SELECT COUNT(*) FROM PowerShellScripts"))
    End Sub

End Class
