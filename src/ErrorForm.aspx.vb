Imports System.Web.UI.WebControls

''' <summary>
''' The error form: shows the message it is given.
''' </summary>
Public Class ErrorForm
    Inherits System.Web.UI.Page

    Protected lblMessage As Label

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lblMessage.Text = Server.HtmlEncode(Request("Message"))
    End Sub
End Class
