Option Compare Text

Imports System.Web
Imports System.Text.RegularExpressions
Imports torveVex.TaldaTo

Namespace MJLOG

Public Class FusionCharts
    ' Define Context object. Will come handy to access ASP intrinsic objects
    Dim _context As HttpContext = HttpContext.Current

    ' Define other variables to be used
    Dim theday As Object = _context.Request("theday")
    Dim themonth As Object = _context.Request("themonth")
    Dim theyear As Object = _context.Request("theyear")
    Dim week_id As Object = _context.Request("week_id")
    Dim site_id As Object = _context.Session("site_id")
    Dim xtable_name As Object = _context.Request("xtable_name")

    Dim filter_mode As Object = _context.Request("filter_mode")
    Dim thefilter As Object = _context.Request("thefilter")
    Dim mailer As Object = _context.Request("mailer")
    Dim date_format As Object = _context.Request("date_format")
    Dim colorARR(100) As Object

    Dim strFCXMLData As New Text.StringBuilder

    Public Sub New()
        Dim arrColorCodeSets(7) As String
        Dim toggleColorIndex As Integer = 0
        Dim N As Integer = 0
        arrColorCodeSets(0) = "33FF66"
        arrColorCodeSets(1) = "FF6600"
        arrColorCodeSets(2) = "3399FF"
        arrColorCodeSets(3) = "009966"
        arrColorCodeSets(4) = "CC3399"
        arrColorCodeSets(5) = "FFCC33"
        arrColorCodeSets(6) = "6699CC"
        arrColorCodeSets(7) = "CC3366"

        For N = 0 To 100
            colorARR(N) = arrColorCodeSets(toggleColorIndex)
            If toggleColorIndex < UBound(arrColorCodeSets) Then
                toggleColorIndex = toggleColorIndex + 1
            Else
                toggleColorIndex = 0
            End If
        Next

        ' Keep only digits in numbers and only name characters in table and column names
        If Not theday Is Nothing Then theday = Regex.Replace(CStr(theday), "[^0-9]", "")
        If Not themonth Is Nothing Then themonth = Regex.Replace(CStr(themonth), "[^0-9]", "")
        If Not theyear Is Nothing Then theyear = Regex.Replace(CStr(theyear), "[^0-9]", "")
        If Not week_id Is Nothing Then week_id = Regex.Replace(CStr(week_id), "[^0-9]", "")
        If Not xtable_name Is Nothing Then xtable_name = Regex.Replace(CStr(xtable_name), "[^\w.]", "")
        If Not filter_mode Is Nothing Then filter_mode = Regex.Replace(CStr(filter_mode), "[^\w]", "")

        If (week_id = "") Then
            week_id = "0"
        End If

    End Sub

