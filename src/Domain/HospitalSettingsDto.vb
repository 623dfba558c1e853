Namespace Cylaza.Mediware.CAS.Domain
    Public Class HospitalSettingsDto
        Public Property WebImagePath As String
        Public Property PatientNumberPrefix As String
        ''' <summary>
        ''' The digit count padded after the prefix; 6 turns "12" into "000012".
        ''' </summary>
        Public Property PatientNumberLength As Integer
    End Class
End Namespace
