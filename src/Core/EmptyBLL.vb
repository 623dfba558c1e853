Namespace Cylaza.Mediware.CAS.Core
    ' Business classes of the larger system that the search screen only creates.
    Public Class AppointmentBLL
    End Class

    Public Class ScheduleBLL
    End Class

    Public Class SpecialityBLL
    End Class

    Public Class SalutationBLL
    End Class
End Namespace
