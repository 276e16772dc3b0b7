Namespace ASP
Partial Public Class frontdesk_contactmanagement_aspx

    Protected WithEvents ScriptManger1 As Global.System.Web.UI.ScriptManager

    Protected WithEvents divLoadMessage As Global.System.Web.UI.UpdateProgress

    Protected WithEvents hidHeight As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    Protected WithEvents hidEdit As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    Protected WithEvents hidGrpEdit As Global.System.Web.UI.HtmlControls.HtmlInputHidden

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
End Class
End Namespace
