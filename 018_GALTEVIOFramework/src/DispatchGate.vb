Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.Linq

''' <summary>
''' Centralized pre-dispatch authentication gate.
''' 
''' For every handler (a RemoteObjectHandler subclass) the method is reached only
''' with a valid "authentication" ticket. ServerOnly handlers are assumed to only
''' come from trusted server side callers, and are therefore always refused here.
''' 
''' Every refusal is audited. Mode comes from appSettings key DispatchAuth:
'''   "log"     (default) - audit only; handlers carry on exactly as before.
'''   "enforce"           - requests with a missing/invalid ticket are refused.
'''   "off"               - no audit, no refusal (ServerOnly handlers are still refused).
''' </summary>
Public Class DispatchGate

    ''' <summary>
    ''' Returns True when the request must not be dispatched: always for
    ''' ServerOnly targets, otherwise only in "enforce" mode.
    ''' </summary>
    Public Shared Function Refuse(target As Object, className As String, methodName As String, request As ASObject) As Boolean
        If HttpContext.Current IsNot Nothing Then HttpContext.Current.Items.Remove(ITEMS_KEY)

        If target IsNot Nothing AndAlso Attribute.IsDefined(target.GetType(), GetType(ServerOnlyAttribute), True) Then
            writeLog("refused", "server only", className, methodName, request)
            Return True
        End If

        Dim u As New Utilities()
        Dim mode As String = u.OverrideBlank(u.GetAppSetting("DispatchAuth"), "log").Trim().ToLower()
        If mode = "off" Then Return False

        Dim reason As String = refusalReason(target, methodName, request, u)
        If reason.Length = 0 Then Return False

        writeLog(If(mode = "enforce", "refused", "logged"), reason, className, methodName, request)
        Return (mode = "enforce")
    End Function

    ''' <summary>The error object handed to the Flex clients when enforce mode refuses a handler request.</summary>
    Public Shared Function RefusalError() As ASObject
        Dim result As New ASObject()
        result.Add("message", "Invalid Authentication")
        result.Add("entity", "row")
        result.Add("rowIndex", "")
        result.Add("errorType", "")
        Return result
    End Function

    ''' <summary>
    ''' Returns the verified Claims for the ticket already parsed for this
    ''' request, or Nothing. Handlers use this to avoid parsing the ticket a second time.
    ''' Bound to the exact request object and ticket.
    ''' </summary>
    Public Shared Function VerifiedClaims(request As ASObject, authTicket As String) As AuthTicket.Claims
        If request Is Nothing OrElse HttpContext.Current Is Nothing Then Return Nothing
        Dim v As Verified = TryCast(HttpContext.Current.Items(ITEMS_KEY), Verified)
        If v Is Nothing OrElse Not ReferenceEquals(v.Request, request) Then Return Nothing
        If Not String.Equals(v.Ticket, authTicket, StringComparison.Ordinal) Then Return Nothing
        Return v.Claims
    End Function

    Private Shared Function refusalReason(target As Object, methodName As String, request As ASObject, u As Utilities) As String
        If target Is Nothing Then Return ""
        If Not TypeOf target Is RemoteObjectHandler Then Return "not a handler"

        Dim candidates As New List(Of System.Reflection.MethodInfo)
        For Each mi As System.Reflection.MethodInfo In target.GetType().GetMethods(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public)
            If Not String.Equals(mi.Name, methodName, StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim declaringType As Type = mi.GetBaseDefinition().DeclaringType
            If declaringType Is Nothing OrElse Not declaringType.IsSubclassOf(GetType(RemoteObjectHandler)) Then Continue For
            Dim params() As System.Reflection.ParameterInfo = mi.GetParameters()
            If params.Length = 0 OrElse Not params(0).ParameterType.IsAssignableFrom(GetType(ASObject)) Then Continue For
            If params.Skip(1).Any(Function(p) Not p.IsOptional) Then Continue For
            candidates.Add(mi)
        Next
        If candidates.Count = 0 Then Return "not a handler method"

        If candidates.All(Function(m) Attribute.IsDefined(m, GetType(AllowAnonymousAttribute), True)) Then Return ""

        Dim ticket As String = u.OverrideBlank(request("authentication"))
        Dim claims As AuthTicket.Claims = Nothing
        Dim ticketValid As Boolean
        Try
            ticketValid = u.parseAuthTicket(ticket, claims, False, Nothing)
        Catch
            ticketValid = False
        End Try
        If Not ticketValid Then Return If(ticket.Length = 0, "no ticket", "invalid ticket")

        ' Even a ticket that parses cleanly may belong to a deactivated
        ' user - confirm the resolved user is still active.
        If claims.UserKey > 0 Then
            Dim userDAL As New DAL
            userDAL.AddParameter("@UserKey", claims.UserKey, 0, 0)
            userDAL.AddParameter("@CompanyKey", claims.CompanyKey, 0, 0)
            userDAL.ExecNonQuery("sptUserIsActive")
            If userDAL.ReturnValue < 0 Then Return "inactive user"
        End If

        If HttpContext.Current IsNot Nothing Then
            HttpContext.Current.Items(ITEMS_KEY) = New Verified(request, ticket, claims)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Appends a tab separated audit line to the application's log directory.
    ''' Never throws - auditing must not impact dispatch.
    ''' </summary>
    Private Shared Sub writeLog(result As String, reason As String, className As String, methodName As String, request As ASObject)
        Try
            Dim ipAddress As String = ""
            Dim appPath As String = ""
            If HttpContext.Current IsNot Nothing Then
                ipAddress = HttpContext.Current.Request.UserHostAddress
                appPath = HttpContext.Current.Request.ApplicationPath
            End If
            Dim logPath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "log")
            Dim line As String = String.Join(vbTab, {
                Now.ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ssZ"),
                result,
                reason,
                className & "." & methodName,
                appPath,
                ipAddress,
                Convert.ToString(request("app"))
            })
            SyncLock logLock
                IO.Directory.CreateDirectory(logPath)
                IO.File.AppendAllText(IO.Path.Combine(logPath, Now.ToString("yyyyMMdd") & "-dispatchauth.wjlog"), line & vbNewLine)
            End SyncLock
        Catch
            'Swallow it
        End Try
    End Sub

    Private Shared ReadOnly logLock As New Object
    Private Shared ReadOnly ITEMS_KEY As New Object

    Private NotInheritable Class Verified
        Public ReadOnly Request As ASObject
        Public ReadOnly Ticket As String
        Public ReadOnly Claims As AuthTicket.Claims

        Public Sub New(request As ASObject, ticket As String, claims As AuthTicket.Claims)
            Me.Request = request
            Me.Ticket = ticket
            Me.Claims = claims
        End Sub
    End Class
End Class
