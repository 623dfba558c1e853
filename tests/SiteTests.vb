Imports System.IO

' The jobs of the search screen through the running site, as a browser sends its requests.
Public Class SiteTests
    ''' <summary>
    ''' The target given to Post, which prefixes it with the content placeholder's name.
    ''' </summary>
    Private Const Search As String = "btnSearch"

    <Fact>
    Public Sub OpenShowsVisitSearchOnlyWithTheRight()
        ' U2 holds ALLDOCTORVISITSEARCH, so the visit box shows and the flag is True; U1 lacks it,
        ' so the box is hidden, the flag is False and U1's doctors are written into the page
        ' script.
        Dim withRight As New Browser("U2")
        Assert.Equal(Browser.PageUrl, withRight.Url)
        Assert.Contains("id=""ctl00_DoctorContentPlaceHolder_chkVisitSearch"" type=""checkbox"" style=""display:block;", withRight.Page)
        Assert.Equal("True", withRight.Fields()(Browser.Prefix & "hdnAllDocVisitSearch"))
        Assert.DoesNotContain("id=""ctl00_lblDocName""", withRight.Page)
        Dim withoutRight As New Browser("U1")
        Assert.Contains("id=""ctl00_DoctorContentPlaceHolder_chkVisitSearch"" type=""checkbox"" style=""display: none;", withoutRight.Page)
        Assert.Equal("False", withoutRight.Fields()(Browser.Prefix & "hdnAllDocVisitSearch"))
        Assert.Contains("var UserDoctors = [{""DoCode"":""D1"",""DocName"":""DR ONE""}];", withoutRight.Page)
    End Sub

    <Fact>
    Public Sub NotSignedInLandsOnTheErrorForm()
        ' With no sign-in, the session holds no UserCode, and CheckSession sends the request to
        ' the error form.
        Dim b As New Browser()
        b.Get(Browser.PageUrl)
        Assert.StartsWith("/ErrorForm.aspx", b.Url)
        Assert.Contains("Session Expired.", b.Page)
    End Sub

    <Fact>
    Public Sub FailureWhileLoadingIsLoggedAndShown()
        Dim b As New Browser("U2")
        ' SearchBy without a SearchValue makes loading fail; the user lands on the error form and
        ' the request path is logged, in a file the test reaches from its build folder.
        b.Get(Browser.PageUrl & "?SearchBy=mobile")
        Assert.StartsWith("/ErrorForm.aspx", b.Url)
        Assert.Contains("Failed to Load Search Appointment Details.", b.Page)
        Assert.Contains("Exception Path : " & Browser.PageUrl & "?SearchBy=mobile",
                        File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/App_Data/ErrorLog.txt")))
    End Sub

    <Fact>
    Public Sub SearchShowsThePatientsFoundOrNoItemFound()
        Dim b As New Browser("U2")
        b.Get(Browser.PageUrl)
        ' A date of birth finds two patients; the grid writes the date as dd/MM/yyyy, and the
        ' script shows the grid.
        b.Post(Search, "txtSearchDOB", "15/03/1980")
        Assert.Equal({"HN000001", "HN000003"}, b.GridPatients("grdPatients"))
        Assert.Contains("<td align=""left"">15/03/1980</td>", b.Page)
        Assert.Contains("src='/Images/PatientPhoto/p1.jpg'", b.Page)
        Assert.Contains("$('#divPatientGrid').show();", b.Page)
        ' A name nobody has leaves the grid empty and shows the no-item panel.
        b.Post(Search, "txtSearchDOB", "", "txtSearchFullName", "NOBODY")
        Assert.Empty(b.GridPatients("grdPatients"))
        Assert.Contains("$('#divNoItemFound').show();", b.Page)
        ' A quote in the patient number stays inside the script's string, and the script ends before the next one.
        b.Post(Search, "txtSearchFullName", "", "txtSearchPatientID", "HN000001'")
        Assert.Contains("$('#txtSearchPatientID').val('HN000001\u0027');", b.Page)
        ' A hidHeight of 99999999999 makes the search fail; the page shows the message and the log
        ' names the method.
        b.Post(Search, "txtSearchPatientID", "HN000001", "hidHeight", "99999999999")
        Assert.Contains("$('#divMessage').html('Failed to Search Patient Details.');", b.Page)
        Assert.Contains("Method : SearchPatient ,", File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/App_Data/ErrorLog.txt")))
    End Sub

    ''' <summary>
    ''' Each case posts one mistaken field: no criterion, gender X, a date not in dd/MM/yyyy, or a
    ''' doctor's name with no hdnDoCode; the message shows and the grid stays empty.
    ''' </summary>
    <Theory>
    <InlineData("Give atleast one search criteria", "txtSearchPatientID", "")>
    <InlineData("Choose a valid gender from M/F/T/O", "txtSearchGender", "X")>
    <InlineData("Invalid Date Format", "txtSearchDOB", "1980-03-15")>
    <InlineData("Please select a valid doctor", "txtDoctor", "DR ONE")>
    Public Sub SearchMistakesAreToldNotSearched(ByVal sMessage As String, ByVal sField As String, ByVal sValue As String)
        Dim b As New Browser("U2")
        b.Get(Browser.PageUrl)
        b.Post(Search, sField, sValue)
        Assert.Contains(sMessage, b.Page)
        Assert.Empty(b.GridPatients("grdPatients"))
    End Sub

    <Fact>
    Public Sub VisitSearchFillsTheOutOrInPatientGrid()
        Dim b As New Browser("U2")
        b.Get(Browser.PageUrl)
        ' With the visit box ticked, the rows go to the grid chosen in selOPIPFilter, one row per
        ' visit, so HN000001 appears twice and the other grid stays empty.
        b.Post(Search, "chkVisitSearch", "on", "selOPIPFilter", "OP", "txtSearchFullName", "smith")
        Assert.Equal({"HN000001", "HN000001"}, b.GridPatients("GrdViewOPVisitSearch"))
        Assert.Empty(b.GridPatients("GrdViewIPVisitSearch"))
        b.Post(Search, "chkVisitSearch", "on", "selOPIPFilter", "IP", "txtSearchFullName", "smith")
        Assert.Equal({"HN000002"}, b.GridPatients("GrdViewIPVisitSearch"))
        Assert.Empty(b.GridPatients("GrdViewOPVisitSearch"))
        Assert.Contains("$('#SearchListByVisitDiv').show();", b.Page)
        ' SearchListByVisitDiv must come right after a closing div.
        Assert.Matches("</div>\s*<div id=""SearchListByVisitDiv"">\s*<div id=""divOPListBS"">", b.Page)
        b.Post(Search, "txtSearchFullName", "", "txtSearchPatientID", "HN000002'")
        Assert.Contains("$('#txtSearchPatientID').val('HN000002\u0027');", b.Page)
    End Sub

    <Fact>
    Public Sub ClearEmptiesFieldsAndGrids()
        Dim b As New Browser("U2")
        b.Get(Browser.PageUrl)
        b.Post(Search, "chkVisitSearch", "on", "txtSearchFullName", "SMITH", "txtSearchMobile", "9")
        Assert.NotEmpty(b.GridPatients("GrdViewOPVisitSearch"))
        ' Unchecked boxes are not posted, so after Clear the visit box is missing from Fields.
        b.Post("btnClear")
        Assert.Empty(b.GridPatients("GrdViewOPVisitSearch"))
        Assert.DoesNotContain(b.Fields(), Function(f) f.Key.StartsWith(Browser.Prefix & "txt") AndAlso f.Value <> "")
        Assert.False(b.Fields().ContainsKey(Browser.Prefix & "chkVisitSearch"))
    End Sub

    ' A page holds 10 rows, or as many as the page's script puts into hidHeight.
    <Theory>
    <InlineData("", 10, "Page$2")>
    <InlineData("5", 5, "Page$3")>
    Public Sub PagerShowsAPageOfRowsThenTheRest(ByVal sHidHeight As String, ByVal iPageSize As Integer, ByVal sLastPage As String)
        Dim b As New Browser("U2")
        b.Get(Browser.PageUrl)
        ' Twelve KENYAN patients make the last page Page$2 at 10 rows or Page$3 at 5, both holding
        ' HN000111 and HN000112.
        b.Post(Search, "txtSearchNationality", "KENYAN", "hidHeight", sHidHeight)
        Assert.Equal(iPageSize, b.GridPatients("grdPatients").Length)
        ' The pager posts back to the grid itself, with Page$n in __EVENTARGUMENT.
        b.Post("grdPatients", "__EVENTARGUMENT", sLastPage)
        Assert.Equal({"HN000111", "HN000112"}, b.GridPatients("grdPatients"))
    End Sub

    <Fact>
    Public Sub OpenWithASearchSearchesAtOnce()
        Dim b As New Browser("U2")
        ' SearchBy and SearchValue fill the mobile field and run the search on first load.
        b.Get(Browser.PageUrl & "?SearchBy=mobile&SearchValue=1111")
        Assert.Equal({"HN000001"}, b.GridPatients("grdPatients"))
        Assert.Equal("1111", b.Fields()(Browser.Prefix & "txtSearchMobile"))
    End Sub

    <Fact>
    Public Sub DialysisModuleKeepsTheChosenPatientsAndShowsAdmitDate()
        Dim b As New Browser("U2")
        b.Get(Browser.PageUrl & "?DModule=GS")
        Assert.Contains("$('#lblModuleTitle').html('DIALYSIS');", b.Page)
        Assert.Contains("<div id=""DivOPIP""", b.Page)
        ' DModule=GS titles the page DIALYSIS and adds the OP/IP choice; OptOP is posted without a
        ' prefix, and OptIP keeps only admitted patients.
        b.Post(Search, "OptOP", "OptIP", "txtSearchFullName", "SMITH")
        Assert.Equal({"HN000002"}, b.GridPatients("grdPatients"))
        Assert.Contains(">Consult/Admit Date</th>", b.Page)
    End Sub

    <Fact>
    Public Sub SearchByThePickedDoctorHidesTheDoctorColumn()
        Dim b As New Browser("U2")
        b.Get(Browser.PageUrl)
        ' A picked doctor needs both the name and hdnDoCode; the grid then drops its Doctor
        ' column.
        b.Post(Search, "txtDoctor", "DR ONE", "hdnDoCode", "D1")
        Assert.Equal({"HN000001", "HN000003"}, b.GridPatients("grdPatients"))
        Assert.DoesNotContain(">Doctor</th>", b.Page)
        Assert.Contains(">Consult Date</th>", b.Page)
    End Sub
End Class
