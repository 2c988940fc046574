''' <summary>
''' Runs Status.aspx on copies of the site whose web.config was edited through Site, and reads
''' labels back from the markup with Label. Each edit is a find and replacement pair, so find text
''' missing from web.config leaves the file unchanged.
''' </summary>
Public Class StatusTests
    ''' <summary>The text of the label with this id on the page.</summary>
    Private Shared Function Label(page As String, id As String) As String
        ' The lazy match stops at the first closing span, and with no match the group value is an
        ' empty string.
        Return Regex.Match(page, $"<span id=""{id}"">(.*?)</span>").Groups(1).Value
    End Function

    <Fact>
    Public Sub ShowsSettingsAndActivationRow()
        ' Replacing the closing connectionStrings tag inserts the Orders source just before it.
        Using site As New Site("value=""admin@localhost""", "value=""ops@example.com; dba@example.com""",
                               "</connectionStrings>", "<add name=""Orders"" providerName=""Mono.Data.Sqlite"" connectionString=""Data Source=orders.db"" /></connectionStrings>")
            Dim page = site.Fetch("Status.aspx")
            Assert.Equal(HttpStatusCode.OK, page.Status)
            ' Parse throws on markup that is not well-formed, which fails the test.
            Xml.Linq.XDocument.Parse(page.Body)
            Assert.Equal("127.0.0.1, ::1", Label(page.Body, "lblAllowedStatusHosts"))
            Assert.Contains("Activate Server:", page.Body)
            Assert.Contains("<a href=""http://127.0.0.1/activate"">", Label(page.Body, "lblActivationLink"))
            Assert.DoesNotContain("Registered Name:", page.Body)
            Assert.DoesNotContain("Other Enterprise Servers in Farm", page.Body)
            Assert.Equal("127.0.0.1 : 25", Label(page.Body, "lblSmtpServerAndPort"))
            Assert.Equal("server@localhost", Label(page.Body, "lblSmtpFrom"))
            ' The semicolon and space both split the setting, so the two addresses are rejoined
            ' with a comma and a space.
            Assert.Equal("ops@example.com, dba@example.com", Label(page.Body, "lblSmtpTo"))
            Assert.Equal("No", Label(page.Body, "lblSmtpAuth"))
            Assert.Contains("<td>Main</td>", page.Body)
            Assert.Contains("<td>Data Source=127.0.0.1;Initial Catalog=Main;Integrated Security=True</td>", page.Body)
            Assert.Contains("<td>Orders</td></tr><tr><td class=""LeftColumn"">Provider:</td><td>Mono.Data.Sqlite</td>", page.Body)
            Assert.Contains("<td>Data Source=orders.db</td>", page.Body)
            ' Sources whose names machine.config also lists are left out.
            Assert.DoesNotContain("LocalSqlServer", page.Body)
            ' AdmittedClientMacs returns no addresses, so both counts are 0.
            Assert.Equal("0", Label(page.Body, "lblConnectedClients"))
            Assert.Equal("0", Label(page.Body, "lblUniqueMacs"))
        End Using
    End Sub

    <Fact>
    Public Sub RefusesHostNotListed()
        Using site As New Site("127.0.0.1, ::1", "192.0.2.1")
            Dim page = site.Fetch("Status.aspx")
            Assert.Equal(HttpStatusCode.Forbidden, page.Status)
            Assert.DoesNotContain("SMTP", page.Body)
        End Using
    End Sub

    <Fact>
    Public Sub ListsOtherServersOfTheFarm()
        Using site As New Site("key=""OtherServers"" value=""""", "key=""OtherServers"" value=""farm1.example.com, farm2.example.com""")
            Dim page = site.Fetch("Status.aspx").Body
            Assert.Contains("Other Enterprise Servers in Farm", page)
            Assert.Contains("farm1.example.com<br />farm2.example.com<br />", page)
        End Using
    End Sub
End Class
