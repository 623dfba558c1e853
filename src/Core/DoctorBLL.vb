Imports System.Data

Namespace Cylaza.Mediware.CAS.Core
    Public Class DoctorBLL
        ''' <summary>
        ''' The doctors linked to the user in the hospital whose names contain the filter ("" = all): DoCode, DocName.
        ''' </summary>
        Public Function GetUserWiseDoctors(ByVal sUserCode As String, ByVal sFilter As String, ByVal sHoCode As String) As DataTable
            Return GetDataTable("SELECT D.do_code AS ""DoCode"", D.doc_name AS ""DocName"" FROM doctor D" &
                                " JOIN userdoctor U ON U.do_code = D.do_code" &
                                " WHERE U.usr_code = @usr AND D.ho_code = @ho AND D.doc_name ILIKE '%' || @filter || '%'" &
                                " ORDER BY D.doc_name",
                                "usr", sUserCode, "ho", sHoCode, "filter", If(sFilter, ""))
        End Function
    End Class
End Namespace
