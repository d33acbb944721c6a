Option Compare Text
Imports System.Data.OleDb

Namespace DB
    ' Purpose: the hit logger: writes one visit row to drarario_counterx in the statistics log database
    Public Class Counter

        ' mailer left out: 1 when the page is fetched with the Mailer header (send2), else 0.
        ' file_name is the downloaded file or the visited page; url and language_id have no column.
        Public Sub CreateLogEntry(ByVal info_id As Object, ByVal referer As Object, ByVal file_name As Object, ByVal url As Object, ByVal language_id As Object, ByVal site_id As Object, Optional ByVal mailer As Object = Nothing, Optional ByVal info_title As Object = "", Optional ByVal ScreenSize As Object = "", Optional ByVal ColorDepth As Object = "")
            Dim c As System.Web.HttpContext = System.Web.HttpContext.Current
            If mailer Is Nothing Then mailer = IIf(c.Request.Headers("Mailer") = "true", 1, 0)
            Dim d As Date = Now
            Dim conn As New OleDbConnection(c.Application("connectionStringLOG"))
            conn.Open()
            Try
                Dim command As New OleDbCommand("insert into drarario_counterx (site_id, session_id, ip_address, date_entered, thehour, theday, themonth, theyear, week_id, mailer, file_name, info_id, info_title, referer, Browser_version, ScreenSize, ColorDepth, country_code) values (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", conn)
                For Each value As Object In New Object() {Val(site_id & ""), c.Session.SessionID, c.Request.UserHostAddress, d, d.Hour, d.Day, d.Month, d.Year, _
                        DatePart(DateInterval.WeekOfYear, d, Microsoft.VisualBasic.FirstDayOfWeek.System, FirstWeekOfYear.Jan1), Val(mailer & ""), file_name & "", Val(info_id & ""), _
                        info_title & "", referer & "", c.Request.Browser.Browser & " " & c.Request.Browser.Version, ScreenSize & "", ColorDepth & "", c.Session("country_code") & ""}
                    command.Parameters.Add(New OleDbParameter("?", value))
                Next
                command.ExecuteNonQuery()
            Finally
                conn.Close()
            End Try
        End Sub

    End Class
End Namespace
