' Serves remote calls from a client: each public method first runs initRequest through the base
' class, then loads data or calls an HMRC helper, puts results into the response data or tables,
' and returns the base response. State such as parms, data, dal, companyKey and userKey is read
' after initRequest, so every public entry point calls it before anything else. testAction builds
' a set of client and vendor headers from the current web request and client-sent screen values,
' then passes them through a temporary SQL table so they come back as a table. apiCreateUser
' stores the created user's details against the current user key.
Imports GALTEVIO.Framework
Imports System.Net


Namespace WJAPP.Modules.Template
Public Class tmp_class
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' The right id which is used to check access rights.
    ''' </summary>
    Protected Overrides ReadOnly Property actionRightID() As String
        Get
            ' An empty id is returned; what checkAccess does with it is decided in the base class.
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Runs packageSetup only when loaded("loaded") reports false, then also fetches the hello-user
    ''' response when the ENTITY_KEY parameter equals 1.
    ''' </summary>
    Public Function loadModule(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        ' When initialisation fails, the base response is returned as is, and no access check or
        ' setup runs.
        If Not MyBase.initRequest(request, True, False) Then Return MyBase.response

        If Not MyBase.checkAccess() Then Return MyBase.setResponseAccessDenied()

        If Not MyBase.loaded("loaded") Then
            MyBase.packageSetup(data)
        End If

        ' The fallback argument is 0, so the hello-user call runs only for an explicit value of 1.
        If u.OverrideBlank(parms("ENTITY_KEY"), 0) = 1 Then
            ' This is the public overload, so initRequest runs a second time on the same request;
            ' its returned response is discarded and setResponse below builds the final one.
            apiGetHelloUser(request)
        End If

        Return MyBase.setResponse()

    End Function
    Public Function testAction(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If Not MyBase.initRequest(request, True, False) Then Return MyBase.response

        ' The helper functions below index into this object, so the client must send it with
        ' width, height, colorDepth, innerWidth, innerHeight, plugins and doNotTrack entries.
        Dim screenVars As com.TheSilentGroup.Fluorine.ASObject = parms("screenVars")

        ' Creates an HttpWebRequest to retrieve the page 
        Dim myHttpWebRequest As HttpWebRequest = System.Net.WebRequest.Create("https://app.service.example/Service.aspx")

        ' Adds a header to the request 
        myHttpWebRequest.Headers.Add("Gov-Client-Connection-Method", "WEB_APP_VIA_SERVER") 'MUST
        ' The request is only created here and never sent; its Headers collection serves as the
        ' ordered list of name/value pairs that the loop below stores in both URL-decoded and raw
        ' form.
        myHttpWebRequest.Headers.Add("Gov-Client-Public-IP", System.Web.HttpUtility.UrlEncode(System.Web.HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")))
        ' The port is added without URL encoding, unlike the addresses.
        myHttpWebRequest.Headers.Add("Gov-Client-Public-Port", System.Web.HttpContext.Current.Request.ServerVariables("REMOTE_PORT"))
        myHttpWebRequest.Headers.Add("Gov-Client-Device-ID", "")
        ' Joins user name and company key with an underscore, e.g. user "user1" and company 42
        ' give "...=user1_42" before encoding.
        myHttpWebRequest.Headers.Add("Gov-Client-User-IDs", System.Web.HttpUtility.UrlEncode("DORLEMEX-UserAcct-CompanyKey=" & MyBase.userName & "_" & companyKey.ToString))
        ' A value such as "UTC+01:00" is encoded to "UTC%2b01%3a00", so the stored raw and decoded
        ' columns differ.
        myHttpWebRequest.Headers.Add("Gov-Client-Timezone", System.Web.HttpUtility.UrlEncode(getUTCTimeZone()))
        myHttpWebRequest.Headers.Add("Gov-Client-Local-IPs", "")
        ' The '&' separators built by the helper are not encoded here, unlike the time zone.
        myHttpWebRequest.Headers.Add("Gov-Client-Screens", getScreenVars(screenVars))
        myHttpWebRequest.Headers.Add("Gov-Client-Window-Size", getWindowVars(screenVars))
        myHttpWebRequest.Headers.Add("Gov-Client-Browser-Plugins", getPlugins(screenVars))
        myHttpWebRequest.Headers.Add("Gov-Client-Browser-JS-User-Agent", System.Web.HttpUtility.UrlEncode(System.Web.HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT")))
        myHttpWebRequest.Headers.Add("Gov-Client-Browser-Do-Not-Track", getDoNotTrack(screenVars))
        myHttpWebRequest.Headers.Add("Gov-Client-Multi-Factor", "")

        myHttpWebRequest.Headers.Add("Gov-Vendor-Version", System.Web.HttpUtility.UrlEncode("DORLEMEX_Version=" & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString))
        myHttpWebRequest.Headers.Add("Gov-Vendor-License-IDs", "")
        myHttpWebRequest.Headers.Add("Gov-Vendor-Public-IP", System.Web.HttpUtility.UrlEncode(System.Web.HttpContext.Current.Request.ServerVariables("LOCAL_ADDR")))
        ' Each address is encoded on its own, while the "by=", "&for=" separators stay literal.
        myHttpWebRequest.Headers.Add("Gov-Vendor-Forwarded", "by=" & System.Web.HttpUtility.UrlEncode(System.Web.HttpContext.Current.Request.ServerVariables("LOCAL_ADDR")) & "&for=" & System.Web.HttpUtility.UrlEncode(System.Web.HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")))

        ' A temp table lives only in its connection session, so AutoCloseConnection is turned off
        ' first to keep one connection for the create, insert and select, and turned back on after
        ' the select.
        Dim sql As String = "CREATE TABLE #tbl (RecordKey int NOT NULL IDENTITY(1, 1) PRIMARY KEY, RecordName varchar(50) NOT NULL, RecordValue varchar(max) NULL, RecordValueRaw varchar(max) NULL)"
        dal.AutoCloseConnection = False
        dal.RemoveParameters()
        dal.ExecNonQuery(CommandType.Text, sql)
        sql = ""
        ' Builds one multi-row VALUES list with one tuple per header, separated by commas.
        For Each key As String In myHttpWebRequest.Headers.AllKeys
            Dim value As String = myHttpWebRequest.Headers.Get(key)
            If sql.Length > 0 Then sql &= ","
            ' RecordValue takes the decoded value and RecordValueRaw the value as added; each
            ' becomes NULL when empty, and single quotes are doubled so the literal stays closed.
            sql &= vbCrLf & "('" & key & "', " & IIf(System.Web.HttpUtility.UrlDecode(value).Length > 0, "'" & System.Web.HttpUtility.UrlDecode(value).Replace("'", "''") & "'", "NULL") & ", " & IIf(value.Length > 0, "'" & value.Replace("'", "''") & "'", "NULL") & ")"
        Next

        ' Guards against an INSERT with an empty VALUES list if no headers were added.
        If sql.Length > 0 Then
            sql = "INSERT INTO #tbl (RecordName, RecordValue, RecordValueRaw) VALUES " & sql
            dal.RemoveParameters()
            dal.ExecNonQuery(CommandType.Text, sql)
        End If

        sql = "Select RecordKey, RecordName, RecordValue, RecordValueRaw FROM #tbl"
        dal.RemoveParameters()
        ' The identity RecordKey numbers rows in insertion order, matching the order of the header
        ' loop.
        dt = dal.ExecuteDataTable(CommandType.Text, sql)
        dal.AutoCloseConnection = True

        MyBase.addTable(dt, "testData")

        Return MyBase.setResponse()

    End Function

    ''' <summary>
    ''' Formats the standard offset of the zone at timeZoneIndex as "UTC±hh:mm", ignoring daylight
    ''' saving; e.g. an offset of -3:30 gives Hours -3 and Minutes -30, so "UTC-03:30", and a zone
    ''' that is not found gives "UTC+00:00".
    ''' </summary>
    Private Function getUTCTimeZone() As String

        Dim returnValue As String = "UTC"
        Dim tz As Win32TimeZone = TimeZones.GetTimeZone(timeZoneIndex)
        Dim tso As TimeSpan
        Dim isOperator As String = "+"
        Dim hrs As String = "00"
        Dim mns As String = "00"
        If tz IsNot Nothing Then
            tso = tz.StandardOffset
            ' TimeSpan parts share the offset's sign, so -0:30 has Hours 0 and Minutes -30;
            ' testing both catches that case.
            If tso.Hours < 0 Or tso.Minutes < 0 Then isOperator = "-"
            hrs = Math.Abs(tso.Hours).ToString
            ' Pads to two digits only; offset hours and minutes never need more.
            If hrs.Length = 1 Then hrs = "0" & hrs
            mns = Math.Abs(tso.Minutes).ToString
            If mns.Length = 1 Then mns = "0" & mns
        End If

        Return returnValue & isOperator & hrs & ":" & mns

    End Function
    ''' <summary>
    ''' Each missing value is passed 0 as its fallback; e.g. 1920, 1080 and 24 give
    ''' "width=1920&amp;height=1080&amp;colour-depth=24".
    ''' </summary>
    Private Function getScreenVars(screenVars As com.TheSilentGroup.Fluorine.ASObject) As String

        Dim returnValue As String

        Dim w As Integer = u.OverrideBlank(screenVars("width"), 0)
        Dim h As Integer = u.OverrideBlank(screenVars("height"), 0)
        Dim cd As Integer = u.OverrideBlank(screenVars("colorDepth"), 0)

        returnValue = "width=" & w.ToString & "&height=" & h.ToString & "&colour-depth=" & cd.ToString

        Return returnValue

    End Function
    ''' <summary>
    ''' Uses the inner window size, e.g. 1280 by 720 gives "width=1280&amp;height=720".
    ''' </summary>
    Private Function getWindowVars(screenVars As com.TheSilentGroup.Fluorine.ASObject) As String

        Dim returnValue As String

        Dim w As Integer = u.OverrideBlank(screenVars("innerWidth"), 0)
        Dim h As Integer = u.OverrideBlank(screenVars("innerHeight"), 0)

        returnValue = "width=" & w.ToString & "&height=" & h.ToString

        Return returnValue

    End Function
    Private Function getPlugins(screenVars As com.TheSilentGroup.Fluorine.ASObject) As String

        Dim returnValue As String = ""

        ' Each element is URL-encoded on its own and joined with commas, e.g. "PDF Viewer" and
        ' "Chrome PDF" give "PDF+Viewer,Chrome+PDF"; an empty array gives an empty string.
        Dim plugins As System.Array = screenVars("plugins")

        For Each plugin As String In plugins
            If returnValue.Length > 0 Then returnValue &= ","
            returnValue &= System.Web.HttpUtility.UrlEncode(plugin)
        Next

        Return returnValue

    End Function
    Private Function getDoNotTrack(screenVars As com.TheSilentGroup.Fluorine.ASObject) As String

        Dim returnValue As String = ""

        Dim caseVar As Object = screenVars("doNotTrack")
        ' "1" maps to "true", "0" to "false", and any other value leaves the result empty.
        If caseVar = "1" Then
            returnValue = "true"
        ElseIf caseVar = "0" Then
            returnValue = "false"
        End If

        Return returnValue

    End Function

    ''' <summary>
    ''' Checks access against "tTask" with a task key of 0, then expects the stored procedure to
    ''' return at least three result sets in the order new issues, read issues, paid enhancements.
    ''' </summary>
    Public Function loadDashboard(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If Not MyBase.initRequest(request, True, False) Then Return MyBase.response

        Dim taskKey As Long = 0
        If Not MyBase.checkAccess("tTask", taskKey) Then Return MyBase.setResponseAccessDenied()

        dal.RemoveParameters()
        dal.AddParameter("@UserKey", userKey)

        Dim ds As DataSet = dal.ExecuteDataset("sptIssueGetDash")

        MyBase.addTable(ds.Tables(0), "newIssues")
        MyBase.addTable(ds.Tables(1), "readIssues")
        MyBase.addTable(ds.Tables(2), "paidEnhancements")

        Return MyBase.setResponse()

    End Function

    Public Function apiGetHelloWorld(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If Not MyBase.initRequest(request, True, False) Then Return MyBase.response

        ' The third argument names the call; getHelloWorld fills data("apiResponse") and
        ' errorsExist, which are read below.
        Dim oHMRC As New HMRC(companyKey, userKey, "HelloWorld")

        oHMRC.getHelloWorld()

        ' The response is added even when errors exist, so the client gets whatever apiResponse
        ' holds alongside the generic error message.
        data.Add("apiResponse", oHMRC.data("apiResponse"))
        If oHMRC.errorsExist Then
            MyBase.appendError("There was a problem contacting the service. Please try again later.", "row")
        End If

        Return MyBase.setResponse()

    End Function

    Public Function apiGetHelloApplication(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If Not MyBase.initRequest(request, True, False) Then Return MyBase.response

        ' Follows the same pattern as apiGetHelloWorld, with the "HelloApplication" label.
        Dim oHMRC As New HMRC(companyKey, userKey, "HelloApplication")

        oHMRC.getHelloApplication()

        data.Add("apiResponse", oHMRC.data("apiResponse"))
        If oHMRC.errorsExist Then
            MyBase.appendError("There was a problem contacting the service. Please try again later.", "row")
        End If

        Return MyBase.setResponse()

    End Function

    Public Function apiCreateUser(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If Not MyBase.initRequest(request, True, False) Then Return MyBase.response

        Dim oHMRC As New HMRC(companyKey, userKey, "CreateUsers")

        oHMRC.createUser()

        If oHMRC.errorsExist Then
            MyBase.appendError("There was a problem contacting the service. Please try again later.", "row")
        Else

            ' The response is expected to hold an individualDetails object with a nested address
            ' object; the INSERT below reads fields from both.
            Dim createUser As com.TheSilentGroup.Fluorine.ASObject = oHMRC.data("apiResponse")
            data.Add("apiResponse", createUser)

            Try

                ' Existing rows for this user are moved to UserKey 0 rather than deleted, so only
                ' the row inserted next stays linked to the user.
                Dim sql As String = "UPDATE tHmrcUser SET UserKey = 0 WHERE UserKey = " & userKey
                dal.RemoveParameters()
                dal.ExecNonQuery(CommandType.Text, sql)

                ' Each field becomes NULL when empty or a quoted literal with doubled single
                ' quotes; the password goes through u.Encrypt before storage, and the last value
                ' has no trailing comma so the closing parenthesis follows it.
                sql = "INSERT INTO tHmrcUser (" & _
                                "   UserKey," & _
                                "   HmrcUsername," & _
                                "   HmrcPassword," & _
                                "   FirstName," & _
                                "   LastName," & _
                                "   FullName," & _
                                "   Email," & _
                                "   DateOfBirth," & _
                                "   Address1," & _
                                "   Address2," & _
                                "   PostalCode," & _
                                "   SaUtr," & _
                                "   Nino," & _
                                "   MtdItId," & _
                                "   EoriNumber," & _
                                "   Vrn," & _
                                "   VatRegistrationDate" & _
                                ")" & _
                                "VALUES (" & userKey.ToString & "," & _
                                IIf(u.OverrideBlank(createUser("userId")).Length > 0, "'" & u.OverrideBlank(createUser("userId")).Replace("'", "''") & "',", "NULL,") & _
                                IIf(u.OverrideBlank(createUser("password")).Length > 0, "'" & u.OverrideBlank(u.Encrypt(createUser("password"))).Replace("'", "''") & "',", "NULL,") & _
                                IIf(u.OverrideBlank(createUser("individualDetails")("firstName")).Length > 0, "'" & u.OverrideBlank(createUser("individualDetails")("firstName")).Replace("'", "''") & "',", "NULL,") & _
                                IIf(u.OverrideBlank(createUser("individualDetails")("lastName")).Length > 0, "'" & u.OverrideBlank(createUser("individualDetails")("lastName")).Replace("'", "''") & "',", "NULL,") & _
                                IIf(u.OverrideBlank(createUser("userFullName")).Length > 0, "'" & u.OverrideBlank(createUser("userFullName")).Replace("'", "''") & "',", "NULL,") & _
                                IIf(u.OverrideBlank(createUser("emailAddress")).Length > 0, "'" & u.OverrideBlank(createUser("emailAddress")).Replace("'", "''") & "',", "NULL,") & _
                                IIf(u.OverrideBlank(createUser("individualDetails")("dateOfBirth")).Length > 0, "'" & u.OverrideBlank(createUser("individualDetails")("dateOfBirth")).Replace("'", "''") & "',", "NULL,") & _
                                IIf(u.OverrideBlank(createUser("individualDetails")("address")("line1")).Length > 0, "'" & u.OverrideBlank(createUser("individualDetails")("address")("line1")).Replace("'", "''") & "',", "NULL,") & _
                                IIf(u.OverrideBlank(createUser("individualDetails")("address")("line2")).Length > 0, "'" & u.OverrideBlank(createUser("individualDetails")("address")("line2")).Replace("'", "''") & "',", "NULL,") & _
                                IIf(u.OverrideBlank(createUser("individualDetails")("address")("postcode")).Length > 0, "'" & u.OverrideBlank(createUser("individualDetails")("address")("postcode")).Replace("'", "''") & "',", "NULL,") & _
                                IIf(u.OverrideBlank(createUser("saUtr")).Length > 0, "'" & u.OverrideBlank(createUser("saUtr")).Replace("'", "''") & "',", "NULL,") & _
                                IIf(u.OverrideBlank(createUser("nino")).Length > 0, "'" & u.OverrideBlank(createUser("nino")).Replace("'", "''") & "',", "NULL,") & _
                                IIf(u.OverrideBlank(createUser("mtdItId")).Length > 0, "'" & u.OverrideBlank(createUser("mtdItId")).Replace("'", "''") & "',", "NULL,") & _
                                IIf(u.OverrideBlank(createUser("eoriNumber")).Length > 0, "'" & u.OverrideBlank(createUser("eoriNumber")).Replace("'", "''") & "',", "NULL,") & _
                                IIf(u.OverrideBlank(createUser("vrn")).Length > 0, "'" & u.OverrideBlank(createUser("vrn")).Replace("'", "''") & "',", "NULL,") & _
                                IIf(u.OverrideBlank(createUser("vatRegistrationDate")).Length > 0, "'" & u.OverrideBlank(createUser("vatRegistrationDate")).Replace("'", "''") & "'", "NULL") & ")"
                dal.RemoveParameters()
                dal.ExecNonQuery(CommandType.Text, sql)

            Catch ex As Exception
                ' A database error is reported as a row error, but apiResponse was already added,
                ' so the client still receives the created user.
                MyBase.appendError(ex.Message, "row")
            End Try

        End If

        Return MyBase.setResponse()

    End Function

    ''' <summary>
    ''' Initialises the request, then uses the shared private routine that loadModule also reaches.
    ''' </summary>
    Public Function apiGetHelloUser(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If Not MyBase.initRequest(request, True, False) Then Return MyBase.response

        apiGetHelloUser()

        Return MyBase.setResponse()

    End Function

    ''' <summary>
    ''' Relies on initRequest having already run, since it reads companyKey, userKey and data.
    ''' </summary>
    Private Sub apiGetHelloUser()

        Dim oHMRC As New HMRC(companyKey, userKey, "HelloUser")

        oHMRC.getHelloUser()

        data.Add("apiResponse", oHMRC.data("apiResponse"))
        If oHMRC.errorsExist Then
            MyBase.appendError("There was a problem contacting the service. Please try again later.", "row")
        End If

    End Sub

End Class
End Namespace
