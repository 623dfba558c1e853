Namespace ASP
Partial Public Class caredesk_patientsearch_aspx

    '''<summary>
    '''hdnModule control.
    '''</summary>
    Protected WithEvents hdnModule As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''OptOP control.
    '''</summary>
    Protected WithEvents OptOP As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''OptIP control.
    '''</summary>
    Protected WithEvents OptIP As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''txtSearchPatientID control.
    '''</summary>
    Protected WithEvents txtSearchPatientID As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtSearchMobile control.
    '''</summary>
    Protected WithEvents txtSearchMobile As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtSearchFullName control.
    '''</summary>
    Protected WithEvents txtSearchFullName As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtDoctor control.
    '''</summary>
    Protected WithEvents txtDoctor As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''selOPIPFilter control.
    '''</summary>
    Protected WithEvents selOPIPFilter As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''txtSearchDOB control.
    '''</summary>
    Protected WithEvents txtSearchDOB As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtSearchEmail control.
    '''</summary>
    Protected WithEvents txtSearchEmail As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtSearchNationality control.
    '''</summary>
    Protected WithEvents txtSearchNationality As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtSearchNationalId control.
    '''</summary>
    Protected WithEvents txtSearchNationalId As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtSearchGender control.
    '''</summary>
    Protected WithEvents txtSearchGender As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''chkVisitSearch control.
    '''</summary>
    Protected WithEvents chkVisitSearch As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''lblVisitSearch control.
    '''</summary>
    Protected WithEvents lblVisitSearch As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnSearch control.
    '''</summary>
    Protected WithEvents btnSearch As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnClear control.
    '''</summary>
    Protected WithEvents btnClear As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''hidHeight control.
    '''</summary>
    Protected WithEvents hidHeight As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''UpdatePanel1 control.
    '''</summary>
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''AppSearch control.
    '''</summary>
    Protected WithEvents AppSearch As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divLoadMessage control.
    '''</summary>
    Protected WithEvents divLoadMessage As Global.System.Web.UI.UpdateProgress

    '''<summary>
    '''BLsearch control.
    '''</summary>
    Protected WithEvents BLsearch As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hdnAllDocVisitSearch control.
    '''</summary>
    Protected WithEvents hdnAllDocVisitSearch As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''grdPatients control.
    '''</summary>
    Protected WithEvents grdPatients As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''GrdViewOPVisitSearch control.
    '''</summary>
    Protected WithEvents GrdViewOPVisitSearch As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''GrdViewIPVisitSearch control.
    '''</summary>
    Protected WithEvents GrdViewIPVisitSearch As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''hdnDoCode control.
    '''</summary>
    Protected WithEvents hdnDoCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''UpdatePanel2 control.
    '''</summary>
    Protected WithEvents UpdatePanel2 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''BLgrid control.
    '''</summary>
    Protected WithEvents BLgrid As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
End Namespace