#Region "FusionChartsData"
    ' Region for getting data in XML format, this can be used for your application controllers
    ' No other code other than fetching data goes here

    ' 2. Get XML Data for chart
    Public ReadOnly Property getXMLData() As String
        ' In this method we will actually 
        ' 1) connect to a database server
        ' 2) Fetch details and append it to the xml
        ' 3) Close the connection.
        ' 4) return an XML string containing chart definition to calling template/page
        Get
            Dim strGroupBy As Object

            Dim strCaption As Object
            Dim strsubCaption As Object

            Dim strQuery As Object


            Dim objRs As TaldaTo.Recordset

            Dim sXML As New System.Text.StringBuilder

            Select Case date_format
                Case "day"
                    strQuery = "select  COUNT (session_id) AS number_of_visits ,thehour from " & xtable_name & " WHERE "
                    strGroupBy = " GROUP BY thehour order by thehour"
                    strCaption = "User trends -  Requests Per Hour"
                    strsubCaption = "Time Of Day"
                Case "week"
                    strQuery = "select  COUNT (session_id) AS number_of_visits ,theday,themonth from " & xtable_name & " WHERE "
                    strGroupBy = " GROUP BY theday ,themonth order by theday,themonth"
                    strCaption = "User trends -  Requests Per Day"
                    strsubCaption = "Day In Week"
                Case "month"
                    strQuery = "select  COUNT (session_id) AS number_of_visits  ,theday from " & xtable_name & " WHERE "
                    strGroupBy = " GROUP BY  theday order by theday"
                    strCaption = "User trends -  Requests Per Day"
                    strsubCaption = "Day In Month"
                Case "year"
                    strQuery = "select  COUNT (session_id) AS number_of_visits ,themonth from " & xtable_name & " WHERE "
                    strGroupBy = " GROUP BY themonth order by themonth"
                    strCaption = "User trends -  Requests Per Month"
                    strsubCaption = "Month In Year"
            End Select

            strQuery = strQuery & "  site_id=" & site_id

            ' Generate Regular Query....
            If theyear <> "0" Then strQuery = strQuery & " and theyear=" & theyear

            ' If a month is defined. This information should go to the import
            If (themonth)<> "0" Then strQuery = strQuery & " and themonth=" & themonth

            ' If a day is defined. This information should go to the import
            If (date_format = "day" And theday <> "0") Then strQuery = strQuery & " and theday=" & theday

            ' If a week is defined. This information should go to the import
            If (date_format = "week" And week_id <> "0") Then strQuery = strQuery & " and week_id=" & week_id

            ' If this pages comes with an InfoId or a DrillDown Value
            ' this condition would's have been true
            If (thefilter <> "") Then
                If (filter_mode <> "info_id") Then
                    strQuery = strQuery & " and " & xtable_name & "." & filter_mode & "='" & Replace(CStr(thefilter), "'", "''") & "'"
                Else
                    strQuery = strQuery & " and " & xtable_name & "." & filter_mode & "=" & Regex.Replace(CStr(thefilter), "[^0-9]", "")
                End If
            End If

            'give the option to show  only visits
            If (mailer <> "1") Then
                strQuery = strQuery & " and mailer=0"
            Else
                strQuery = strQuery & " and mailer=1"
            End If


            strQuery = strQuery & strGroupBy


            ' Create recordset
            Dim toggleColor As Object

            objRs = New TaldaTo.Recordset

            objRs.connectionString = _context.Session("connectionStringLOG")
            objRs.open(strQuery, False, False)

            sXML.Append("<graph caption='" & strCaption & "' subCaption='" & date_format & " Report' yAxisName='Number Of Requests' xAxisName='" & strsubCaption & "' numdivlines='2' zeroPlaneColor='333333' zeroPlaneAlpha='90'  canvasbgcolor='F1F1F1' gridbgcolor='F1F1F1' hovercapbg='FFECAA' hovercapborder='F47E00' divlinecolor='F47E00'>" & vbNewLine)

            ' Iterate through each record

            Dim i As Object = 1
            Select Case date_format
                Case "day"
                    For i = 0 To 23
                        toggleColor = colorARR(i)
                        If Not objRs.eof Then

                            If CInt(i) = CInt(objRs("thehour")) Then
                                sXML.Append("<set name='" & i & "' link='javascript:filter(""thehour""," & i & ");' value='" & CInt(objRs("number_of_visits")) & "' color='" & toggleColor & "'/>" & vbNewLine)
                                If Not objRs.eof Then objRs.movenext()
                            End If
                        End If
                    Next i

                Case "week"
                    Do While Not objRs.eof
                        'Determine toggle color for chart item - every item gets a new color
                        toggleColor = colorARR(i)
                        sXML.Append("<set name='" & objRs("theday") & "/" & objRs("themonth") & "' value='" & CInt(objRs("number_of_visits")) & "' color='" & toggleColor & "'/>" & vbNewLine)

                        i = i + 1
                        objRs.movenext()

                    Loop

                Case "month"

                    Do While Not objRs.eof
                        'Determine toggle color for chart item - every item gets a new color
                        toggleColor = colorARR(i)
                        sXML.Append("<set name='" & objRs("theday") & "' value='" & CInt(objRs("number_of_visits")) & "' color='" & toggleColor & "'/>" & vbNewLine)

                        i = i + 1
                        objRs.movenext()

                    Loop

                Case "year"
                    Do While Not objRs.eof
                        'Determine toggle color for chart item - every item gets a new color
                        toggleColor = colorARR(i)
                        sXML.Append("<set name='" & objRs("themonth") & "'  value='" & CInt(objRs("number_of_visits")) & "' color='" & toggleColor & "'/>" & vbNewLine)

                        i = i + 1
                        objRs.movenext()

                    Loop

            End Select

            sXML.Append("</graph>")
            objRs.close()
            objRs = Nothing
            Return sXML.ToString


        End Get

    End Property

    'User agents 
    Public ReadOnly Property BrowsersGetXMLData() As String
        Get

            strFCXMLData.Append("<graph caption='User Agents' bgColor='F1f1f1' decimalPrecision='0' showPercentageValues='0' showNames='1' numberPrefix='' showValues='1' showPercentageInLabel='0' pieYScale='45' pieBorderAlpha='40' pieFillAlpha='70' pieSliceDepth='15' pieRadius='100'>")

            ' Fecthing data from database
            ' ---------------------------
            Dim strQuery As Object

            strQuery = "select COUNT (Browser_version) as number_of_visits ,Browser_version from " & xtable_name & " WHERE "

            strQuery = strQuery & " theyear=" & theyear
            strQuery = strQuery & " and site_id=" & site_id

            Dim dataReporter As New reporter
            dataReporter.date_format = date_format
            strQuery = strQuery & dataReporter.generateWhere(filter_mode, xtable_name, theday, themonth, week_id, thefilter, mailer)



            strQuery = strQuery & " GROUP BY Browser_version "
            strQuery = strQuery & " order by COUNT (Browser_version) desc"


            ' Create recordset
            Dim objRs As TaldaTo.Recordset
            objRs = New TaldaTo.Recordset

            objRs.connectionString = _context.Session("connectionStringLOG")
            objRs.open(strQuery, False, False)

            ' Iterate through each record
            Dim i As Object = 0

            ' loop through all the items
            While Not objRs.eof
                strFCXMLData.Append("<set ")
                ' Slice the first slice
                If (i = 0) Then strFCXMLData.Append("isSliced='1' ")

                ' Append data
                strFCXMLData.Append("name='" & System.Security.SecurityElement.Escape(objRs("Browser_version")) & "' value='" & CInt(objRs("number_of_visits")) & "' color='" & colorARR(i Mod 101) & "'/> ")
                i = i + 1
                objRs.movenext()
            End While

            ' Close recordset and connection objects
            objRs.close()
            objRs = Nothing

            ' Terminate the XML string
            strFCXMLData.Append(" </graph>")

            ' Finally, return the XML string
            Return strFCXMLData.ToString
        End Get
    End Property

    'Country
    Public ReadOnly Property CountryGetXMLData() As String
        Get

            strFCXMLData.Append("<graph caption='Countries' subCaption='' yaxisname='Number of visits' xaxisname='' numdivlines='2' zeroPlaneColor='333333' zeroPlaneAlpha='40'  canvasbgcolor='FFC700' gridbgcolor='FFECAA' hovercapbg='FFECAA' hovercapborder='F47E00' divlinecolor='F47E00'>")

            ' Fecthing data from database
            ' ---------------------------
            Dim strQuery As Object

            strQuery = "SELECT countryLONG, COUNT (" & xtable_name & ".ip_address) AS number_of_visits " & _
            " FROM " & xtable_name & " RIGHT OUTER JOIN drarario_country ON drarario_country.countrySHORT=" & xtable_name & ".country_code " & _
            " WHERE " & xtable_name & ".site_id = " & site_id & "  and  theyear=" & theyear

            Dim dataReporter As New reporter
            dataReporter.date_format = date_format
            strQuery = strQuery & dataReporter.generateWhere(filter_mode, xtable_name, theday, themonth, week_id, thefilter, mailer)

            strQuery = strQuery & "  GROUP BY countryLONG  "
            strQuery = strQuery & " ORDER BY COUNT (" & xtable_name & ".ip_address) DESC"


            ' Create recordset
            Dim objRs As TaldaTo.Recordset
            objRs = New TaldaTo.Recordset

            objRs.connectionString = _context.Session("connectionStringLOG")
            objRs.open(strQuery, False, False)

            ' Iterate through each record
            Dim i As Object = 0

            ' loop through all the items
            While Not objRs.eof
                strFCXMLData.Append("<set ")
                ' Slice the first slice
                If (i = 0) Then strFCXMLData.Append("isSliced='1' ")

                ' Append data
                strFCXMLData.Append("name='" & System.Security.SecurityElement.Escape(objRs("countryLONG")) & "' value='" & CInt(objRs("number_of_visits")) & "' color='" & colorARR(i Mod 101) & "'/> ")
                i = i + 1
                objRs.movenext()
            End While

            ' Close recordset and connection objects
            objRs.close()
            objRs = Nothing

            ' Terminate the XML string
            strFCXMLData.Append(" </graph>")

            ' Finally, return the XML string
            Return strFCXMLData.ToString
        End Get
    End Property

    'color_depth
    Public ReadOnly Property color_depthXMLData() As String
        Get

            strFCXMLData.Append("<graph caption='Color Depth' bgColor='F1f1f1' decimalPrecision='0' showPercentageValues='0' showNames='1' numberPrefix='' showValues='1' showPercentageInLabel='0' pieYScale='45' pieBorderAlpha='40' pieFillAlpha='70' pieSliceDepth='15' pieRadius='100'>")

            ' Fecthing data from database
            ' ---------------------------
            Dim strQuery As Object

            strQuery = "select COUNT (ColorDepth) as number_of_visits ,ColorDepth  from " & xtable_name & " WHERE "

            strQuery = strQuery & " theyear=" & theyear
            strQuery = strQuery & " and site_id=" & site_id

            Dim dataReporter As New reporter
            dataReporter.date_format = date_format
            strQuery = strQuery & dataReporter.generateWhere(filter_mode, xtable_name, theday, themonth, week_id, thefilter, mailer)


            strQuery = strQuery & " GROUP BY ColorDepth "
            strQuery = strQuery & " order by COUNT (ColorDepth) desc"


            ' Create recordset
            Dim objRs As TaldaTo.Recordset
            objRs = New TaldaTo.Recordset

            objRs.connectionString = _context.Session("connectionStringLOG")
            objRs.open(strQuery, False, False)

            ' Iterate through each record
            Dim i As Object = 0

            ' loop through all the items
            While Not objRs.eof
                strFCXMLData.Append("<set ")
                ' Slice the first slice
                If (i = 0) Then strFCXMLData.Append("isSliced='1' ")

                ' Append data
                strFCXMLData.Append("name='" & System.Security.SecurityElement.Escape(objRs("ColorDepth")) & "' value='" & CInt(objRs("number_of_visits")) & "' color='" & colorARR(i Mod 101) & "'/> ")
                i = i + 1
                objRs.movenext()
            End While

            ' Close recordset and connection objects
            objRs.close()
            objRs = Nothing

            ' Terminate the XML string
            strFCXMLData.Append(" </graph>")

            ' Finally, return the XML string
            Return strFCXMLData.ToString
        End Get
    End Property

    'screen
    Public ReadOnly Property screenXMLData() As String
        Get

            strFCXMLData.Append("<graph caption='Screen Size' bgColor='F1f1f1' decimalPrecision='0' showPercentageValues='0' showNames='1' numberPrefix='' showValues='1' showPercentageInLabel='0' pieYScale='45' pieBorderAlpha='40' pieFillAlpha='70' pieSliceDepth='15' pieRadius='100'>")

            ' Fecthing data from database
            ' ---------------------------
            Dim strQuery As Object

            strQuery = "select COUNT (ScreenSize) as number_of_visits ,ScreenSize  from " & xtable_name & " WHERE "

            strQuery = strQuery & " theyear=" & theyear
            strQuery = strQuery & " and site_id=" & site_id

            Dim dataReporter As New reporter
            dataReporter.date_format = date_format
            strQuery = strQuery & dataReporter.generateWhere(filter_mode, xtable_name, theday, themonth, week_id, thefilter, mailer)

            strQuery = strQuery & " GROUP BY ScreenSize "
            strQuery = strQuery & " order by COUNT (ScreenSize) desc"


            ' Create recordset
            Dim objRs As TaldaTo.Recordset
            objRs = New TaldaTo.Recordset

            objRs.connectionString = _context.Session("connectionStringLOG")
            objRs.open(strQuery, False, False)

            ' Iterate through each record
            Dim i As Object = 0

            ' loop through all the items
            While Not objRs.eof
                strFCXMLData.Append("<set ")
                ' Slice the first slice
                If (i = 0) Then strFCXMLData.Append("isSliced='1' ")

                ' Append data
                strFCXMLData.Append("name='" & System.Security.SecurityElement.Escape(objRs("ScreenSize")) & "' value='" & CInt(objRs("number_of_visits")) & "' color='" & colorARR(i Mod 101) & "'/> ")
                i = i + 1
                objRs.movenext()
            End While

            ' Close recordset and connection objects
            objRs.close()
            objRs = Nothing

            ' Terminate the XML string
            strFCXMLData.Append(" </graph>")

            ' Finally, return the XML string
            Return strFCXMLData.ToString
        End Get
    End Property
#End Region

End Class
End Namespace
