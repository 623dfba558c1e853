Namespace ASP
    ''' <summary>
    ''' The application class that the pages' ApplicationInstance names.
    ''' </summary>
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class
End Namespace
