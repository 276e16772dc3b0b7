' One test takes the CONTACTS table away for a moment, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ContactsTests

    ''' <summary>
    ''' Posts as a click on btnContactSearch, with the button text as its value. Later pairs
    ''' override the values carried over from the last response, so a field set by one search stays
    ''' set until a later call blanks it.
    ''' </summary>
    Private Shared Sub Search(ByVal page As PageClient, ParamArray values() As String)
        page.Post("", "", {"btnContactSearch", "Search[Alt+R]"}.Concat(values).ToArray())
    End Sub

    ''' <summary>
    ''' Joins one contact's stored fields with '|' in CONTACTS column order, so a whole row compares
    ''' as one string; CONCAT_WS skips NULL fields.
    ''' </summary>
    Private Shared Function Contact(ByVal code As Integer) As String
        Return CStr(PageClient.Sql("SELECT CONCAT_WS('|', CGN_CODE, COC_NAME, COC_CONTACTPERSON, COC_PHONE, COC_MOBILE, COC_EMAIL, COC_LOCATION, COC_ADDRESS, COC_ALTCONTACT, COC_STATUS)" &
            " FROM CONTACTS WHERE CON_CODE = @p0", code))
    End Function

    <Fact>
    Public Sub SearchFindsContactsByNameLocationGroupAndStatus()
        Dim mark As String = PageClient.Mark()
        Dim group As Integer = PageClient.AddGroup(mark, "Y")
        Dim other As Integer = PageClient.AddGroup(mark & "B", "Y")
        Dim first As Integer = PageClient.AddContact(group, mark & " ALPHA", mark & "N", "Y")
        Dim second As Integer = PageClient.AddContact(other, mark & " BETA", mark & "S", "Y")
        Dim inactive As Integer = PageClient.AddContact(group, mark & " GAMMA", mark & "N", "N")
        Dim page As New PageClient()

        ' A lower-case name finds both active contacts, while GAMMA, with status N, stays out when
        ' the status select is left at the value the page served.
        Search(page, "txtProviderName", mark.ToLower())
        Assert.Equal({first, second}, page.GridCodes)
        ' The name is blanked; location mark & "s" matches only BETA, stored as mark & "S", and
        ' not ALPHA's mark & "N".
        Search(page, "txtProviderName", "", "txtLocation", mark & "s")
        Assert.Equal({second}, page.GridCodes)
        Search(page, "txtLocation", "", "cmbSerGroup", CStr(group))
        Assert.Equal({first}, page.GridCodes)
        Search(page, "cmbSerGroup", CStr(group), "cmbStatusMainSearch", "N")
        Assert.Equal({inactive}, page.GridCodes)
        Search(page, "cmbSerGroup", "", "cmbStatusMainSearch", "Y", "txtProviderName", mark & " DELTA")
        Assert.Empty(page.GridCodes)
        Assert.Contains("Warning: No contacts found in given criteria", page.Messages)
    End Sub

    <Fact>
    Public Sub ASearchTheDatabaseFailsReportsTheFailure()
        Dim page As New PageClient()
        ' Renaming the table makes the page's query fail; Finally renames it back even if the post
        ' throws, so later tests still find CONTACTS.
        PageClient.Sql("ALTER TABLE CONTACTS RENAME TO CONTACTS_AWAY")
        Try
            Search(page, "txtProviderName", PageClient.Mark())
        Finally
            PageClient.Sql("ALTER TABLE CONTACTS_AWAY RENAME TO CONTACTS")
        End Try
        ' Equal, not Contains: the failure shows this one message only.
        Assert.Equal({"Warning: Failed to search contacts"}, page.Messages)
    End Sub

    <Fact>
    Public Sub PagingAndClearingTheSearch()
        Dim mark As String = PageClient.Mark()
        Dim group As Integer = PageClient.AddGroup(mark, "Y")
        ' The asserts take grid order to be insertion order, 1 to 12.
        Dim codes As List(Of Integer) = Enumerable.Range(1, 12).Select(Function(i) PageClient.AddContact(group, mark & " " & i, "CITY", "Y")).ToList()
        Dim page As New PageClient()

        Search(page, "txtProviderName", mark, "txtLocation", "city")
        ' Twelve rows fill a first page of 10 and leave 2 for page 2.
        Assert.Equal(codes.Take(10), page.GridCodes)
        page.Post("grdContacts", "Page$2")
        Assert.Equal(codes.Skip(10), page.GridCodes)

        page.Post("btnClear", "")
        Assert.Empty(page.GridCodes)
        Assert.Equal("", page.Value("txtProviderName"))
        Assert.Equal("", page.Value("txtLocation"))
    End Sub

    ''' <summary>
    ''' A valid new contact in mixed case, with hidEdit N meaning an add. Tests append their own
    ''' pairs, and Post writes pairs in order, so a later pair for the same name wins.
    ''' </summary>
    Private Shared ReadOnly NewContact As String() = {"hidEdit", "N", "txtName", "city clinic", "txtContactPerson", "dr rao", "txtCGLocation", "north",
        "txtPhone", "0441234567", "txtMobile", "9876543210", "txtEmail", "Desk@Clinic.COM", "txtAddress", "2 main road", "txtAltContacts", "nurse", "cmbStatus", "Y"}

    <Fact>
    Public Sub AddingAContactStoresItUpperCasedAndListsIt()
        Dim mark As String = PageClient.Mark()
        Dim group As Integer = PageClient.AddGroup(mark, "Y")
        Dim page As New PageClient()

        ' Setting txtProviderName to the mark makes the grid after the save list just this
        ' contact.
        page.Post("btnContactsSave", "", NewContact.Concat({"cmbConGrop", CStr(group), "txtName", mark.ToLower() & " clinic", "txtProviderName", mark}).ToArray())

        Assert.Contains("Info: New contacts added successfully.", page.Messages)
        Dim code As Integer = CInt(PageClient.Sql("SELECT CON_CODE FROM CONTACTS WHERE COC_NAME = @p0", mark & " CLINIC"))
        Assert.Equal(group & "|" & mark & " CLINIC|DR RAO|0441234567|9876543210|desk@clinic.com|NORTH|2 MAIN ROAD|NURSE|Y", Contact(code))
        Assert.Equal({code}, page.GridCodes)
    End Sub

    <Fact>
    Public Sub AddingAContactChecksItsFieldsInTheHandlersOrder()
        Dim mark As String = PageClient.Mark()
        Dim group As Integer = PageClient.AddGroup(mark, "Y")
        Dim page As New PageClient()
        ' Each case is a field, a bad value and the warning: a malformed email, mobiles of 9 and
        ' 11 digits, a dashed phone, a one-space name, then required fields left empty.
        Dim cases As String()() = {
            New String() {"txtEmail", "desk@clinic", "Enter a valid email"},
            New String() {"txtMobile", "987654321", "Enter a 10 digit mobile number"},
            New String() {"txtMobile", "98765432101", "Enter a 10 digit mobile number"},
            New String() {"txtPhone", "044-12345", "Enter a valid phone number"},
            New String() {"txtName", " ", "Enter provider name"},
            New String() {"txtContactPerson", "", "Enter contact person"},
            New String() {"txtCGLocation", "", "Enter location"},
            New String() {"txtPhone", "", "Enter phone number"},
            New String() {"txtMobile", "", "Enter mobile"}}

        For Each item As String() In cases
            ' NewContact resets every field to a valid value each time, so only the case's own
            ' pair is bad; txtAltContacts carries the mark so the count below finds any row saved.
            page.Post("btnContactsSave", "", NewContact.Concat({"cmbConGrop", CStr(group), "txtAltContacts", mark, item(0), item(1)}).ToArray())
            Assert.Equal({"Warning: " & item(2)}, page.Messages)
        Next
        Assert.Equal(0L, PageClient.Sql("SELECT COUNT(*) FROM CONTACTS WHERE COC_ALTCONTACT = @p0", mark))
    End Sub

    ''' <summary>Searches the contacts marked so, then clicks the edit image of the one with this code.</summary>
    Private Shared Function OpenForEdit(ByVal mark As String, ByVal code As Integer) As PageClient
        Dim page As New PageClient()
        Search(page, "txtProviderName", mark)
        ' The edit images and GridCodes both follow row order, so the code's index in GridCodes
        ' picks its row's image.
        Dim image As String = Regex.Matches(page.Html, "name=""(grdContacts\$\w+\$imgEdit)""")(page.GridCodes.IndexOf(code)).Groups(1).Value
        ' An image button posts as name.x and name.y click coordinates, not through __EVENTTARGET.
        page.Post("", "", image & ".x", "7", image & ".y", "7")
        Return page
    End Function

    <Fact>
    Public Sub EditingAContactFillsTheDialogAndUpdatesThatContact()
        Dim mark As String = PageClient.Mark()
        Dim group As Integer = PageClient.AddGroup(mark, "Y")
        Dim other As Integer = PageClient.AddGroup(mark & "B", "Y")
        Dim neighbour As Integer = PageClient.AddContact(group, mark & " ONE", "WEST", "Y")
        Dim code As Integer = PageClient.AddContact(group, mark & " TWO", "EAST", "Y")
        Dim page As PageClient = OpenForEdit(mark, code)

        ' The dialog holds AddContact's fixed values, with hidEdit Y and the code in hdCon_Code.
        Assert.Equal({CStr(group), mark & " TWO", "PERSON", "0441234567", "9876543210", "a@b.com", "EAST", "ADDRESS", "ALT", "Y", "Y", CStr(code)},
            {"cmbConGrop", "txtName", "txtContactPerson", "txtPhone", "txtMobile", "txtEmail", "txtCGLocation", "txtAddress", "txtAltContacts", "cmbStatus", "hidEdit", "hdCon_Code"}.Select(AddressOf page.Value))

        page.Post("btnContactsSave", "", "cmbConGrop", CStr(other), "txtName", mark & " three", "cmbStatus", "N")

        Assert.Contains("Info: Contact updated successfully.", page.Messages)
        Assert.Equal(other & "|" & mark & " THREE|PERSON|0441234567|9876543210|a@b.com|EAST|ADDRESS|ALT|N", Contact(code))
        ' The neighbour in the same group is unchanged, so the update touched only the edited
        ' code.
        Assert.Equal(group & "|" & mark & " ONE|PERSON|0441234567|9876543210|a@b.com|WEST|ADDRESS|ALT|Y", Contact(neighbour))
    End Sub

    <Fact>
    Public Sub SavingAContactThatIsGoneReportsTheFailure()
        Dim mark As String = PageClient.Mark()
        Dim code As Integer = PageClient.AddContact(PageClient.AddGroup(mark, "Y"), mark, "EAST", "Y")
        Dim page As PageClient = OpenForEdit(mark, code)
        ' Deleting the row after the dialog opens leaves the update no row to match.
        PageClient.Sql("DELETE FROM CONTACTS WHERE CON_CODE = @p0", code)

        page.Post("btnContactsSave", "")

        Assert.Equal({"Error: Failed to update contacs try again"}, page.Messages)
        ' No row of that name exists afterwards, so the save did not turn into an insert.
        Assert.Equal(0L, PageClient.Sql("SELECT COUNT(*) FROM CONTACTS WHERE COC_NAME = @p0", mark))
    End Sub

    <Fact>
    Public Sub ExportSendsEveryMatchingContactAsAnExcelAttachment()
        Dim mark As String = PageClient.Mark()
        Dim group As Integer = PageClient.AddGroup(mark, "Y")
        ' Two digits keep one name from containing another, as "mark 1" would sit inside "mark
        ' 10", so each Contains check proves its own row; 12 rows also run past the 10-row grid
        ' page.
        Dim names As List(Of String) = Enumerable.Range(1, 12).Select(Function(i) mark & " " & i.ToString("00")).ToList()
        names.ForEach(Sub(name) PageClient.AddContact(group, name, "SOUTH", "Y"))
        Dim page As New PageClient()
        Search(page, "txtProviderName", mark)

        page.Post("btnExportExcel", "")

        Assert.Equal("attachment", page.Response.Content.Headers.ContentDisposition.DispositionType)
        Assert.Equal("ContactsManagementSearchResult.xls", page.Response.Content.Headers.ContentDisposition.FileName)
        Assert.Equal("application/vnd.ms-excel", page.Response.Content.Headers.ContentType.MediaType)
        Assert.All(names, Sub(name) Assert.Contains(name, page.Html))
    End Sub

End Class
