Imports System.Data
Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core
    Public Class SettingsBLL
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim settings As New HospitalSettingsDto
            ' Only the first row returned is read; with no row, every property keeps its default
            ' (Nothing, Nothing, 0).
            Dim dt As DataTable = GetDataTable("SELECT web_image_path, pt_no_prefix, pt_no_length FROM hospitalsettings LIMIT 1")
            If dt.Rows.Count > 0 Then
                settings.WebImagePath = Convert.ToString(dt.Rows(0)("web_image_path"))
                settings.PatientNumberPrefix = Convert.ToString(dt.Rows(0)("pt_no_prefix"))
                ' A null length becomes 0, and PadLeft(0) in PatientNumberConvert leaves the
                ' digits unpadded.
                settings.PatientNumberLength = If(IsDBNull(dt.Rows(0)("pt_no_length")), 0, CInt(dt.Rows(0)("pt_no_length")))
            End If
            Return settings
        End Function
    End Class
End Namespace
