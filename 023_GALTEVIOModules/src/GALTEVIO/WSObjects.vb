' Defines the XML-serialized request and response shapes of a project listing web service, plus
' the service itself, which returns a user's projects with their tasks, dates, statuses and asset
' ids. GetProjects forwards to DORLEMEXGetProjects, which first builds a response echoing the
' caller's header. It then checks the header's User value and the user id, passes the user id and
' optional date bounds to a stored procedure through the DAL object d, and folds the returned rows
' into Project objects, each holding its Task list. Errors are reported as one ServiceMessage in
' the response stack with HighestSeverity set to Fatal. The Specified flags on DateRange decide
' whether each date is serialized, and whether the service sends that bound or DBNull to the
' procedure.
Imports GALTEVIO.Modules
Imports System.Xml.Serialization
Imports System.Web.Services
Imports System.ComponentModel
Imports GALTEVIO.Framework

Namespace Global.GALTEVIO

    <System.SerializableAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.partner.example/domain/ES")> _
    Partial Public Class WSRequestBase
        Inherits Object

        ''' <summary>
        ''' The caller's requesting system and calling function are copied into the response header
        ''' unchanged. User is only compared, never echoed back.
        ''' </summary>
        Private requestingSystemField As String

        Private callFromFunctionField As String

        Private userField As String

        Public Property RequestingSystem() As String
            Get
                Return Me.requestingSystemField
            End Get
            Set(ByVal value As String)
                Me.requestingSystemField = value
            End Set
        End Property

        Public Property CallFromFunction() As String
            Get
                Return Me.callFromFunctionField
            End Get
            Set(ByVal value As String)
                Me.callFromFunctionField = value
            End Set
        End Property

        ''' <summary>
        ''' GetProjects treats this value as an authentication token. It rejects the request unless
        ''' the value equals a fixed literal.
        ''' </summary>
        Public Property User() As String
            Get
                Return Me.userField
            End Get
            Set(ByVal value As String)
                Me.userField = value
            End Set
        End Property
    End Class

    <System.SerializableAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.partner.example/domain/Graphics")> _
    Partial Public Class Task
        Inherits Object

        Private taskNameField As String

        Private taskIdField As String

        ''' <summary>
        ''' Set from the procedure's numeric TaskStatus column: "1" gives PENDING, "2" gives
        ''' COMPLETED, and anything else gives OTHERS.
        ''' </summary>
        Private statusField As TaskStatus

        Private dateRangeField As DateRange

        Private assetListField() As String

        Public Property TaskName() As String
            Get
                Return Me.taskNameField
            End Get
            Set(ByVal value As String)
                Me.taskNameField = value
            End Set
        End Property

        Public Property TaskId() As String
            Get
                Return Me.taskIdField
            End Get
            Set(ByVal value As String)
                Me.taskIdField = value
            End Set
        End Property

        Public Property Status() As TaskStatus
            Get
                Return Me.statusField
            End Get
            Set(ByVal value As TaskStatus)
                Me.statusField = value
            End Set
        End Property

        Public Property DateRange() As DateRange
            Get
                Return Me.dateRangeField
            End Get
            Set(ByVal value As DateRange)
                Me.dateRangeField = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as a wrapper element holding one AssetId element per string. With IsNullable
        ''' False, Nothing entries are left out rather than written as nil elements.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("AssetId", IsNullable:=False)> _
        Public Property AssetList() As String()
            Get
                Return Me.assetListField
            End Get
            Set(ByVal value As String())
                Me.assetListField = value
            End Set
        End Property
    End Class

    <System.SerializableAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.partner.example/domain/ES")> _
    Partial Public Class DateRange
        Inherits Object

        Private startDateField As Date

        ''' <summary>
        ''' Backs StartDateSpecified, following the XmlSerializer Specified pattern. When it is
        ''' False, StartDate is not written. On input, a request without a start date leaves it
        ''' False, so the default Date value is never mistaken for a real bound.
        ''' </summary>
        Private startDateFieldSpecified As Boolean

        Private endDateField As Date

        Private endDateFieldSpecified As Boolean

        Public Property StartDate() As Date
            Get
                Return Me.startDateField
            End Get
            Set(ByVal value As Date)
                Me.startDateField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML. It only controls whether StartDate is
        ''' emitted, and the service also reads it to choose between the date and DBNull.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property StartDateSpecified() As Boolean
            Get
                Return Me.startDateFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.startDateFieldSpecified = value
            End Set
        End Property

        Public Property EndDate() As Date
            Get
                Return Me.endDateField
            End Get
            Set(ByVal value As Date)
                Me.endDateField = value
            End Set
        End Property

        ''' <summary>
        ''' Works the same way for EndDate. Setting EndDate without setting this to True means the
        ''' date is neither serialized nor passed to the procedure.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property EndDateSpecified() As Boolean
            Get
                Return Me.endDateFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.endDateFieldSpecified = value
            End Set
        End Property
    End Class

    <System.SerializableAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.partner.example/domain/Graphics")> _
    Partial Public Class Project
        Inherits Object

        Private projectIdField As String

        Private projectNameField As String

        Private statusField As ProjectStatus

        Private dateRangeField As DateRange

        Private clientField As String

        ''' <summary>
        ''' Holds every task row that shared this project's key. It is filled in one step when the
        ''' service finishes the project.
        ''' </summary>
        Private taskListField() As Task

        Public Property ProjectId() As String
            Get
                Return Me.projectIdField
            End Get
            Set(ByVal value As String)
                Me.projectIdField = value
            End Set
        End Property

        Public Property ProjectName() As String
            Get
                Return Me.projectNameField
            End Get
            Set(ByVal value As String)
                Me.projectNameField = value
            End Set
        End Property

        Public Property Status() As ProjectStatus
            Get
                Return Me.statusField
            End Get
            Set(ByVal value As ProjectStatus)
                Me.statusField = value
            End Set
        End Property

        Public Property DateRange() As DateRange
            Get
                Return Me.dateRangeField
            End Get
            Set(ByVal value As DateRange)
                Me.dateRangeField = value
            End Set
        End Property

        Public Property Client() As String
            Get
                Return Me.clientField
            End Get
            Set(ByVal value As String)
                Me.clientField = value
            End Set
        End Property

        ''' <summary>
        ''' Each task is written as an item inside a TaskList wrapper. With IsNullable False,
        ''' Nothing entries are omitted.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
        Public Property TaskList() As Task()
            Get
                Return Me.taskListField
            End Get
            Set(ByVal value As Task())
                Me.taskListField = value
            End Set
        End Property
    End Class

    <System.SerializableAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.partner.example/domain/ES")> _
    Partial Public Class ResponseStack
        Inherits Object

        Private serviceNameField As String

        Private serviceMethodField As String

        Private serviceMessagesField() As ServiceMessage

        Private highestSeverityField As SeverityEnum

        Public Property ServiceName() As String
            Get
                Return Me.serviceNameField
            End Get
            Set(ByVal value As String)
                Me.serviceNameField = value
            End Set
        End Property

        Public Property ServiceMethod() As String
            Get
                Return Me.serviceMethodField
            End Get
            Set(ByVal value As String)
                Me.serviceMethodField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlElement on an array writes each message as its own ServiceMessages element directly
        ''' inside ResponseStack, with no wrapping list element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("ServiceMessages")> _
        Public Property ServiceMessages() As ServiceMessage()
            Get
                Return Me.serviceMessagesField
            End Get
            Set(ByVal value As ServiceMessage())
                Me.serviceMessagesField = value
            End Set
        End Property

        ''' <summary>
        ''' The service starts this at None and raises it to Fatal on any error it reports. Callers
        ''' can test this one value instead of scanning the messages.
        ''' </summary>
        Public Property HighestSeverity() As SeverityEnum
            Get
                Return Me.highestSeverityField
            End Get
            Set(ByVal value As SeverityEnum)
                Me.highestSeverityField = value
            End Set
        End Property
    End Class

    Partial Public Class DORLEMEXResponseBase

        ''' <summary>
        ''' Requestor echoes the caller's system and function. RequestorStack carries the service
        ''' name, method, messages and severity.
        ''' </summary>
        Private requestorField As WSRequestBase

        Private requestorStackField As ResponseStack

        Public Property Requestor() As WSRequestBase
            Get
                Return Me.requestorField
            End Get
            Set(ByVal value As WSRequestBase)
                Me.requestorField = value
            End Set
        End Property

        Public Property RequestorStack() As ResponseStack
            Get
                Return Me.requestorStackField
            End Get
            Set(ByVal value As ResponseStack)
                Me.requestorStackField = value
            End Set
        End Property
    End Class

    Partial Public Class WSResponseBase

        Private responseField As DORLEMEXResponseBase

        Private projectListField() As Project

        ''' <summary>
        ''' The XML element is named Header even though the property is DORLEMEX, so the element
        ''' name, not the property name, must match what clients expect.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Header")> _
        Public Property DORLEMEX() As DORLEMEXResponseBase
            Get
                Return Me.responseField
            End Get
            Set(ByVal value As DORLEMEXResponseBase)
                Me.responseField = value
            End Set
        End Property

        ''' <summary>
        ''' Project items are qualified with the Graphics namespace while the enclosing response is
        ''' not, matching the namespace given on the Project type.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.partner.example/domain/Graphics", IsNullable:=False)> _
        Public Property ProjectList() As Project()
            Get
                Return Me.projectListField
            End Get
            Set(ByVal value As Project())
                Me.projectListField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Exposes GetProjects over SOAP under Basic Profile 1.1 conformance. Its work is done by the
    ''' private method below.
    ''' </summary>
    <System.Web.Services.WebService(Namespace:="http://vendor.example/")> _
    <System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
    <ToolboxItem(False)> _
    Public Class ZalteVioWebService
        Inherits System.Web.Services.WebService
        Implements IWorkflowServiceBinding

        ''' <summary>
        ''' Created once per service instance. DORLEMEXGetProjects clears d's parameters, adds new
        ''' ones, calls ExecuteDataTable and then reads d.ReturnValue, so d carries state across
        ''' those steps of one request and they must stay in that order.
        ''' </summary>
        Protected d As New GALTEVIO.Framework.DAL
        Protected u As New GALTEVIO.Framework.Utilities

        <WebMethod()>
        Public Function GetProjects(Header As WSRequestBase, userID As String, dateRange As DateRange) As WSResponseBase Implements IWorkflowServiceBinding.GetProjects

            Return DORLEMEXGetProjects(Header, userID, dateRange)

        End Function

        ''' <summary>
        ''' Builds the whole response in one pass: a response skeleton, the access and input checks,
        ''' the stored procedure call, then a single loop that groups rows into projects. A
        ''' requestedRange of Nothing sends both bounds as DBNull.
        ''' </summary>
        Private Function DORLEMEXGetProjects(Header As WSRequestBase, userID As String, Optional requestedRange As DateRange = Nothing) As WSResponseBase
            Dim prj As Project
            Dim tsk As Task
            Dim prjList As New System.Collections.ArrayList
            Dim tskList As New System.Collections.ArrayList
            Dim aList As New System.Collections.ArrayList
            Dim GetResult As WSResponseBase
            Dim dt As DataTable
            Dim r As DataRow
            Dim tskMessage As New ServiceMessage
            Dim prevProjectNumber As String
            Dim aFLDS() As String
            Dim tmpStr As String
            ' The response skeleton is built before any check, so every early return still carries
            ' the requestor echo, service name and method. New ServiceMessage(1) creates two
            ' slots, indexes 0 and 1, and only slot 0 is ever written here.
            GetResult = New WSResponseBase
            GetResult.DORLEMEX = New DORLEMEXResponseBase
            GetResult.DORLEMEX.Requestor = New WSRequestBase
            GetResult.DORLEMEX.RequestorStack = New ResponseStack
            GetResult.DORLEMEX.RequestorStack.ServiceMessages = New ServiceMessage(1) {}
            GetResult.DORLEMEX.Requestor.RequestingSystem = Header.RequestingSystem
            GetResult.DORLEMEX.Requestor.CallFromFunction = Header.CallFromFunction
            GetResult.DORLEMEX.RequestorStack.ServiceName = "WorkflowService"
            GetResult.DORLEMEX.RequestorStack.ServiceMethod = "GetProjects"
            ' Stays None unless one of the error branches below raises it to Fatal.
            GetResult.DORLEMEX.RequestorStack.HighestSeverity = SeverityEnum.None
            ' The token check runs before any database work, so a rejected caller never reaches
            ' the procedure. The single tskMessage object is filled by at most one branch because
            ' each branch returns.
            If Not Header.User = "YOUR_AUTH_TOKEN" Then
                'Immediate Error
                tskMessage.Message = "Invalid Authentication Token"
                tskMessage.Description = "Invalid Authentication Token"
                tskMessage.Code = "1"
                tskMessage.Severity = SeverityEnum.Fatal
                GetResult.DORLEMEX.RequestorStack.ServiceMessages(0) = tskMessage
                GetResult.DORLEMEX.RequestorStack.HighestSeverity = SeverityEnum.Fatal
                Return GetResult
            End If
            ' Runs before the first AddParameter, so the parameter set sent to the procedure is
            ' exactly the one built below.
            d.RemoveParameters(False)
            ' A user id that is Nothing or of zero length is refused with the same Fatal shape as
            ' the token failure. OrElse keeps Length from being read on Nothing.
            If userID Is Nothing OrElse userID.Length = 0 Then
                'Immediate Error
                tskMessage.Message = "UserID was not specified."
                tskMessage.Description = "UserID was not specified."
                tskMessage.Code = "1"
                tskMessage.Severity = SeverityEnum.Fatal
                GetResult.DORLEMEX.RequestorStack.ServiceMessages(0) = tskMessage
                GetResult.DORLEMEX.RequestorStack.HighestSeverity = SeverityEnum.Fatal
                Return GetResult
            End If
            'Add paramters
            d.AddParameter("@UserID", userID, 0, 0)

            ' A missing range sends both bounds as DBNull.
            If requestedRange Is Nothing Then
                d.AddParameter("@StartDate", DBNull.Value, 0, 0)
                d.AddParameter("@EndDate", DBNull.Value, 0, 0)
            Else
                ' Each bound is chosen by its Specified flag. For example, StartDateSpecified True
                ' with EndDateSpecified False sends the start date and DBNull for @EndDate.
                If u.DBBoolValue(requestedRange.StartDateSpecified) Then
                    d.AddParameter("@StartDate", u.DBDateValue(requestedRange.StartDate, False), 0, 0)
                Else
                    d.AddParameter("@StartDate", DBNull.Value, 0, 0)
                End If
                If u.DBBoolValue(requestedRange.EndDateSpecified) Then
                    d.AddParameter("@EndDate", u.DBDateValue(requestedRange.EndDate, False), 0, 0)
                Else
                    d.AddParameter("@EndDate", DBNull.Value, 0, 0)
                End If
            End If

            ' The procedure's return status is read from d.ReturnValue after this call. Only
            ' negative values are treated as failures.
            dt = d.ExecuteDataTable("spGarsariaGetProjectAndTaskByUserIDWS")
            If d.ReturnValue < 0 Then
                ' -1 is reported as an invalid user and -2 as a missing asset field. Any other
                ' negative value returns with severity None, no messages and ProjectList left
                ' Nothing.
                Select Case d.ReturnValue
                    Case -1
                        'Immediate Error
                        tskMessage.Message = "Invalid UserID"
                        tskMessage.Description = "Invalid UserID"
                        tskMessage.Code = "1"
                        tskMessage.Severity = SeverityEnum.Fatal
                        GetResult.DORLEMEX.RequestorStack.ServiceMessages(0) = tskMessage
                        GetResult.DORLEMEX.RequestorStack.HighestSeverity = SeverityEnum.Fatal
                    Case -2
                        'Immediate Error
                        tskMessage.Message = "AssetID Field not found"
                        tskMessage.Description = "AssetID Field not found"
                        tskMessage.Code = "1"
                        tskMessage.Severity = SeverityEnum.Fatal
                        GetResult.DORLEMEX.RequestorStack.ServiceMessages(0) = tskMessage
                        GetResult.DORLEMEX.RequestorStack.HighestSeverity = SeverityEnum.Fatal
                End Select
                Return GetResult
            End If
            ' The loop relies on rows arriving grouped by ProjectKey. Each change of key closes
            ' the project being built and starts a new one, so a key that reappears later in the
            ' table produces a second Project with the same id.
            prevProjectNumber = ""
            For Each r In dt.Rows
                If Not prevProjectNumber = u.OverrideNull(r("ProjectKey")) Then
                    ' The close step is skipped while no earlier key has been recorded, which
                    ' happens on the first row. Otherwise the collected tasks are attached,
                    ' tskList is cleared for reuse, and the finished project is stored.
                    If Not prevProjectNumber = "" Then
                        'add tasks
                        prj.TaskList = tskList.ToArray(GetType(Task))
                        tskList.Clear()
                        prjList.Add(prj)
                    End If
                    'New project var.
                    prj = New Project
                    ' Project fields are read from the first row of each group. Later rows with
                    ' the same key only contribute tasks, so differing project columns on those
                    ' rows are ignored.
                    prj.DateRange = New DateRange
                    prj.ProjectName = u.OverrideNull(r("ProjectFullName"))
                    prj.ProjectId = u.OverrideNull(r("ProjectNumber"))
                    ' The status is upper-cased before matching. For example, "Hold" maps to HOLD,
                    ' while an unlisted value such as "ARCHIVED" falls through to COMPLETE.
                    Select Case u.OverrideNull(r("ProjectStatus")).ToUpper
                        Case "PRODUCTION"
                            prj.Status = ProjectStatus.PRODUCTION
                        Case "OFA"
                            prj.Status = ProjectStatus.OFA
                        Case "EST"
                            prj.Status = ProjectStatus.EST
                        Case "PENDING"
                            prj.Status = ProjectStatus.PENDING
                        Case "CONCEPT"
                            prj.Status = ProjectStatus.CONCEPT
                        Case "REVIEW"
                            prj.Status = ProjectStatus.REVIEW
                        Case "CANCEL"
                            prj.Status = ProjectStatus.CANCEL
                        Case "HOLD"
                            prj.Status = ProjectStatus.HOLD
                        Case "COMPLETE"
                            prj.Status = ProjectStatus.COMPLETE
                        Case Else
                            prj.Status = ProjectStatus.COMPLETE
                    End Select
                    prj.Client = u.OverrideNull(r("ClientName"))
                    ' A DBNull date leaves the Date default and clears the Specified flag, so the
                    ' bound is omitted from the XML instead of sent as a default date.
                    If Not IsDBNull(r("StartDate")) Then
                        prj.DateRange.StartDate = r("StartDate")
                        prj.DateRange.StartDateSpecified = True
                    Else
                        prj.DateRange.StartDate = Nothing
                        prj.DateRange.StartDateSpecified = False
                    End If
                    If Not IsDBNull(r("EndDate")) Then
                        prj.DateRange.EndDate = r("EndDate")
                        prj.DateRange.EndDateSpecified = True
                    Else
                        prj.DateRange.EndDate = Nothing
                        prj.DateRange.EndDateSpecified = False
                    End If
                End If
                ' Every row yields exactly one task, including the first row of a new project.
                tsk = New Task
                tsk.DateRange = New DateRange
                tsk.TaskId = u.OverrideNull(r("TaskID"))
                tsk.TaskName = u.OverrideNull(r("TaskName"))
                ' Compared as text: "1" gives PENDING, "2" gives COMPLETED, and any other value,
                ' such as "3", gives OTHERS. ToUpper has no effect on digit strings.
                Select Case u.OverrideNull(r("TaskStatus")).ToUpper
                    Case "1"
                        tsk.Status = TaskStatus.PENDING
                    Case "2"
                        tsk.Status = TaskStatus.COMPLETED
                    Case Else
                        tsk.Status = TaskStatus.OTHERS
                End Select

                ' Plan start and plan completion follow the same rule as the project dates: a
                ' value sets the Specified flag, and DBNull leaves it False so the date is not
                ' serialized.
                If Not IsDBNull(r("PlanStart")) Then
                    tsk.DateRange.StartDate = r("PlanStart")
                    tsk.DateRange.StartDateSpecified = True
                Else
                    tsk.DateRange.StartDate = Nothing
                    tsk.DateRange.StartDateSpecified = False
                End If
                If Not IsDBNull(r("PlanComplete")) Then
                    tsk.DateRange.EndDate = r("PlanComplete")
                    tsk.DateRange.EndDateSpecified = True
                Else
                    tsk.DateRange.EndDate = Nothing
                    tsk.DateRange.EndDateSpecified = False
                End If
                ' The FieldValue column holds comma-separated asset ids. For example, "A1,B2"
                ' becomes AssetList {"A1","B2"}, and "A1,,B2" keeps an empty middle entry because
                ' Split does not drop empties.
                tmpStr = u.OverrideNull(r("FieldValue"))
                If tmpStr.Length > 0 Then
                    aFLDS = tmpStr.Split(",")
                    For i = 0 To aFLDS.Length - 1
                        aList.Add(aFLDS(i))
                    Next
                End If
                ' aList is shared across rows, so it is cleared right after copying. Without the
                ' Clear, each task would also carry every earlier task's asset ids. A row with no
                ' field value gets a zero-length AssetList.
                tsk.AssetList = aList.ToArray(GetType(String))
                aList.Clear()
                tskList.Add(tsk)
                ' Remembering this row's key lets the next row decide whether it continues the
                ' same project.
                prevProjectNumber = u.OverrideNull(r("ProjectKey"))
            Next
            ' The loop stores a project only when a different key follows it, so the last group is
            ' stored here. With no rows the loop never runs, nothing is stored, and ProjectList
            ' becomes a zero-length array.
            If Not prevProjectNumber = "" Then
                'add the last project
                prj.TaskList = tskList.ToArray(GetType(Task))
                tskList.Clear()
                prjList.Add(prj)
            End If

            GetResult.ProjectList = prjList.ToArray(GetType(Project))
            Return GetResult
        End Function


    End Class
End Namespace
