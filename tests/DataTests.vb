Imports System.Data
Imports Cylaza.Mediware.CAS.Core

' The business classes against the tests' PostgreSQL (tests/data.sql).
Public Class DataTests
    ''' <summary>
    ''' Sorts the values so asserts ignore row order; duplicates are kept, which the visit-list
    ''' tests count on.
    ''' </summary>
    Private Shared Function PatientNumbers(ByVal dt As DataTable, Optional ByVal sColumn As String = "PtNo") As String()
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(sColumn))).OrderBy(Function(s) s).ToArray()
    End Function

    ''' <summary>
    ''' User U2 with "True" turns the doctor filter off, and an empty module keeps OP and IP, so the
    ''' one criterion alone selects; the LIKE cases show a case-insensitive contains.
    ''' </summary>
    <Theory>
    <InlineData("PtNo", "=", "HN000001", "HN000001")>
    <InlineData("PtMobile", "LIKE", "1111", "HN000001")>
    <InlineData("PtFullName", "LIKE", "smith", "HN000001,HN000002")>
    <InlineData("PtGender", "=", "F", "HN000002")>
    <InlineData("PtEmail", "LIKE", "mary@", "HN000002")>
    <InlineData("PtNationality", "LIKE", "OMAN", "HN000002,HN000003")>
    <InlineData("PtNationalId", "LIKE", "ID2", "HN000002")>
    <InlineData("DoCode", "=", "D1", "HN000001,HN000003")>
    Public Sub EachCriterionFindsItsPatientsOnly(ByVal sField As String, ByVal sOperator As String, ByVal sValue As String, ByVal sExpected As String)
        Dim objCriteria As New Criteria
        objCriteria.Add(sField, sOperator, sValue, "AND")
        Assert.Equal(sExpected.Split(","c), PatientNumbers(New CareDeskBLL().RetrieveAsDt(objCriteria, "U2", "", "True")))
    End Sub

    <Fact>
    Public Sub CriteriaCombineWithAndAndDateMatchesTheDay()
        Dim objCriteria As New Criteria
        ' A DateTime sent with "=" compares with ptd_dob as a date; the second criterion joins
        ' with AND and narrows two patients to one.
        objCriteria.Add("PtDOB", "=", New DateTime(1980, 3, 15), "AND")
        Assert.Equal({"HN000001", "HN000003"}, PatientNumbers(New CareDeskBLL().RetrieveAsDt(objCriteria, "U2", "", "True")))
        objCriteria.Add("PtFullName", "LIKE", "PAN", "AND")
        Assert.Equal({"HN000003"}, PatientNumbers(New CareDeskBLL().RetrieveAsDt(objCriteria, "U2", "", "True")))
    End Sub

    <Fact>
    Public Sub OnePatientARowWithTheLatestVisitAndModuleKeepsOutOrInPatients()
        Dim objCriteria As New Criteria
        objCriteria.Add("PtFullName", "LIKE", "SMITH", "AND")
        Dim dt As DataTable = New CareDeskBLL().RetrieveAsDt(objCriteria, "U2", "", "True")
        ' HN000001's kept row is its latest, an OP visit with D2; a module keeps only patients
        ' with a row of that type.
        Dim john As DataRow = dt.Select("PtNo = 'HN000001'").Single()
        Assert.Equal("D2", john("DoCode"))
        Assert.Equal("OP", john("OPIP"))
        Assert.Equal({"HN000001"}, PatientNumbers(New CareDeskBLL().RetrieveAsDt(objCriteria, "U2", "OP", "True")))
        Assert.Equal({"HN000002"}, PatientNumbers(New CareDeskBLL().RetrieveAsDt(objCriteria, "U2", "IP", "True")))
    End Sub

    <Fact>
    Public Sub WithoutAllDoctorsRightOnlyTheUsersDoctorsPatientsAreFound()
        Dim objCriteria As New Criteria
        objCriteria.Add("PtFullName", "LIKE", "SMITH", "AND")
        ' U1 is linked to D1 only, so HN000002 drops out and HN000001's row shows D1, its latest
        ' D1 visit rather than its latest D2 one; with "True" both come back.
        Dim dt As DataTable = New CareDeskBLL().RetrieveAsDt(objCriteria, "U1", "", "False")
        Assert.Equal({"HN000001"}, PatientNumbers(dt))
        Assert.Equal("D1", dt.Rows(0)("DoCode"))
        Assert.Equal({"HN000001", "HN000002"}, PatientNumbers(New CareDeskBLL().RetrieveAsDt(objCriteria, "U1", "", "True")))
    End Sub

    <Fact>
    Public Sub VisitListRunsThePagesConditionsForOutPatientsAndTheDoctor()
        ' Conditions come as the page writes them, each ending in AND and a line break, so the
        ' WHERE continues into the doctor test; there is one row per visit, so HN000001 appears
        ' twice.
        Dim sConditions As String = " A.PTD_DOB ='15/03/1980' AND" & vbCrLf
        Dim dt As DataTable = New PatientBLL().GetPatientIPOPList(sConditions, "", "OP")
        Assert.Equal({"HN000001", "HN000001", "HN000003"}, PatientNumbers(dt))
        Assert.Equal({"1", "2", "3"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("VisitSlno"))).OrderBy(Function(s) s).ToArray())
        ' A doctor code keeps only that doctor's visits, which leaves HN000001 once.
        Assert.Equal({"HN000001", "HN000003"}, PatientNumbers(New PatientBLL().GetPatientIPOPList(sConditions, "D1", "OP")))
        Assert.Equal({"HN000001"}, PatientNumbers(New PatientBLL().GetPatientIPOPList(sConditions & "visitdetl.do_Code='D2' AND" & vbCrLf, "", "OP")))
    End Sub

    <Fact>
    Public Sub AdmissionListRunsThePagesConditionsForInPatients()
        Dim dt As DataTable = New PatientBLL().GetPatientIPOPList(" A.ptc_ptname LIKE '%SMITH%' AND" & vbCrLf & "IPADMISS.do_code='D2' AND" & vbCrLf, "", "IP")
        Assert.Equal({"HN000002"}, PatientNumbers(dt))
        Assert.Equal("IP1", dt.Rows(0)("IpNo"))
        ' The condition still joins without a line break; D1 has no admission of a SMITH, so no
        ' rows come back.
        Assert.Empty(New PatientBLL().GetPatientIPOPList(" A.ptc_ptname LIKE '%SMITH%' AND", "D1", "IP").Rows)
    End Sub

    <Fact>
    Public Sub PatientNumberGetsPrefixAndPaddingOnlyWhenDigits()
        Dim objPatient As New PatientBLL
        ' Digits alone get the settings' prefix and padding: with prefix HN and length 6, "12"
        ' becomes "HN000012".
        Assert.Equal("HN000012", objPatient.PatientNumberConvert("12"))
        ' Not all digits, so the value is only trimmed and upper-cased.
        Assert.Equal("HN000001", objPatient.PatientNumberConvert(" hn000001 "))
    End Sub

    <Fact>
    Public Sub MenuRightsAndDoctorsAreTheUsersInThatHospital()
        Dim rights As DataTable = New MenuBLL().GetUserMenuData("H1", "U2", "User Two", "CR", "S", "")
        Assert.Equal({"ALLDOCTORVISITSEARCH", "VISITSEARCH"}, PatientNumbers(rights, "CMENU_UNIQUEID"))
        Assert.Equal({"EMERGENCYVISIT"}, PatientNumbers(New MenuBLL().GetUserMenuData("H1", "U1", "User One", "CR", "S", ""), "CMENU_UNIQUEID"))
        Assert.Equal({"D1"}, PatientNumbers(New DoctorBLL().GetUserWiseDoctors("U1", "", "H1"), "DoCode"))
        Assert.Equal({"D2"}, PatientNumbers(New DoctorBLL().GetUserWiseDoctors("U2", "two", "H1"), "DoCode"))
    End Sub

    <Fact>
    Public Sub ConvertToDateTakesOnlyTheExactFormat()
        Dim objGen As New GenFunction
        Dim dDate As DateTime
        Assert.True(objGen.ConvertToDate("15/03/1980", dDate, "dd/MM/yyyy"))
        Assert.Equal(New DateTime(1980, 3, 15), dDate)
        Assert.False(objGen.ConvertToDate("1980-03-15", dDate, "dd/MM/yyyy"))
        ' 31 February does not exist, so the text fails even in the right format; the next assert
        ' shows that a failure leaves dDate as it was.
        Assert.False(objGen.ConvertToDate("31/02/1980", dDate, "dd/MM/yyyy"))
        Assert.Equal(New DateTime(1980, 3, 15), dDate)
    End Sub
End Class
