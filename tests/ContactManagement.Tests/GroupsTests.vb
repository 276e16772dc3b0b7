''' <summary>
''' Tests the contact group dialog through PageClient. An add stores the name upper-cased with the
''' chosen status and rejects a blank name. An edit loads the group chosen in cmbCGConGroup and
''' updates only that row, while its neighbour stays as it was.
''' </summary>
Public Class GroupsTests

    <Fact>
    Public Sub AddingAGroupStoresItUpperCasedAndNeedsAName()
        Dim mark As String = PageClient.Mark()
        Dim page As New PageClient()

        page.Post("btnSaveConGroup", "", "hidGrpEdit", "N", "txtCGConName", mark.ToLower() & " labs", "cmbGroupStatus", "N")
        Assert.Contains("Info: New group added successfully.", page.Messages)
        Assert.Equal("N", PageClient.Sql("SELECT CGC_STATUS FROM CONTACT_GROUPS WHERE CGC_DESC = @p0", mark & " LABS"))

        ' A name of a space, a quote and a space gets the warning, and no group with a blank name
        ' exists afterwards.
        page.Post("btnSaveConGroup", "", "hidGrpEdit", "N", "txtCGConName", " ' ")
        Assert.Equal({"Warning: Please enter contact group name "}, page.Messages)
        Assert.Equal(0L, PageClient.Sql("SELECT COUNT(*) FROM CONTACT_GROUPS WHERE TRIM(CGC_DESC) = ''"))
    End Sub

    <Fact>
    Public Sub EditingAGroupFillsTheDialogAndUpdatesThatGroup()
        Dim mark As String = PageClient.Mark()
        Dim code As Integer = PageClient.AddGroup(mark, "Y")
        Dim neighbour As Integer = PageClient.AddGroup(mark & "B", "Y")
        Dim page As New PageClient()

        ' Picking the group and clicking the edit image fills the dialog, with hidGrpEdit Y and
        ' the code in hdCon_Code.
        page.Post("", "", "cmbCGConGroup", CStr(code), "ImgEditConGroup.x", "4", "ImgEditConGroup.y", "4")
        Assert.Equal({mark, "Y", "Y", CStr(code)}, {"txtCGConName", "cmbGroupStatus", "hidGrpEdit", "hdCon_Code"}.Select(AddressOf page.Value))

        page.Post("btnSaveConGroup", "", "txtCGConName", mark & " renamed", "cmbGroupStatus", "N")
        Assert.Contains("Info: Group updated successfully.", page.Messages)
        Assert.Equal(mark & " RENAMED|N", PageClient.Sql("SELECT CGC_DESC || '|' || CGC_STATUS FROM CONTACT_GROUPS WHERE CGN_CODE = @p0", code))
        Assert.Equal(mark & "B|Y", PageClient.Sql("SELECT CGC_DESC || '|' || CGC_STATUS FROM CONTACT_GROUPS WHERE CGN_CODE = @p0", neighbour))
    End Sub

End Class
