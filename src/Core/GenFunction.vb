Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.UI

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' General functions shared by the care desk pages.
    ''' </summary>
    Public Class GenFunction
        ''' <summary>
        ''' Sends a user whose session holds no UserCode to the error form.
        ''' </summary>
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If Len(context.Session("UserCode")) <= 0 Then
                context.Response.Redirect("~/ErrorForm.aspx?Message=Session Expired.")
            End If
        End Sub

        ''' <summary>
        ''' Appends the time, the message and the exception to the application's log file (App_Data/ErrorLog.txt).
        ''' </summary>
        Public Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception, ByVal sUserCode As String, ByVal sModule As String)
            Dim sFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data")
            Directory.CreateDirectory(sFolder)
            File.AppendAllText(Path.Combine(sFolder, "ErrorLog.txt"),
                DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & " " & sUserCode & " " & sModule & " " &
                sMessage & Environment.NewLine & Convert.ToString(ex) & Environment.NewLine)
        End Sub

        ''' <summary>
        ''' Registers a script on the page, inside $(document).ready when addScriptTag is True.
        ''' </summary>
        Public Sub RunScript(ByVal page As Page, ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
            If addScriptTag Then
                Script = "$(document).ready(function() {   " & Script & "});"
            End If
            ScriptManager.RegisterClientScriptBlock(page, page.GetType(), Guid.NewGuid().ToString(), Script, True)
        End Sub

        ''' <summary>
        ''' True, and the date set, only for a text in exactly the given format.
        ''' </summary>
        Public Function ConvertToDate(ByVal sText As String, ByRef dDate As DateTime, ByVal sFormat As String) As Boolean
            Dim dParsed As DateTime
            If DateTime.TryParseExact(sText, sFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dParsed) Then
                dDate = dParsed
                Return True
            End If
            Return False
        End Function

        Public Function GetDateString(ByVal dDate As DateTime, ByVal sFormat As String) As String
            Return dDate.ToString(sFormat, CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
