Imports System.Data
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Partial Class CareDesk_PatientSearch
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
#Region "Variable declarations"
    ''' <summary>
    ''' Shared helper for Page_Load and the button handlers. SearchPatient and
    ''' SearchPatientVisitAdmitWise each declare a local _genFun that shadows this field, so inside
    ''' those two methods the calls go to a fresh local instance.
    ''' </summary>
    Dim _genFun As New GenFunction
    ''' <summary>
    ''' Set on every request by GetUserRights from whether the user's menu data has an
    ''' EMERGENCYVISIT row. It keeps its initial False when that menu data comes back with no rows.
    ''' </summary>
    Dim _ShowEmergencyBTN As Boolean = False
#End Region

#Region "Page Load"
    ''' <summary>
    ''' Page load event of Search Patient
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Len returns 0 for both Nothing and an empty string, so a missing or blank user code
        ' redirects to the error form. The one-argument Response.Redirect also ends the response,
        ' so code below never runs without a user code.
        If Len(Session("UserCode")) <= 0 Then
            Response.Redirect("../ErrorForm.aspx?Message=Session Expired.")
        End If

        ' Runs before the IsPostBack check, so the visit-search checkbox display and
        ' hdnAllDocVisitSearch are reapplied from the menu rights on every request, postbacks
        ' included.
        GetUserRights()

        If Not IsPostBack Then
            ' The DModule=GS query value switches the page into the mode with the OP/IP choice.
            ' SearchPatient later reads OptOP/OptIP only in this mode, and both button handlers
            ' re-hide the images after each postback.
            If Request("DModule") = "GS" Then
                RunScript("$('#DivOPIP').show();$('#imgApp').hide();$('#lblModuleTitle').html('DIALYSIS');", True)
            End If

            Dim genFun As New GenFunction
            genFun.CheckSession()

            Dim objDocBLL As New DoctorBLL
            Dim objDoc As New DoctorBLL
            Dim objAppBLL As New AppointmentBLL
            Dim objScheBLL As New ScheduleBLL
            Dim dtDoctor As New DataTable
            Dim dtWait As New DataTable
            Dim objSpecBLL As New SpecialityBLL
            Dim objCriteria As New Criteria
            Dim dtDr As New DataTable
            Dim objSalBLL As New SalutationBLL

            ' These lookups need the master page to hold controls with these ids. A missing id
            ' gives Nothing, and setting Visible on it throws before the Try block below.
            Dim uMaster As HtmlGenericControl = CType(Master.FindControl("lblDocName"), HtmlGenericControl)
            uMaster.Visible = False

            Dim divSpacer As HtmlGenericControl = CType(Master.FindControl("divspacer"), HtmlGenericControl)
            divSpacer.Visible = False

            Dim divDocSel As HtmlGenericControl = CType(Master.FindControl("divDocSel"), HtmlGenericControl)
            divDocSel.Visible = False

            ' Sends the user's doctors (for this HoCode) to the browser as a JavaScript array
            ' named UserDoctors. For example, one row with DoCode "D01" and DocName "A" becomes
            ' [{"DoCode":"D01","DocName":"A"}]. The script is not wrapped in a ready handler, so
            ' it runs where the block is emitted.
            dtDr = objDoc.GetUserWiseDoctors(Session("UserCode"), "", Session("HoCode"))
            RunScript("var UserDoctors = " & New Script.Serialization.JavaScriptSerializer().Serialize(dtDr.Rows.Cast(Of DataRow).Select(Function(r) New With {.DoCode = r("DoCode"), .DocName = r("DocName")})) & ";")

            Try
                ' SearchBy and SearchValue in the query string prefill one box and run a search at
                ' once. SearchBy is lower-cased and trimmed first, so " Mobile " selects
                ' txtSearchMobile. SearchValue is stored upper-cased. An unrecognised SearchBy
                ' only moves focus and still calls SearchPatient with whatever the boxes hold. A
                ' missing SearchValue makes ToUpper throw, which the Catch turns into a logged
                ' redirect.
                If Request("SearchBy") <> "" Then
                    Dim sSearchfield As String = Request("SearchBy").ToString.ToLower.Trim
                    If sSearchfield = "patient id" Then
                        txtSearchPatientID.Focus()
                        txtSearchPatientID.Value = Request("SearchValue").ToUpper
                    ElseIf sSearchfield = "mobile" Then
                        txtSearchMobile.Focus()
                        txtSearchMobile.Value = Request("SearchValue").ToUpper
                    ElseIf sSearchfield = "patient name" Then
                        txtSearchFullName.Focus()
                        txtSearchFullName.Value = Request("SearchValue").ToUpper
                    ElseIf sSearchfield = "dob" Then
                        txtSearchDOB.Focus()
                        txtSearchDOB.Value = Request("SearchValue").ToUpper
                    ElseIf sSearchfield = "email" Then
                        txtSearchEmail.Focus()
                        txtSearchEmail.Value = Request("SearchValue").ToUpper
                    ElseIf sSearchfield = "nationality" Then
                        txtSearchNationality.Focus()
                        txtSearchNationality.Value = Request("SearchValue").ToUpper
                    ElseIf sSearchfield = "national id" Then
                        txtSearchNationalId.Focus()
                        txtSearchNationalId.Value = Request("SearchValue").ToUpper
                    ElseIf sSearchfield = "gender" Then
                        txtSearchGender.Focus()
                        txtSearchGender.Value = Request("SearchValue").ToUpper
                    Else
                        txtSearchPatientID.Focus()
                    End If
                    ' Clears any leftover message before the search posts its own result scripts.
                    ShowMessage("")
                    SearchPatient()
                Else
                    txtSearchPatientID.Focus()
                End If
                ' Reached only when nothing above threw; an exception skips it and redirects
                ' instead.
                AppSearch.Visible = True
            Catch ex As Exception
                ' Logs the method name (Page_Load), the message and the raw URL before leaving for
                ' the error form.
                _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
                Response.Redirect("../ErrorForm.aspx?Message=Failed to Load Search Appointment Details.")
            Finally
                dtDoctor.Dispose()
                dtWait.Dispose()
            End Try
        End If
    End Sub
#End Region

#Region "Get User Rights"
    Private Sub GetUserRights()

        Dim objMenuBLL As New MenuBLL
        Dim dt As New DataTable
        Dim gen As New GenFunction

        ' Reads the user's menu entries for this HoCode, and every right below is judged by
        ' whether a given CMENU_UNIQUEID row is present. With zero rows nothing is touched, so the
        ' checkbox style and hidden field keep the values from markup or view state.
        dt = objMenuBLL.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "CR", "S", "")

        If dt.Rows.Count > 0 Then
            ' DataTable.Select returns the matching rows, so a count above zero means the menu
            ' data has at least one row with that unique id.
            If dt.Select("CMENU_UNIQUEID='EMERGENCYVISIT'").Count > 0 Then
                _ShowEmergencyBTN = True
            Else
                _ShowEmergencyBTN = False
            End If

            If dt.Select("CMENU_UNIQUEID='VISITSEARCH'").Count > 0 Then
                ' The style is set both ways on every request, so the checkbox and its label
                ' follow the current rights rather than an earlier postback's state.
                chkVisitSearch.Style("display") = "block"
                lblVisitSearch.Style("display") = "block"
            Else
                chkVisitSearch.Style("display") = "none"
                lblVisitSearch.Style("display") = "none"
            End If

            If dt.Select("CMENU_UNIQUEID='ALLDOCTORVISITSEARCH'").Count > 0 Then
                ' The Boolean is converted to the string "True" or "False". SearchPatient passes
                ' that string on to RetrieveAsDt.
                hdnAllDocVisitSearch.Value = True
            Else
                hdnAllDocVisitSearch.Value = False
            End If
        End If
    End Sub
#End Region
    
#Region "Command button Click"
    ''' <summary>
    ''' Search button click 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnSearch_ServerClick(sender As Object, e As EventArgs) Handles btnSearch.ServerClick
        ' All three result grids are emptied first, so only the grid filled by the chosen search
        ' shows data after this postback.
        grdPatients.DataSource = Nothing
        grdPatients.DataBind()
        GrdViewOPVisitSearch.DataSource = Nothing
        GrdViewOPVisitSearch.DataBind()
        GrdViewIPVisitSearch.DataSource = Nothing
        GrdViewIPVisitSearch.DataBind()

        _genFun.RunScript(Me, " $('#divDictionary').hide();", True)
        ShowMessage("")

        ' A checked chkVisitSearch routes to the visit/admission search, which fills the OP or IP
        ' grid according to selOPIPFilter. Otherwise the plain patient search fills grdPatients.
        If chkVisitSearch.Checked = True Then
            ShowMessage("")
            SearchPatientVisitAdmitWise()
        Else
            SearchPatient()
        End If

        ' The GS-mode images come back after a postback, so they are hidden again on each search.
        If Request("DModule") = "GS" Then
            RunScript("$('#imgApp,#imgMenuSelector').hide();", True)
        End If
    End Sub

    ''' <summary>
    ''' Clear button click 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnClear_ServerClick(sender As Object, e As EventArgs) Handles btnClear.ServerClick
        ' Every search box and txtDoctor are emptied, but hdnDoCode is not. Both searches add a
        ' doctor condition only when txtDoctor also has text, so a leftover hdnDoCode has no
        ' effect until a doctor name is typed again.
        txtSearchDOB.Value = ""
        txtSearchEmail.Value = ""
        txtSearchFullName.Value = ""
        txtSearchGender.Value = ""
        txtSearchMobile.Value = ""
        txtSearchNationality.Value = ""
        txtSearchNationalId.Value = ""
        txtSearchPatientID.Value = ""
        txtDoctor.Value = ""
        grdPatients.DataSource = Nothing
        grdPatients.DataBind()
        GrdViewOPVisitSearch.DataSource = Nothing
        GrdViewOPVisitSearch.DataBind()
        GrdViewIPVisitSearch.DataSource = Nothing
        GrdViewIPVisitSearch.DataBind()
        ' Unchecking sends the next Search click back to SearchPatient.
        chkVisitSearch.Checked = False
        RunScript("$('#divPatientGrid').hide();", True)
        txtSearchPatientID.Focus()
        ' Unlike the previous script, this fade is not wrapped in a ready handler, so it runs as
        ' soon as the block is reached.
        RunScript(" $('#DivPatInfo').fadeOut(1000);", False)   
        If Request("DModule") = "GS" Then
            RunScript("$('#imgApp,#imgMenuSelector').hide();", True)
        End If
    End Sub
#End Region

#Region "Grid Page Changing"
    ''' <summary>
    ''' Grid view paging
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub grdPatients_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdPatients.PageIndexChanging
        ' The new index is set first, and SearchPatient then rebinds with it. The search re-reads
        ' the boxes as they are now, so edits made since the last search change the paged result.
        grdPatients.PageIndex = e.NewPageIndex
        Call SearchPatient()
    End Sub
#End Region

#Region "Show Message"
    ''' <summary>
    ''' Show Message 
    ''' </summary>
    ''' <param name="sMessage"></param>
    ''' <param name="bAutoHide"></param>
    ''' <remarks></remarks>
    Private Sub ShowMessage(ByVal sMessage As String, Optional ByVal bAutoHide As Boolean = True)
        ' An empty message clears and hides the div. Any other text is placed inside a
        ' single-quoted jQuery html() call, and every message passed in this class is a fixed
        ' literal. With bAutoHide the div fades after a 6000 ms delay.
        Dim sScript As String = ""
        If sMessage = "" Then
            sScript = "$('#divMessage').html('').hide();"
        Else
            sScript = "$('#divMessage').html('" & sMessage & "');"
            sScript = sScript & "$('#divMessage').show();"
            If bAutoHide Then
                sScript += "$('#divMessage').delay(6000).fadeOut('slow');"
            End If
        End If
        ' The key is a 14-digit timestamp plus the next Rnd value, a Single in [0,1); the 500 only
        ' asks for the next number and does not scale it. The random part keeps two blocks
        ' registered in the same second from sharing a key, since a second block with the same
        ' type and key is not registered.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(500), sScript, True)
    End Sub
#End Region

#Region "Search Patient"
    ''' <summary>
    ''' Search Patient
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SearchPatient()
        ' Each non-empty box adds one AND condition to a Criteria. Gender and DOB are checked and
        ' can stop the search early. At least one condition or a doctor name is required. The
        ' result of CareDeskBLL.RetrieveAsDt is then given a Photo column and bound to
        ' grdPatients.
        Dim objpat As New CareDeskBLL
        Dim objSettBLL As New SettingsBLL
        Dim settings As New HospitalSettingsDto
        Dim objCriteria As New Criteria
        Dim dt As New DataTable
        Dim _genFun As New GenFunction

        Try
            grdPatients.DataSource = Nothing
            grdPatients.DataBind()
            GrdViewOPVisitSearch.DataSource = Nothing
            GrdViewOPVisitSearch.DataBind()
            GrdViewIPVisitSearch.DataSource = Nothing
            GrdViewIPVisitSearch.DataBind()
            ' The hospital settings are used only for WebImagePath in the Photo column below.
            settings = objSettBLL.GetHospitalSettings
            objCriteria.Clear()
            If txtSearchPatientID.Value.Trim.Length > 0 Then
                Dim objPatient As New PatientBLL
                ' The typed number is normalised by PatientNumberConvert and written back to the
                ' server box. The client box is set too, with the value encoded so it stays inside
                ' the single-quoted JavaScript literal.
                txtSearchPatientID.Value = objPatient.PatientNumberConvert(txtSearchPatientID.Value.Trim)
                RunScript("$('#txtSearchPatientID').val('" & HttpUtility.JavaScriptStringEncode(txtSearchPatientID.Value) & "');")
                objCriteria.Add("PtNo", "=", (txtSearchPatientID.Value.Trim), "AND")
            End If

            If txtSearchMobile.Value.Trim.Length > 0 Then
                ' Single quotes are stripped and the stripped value is written back, so the box
                ' shows exactly what was searched for.
                txtSearchMobile.Value = txtSearchMobile.Value.Replace("'", "")
                objCriteria.Add("PtMobile", "LIKE", (txtSearchMobile.Value.Trim), "AND")
            End If

            If txtSearchFullName.Value.Trim.Length > 0 Then
                txtSearchFullName.Value = txtSearchFullName.Value.Replace("'", "")
                objCriteria.Add("PtFullName", "LIKE", (txtSearchFullName.Value.Trim), "AND")
            End If


            ' Allowed gender codes. The check upper-cases the value but does not trim it, so "f"
            ' passes while "f " fails with the warning, even though both count as non-empty after
            ' Trim.
            Dim arrValidChar As New List(Of String)(New String() {"M", "F", "T", "O"})

            If txtSearchGender.Value.Trim.Length > 0 Then
                If arrValidChar.Contains(txtSearchGender.Value.ToUpper) = False Then
                    _genFun.RunScript(Me, "ShowError('Warning','Choose a valid gender from M/F/T/O'); $('#DoctorContentPlaceHolder_txtSearchGender').focus(); ", False)
                    txtSearchGender.Focus()
                    grdPatients.DataSource = Nothing
                    grdPatients.DataBind()
                    RunScript("$('#divPatientGrid').hide();", True)
                    Exit Sub
                Else
                    txtSearchGender.Value = txtSearchGender.Value.Replace("'", "")
                    objCriteria.Add("PtGender", "=", (txtSearchGender.Value.Trim.ToUpper), "AND")
                End If
            End If

            If txtSearchDOB.Value.Trim.Length > 0 Then
                Dim dobDate As DateTime
                ' DOB is parsed with the dd/MM/yyyy format string. If ConvertToDate returns False,
                ' the search stops with "Invalid Date Format". Conditions added earlier are thrown
                ' away with objCriteria.
                If _genFun.ConvertToDate(txtSearchDOB.Value, dobDate, "dd/MM/yyyy") Then
                    objCriteria.Add("PtDOB", "=", (dobDate), "AND")
                Else
                    grdPatients.DataSource = Nothing
                    grdPatients.DataBind()
                    txtSearchDOB.Focus()
                    RunScript("$('#divPatientGrid').hide();", True)
                    ShowMessage("Invalid Date Format")
                    Exit Sub
                End If

            End If

            If txtSearchEmail.Value.Trim.Length > 0 Then
                txtSearchEmail.Value = txtSearchEmail.Value.Replace("'", "")
                objCriteria.Add("PtEmail", "LIKE", (txtSearchEmail.Value.Trim), "AND")
            End If

            If txtSearchNationality.Value.Trim.Length > 0 Then
                txtSearchNationality.Value = txtSearchNationality.Value.Replace("'", "")
                objCriteria.Add("PtNationality", "LIKE", (txtSearchNationality.Value.Trim), "AND")
            End If

            If txtSearchNationalId.Value.Trim.Length > 0 Then
                txtSearchNationalId.Value = txtSearchNationalId.Value.Replace("'", "")
                objCriteria.Add("PtNationalId", "LIKE", (txtSearchNationalId.Value.Trim.ToUpper), "AND")
            End If

            ' A doctor name alone is enough to search; with no box filled and no doctor, the grid
            ' is hidden and a warning is shown.
            If objCriteria.Count = 0 And txtDoctor.Value = "" Then
                _genFun.RunScript(Me, "ShowError('Warning','Give atleast one search criteria'); $('#DoctorContentPlaceHolder_txtSearchPatientID').focus(); ", False)
                txtSearchPatientID.Focus()
                grdPatients.DataSource = Nothing
                grdPatients.DataBind()
                RunScript("$('#divPatientGrid').hide();", True)
                RunScript(" $('#DivPatInfo').fadeOut(1000);", False)
                Exit Sub
            End If

            ' Text in txtDoctor counts only when hdnDoCode also has a value. Typed text with no
            ' code stops the search with a doctor warning.
            If txtDoctor.Value <> "" Then
                 If hdnDoCode.Value = "" Then
                    _genFun.RunScript(Me, "ShowError('Warning','Please select a valid doctor'); $('#DoctorContentPlaceHolder_txtDoctor').focus(); ", False)
                    txtDoctor.Focus()
                    grdPatients.DataSource = Nothing
                    grdPatients.DataBind()
                    RunScript(" $('#DivPatInfo').fadeOut(1000);", False)
                    Exit Sub
                End If
            End If

            ' DoCode is added only when both the code and the doctor text are present, which the
            ' check above has just ensured.
            If hdnDoCode.Value.Trim.Length > 0 And txtDoctor.Value <> "" Then
                hdnDoCode.Value = hdnDoCode.Value.Replace("'", "")
                objCriteria.Add("DoCode", "=", (hdnDoCode.Value.Trim), "AND")
            End If

            ' Outside GS mode sModule stays empty. In GS mode it is "OP" or "IP" from the radio
            ' buttons, or empty if neither is checked.
            Dim sModule As String = ""
            If Request("DModule") = "GS" Then
                If OptOP.Checked = True Then
                    sModule = "OP"
                ElseIf OptIP.Checked = True Then
                    sModule = "IP"
                End If
            End If

            ' The user code is non-empty here, because Page_Load redirects away otherwise. The
            ' all-doctor flag travels as the "True"/"False" string set by GetUserRights.
            dt = objpat.RetrieveAsDt(objCriteria, Session("UserCode").ToString.Trim, sModule, hdnAllDocVisitSearch.Value)
            ' When a column with a DefaultValue is added to a table that already holds rows, those
            ' rows take the default. So every result row gets, for example, "X/PatientPhoto/" when
            ' WebImagePath is "X".
            Dim Photo As New DataColumn
            Photo.ColumnName = "Photo"
            Photo.DefaultValue = settings.WebImagePath & "/PatientPhoto/"
            dt.Columns.Add(Photo)

            If dt.Rows.Count = 0 Then
                grdPatients.DataSource = Nothing
                grdPatients.DataBind()
                _genFun.RunScript(Me, "$('#divNoItemFound').show();", True)
                RunScript("$('#divPatientGrid').hide();", True)
            Else
                ' hidHeight sets the page size. Val returns 0 for non-numeric text, so such values
                ' and anything up to 1 keep the markup's page size. "12.7" gives CInt(12.7) = 13.
                If Val(hidHeight.Value) > 1 Then
                    grdPatients.PageSize = CInt(Val(hidHeight.Value))
                End If

                If txtDoctor.Value <> "" Then
                    ' Column 5 is hidden while a doctor filter is in use. This index must match
                    ' the cell index hidden in grdPatients_RowDataBound and the column order in
                    ' the markup.
                    grdPatients.Columns(5).Visible = False
                Else
                    grdPatients.Columns(5).Visible = True
                End If

                grdPatients.DataSource = dt
                grdPatients.DataBind()
                _genFun.RunScript(Me, "$('#divNoItemFound').hide();", True)
                RunScript("$('#divPatientGrid').show();", True)
            End If
        Catch ex As Exception
            ' The grids were emptied at the start, so a failure leaves them empty with the error
            ' message shown.
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ShowMessage("Failed to Search Patient Details.")
            dt.Dispose()
        End Try
    End Sub
#End Region

#Region "Run Script"
    ''' <summary>
    ''' RunScript  
    ''' </summary>
    ''' <param name="Script"></param>
    ''' <param name="addScriptTag"></param>
    ''' <remarks></remarks>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)

        ' With addScriptTag the script is wrapped in a document-ready handler, so it runs after
        ' the page's elements exist. Without it, the script runs where the block is emitted.
        If addScriptTag Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ' Same key scheme as ShowMessage: timestamp plus the next Rnd value, so several blocks
        ' registered in one request get distinct keys.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)

    End Sub
#End Region

#Region "Grid Row Data Bound"
    ''' <summary>
    ''' Row data bound of grdPatients
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub grdPatients_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdPatients.RowDataBound
        Dim objGenFun As New GenFunction
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' GridView renders an empty bound value as "&nbsp;", so only real dates are
            ' reformatted. The cell text is turned into a Date by implicit String-to-Date
            ' conversion and written back as dd/MM/yyyy. For example, a stored 1990-03-05 shows as
            ' 05/03/1990.
            If e.Row.Cells(3).Text <> "&nbsp;" Then
                Dim dt As Date = e.Row.Cells(3).Text
                e.Row.Cells(3).Text = objGenFun.GetDateString(dt, "dd/MM/yyyy")
            End If
            If txtDoctor.Value <> "" Then
                ' Hides the per-row cell to match the column hidden in SearchPatient when a doctor
                ' filter is active.
                e.Row.Cells(5).Visible = False
            End If
            If Request("DModule") <> "GS" Then
                ' Column 10 is shown only in the GS module. The same column-level setting is
                ' applied again on each data row, with the same result.
                grdPatients.Columns(10).Visible = False
            End If
        End If
    End Sub
#End Region

#Region "Search Patient Visit Admit Wise"
    Private Sub SearchPatientVisitAdmitWise()
        ' Builds condition text from each non-empty box, one fragment per line, each ending in
        ' AND. The text is passed with Session("DoCode") and the OP/IP filter to
        ' GetPatientIPOPList, and the result fills the OP or the IP grid. For a converted patient
        ' number P1 and gender "f", the text is " A.Pt_No = 'P1'  AND" followed by " A.ptc_sex='F'
        ' AND", with the trailing AND left in place.
        Dim objpat As New PatientBLL
        Dim objSettBLL As New SettingsBLL
        Dim settings As New HospitalSettingsDto
        Dim SearchDictionary As New StringBuilder
        Dim dt As New DataTable
        Dim _genFun As New GenFunction

        Try
            grdPatients.DataSource = Nothing
            grdPatients.DataBind()
            GrdViewOPVisitSearch.DataSource = Nothing
            GrdViewOPVisitSearch.DataBind()
            GrdViewIPVisitSearch.DataSource = Nothing
            GrdViewIPVisitSearch.DataBind()
            settings = objSettBLL.GetHospitalSettings
            SearchDictionary.Clear()
            If txtSearchPatientID.Value.Trim.Length > 0 Then
                Dim objPatient As New PatientBLL
                txtSearchPatientID.Value = objPatient.PatientNumberConvert(txtSearchPatientID.Value.Trim)
                RunScript("$('#txtSearchPatientID').val('" & HttpUtility.JavaScriptStringEncode(txtSearchPatientID.Value) & "');")
                ' The patient number has single quotes doubled inside its quoted literal. The
                ' other text boxes below have quotes removed instead.
                SearchDictionary.AppendLine(" A.Pt_No = '" & txtSearchPatientID.Value.Trim.Replace("'", "''") & "'  AND")
            End If

            If txtSearchMobile.Value.Trim.Length > 0 Then
                txtSearchMobile.Value = txtSearchMobile.Value.Replace("'", "")
                ' Text fields use LIKE '%value%' on the upper-cased value, so a mobile of "555"
                ' matches any number containing 555.
                SearchDictionary.AppendLine(" A.PTC_MOBILE LIKE '%" & txtSearchMobile.Value.Trim.ToUpper & "%'  AND")
            End If

            If txtSearchFullName.Value.Trim.Length > 0 Then
                txtSearchFullName.Value = txtSearchFullName.Value.Replace("'", "")
                SearchDictionary.AppendLine(" A.ptc_ptname LIKE '%" & txtSearchFullName.Value.Trim.ToUpper & "%' AND")
            End If

            Dim arrValidChar As New List(Of String)(New String() {"M", "F", "T", "O"})

            If txtSearchGender.Value.Trim.Length > 0 Then
                ' Same untrimmed gender check as SearchPatient. A failure here also hides the
                ' visit result container.
                If arrValidChar.Contains(txtSearchGender.Value.ToUpper) = False Then
                    _genFun.RunScript(Me, "ShowError('Warning','Choose a valid gender from M/F/T/O'); $('#DoctorContentPlaceHolder_txtSearchGender').focus(); ", False)
                    txtSearchGender.Focus()
                    grdPatients.DataSource = Nothing
                    grdPatients.DataBind()
                    RunScript("$('#divPatientGrid').hide();", True)
                    RunScript("$('#SearchListByVisitDiv').hide();", True)
                    Exit Sub
                Else
                    txtSearchGender.Value = txtSearchGender.Value.Replace("'", "")
                    SearchDictionary.AppendLine(" A.ptc_sex='" & txtSearchGender.Value.Trim.ToUpper & "' AND")
                End If
            End If


            If txtSearchDOB.Value.Trim.Length > 0 Then
                Dim dobDate As DateTime
                If _genFun.ConvertToDate(txtSearchDOB.Value, dobDate, "dd/MM/yyyy") Then
                    ' The parsed date is written back with the invariant culture, so the literal
                    ' is always day/month/year, such as '05/03/1990', whatever the server culture.
                    SearchDictionary.AppendLine(" A.PTD_DOB ='" & dobDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "' AND")
                Else
                    grdPatients.DataSource = Nothing
                    grdPatients.DataBind()
                    txtSearchDOB.Focus()
                    RunScript("$('#divPatientGrid').hide();", True)
                    ShowMessage("Invalid Date Format")
                    Exit Sub
                End If
            End If

            If txtSearchEmail.Value.Trim.Length > 0 Then
                txtSearchEmail.Value = txtSearchEmail.Value.Replace("'", "")
                SearchDictionary.AppendLine(" A.PTC_EMAIL LIKE '%" & txtSearchEmail.Value.Trim.ToUpper & "%' AND")
            End If

            If txtSearchNationality.Value.Trim.Length > 0 Then
                txtSearchNationality.Value = txtSearchNationality.Value.Replace("'", "")
                SearchDictionary.AppendLine(" A.PTC_NATIONALITY LIKE '%" & txtSearchNationality.Value.Trim.ToUpper & "%' AND")
            End If

            If txtSearchNationalId.Value.Trim.Length > 0 Then
                txtSearchNationalId.Value = txtSearchNationalId.Value.Replace("'", "")
                SearchDictionary.AppendLine(" A.PTC_CIVILCARDNO LIKE '%" & txtSearchNationalId.Value.Trim.ToUpper & "%' AND")
            End If


            ' The doctor condition uses visitdetl.do_Code for OP and IPADMISS.do_code for IP. Any
            ' other filter value adds no doctor condition. There is no leading space, but
            ' AppendLine's line break separates it from the previous fragment.
            If selOPIPFilter.Value = "OP" Then
                If hdnDoCode.Value.Trim.Length > 0 And txtDoctor.Value <> "" Then
                    hdnDoCode.Value = hdnDoCode.Value.Replace("'", "")
                    SearchDictionary.AppendLine("visitdetl.do_Code='" & hdnDoCode.Value.Trim & "' AND")
                End If
            ElseIf selOPIPFilter.Value = "IP" Then
                If hdnDoCode.Value.Trim.Length > 0 And txtDoctor.Value <> "" Then
                    hdnDoCode.Value = hdnDoCode.Value.Replace("'", "")
                    SearchDictionary.AppendLine("IPADMISS.do_code='" & hdnDoCode.Value.Trim & "' AND")
                End If
            End If

            ' A doctor name counts here only through the doctor condition above. So with an
            ' unrecognised filter value, or without a selected code, a doctor name alone still
            ' gives this warning.
            If SearchDictionary.ToString.Trim.Length = 0 Then
                _genFun.RunScript(Me, "ShowError('Warning','Give atleast one search criteria');", False)
                txtSearchPatientID.Focus()
                grdPatients.DataSource = Nothing
                grdPatients.DataBind()
                RunScript("$('#divPatientGrid').hide();", True)
                RunScript(" $('#DivPatInfo').fadeOut(1000);", False)
                Exit Sub
            End If

            ' Passes the session's DoCode, not the user code used by SearchPatient.
            dt = objpat.GetPatientIPOPList(SearchDictionary.ToString, Session("DoCode"), selOPIPFilter.Value)
            Dim Photo As New DataColumn
            Photo.ColumnName = "Photo"
            Photo.DefaultValue = settings.WebImagePath & "/PatientPhoto/"
            dt.Columns.Add(Photo)

            ' No rows hides the patient grid, fades any message and shows the no-items notice.
            If dt.Rows.Count = 0 Then
                RunScript("$('#divPatientGrid').hide();", True)
                RunScript(" $('#divMessage').fadeOut(1000);", False)
                _genFun.RunScript(Me, "$('#divNoItemFound').show();", True)
            Else
                _genFun.RunScript(Me, "$('#divNoItemFound').hide();", True)
                ' Only "OP" or "IP" binds a grid. If any other filter value returns rows, nothing
                ' is bound beyond the notice being hidden. Page size follows the same hidHeight
                ' rule as grdPatients.
                If selOPIPFilter.Value = "OP" Then
                    If Val(hidHeight.Value) > 1 Then
                        GrdViewOPVisitSearch.PageSize = CInt(Val(hidHeight.Value))
                    End If
                    GrdViewOPVisitSearch.DataSource = dt
                    GrdViewOPVisitSearch.DataBind()
                    RunScript("$('#SearchListByVisitDiv').show();", True)
                    RunScript("$('#divPatientGrid').hide();", True)
                    RunScript(" $('#DivPatInfo').fadeOut(1000);", False)
                ElseIf selOPIPFilter.Value = "IP" Then
                    If Val(hidHeight.Value) > 1 Then
                        GrdViewIPVisitSearch.PageSize = CInt(Val(hidHeight.Value))
                    End If
                    GrdViewIPVisitSearch.DataSource = dt
                    GrdViewIPVisitSearch.DataBind()
                    RunScript("$('#SearchListByVisitDiv').show();", True)
                    RunScript("$('#divPatientGrid').hide();", True)
                    RunScript(" $('#DivPatInfo').fadeOut(1000);", False)
                End If
            End If
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ShowMessage("Failed to Search Patient Details.")
        Finally
            ' Finally also runs after the Exit Sub branches inside the Try, so the OP/IP filter is
            ' shown again on every path through this method.
            _genFun.RunScript(Me, "$('#DoctorContentPlaceHolder_selOPIPFilter').show()", True)
        End Try
    End Sub
#End Region

#Region "Grid view paging"
    Protected Sub GrdViewOPVisitSearch_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles GrdViewOPVisitSearch.PageIndexChanging
        ' Paging always re-runs the visit search, whatever chkVisitSearch holds now, and it uses
        ' the current box values.
        GrdViewOPVisitSearch.PageIndex = e.NewPageIndex
        Call SearchPatientVisitAdmitWise()
    End Sub

    Protected Sub GrdViewIPVisitSearch_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles GrdViewIPVisitSearch.PageIndexChanging
        ' Same as the OP handler: set the new index, then rebuild the conditions and rebind
        ' through SearchPatientVisitAdmitWise.
        GrdViewIPVisitSearch.PageIndex = e.NewPageIndex
        Call SearchPatientVisitAdmitWise()
    End Sub
#End Region

End Class
