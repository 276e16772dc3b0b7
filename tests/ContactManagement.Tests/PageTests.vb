Public Class PageTests

    <Fact>
    Public Sub OpeningThePageListsTheGroupsFromTheDatabase()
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

End Class
