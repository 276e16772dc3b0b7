Imports System.Data
Imports System.IO
Imports System.Web
Imports Cylaza.Sysatro.CAS
Imports Cylaza.Sysatro.CAS.Core
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Code-behind for the contacts page. It searches contacts into a paged grid, exports the results
''' as an .xls download, and adds or edits contacts and contact groups through two dialogs
''' (login-box1 for contacts, login-box2 for groups). The page reports to the user by sending jQuery
''' snippets through _grenscript.RunScript. Across postbacks it keeps its state only in the posted
''' hidden fields and form controls.
''' </summary>
Public Class FrontDesk_switchboard
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents ScriptManger1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents divLoadMessage As Global.System.Web.UI.UpdateProgress
    ''' <summary>
    ''' Page size posted by the client. ContactsSearch applies it only when Val gives a number above
    ''' 1.
    ''' </summary>
    Protected WithEvents hidHeight As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' "Y" when the contact dialog is editing an existing contact, "N" when it is adding one.
    ''' grdContacts_RowCommand sets it to "Y". Page_Load and btnContactsSave_ServerClick set it to
    ''' "N".
    ''' </summary>
    Protected WithEvents hidEdit As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Same Y/N add-or-edit flag for the group dialog. ImgEditConGroup_Click sets it to "Y".
    ''' Page_Load and btnSaveConGroup_ServerClick reset it to "N".
    ''' </summary>
    Protected WithEvents hidGrpEdit As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Shared by both dialogs. It holds the contact code after a grid edit, or the group code after
    ''' ImgEditConGroup_Click. Each save handler reads it with CInt only on its own edit path.
    ''' </summary>
    Protected WithEvents hdCon_Code As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtProviderName As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtLocation As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents cmbSerGroup As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents cmbStatusMainSearch As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnContactSearch As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnClear As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents PatientSearch As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents grdContacts As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents SearchListDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents cmbConGrop As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtName As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCGLocation As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtContactPerson As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPhone As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtEmail As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtMobile As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtAltContacts As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtAddress As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents cmbStatus As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnContactsSave As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnCloseContacts As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtCGConName As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents cmbGroupStatus As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents cmbCGConGroup As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents ImgEditConGroup As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnViewConGroup As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnSaveConGroup As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnCloseGroups As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents btnExportExcel As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents imgViewSearch As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divdemmy As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ExportGrid As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents frmContactManagemant As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Helper used for every client script and log entry on this page, through RunScript and
    ''' AddToLogFile.
    ''' </summary>
    Dim _grenscript As New GenFunction

    ''' <summary>
    ''' Handles the Click event of the btnSaveConGroup control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    ''' <remarks></remarks>
    Protected Sub btnSaveConGroup_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveConGroup.ServerClick
        Dim objDto As New ContactsGroupDto
        Dim objMgr As New Domain.ContactsManagementBLL
        Dim blnChk As Boolean = False
        ' Apostrophes are stripped before the emptiness test, so a name made only of quotes and
        ' spaces counts as empty. For example, "' '" becomes " ", which trims to length 0. The
        ' dialog is reopened and the save button re-enabled so the user can correct the name.
        If txtCGConName.Value.Replace("'", "").Trim.Length = 0 Then
            _grenscript.RunScript(Me, "ShowError('Warning','Please enter contact group name ');", True)
            _grenscript.RunScript(Me, "$('#login-box2').show();$('#login-box2').css('margin-top','-10%');$('#login-box2').css('margin-left','-19%');", True)
            txtCGConName.Focus()
            _grenscript.RunScript(Me, "$('#btnSaveConGroup').attr('disabled', false);", True)
        Else
            With objDto
                ' The stored name is trimmed, upper-cased and stripped of apostrophes. For
                ' example, " o'neil " is saved as "ONEIL".
                .ContactGroupName = txtCGConName.Value.Trim.ToUpper.Replace("'", "")
                .ContactGroupStatus = cmbGroupStatus.Value
            End With

            Try

                ' On the edit path the group code comes from hdCon_Code. If that field is empty or
                ' not numeric, CInt throws, and the Catch below shows the message as a warning.
                If hidGrpEdit.Value = "Y" Then
                    objDto.ContactGroupId = CInt(hdCon_Code.Value)
                    blnChk = objMgr.ContactsGroupSave(objDto, True)
                    If blnChk Then
                        _grenscript.RunScript(Me, "ShowError('Info','Group updated successfully.');", True)
                        _grenscript.RunScript(Me, "$('#login-box1,#login-box2').hide();", True)
                        _grenscript.RunScript(Me, "$('#btnSaveConGroup').attr('disabled', false);", True)
                    Else
                        _grenscript.RunScript(Me, "ShowError('Error','Failed to update group.Please try again');", True)
                        _grenscript.RunScript(Me, "$('#btnSaveConGroup').attr('disabled', false);", True)
                    End If
                ElseIf hidGrpEdit.Value = "N" Then
                    blnChk = objMgr.ContactsGroupSave(objDto, False)
                    If blnChk Then
                        _grenscript.RunScript(Me, "ShowError('Info','New group added successfully.');", True)
                        _grenscript.RunScript(Me, "$('#btnSaveConGroup').attr('disabled', false);", True)
                    Else
                        _grenscript.RunScript(Me, "ShowError('Error','Failed to add group.Please try again');", True)
                        _grenscript.RunScript(Me, "$('#btnSaveConGroup').attr('disabled', false);", True)
                        txtCGConName.Focus()
                    End If
                End If
                ' Registered after both the success and the failure branches, so every path
                ' through the Try that does not throw asks the browser for a full reload.
                _grenscript.RunScript(Me, "window.location.reload(true);", True)
                objMgr = Nothing
                objDto = Nothing
            Catch ex As Exception
                ' JavaScriptStringEncode escapes quotes and line breaks in the exception text so
                ' it stays inside the single-quoted script literal.
                _grenscript.RunScript(Me, "ShowError('Warning','" & HttpUtility.JavaScriptStringEncode(ex.Message) & "');", True)
            End Try
        End If
        ' Reset after every attempt, including failed validation and exceptions. The next save is
        ' therefore an add unless the edit icon is clicked again.
        hidGrpEdit.Value = "N"

    End Sub

    ''' <summary>
    ''' Determines whether [is email] [the specified email].
    ''' </summary>
    ''' <param name="email">The email.</param>
    ''' <returns></returns>
    Private Function IsEmail(ByVal email As String) As Boolean
        Static re As New System.Text.RegularExpressions.Regex("^([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$")
        Return re.IsMatch(email)
    End Function
    ''' <summary>
    ''' Phones the number valida.
    ''' </summary>
    ''' <param name="Phone">The phone.</param>
    ''' <returns></returns>
    Private Function PhoneNumberValida(ByVal Phone As String) As Boolean
        ' Digits only, of any length, and the empty string matches. "+91 22" fails on the plus
        ' sign and the space. The caller passes only input whose untrimmed value is non-empty.
        Static re As New System.Text.RegularExpressions.Regex("^[0-9]*$")
        Return re.IsMatch(Phone)
    End Function

    ''' <summary>
    ''' Mobiles the number valida.
    ''' </summary>
    ''' <param name="Phone">The phone.</param>
    ''' <returns></returns>
    Private Function MobileNumberValida(ByVal Phone As String) As Boolean
        ' Exactly ten digits. "98765 43210" fails on the space, and "987654321" fails with nine
        ' digits.
        Static re As New System.Text.RegularExpressions.Regex("^[0-9]{10}$")
        Return re.IsMatch(Phone)
    End Function
    ''' <summary>
    ''' Handles the ServerClick event of the btnContactsSave control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    ''' <remarks></remarks>
    Protected Sub btnContactsSave_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnContactsSave.ServerClick

        Dim objContactDto As New ContactsDto
        Dim objManager As New Domain.ContactsManagementBLL

        Dim blnChk As Boolean = False

        ' Format checks run first: email (only when non-empty after trimming), then mobile, then
        ' phone. Each failure reopens the contact dialog, focuses the field, re-enables the save
        ' button and leaves the handler.
        If txtEmail.Value.Trim.Length > 0 Then
            If IsEmail(txtEmail.Value.Trim) = False Then
                _grenscript.RunScript(Me, "ShowError('Warning','Enter a valid email');", True)
                _grenscript.RunScript(Me, "$('#login-box1').show();$('#login-box1').css('margin-top','-16%');$('#login-box1').css('margin-left','-29%');", True)
                txtEmail.Focus()
                _grenscript.RunScript(Me, "$('#btnContactsSave').attr('disabled', false);", True)
                Exit Sub
            End If
        End If

        ' The length test uses the untrimmed value. A mobile of only spaces reaches the validator
        ' as "" and fails the ten-digit rule, so the user sees the ten-digit message rather than
        ' "Enter mobile".
        If txtMobile.Value.Length > 0 Then
            If MobileNumberValida(txtMobile.Value.Trim) = False Then
                _grenscript.RunScript(Me, "ShowError('Warning','Enter a 10 digit mobile number');", True)
                _grenscript.RunScript(Me, "$('#login-box1').show();$('#login-box1').css('margin-top','-16%');$('#login-box1').css('margin-left','-29%');", True)
                txtMobile.Focus()
                _grenscript.RunScript(Me, "$('#btnContactsSave').attr('disabled', false);", True)
                Exit Sub
            End If
        End If
        ' A phone of only spaces trims to "", which matches the digits-only pattern. It therefore
        ' passes here and is caught by the required-field check below as "Enter phone number".
        If txtPhone.Value.Length > 0 Then
            If PhoneNumberValida(txtPhone.Value.Trim) = False Then
                _grenscript.RunScript(Me, "ShowError('Warning','Enter a valid phone number');", True)
                _grenscript.RunScript(Me, "$('#login-box1').show();$('#login-box1').css('margin-top','-16%');$('#login-box1').css('margin-left','-29%');", True)
                txtPhone.Focus()
                _grenscript.RunScript(Me, "$('#btnContactsSave').attr('disabled', false);", True)
                Exit Sub
            End If
        End If
        ' Required fields are checked in a fixed order: name, contact person, location, phone,
        ' mobile. Only the first empty one is reported. Address, email and alternate contact are
        ' optional.
        If txtName.Value.Trim.Length = 0 Then
            _grenscript.RunScript(Me, "ShowError('Warning','Enter provider name');", True)
            _grenscript.RunScript(Me, "$('#login-box1').show();$('#login-box1').css('margin-top','-16%');$('#login-box1').css('margin-left','-29%');", True)
            txtName.Focus()
            _grenscript.RunScript(Me, "$('#btnContactsSave').attr('disabled', false);", True)
            Exit Sub
        ElseIf txtContactPerson.Value.Trim.Length = 0 Then
            _grenscript.RunScript(Me, "ShowError('Warning','Enter contact person');", True)
            _grenscript.RunScript(Me, "$('#login-box1').show();$('#login-box1').css('margin-top','-16%');$('#login-box1').css('margin-left','-29%');", True)
            txtContactPerson.Focus()
            _grenscript.RunScript(Me, "$('#btnContactsSave').attr('disabled', false);", True)
            Exit Sub
        ElseIf txtCGLocation.Value.Trim.Length = 0 Then
            _grenscript.RunScript(Me, "ShowError('Warning','Enter location');", True)
            _grenscript.RunScript(Me, "$('#login-box1').show();$('#login-box1').css('margin-top','-16%');$('#login-box1').css('margin-left','-29%');", True)
            txtCGLocation.Focus()
            _grenscript.RunScript(Me, "$('#btnContactsSave').attr('disabled', false);", True)
            Exit Sub
        ElseIf txtPhone.Value.Trim.Length = 0 Then
            _grenscript.RunScript(Me, "ShowError('Warning','Enter phone number');", True)
            _grenscript.RunScript(Me, "$('#login-box1').show();$('#login-box1').css('margin-top','-16%');$('#login-box1').css('margin-left','-29%');", True)
            txtPhone.Focus()
            _grenscript.RunScript(Me, "$('#btnContactsSave').attr('disabled', false);", True)
            Exit Sub
        ElseIf txtMobile.Value.Trim.Length = 0 Then
            _grenscript.RunScript(Me, "ShowError('Warning','Enter mobile');", True)
            _grenscript.RunScript(Me, "$('#login-box1').show();$('#login-box1').css('margin-top','-16%');$('#login-box1').css('margin-left','-29%');", True)
            txtMobile.Focus()
            _grenscript.RunScript(Me, "$('#btnContactsSave').attr('disabled', false);", True)
            Exit Sub
        End If

        If txtName.Value.Trim.Length = 0 Or txtMobile.Value.Trim.Length = 0 Or txtCGLocation.Value.Trim.Length = 0 Or txtPhone.Value.Trim.Length = 0 Or txtContactPerson.Value.Trim.Length = 0 Then
            _grenscript.RunScript(Me, "ShowError('Warning','Must enter mandatory fields');", True)
            _grenscript.RunScript(Me, "$('#login-box1').show();$('#login-box1').css('margin-top','-16%');$('#login-box1').css('margin-left','-29%');", True)
            txtName.Focus()
            _grenscript.RunScript(Me, "$('#btnContactsSave').attr('disabled', false);", True)
        Else
            With objContactDto
                ' The group code comes from cmbConGrop. FillCombo binds it to active groups and
                ' adds no blank item to it, unlike the search combo.
                .ContactGroupCode = CInt(cmbConGrop.Value.Trim)
                ' Text fields are trimmed, upper-cased and stripped of apostrophes. For example,
                ' "d'souza" is stored as "DSOUZA".
                .ContactName = txtName.Value.Trim.ToUpper.Replace("'", "")
                .ContacatPerson = txtContactPerson.Value.Trim.ToUpper.Replace("'", "")
                .ContactPhone = txtPhone.Value.Trim.ToUpper.Replace("'", "")
                .ContactMobile = txtMobile.Value.Trim.ToUpper.Replace("'", "")
                ' Email is lower-cased, and its apostrophes are doubled instead of removed.
                ' IsEmail rejects apostrophes and empty email skips validation, so every email
                ' that reaches this line is free of them and comes through unchanged apart from
                ' case.
                .ContactEmail = txtEmail.Value.Trim.ToLower.Replace("'", "''")
                .ContactLocation = txtCGLocation.Value.Trim.ToUpper.Replace("'", "")
                .ConatctAddress = txtAddress.Value.Trim.ToUpper.Replace("'", "")
                .ContactAltPerson = txtAltContacts.Value.Trim.ToUpper.Replace("'", "")
                .ContactStatus = cmbStatus.Value.Trim
            End With

            ' Edit path. hdCon_Code holds the contact code written by grdContacts_RowCommand. On
            ' success the grid is refreshed and both dialogs are hidden.
            If hidEdit.Value = "Y" Then
                objContactDto.ContactCode = CInt(hdCon_Code.Value)
                blnChk = objManager.ContactsSave(objContactDto, True)
                If blnChk Then
                    ContactsSearch()
                    _grenscript.RunScript(Me, "ShowError('Info','Contact updated successfully.');", True)
                    _grenscript.RunScript(Me, "$('#login-box1,#login-box2').hide();", True)
                    _grenscript.RunScript(Me, "$('#btnContactsSave').attr('disabled', false);", True)
                Else
                    _grenscript.RunScript(Me, "ShowError('Error','Failed to update contacs try again');", True)
                    _grenscript.RunScript(Me, "$('#btnContactsSave').attr('disabled', false);", True)
                End If
            ElseIf hidEdit.Value = "N" Then
                ' Add path. On success the grid is refreshed, but the dialog is not hidden. If the
                ' flag is neither "Y" nor "N", nothing is saved and no message appears.
                blnChk = objManager.ContactsSave(objContactDto, False)
                If blnChk Then
                    _grenscript.RunScript(Me, "ShowError('Info','New contacts added successfully.');", True)
                    _grenscript.RunScript(Me, "$('#btnContactsSave').attr('disabled', false);", True)
                    ContactsSearch()
                Else
                    _grenscript.RunScript(Me, "ShowError('Error','Failed to add contacs try again');", True)
                    _grenscript.RunScript(Me, "$('#btnContactsSave').attr('disabled', false);", True)
                    txtName.Focus()
                End If
            End If
            objManager = Nothing
            objContactDto = Nothing
        End If
        ' Reset on every path that reaches the end, so a later save adds a contact unless a grid
        ' edit sets the flag again.
        hidEdit.Value = "N"
    End Sub

    ''' <summary>
    ''' Handles the ServerClick event of the btnContactSearch control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    ''' <remarks></remarks>
    Protected Sub btnContactSearch_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnContactSearch.Click
        ' A new search always starts at the first page of results, whatever page was showing
        ' before.
        grdContacts.PageIndex = 0
        ContactsSearch()
    End Sub

    ''' <summary>
    ''' Shows the message.
    ''' </summary>
    ''' <param name="sMessage">The s message.</param>
    ''' <param name="bAutoHide">if set to <c>true</c> [b auto hide].</param>
    Private Sub ShowMessage(ByVal sMessage As String, Optional ByVal bAutoHide As Boolean = True)
        ' An empty message clears and hides divMessage. Otherwise the text is inserted as given
        ' into a single-quoted script literal, so callers pass text that is already valid inside
        ' one.
        Dim script As String
        If sMessage = "" Then
            script = "$('#divMessage').html('').hide();"
        Else
            script = "$('#divMessage').html('" & sMessage & "');" & _
            "$('#divMessage').show();"
            If bAutoHide Then
                ' Auto-hide fades the message out 6000 ms after it is shown.
                script += "$('#divMessage').delay(6000).fadeOut('slow');"
            End If
        End If
        ' RegisterClientScriptBlock ignores a second block with the same type and key. The key
        ' therefore joins the time to the second with Rnd(500), a value in [0,1) that changes on
        ' each call, so two messages in the same second both run.
        ScriptManager.RegisterClientScriptBlock(Page, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") + CStr(Rnd(500)), script, True)
    End Sub

    ''' <summary>
    ''' Contactses the search.
    ''' </summary>
    Private Sub ContactsSearch()
        ' Builds filter clauses that each start with " AND". Every fragment this page passes to
        ' GetContacts, here and in grdContacts_RowCommand, begins with AND.
        Dim sWhere As String = ""
        Dim dt As New DataTable
        Dim objBll As New Domain.ContactsManagementBLL
        Try
            ' Group is an exact match. Name and location are upper-cased substring LIKE matches.
            ' Status is a LIKE match without upper-casing. Apostrophes are doubled so the value
            ' stays inside its SQL literal; for example, provider "O'Brien" becomes LIKE
            ' '%O''BRIEN%'.
            If cmbSerGroup.Value.Trim.Length > 0 Then
                sWhere &= " AND   CONTACTS.CGN_CODE = '" & cmbSerGroup.Value.Trim.Replace("'", "''") & "' "
            End If
            If txtProviderName.Value.Trim.Length > 0 Then
                sWhere &= " AND   CONTACTS.COC_NAME LIKE '%" & txtProviderName.Value.Trim.ToUpper.Replace("'", "''") & "%' "
            End If
            If txtLocation.Value.Trim.Length > 0 Then
                sWhere &= " AND    CONTACTS.COC_LOCATION LIKE '%" & txtLocation.Value.Trim.ToUpper.Replace("'", "''") & "%' "
            End If
            If cmbStatusMainSearch.Value.Trim.Length > 0 Then
                sWhere &= " AND    CONTACTS.COC_STATUS LIKE '%" & cmbStatusMainSearch.Value.Replace("'", "''") & "%' "
            End If

            ' Trim drops the space each clause leaves at its edges. A fragment ending in a bare
            ' AND or OR loses that keyword: "X=1 AND" becomes "X=1". An empty fragment stays
            ' empty.
            sWhere = sWhere.Trim
            If Right(sWhere.ToUpper, 4) = " AND" Then
                sWhere = sWhere.Substring(0, sWhere.Length - 4)
            ElseIf Right(sWhere.ToUpper, 3) = " OR" Then
                sWhere = sWhere.Substring(0, sWhere.Length - 3)
            End If

            dt = Nothing
            dt = objBll.GetContacts(sWhere)
            ' Nothing and an empty table are handled the same way. Both grids are emptied, the
            ' export area is hidden, the search panel is shown, and a warning appears.
            If IsNothing(dt) Then
                grdContacts.DataSource = Nothing
                grdContacts.DataBind()
                ExportGrid.DataSource = Nothing
                ExportGrid.DataBind()
                btnDiv.Visible = False
                _grenscript.RunScript(Me, "$('#PatientSearch').show();$('#ColumnDiv').hide();", True)
                _grenscript.RunScript(Me, "$('#SearchListDiv').hide();", True)
                _grenscript.RunScript(Me, "ShowError('Warning','No contacts found in given criteria');", False)
                Exit Sub
            ElseIf dt.Rows.Count = 0 Then
                grdContacts.DataSource = Nothing
                grdContacts.DataBind()
                ExportGrid.DataSource = Nothing
                ExportGrid.DataBind()
                btnDiv.Visible = False
                _grenscript.RunScript(Me, "$('#PatientSearch').show();$('#ColumnDiv').hide();", True)
                _grenscript.RunScript(Me, "$('#SearchListDiv').hide();", True)
                _grenscript.RunScript(Me, "ShowError('Warning','No contacts found in given criteria');", False)
                Exit Sub
            End If
            ' Val reads the leading number of the posted text. "12.7px" gives 12.7, which CInt
            ' rounds to 13. Values of 0 or 1, and text with no leading number, keep the grid's
            ' current page size.
            If Val(hidHeight.Value) > 1 Then
                grdContacts.PageSize = CInt(Val(hidHeight.Value))
            End If
            ' ExportGrid is bound to the same table as the visible grid.
            grdContacts.DataSource = dt
            grdContacts.DataBind()
            ExportGrid.DataSource = dt
            ExportGrid.DataBind()
            btnDiv.Visible = True
            ' Stays disabled while results are shown. btnClear_ServerClick enables it again.
            btnClear.Disabled = True
            _grenscript.RunScript(Me, "$('#PatientSearch').hide();$('#divdemmy').show();  $('#imgViewSearch').show();", True)
            _grenscript.RunScript(Me, "$('#SearchListDiv').show();", True)
            objBll = Nothing
        Catch ex As Exception
            ' The table is disposed, and the method name, message and requested URL are logged
            ' before the generic warning is shown.
            If dt IsNot Nothing Then dt.Dispose()
            _grenscript.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            _grenscript.RunScript(Me, "ShowError('Warning','Failed to search contacts');", False)

        End Try
    End Sub

    ''' <summary>
    ''' Fills the contact group combos.
    ''' </summary>
    Private Sub FillCombo()
        Dim objManager As New Domain.ContactsManagementBLL
        Dim dtGroups As DataTable
        Dim liSelect As New System.Web.UI.WebControls.ListItem("--Select--", "")
        ' An empty filter loads every group, active or not, for the group-edit combo. The search
        ' and contact-form combos receive only groups with CGC_STATUS 'Y'.
        dtGroups = objManager.GetContactGroups("")
        cmbCGConGroup.DataSource = dtGroups
        cmbCGConGroup.DataTextField = "CGC_DESC"
        cmbCGConGroup.DataValueField = "CGN_CODE"
        cmbCGConGroup.DataBind()

        dtGroups = objManager.GetContactGroups(" WHERE CGC_STATUS='Y'")
        cmbSerGroup.DataSource = dtGroups
        cmbSerGroup.DataTextField = "CGC_DESC"
        cmbSerGroup.DataValueField = "CGN_CODE"
        cmbSerGroup.DataBind()
        ' Only the search combo gets the "--Select--" item. Its empty value makes ContactsSearch
        ' skip the group filter, and btnClear_ServerClick selects it by index 0.
        cmbSerGroup.Items.Insert(0, liSelect)

        cmbConGrop.DataSource = dtGroups
        cmbConGrop.DataTextField = "CGC_DESC"
        cmbConGrop.DataValueField = "CGN_CODE"
        cmbConGrop.DataBind()
        ' Disposed only after all three combos are bound, because cmbSerGroup and cmbConGrop share
        ' the second table.
        dtGroups.Dispose()
    End Sub

    ''' <summary>
    ''' Handles the Load event of the Page control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' First request only: the flags start at "N" and the combos are filled. Postbacks rely on
        ' the posted values of these controls.
        If Not IsPostBack Then
            txtProviderName.Focus()
            _grenscript.RunScript(Me, "$('#imgViewSearch').hide();", True)
            hidEdit.Value = "N"
            hidGrpEdit.Value = "N"
            FillCombo()
        End If

    End Sub

    ''' <summary>
    ''' Handles the PageIndexChanging event of the grdContacts control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Web.UI.WebControls.GridViewPageEventArgs" /> instance containing the event data.</param>
    ''' <remarks></remarks>
    Protected Sub grdContacts_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdContacts.PageIndexChanging
        ' The grid is not rebound on its own, so the search runs again for the new page. Filters
        ' come from the fields as currently posted, so filters edited without pressing search are
        ' applied when paging.
        grdContacts.PageIndex = e.NewPageIndex
        ContactsSearch()
    End Sub

    ''' <summary>
    ''' Handles the btnExportExcel control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    ''' <remarks></remarks>
    Protected Sub btnExportExcel_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExportExcel.ServerClick
        Try

            ' The buffer is cleared and headers are set so the browser saves the response as an
            ' .xls attachment. The body is the grid's HTML markup.
            Response.Clear()
            Response.Buffer = True
            Response.AddHeader("content-disposition", "attachment;filename=ContactsManagementSearchResult.xls")
            Response.Charset = ""
            Response.ContentType = "application/vnd.ms-excel"

            Dim sw As StringWriter = New StringWriter()
            Dim hw As HtmlTextWriter = New HtmlTextWriter(sw)

            ' Paging is turned off, then the search runs again, so every matching row is bound and
            ' rendered instead of one page.
            grdContacts.AllowPaging = False

            ContactsSearch()

            ' Rendering the grid outside the form depends on the empty VerifyRenderingInServerForm
            ' override below. Response.End then stops the page from writing its normal output
            ' after the file.
            grdContacts.RenderControl(hw)
            Response.Output.Write(sw.ToString())
            Response.Flush()
            Response.End()

        Catch ex As Exception
            _grenscript.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the ServerClick event of the btnClear control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    ''' <remarks></remarks>
    Protected Sub btnClear_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClear.ServerClick
        ' Hides the results, unbinds both grids and resets the filters. Index 0 of cmbSerGroup is
        ' the "--Select--" item, and index 0 of the status combo is whatever the markup lists
        ' first.
        _grenscript.RunScript(Me, "$('#SearchListDiv').hide();$('#divdemmy').hide();", True)
        grdContacts.DataSource = Nothing
        grdContacts.DataBind()
        ExportGrid.DataSource = Nothing
        ExportGrid.DataBind()

        cmbSerGroup.SelectedIndex = 0
        txtProviderName.Value = ""
        txtLocation.Value = ""

        cmbSerGroup.SelectedIndex = 0
        cmbStatusMainSearch.SelectedIndex = 0
        txtProviderName.Focus()
        ' Re-enables the clear button that ContactsSearch disables after showing results.
        btnClear.Disabled = False

        _grenscript.RunScript(Me, " $('#DivPatInfo').fadeOut(1000);", False)
    End Sub

    ''' <summary>
    ''' Allows the grid to be rendered outside the server form for the export.
    ''' </summary>
    ''' <param name="control">The control.</param>
    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As System.Web.UI.Control)

    End Sub

    ''' <summary>
    ''' Handles the RowCommand event of the grdContacts control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Web.UI.WebControls.GridViewCommandEventArgs" /> instance containing the event data.</param>
    ''' <remarks></remarks>
    Protected Sub grdContacts_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grdContacts.RowCommand
        Dim hid1 As HiddenField
        Dim sWhere As String = ""
        Dim dt As New DataTable
        Dim objMngr As New Domain.ContactsManagementBLL
        ' CommandArgument is the row index within the current page, and it indexes that page's
        ' Rows. The contact code is read from the row's hidcno field. Val turns it into a number,
        ' so "12" gives "AND CONTACTS.CON_CODE=12" and non-numeric text gives 0.
        If e.CommandName = "Edit1" Then
            Dim index1 As Integer = Convert.ToInt32(e.CommandArgument)
            Dim row As GridViewRow = DirectCast(sender.Rows(index1), GridViewRow)
            hid1 = DirectCast(row.FindControl("hidcno"), HiddenField)
            sWhere = "AND CONTACTS.CON_CODE=" & Val(hid1.Value.Trim).ToString() & ""

            Try
                dt = objMngr.GetContacts(sWhere)
                ' The form is cleared before filling, so fields from a previously edited contact
                ' do not carry over.
                clear()
                With dt
                    hdCon_Code.Value = hid1.Value.Trim
                    ' Columns are read by position, so the GetContacts result must keep this
                    ' order: 1 group code, 2 name, 3 person, 4 phone, 5 mobile, 6 email, 7
                    ' location, 8 address, 9 alternate contact, 10 status. DBNull becomes "". An
                    ' empty result makes Rows(0) throw, which the Catch reports as "Failed to load
                    ' the contact".
                    If .Rows(0).Item(1) Is DBNull.Value Then
                        cmbConGrop.Value = ""
                    Else
                        cmbConGrop.Value = CStr(.Rows(0).Item(1))
                    End If
                    If .Rows(0).Item(2) Is DBNull.Value Then
                        txtName.Value = ""
                    Else
                        txtName.Value = CType(.Rows(0).Item(2), String)
                    End If

                    If .Rows(0).Item(3) Is DBNull.Value Then
                        txtContactPerson.Value = ""
                    Else
                        txtContactPerson.Value = CType(.Rows(0).Item(3), String)
                    End If
                    If .Rows(0).Item(4) Is DBNull.Value Then
                        txtPhone.Value = ""
                    Else
                        txtPhone.Value = CType(.Rows(0).Item(4), String)
                    End If
                    If .Rows(0).Item(5) Is DBNull.Value Then
                        txtMobile.Value = ""
                    Else
                        txtMobile.Value = CType(.Rows(0).Item(5), String)
                    End If
                    If .Rows(0).Item(6) Is DBNull.Value Then
                        txtEmail.Value = ""
                    Else
                        txtEmail.Value = CType(.Rows(0).Item(6), String)
                    End If

                    If .Rows(0).Item(7) Is DBNull.Value Then
                        txtCGLocation.Value = ""
                    Else
                        txtCGLocation.Value = CType(.Rows(0).Item(7), String)
                    End If
                    If .Rows(0).Item(8) Is DBNull.Value Then
                        txtAddress.Value = ""
                    Else
                        txtAddress.Value = CType(.Rows(0).Item(8), String)
                    End If
                    If .Rows(0).Item(9) Is DBNull.Value Then
                        txtAltContacts.Value = ""
                    Else
                        txtAltContacts.Value = CType(.Rows(0).Item(9), String)
                    End If

                    If .Rows(0).Item(10) Is DBNull.Value Then
                        cmbStatus.Value = ""
                    Else
                        cmbStatus.Value = CType(.Rows(0).Item(10), String)
                    End If
                End With
                ' Marks the contact dialog as editing, so btnContactsSave_ServerClick takes the
                ' update path with the code stored in hdCon_Code.
                hidEdit.Value = "Y"
                _grenscript.RunScript(Me, "$('#PatientSearch').hide();", True)

                ' Clicking #addGrp on the client opens the contact dialog, now filled with this
                ' contact.
                _grenscript.RunScript(Me, "$('#addGrp').click();", True)
            Catch ex As Exception
                If dt IsNot Nothing Then dt.Dispose()
                _grenscript.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
                _grenscript.RunScript(Me, "ShowError('Warning','Failed to load the contact');", False)
            Finally

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Handles the Click event of the ImgEditConGroup control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    ''' <remarks></remarks>
    Protected Sub ImgEditConGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ImgEditConGroup.Click
        ' Opens the group dialog, switches the row highlight, and turns the view button into a
        ' disabled Search button while showing the save button.
        _grenscript.RunScript(Me, "$('#divdialogoverlay').show();$('#login-box2').show();$('#login-box2').css({'margin-top': '-10%','margin-left': '-19%'});", True)
        _grenscript.RunScript(Me, "$('#trGrp3').addClass('trGroups');$('#trGrp1').removeClass('trGroups');$('#trGrp2').removeClass('trGroups');", True)
        _grenscript.RunScript(Me, "$('#btnViewConGroup').prop('value', 'Search');$('#btnViewConGroup').prop('disabled', true);$('#btnSaveConGroup').show();", True)

        Dim sWhere As String = ""
        Dim dt As DataTable
        Dim objMngr As New Domain.ContactsManagementBLL
        ' With a group selected, only that group is loaded. With none selected the filter is
        ' empty, so the first of all groups fills the name and status, and hdCon_Code is set to
        ' the empty selection.
        If cmbCGConGroup.Value.Trim.Length > 0 Then
            sWhere &= " WHERE CGN_CODE = '" & cmbCGConGroup.Value.Trim.Replace("'", "''") & "' "
        End If
        dt = objMngr.GetContactGroups(sWhere)
        If Not IsNothing(dt) Then
            If dt.Rows.Count > 0 Then
                txtCGConName.Value = CStr(dt.Rows(0).Item("CGC_DESC"))
                cmbGroupStatus.Value = CStr(dt.Rows(0).Item("CGC_STATUS"))
                hdCon_Code.Value = cmbCGConGroup.Value.Trim
            End If
        End If
        ' Set whether or not a group was found, so the next group save takes the update path with
        ' whatever hdCon_Code holds.
        hidGrpEdit.Value = "Y"
    End Sub

    ''' <summary>
    ''' Clear functionality
    ''' </summary>
    Private Sub clear()

        ' Resets only the contact dialog fields. A SelectedIndex of -1 leaves no status chosen.
        ' hdCon_Code and hidEdit are left for the caller to set.
        cmbConGrop.Value = ""
        txtName.Value = ""
        txtContactPerson.Value = ""
        txtPhone.Value = ""
        txtMobile.Value = ""
        txtEmail.Value = ""
        txtCGLocation.Value = ""
        txtAddress.Value = ""
        txtAltContacts.Value = ""
        cmbStatus.SelectedIndex = -1
    End Sub

End Class
