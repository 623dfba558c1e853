Imports System.Data
Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core
    Public Class PatientBLL
        ''' <summary>
        ''' The patient number as stored: upper case; digits alone are zero padded to the hospital's number length behind its prefix.
        ''' </summary>
        Public Function PatientNumberConvert(ByVal sPatientNo As String) As String
            sPatientNo = sPatientNo.Trim.ToUpper
            If sPatientNo.Length > 0 AndAlso sPatientNo.All(AddressOf Char.IsDigit) Then
                Dim settings As HospitalSettingsDto = New SettingsBLL().GetHospitalSettings()
                sPatientNo = settings.PatientNumberPrefix & sPatientNo.PadLeft(settings.PatientNumberLength, "0"c)
            End If
            Return sPatientNo
        End Function

        ''' <summary>
        ''' Out-patient visits ("OP") or in-patient admissions ("IP") of the patients that the conditions select.
        ''' The conditions are lines over the patient table A and visitdetl or IPADMISS, each ending in AND;
        ''' where a doctor code is given only that doctor's visits are kept.
        ''' </summary>
        Public Function GetPatientIPOPList(ByVal sConditions As String, ByVal sDoCode As String, ByVal sType As String) As DataTable
            Dim sql As String
            If sType = "IP" Then
                sql = "SELECT A.pt_no AS ""PtNo"", A.ptc_photo AS ""PatientPhoto"", S.sac_alias, A.ptc_ptname AS ""PtFullName""," &
                      " A.ptc_sex AS ""PtGender"", A.ptd_dob AS ""PtDOB"", D.doc_name AS ""Doc_Name"", IPADMISS.do_code AS ""DoCode""," &
                      " A.ptc_mobile AS ""PtMobile"", A.ptc_email AS ""PtEmail"", A.ptc_nationality AS ""PtNationality""," &
                      " A.ptc_civilcardno AS ""PtNationalId"", IPADMISS.vsc_slno AS ""VisitSlno"", IPADMISS.ip_no AS ""IpNo""," &
                      " IPADMISS.ipd_admitdate AS ""AdmitDate"", IPADMISS.cv_slno AS ""CV_SLNO"", IPADMISS.tr_slno AS ""TR_SLNO""" &
                      " FROM patient A JOIN IPADMISS ON IPADMISS.pt_no = A.pt_no" &
                      " LEFT JOIN salutation S ON S.sa_code = A.sa_code LEFT JOIN doctor D ON D.do_code = IPADMISS.do_code" &
                      " WHERE " & sConditions & " (@docode = '' OR IPADMISS.do_code = @docode) ORDER BY IPADMISS.ipd_admitdate DESC"
            Else
                sql = "SELECT A.pt_no AS ""PtNo"", A.ptc_photo AS ""PatientPhoto"", S.sac_alias, A.ptc_ptname AS ""PatientName""," &
                      " A.ptc_sex AS ""PtGender"", A.ptd_dob AS ""PtDOB"", visitdetl.vsd_date, visitdetl.vsd_date AS ""VisitDate""," &
                      " D.doc_name, visitdetl.do_code AS ""DoCode"", A.ptc_mobile AS ""PtMobile"", A.ptc_email AS ""PtEmail""," &
                      " A.ptc_nationality AS ""PtNationality"", A.ptc_civilcardno AS ""PtNationalId""," &
                      " visitdetl.vsc_slno AS ""VisitSlno"", visitdetl.cv_slno AS ""CV_SLNO""" &
                      " FROM patient A JOIN visitdetl ON visitdetl.pt_no = A.pt_no" &
                      " LEFT JOIN salutation S ON S.sa_code = A.sa_code LEFT JOIN doctor D ON D.do_code = visitdetl.do_code" &
                      " WHERE " & sConditions & " (@docode = '' OR visitdetl.do_code = @docode) ORDER BY visitdetl.vsd_date DESC"
            End If
            Return GetDataTable(sql, "docode", If(sDoCode, ""))
        End Function
    End Class
End Namespace
