''' <summary>
''' Starts the site and checks that ServerCheck.aspx answers 200 with its fixed OK body and title.
''' </summary>
Public Class ServerCheckTests
    <Fact>
    Public Sub AnswersOK()
        Using site As New Site()
            Dim page = site.Fetch("ServerCheck.aspx")
            Assert.Equal(HttpStatusCode.OK, page.Status)
            Assert.Contains("Server Check Page", page.Body)
            Assert.Matches("<body>\s*OK.\s*</body>", page.Body)
        End Using
    End Sub
End Class
