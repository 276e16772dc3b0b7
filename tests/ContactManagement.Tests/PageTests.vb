''' <summary>
''' Checks what a plain GET of the page serves. cmbSerGroup and cmbConGrop list only active groups,
''' with cmbSerGroup starting at --Select--, while cmbCGConGroup lists inactive ones too. Both
''' dialog boxes are present.
''' </summary>
Public Class PageTests

    <Fact>
    Public Sub OpeningThePageListsTheGroupsFromTheDatabase()
        ' Two marks give each group a unique name, so the checks see only this test's rows.
        Dim active As String = PageClient.Mark()
        Dim inactive As String = PageClient.Mark()
        PageClient.AddGroup(active, "Y")
        PageClient.AddGroup(inactive, "N")

        Dim page As New PageClient()

        Assert.Equal("--Select--", page.Options("cmbSerGroup")(0))
        Assert.Contains(active, page.Options("cmbSerGroup"))
        Assert.DoesNotContain(inactive, page.Options("cmbSerGroup"))
        Assert.Contains(active, page.Options("cmbConGrop"))
        Assert.DoesNotContain(inactive, page.Options("cmbConGrop"))
        Assert.Contains(active, page.Options("cmbCGConGroup"))
        Assert.Contains(inactive, page.Options("cmbCGConGroup"))
    End Sub

    <Fact>
    Public Sub ThePageServesTheScriptsStylesAndImageItsDialogsUse()
        Dim page As New PageClient()
        Assert.Contains("id=""login-box1""", page.Html)
        Assert.Contains("id=""login-box2""", page.Html)
        Using client As New HttpClient()
            ' Each link must appear in the page and, resolved against the page URL, answer 200, so
            ' "../" paths reach outside the FrontDesk folder.
            For Each link As String In {"../resources/JQuery/jquery-1.11.3.min.js", "js/Common/common.js", "js/ContactManagement.js", "../Theme/Patient_Management.css", "../img/Edit.png"}
                Assert.Contains(link, page.Html)
                Assert.Equal(HttpStatusCode.OK, client.GetAsync(New Uri(New Uri(PageClient.PageUrl), link)).Result.StatusCode)
            Next
        End Using
    End Sub

End Class
