Imports System.Data
Imports System.Text

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Builds one parameterized query from the Criteria list; each criterion's Field is looked up
    ''' in Columns, and a name missing from it throws KeyNotFoundException.
    ''' </summary>
    Public Class CareDeskBLL
        ' The column that each search field of Criteria stands for.
        Private Shared ReadOnly Columns As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"PtNo", "A.pt_no"}, {"PtMobile", "A.ptc_mobile"}, {"PtFullName", "A.ptc_ptname"}, {"PtGender", "A.ptc_sex"},
            {"PtDOB", "A.ptd_dob"}, {"PtEmail", "A.ptc_email"}, {"PtNationality", "A.ptc_nationality"},
            {"PtNationalId", "A.ptc_civilcardno"}, {"DoCode", "E.do_code"}}

        ''' <summary>
        ''' Patients matching the criteria, one row each with their latest visit (OP) or admission (IP).
        ''' sModule "OP" or "IP" keeps only out- or in-patients; sAllDocVisitSearch "True" searches every doctor's
        ''' patients, else only those of the doctors linked to the user.
        ''' </summary>
        Public Function RetrieveAsDt(ByVal objCriteria As Criteria, ByVal sUserCode As String, ByVal sModule As String,
                                     ByVal sAllDocVisitSearch As String) As DataTable
            Dim sql As New StringBuilder
            Dim parameters As New List(Of Object)
            ' E stacks visits (OP) and admissions (IP) under one set of columns: admissions put
            ' ipd_admitdate in vsd_date and ip_no in vsc_slno, so vsc_slno is cast to text. WHERE
            ' TRUE lets every criterion begin with its own conjunction.
            sql.Append("SELECT DISTINCT ON (A.pt_no) A.pt_no AS ""PtNo"", A.ptc_photo AS ""PTPHOTO"", S.sac_alias AS ""Salutation""," &
                       " A.ptc_ptname AS ""PtFullName"", A.ptc_sex AS ""SEX"", A.ptd_dob AS ""PtDOB"", E.vsd_date, E.vsc_slno," &
                       " E.do_code AS ""DoCode"", D.doc_name AS ""DocName"", E.opip AS ""OPIP"", A.ptc_mobile AS ""PtMobile""," &
                       " A.ptc_email AS ""PtEmail"", A.ptc_nationality AS ""PtNationality"", A.ptc_civilcardno AS ""PtNationalId""" &
                       " FROM patient A LEFT JOIN salutation S ON S.sa_code = A.sa_code" &
                       " LEFT JOIN (SELECT pt_no, do_code, vsd_date, vsc_slno::text AS vsc_slno, 'OP' AS opip FROM visitdetl" &
                       " UNION ALL SELECT pt_no, do_code, ipd_admitdate, ip_no, 'IP' FROM ipadmiss) E ON E.pt_no = A.pt_no" &
                       " LEFT JOIN doctor D ON D.do_code = E.do_code WHERE TRUE")
            For Each item As Criteria.Criterion In objCriteria.Items
                ' The list grows by two entries per criterion, so names run p0, p2, p4: the second
                ' criterion becomes @p2.
                Dim sName As String = "p" & parameters.Count
                If item.Operator.Trim.ToUpper = "LIKE" Then
                    ' LIKE is a case-insensitive contains on the column cast to text, so "smith"
                    ' matches SMITH, and a date can match by part of its text.
                    sql.AppendFormat(" {0} {1}::text ILIKE '%' || @{2} || '%'", item.Conjunction, Columns(item.Field), sName)
                Else
                    sql.AppendFormat(" {0} {1} {2} @{3}", item.Conjunction, Columns(item.Field), item.Operator, sName)
                End If
                ' Name first, then value, the pair form that GetDataTable reads.
                parameters.Add(sName)
                parameters.Add(item.Value)
            Next
            ' E.opip is null for a patient with no visit or admission, so giving a module also
            ' drops such patients.
            If sModule <> "" Then
                sql.Append(" AND E.opip = @module")
                parameters.Add("module")
                parameters.Add(sModule)
            End If
            ' This filter applies before DISTINCT ON picks a row, so the row kept is the latest
            ' visit with one of the user's doctors, not the latest overall.
            If Not String.Equals(sAllDocVisitSearch, "True", StringComparison.OrdinalIgnoreCase) Then
                sql.Append(" AND E.do_code IN (SELECT do_code FROM userdoctor WHERE usr_code = @usr)")
                parameters.Add("usr")
                parameters.Add(sUserCode)
            End If
            ' DISTINCT ON keeps the first row of each pt_no in this order: the one with the latest
            ' date, with NULLS LAST putting null-dated rows behind dated ones.
            sql.Append(" ORDER BY A.pt_no, E.vsd_date DESC NULLS LAST")
            Return GetDataTable(sql.ToString, parameters.ToArray)
        End Function
    End Class
End Namespace
