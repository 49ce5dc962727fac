''' <summary>
''' SOAP RPC client. Each operation has a blocking call and a Begin/End pair for asynchronous use.
''' DesignerCategory("code") opens the file as code rather than in a designer, and
''' DebuggerStepThrough makes the debugger step over these members.
''' </summary>
<DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="ProjectValidationServiceBinding", [Namespace]:="http://gov.privebex.ics.common.service.projectvalidation/ProjectValidationService.wsdl")>  _
Public Class ProjectValidationService
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Each instance keeps its own Url, so clients built with the two constructors can point at
    ''' different endpoints side by side, and Url can still be reassigned later before any call.
    ''' </summary>
    Public Sub New()
        MyBase.New
        ' Uses the fixed address held in source. Use the sURL overload to call another endpoint.
        Me.Url = "http://privebex-services-dev.privebex.gov/privebex-services-public/ProjectValidation.ws"
    End Sub
    
    ''' <summary>
    ''' sURL replaces the endpoint for every call made through this instance.
    ''' </summary>
    Public Sub New(ByVal sURL As String)
        MyBase.New
        ' sURL is stored as given with no check here, so a bad address only shows up when the
        ' first operation is invoked.
        Me.Url = sURL
    End Sub
    
    ''' <summary>
    ''' The SOAP action is split with &amp; _ only to fit the line; the pieces join into one string,
    ''' so an edit must keep them joining to exactly the operation name. The request and response
    ''' namespaces wrap the RPC elements, and the "return" element name on the result must match
    ''' what the service sends back.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService/validateProj"& _ 
        "ectTaskReturningDetails", RequestNamespace:="urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService", ResponseNamespace:="urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService")>  _
    Public Function validateProjectTaskReturningDetails(ByVal projectNumber As String, ByVal taskNumber As String, ByVal taskId As Long, ByVal workOrderNumber As String, ByVal expenditureType As String, ByVal expenditureItemDate As Date, ByVal personNumber As String, ByVal nonLaborResource As String) As <System.Xml.Serialization.SoapElementAttribute("return")> gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation
        ' Invoke finds the operation by this method name, so the string must match the method name
        ' exactly. The array must keep the same order as the method parameters.
        Dim results() As Object = Me.Invoke("validateProjectTaskReturningDetails", New Object() {projectNumber, taskNumber, taskId, workOrderNumber, expenditureType, expenditureItemDate, personNumber, nonLaborResource})
        ' The first element holds the operation's "return" element. CType fails if the response
        ' maps to a different type.
        Return CType(results(0),gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation)
    End Function
    
    ''' <summary>
    ''' End must be called with the IAsyncResult returned here to obtain the result.
    ''' </summary>
    Public Function BeginvalidateProjectTaskReturningDetails(ByVal projectNumber As String, ByVal taskNumber As String, ByVal taskId As Long, ByVal workOrderNumber As String, ByVal expenditureType As String, ByVal expenditureItemDate As Date, ByVal personNumber As String, ByVal nonLaborResource As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Same operation name and argument order as the blocking call. The callback runs when the
        ' response arrives, and asyncState comes back unchanged through the IAsyncResult, so a
        ' caller can tie each completion to its request.
        Return Me.BeginInvoke("validateProjectTaskReturningDetails", New Object() {projectNumber, taskNumber, taskId, workOrderNumber, expenditureType, expenditureItemDate, personNumber, nonLaborResource}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Pass only the IAsyncResult from BeginvalidateProjectTaskReturningDetails; one from another
    ''' Begin method would be read with this method's return mapping. A fault or transport error
    ''' during the call is raised here, not in Begin.
    ''' </summary>
    Public Function EndvalidateProjectTaskReturningDetails(ByVal asyncResult As System.IAsyncResult) As gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Same unwrapping as the blocking call: element zero is the "return" value, cast to the
        ' detailed type.
        Return CType(results(0),gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation)
    End Function
    
    ''' <summary>
    ''' A separate SOAP action taking the same arguments and returning the same type as
    ''' validateProjectTaskReturningDetails.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService/clientTestStubV"& _ 
        "alidateProjectTaskReturningDetails", RequestNamespace:="urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService", ResponseNamespace:="urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService")>  _
    Public Function clientTestStubValidateProjectTaskReturningDetails(ByVal projectNumber As String, ByVal taskNumber As String, ByVal taskId As Long, ByVal workOrderNumber As String, ByVal expenditureType As String, ByVal expenditureItemDate As Date, ByVal personNumber As String, ByVal nonLaborResource As String) As <System.Xml.Serialization.SoapElementAttribute("return")> gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation
        ' Only the operation name and SOAP action differ from validateProjectTaskReturningDetails,
        ' so the server dispatches to a different action while the eight arguments go in the same
        ' order.
        Dim results() As Object = Me.Invoke("clientTestStubValidateProjectTaskReturningDetails", New Object() {projectNumber, taskNumber, taskId, workOrderNumber, expenditureType, expenditureItemDate, personNumber, nonLaborResource})
        Return CType(results(0),gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation)
    End Function
    
    ''' <summary>
    ''' Keep this name string identical to the one in
    ''' clientTestStubValidateProjectTaskReturningDetails, or the asynchronous path would call a
    ''' different operation than the blocking one.
    ''' </summary>
    Public Function BeginclientTestStubValidateProjectTaskReturningDetails(ByVal projectNumber As String, ByVal taskNumber As String, ByVal taskId As Long, ByVal workOrderNumber As String, ByVal expenditureType As String, ByVal expenditureItemDate As Date, ByVal personNumber As String, ByVal nonLaborResource As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("clientTestStubValidateProjectTaskReturningDetails", New Object() {projectNumber, taskNumber, taskId, workOrderNumber, expenditureType, expenditureItemDate, personNumber, nonLaborResource}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Must receive the IAsyncResult from BeginclientTestStubValidateProjectTaskReturningDetails;
    ''' errors from the call surface here.
    ''' </summary>
    Public Function EndclientTestStubValidateProjectTaskReturningDetails(ByVal asyncResult As System.IAsyncResult) As gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation)
    End Function
    
    ''' <summary>
    ''' Returns only valid and error fields, without the employee, project, task and other detail
    ''' objects.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService/validateProjectT"& _ 
        "ask", RequestNamespace:="urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService", ResponseNamespace:="urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService")>  _
    Public Function validateProjectTask(ByVal projectNumber As String, ByVal taskNumber As String, ByVal taskId As Long, ByVal workOrderNumber As String, ByVal expenditureType As String, ByVal expenditureItemDate As Date, ByVal personNumber As String, ByVal nonLaborResource As String) As <System.Xml.Serialization.SoapElementAttribute("return")> gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation
        ' The arguments match those of the detailed operation, but the result is cast to the
        ' smaller ProjectValidation type, which has no nested objects to check for Nothing.
        Dim results() As Object = Me.Invoke("validateProjectTask", New Object() {projectNumber, taskNumber, taskId, workOrderNumber, expenditureType, expenditureItemDate, personNumber, nonLaborResource})
        Return CType(results(0),gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation)
    End Function
    
    ''' <summary>
    ''' Same name string and argument order as validateProjectTask, so both paths reach the same
    ''' operation.
    ''' </summary>
    Public Function BeginvalidateProjectTask(ByVal projectNumber As String, ByVal taskNumber As String, ByVal taskId As Long, ByVal workOrderNumber As String, ByVal expenditureType As String, ByVal expenditureItemDate As Date, ByVal personNumber As String, ByVal nonLaborResource As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("validateProjectTask", New Object() {projectNumber, taskNumber, taskId, workOrderNumber, expenditureType, expenditureItemDate, personNumber, nonLaborResource}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Pass the IAsyncResult from BeginvalidateProjectTask; the cast expects ProjectValidation, not
    ''' the detailed type.
    ''' </summary>
    Public Function EndvalidateProjectTask(ByVal asyncResult As System.IAsyncResult) As gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation)
    End Function
    
    ''' <summary>
    ''' A separate SOAP action from validateProjectTask that takes the same eight arguments and
    ''' returns the same ProjectValidation type.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService/clientTestStubV"& _ 
        "alidateProjectTask", RequestNamespace:="urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService", ResponseNamespace:="urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService")>  _
    Public Function clientTestStubValidateProjectTask(ByVal projectNumber As String, ByVal taskNumber As String, ByVal taskId As Long, ByVal workOrderNumber As String, ByVal expenditureType As String, ByVal expenditureItemDate As Date, ByVal personNumber As String, ByVal nonLaborResource As String) As <System.Xml.Serialization.SoapElementAttribute("return")> gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation
        ' The name string must match this method's name for Invoke to find its SOAP mapping;
        ' argument order follows the parameter list.
        Dim results() As Object = Me.Invoke("clientTestStubValidateProjectTask", New Object() {projectNumber, taskNumber, taskId, workOrderNumber, expenditureType, expenditureItemDate, personNumber, nonLaborResource})
        Return CType(results(0),gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation)
    End Function
    
    ''' <summary>
    ''' Begin half for clientTestStubValidateProjectTask, using the same name string and argument
    ''' order.
    ''' </summary>
    Public Function BeginclientTestStubValidateProjectTask(ByVal projectNumber As String, ByVal taskNumber As String, ByVal taskId As Long, ByVal workOrderNumber As String, ByVal expenditureType As String, ByVal expenditureItemDate As Date, ByVal personNumber As String, ByVal nonLaborResource As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("clientTestStubValidateProjectTask", New Object() {projectNumber, taskNumber, taskId, workOrderNumber, expenditureType, expenditureItemDate, personNumber, nonLaborResource}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Pair only with BeginclientTestStubValidateProjectTask; service faults are raised when this
    ''' runs.
    ''' </summary>
    Public Function EndclientTestStubValidateProjectTask(ByVal asyncResult As System.IAsyncResult) As gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation)
    End Function
End Class

''' <summary>
''' Field names and type names must match the SOAP encoded elements; renaming either stops values
''' from deserializing.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute("gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation", "http://gov.privebex.ics.common.service.projectvalidation/ProjectValidationService.xsd")>  _
Public Class gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation
    
    ''' <summary>
    ''' Employee is a class, so this field is Nothing when the response has no employee element;
    ''' check it before reading fullName or the dates.
    ''' </summary>
    Public employee As gov_privebex_ics_service_client_projectvalidation_domain_Employee
    
    ''' <summary>
    ''' Strings stay Nothing when the element is absent, so test for Nothing before using the
    ''' message.
    ''' </summary>
    Public errorMessage As String
    
    ''' <summary>
    ''' Filled from its own element, separately from errorMessage; one may be present without the
    ''' other.
    ''' </summary>
    Public errorMessageCode As String
    
    ''' <summary>
    ''' The operations send expenditureType as a String, but the response returns it as its own type
    ''' under this same field name.
    ''' </summary>
    Public expenditureType As gov_privebex_ics_service_client_projectvalidation_domain_ExpenditureType
    
    ''' <summary>
    ''' The request sends nonLaborResource as a String; the response returns it as a separate type.
    ''' </summary>
    Public nonLaborResource As gov_privebex_ics_service_client_projectvalidation_domain_NonLaborResource
    
    ''' <summary>
    ''' Filled only from the response's project element; the request carries just projectNumber.
    ''' </summary>
    Public project As gov_privebex_ics_service_client_projectvalidation_domain_Project
    
    ''' <summary>
    ''' The request carries taskNumber and taskId; this field holds whatever task element the
    ''' response returns.
    ''' </summary>
    Public task As gov_privebex_ics_service_client_projectvalidation_domain_Task
    
    ''' <summary>
    ''' Boolean defaults to False, so a response without this element reads as not valid.
    ''' </summary>
    Public valid As Boolean
End Class

''' <summary>
''' The type name and namespace here must match the encoded Employee type in the response, or the
''' employee field is left unset.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute("gov_privebex_ics_service_client_projectvalidation_domain_Employee", "http://gov.privebex.ics.common.service.projectvalidation/ProjectValidationService.xsd")>  _
Public Class gov_privebex_ics_service_client_projectvalidation_domain_Employee
    
    ''' <summary>
    ''' Date is a value type; a missing element leaves the field at its default value rather than
    ''' Nothing.
    ''' </summary>
    Public effectiveEndDate As Date
    
    ''' <summary>
    ''' Same as effectiveEndDate: a missing element leaves the default date, not Nothing, so an
    ''' absent start date cannot be told apart from that default.
    ''' </summary>
    Public effectiveStartDate As Date
    
    ''' <summary>
    ''' Nothing when the response omits the element.
    ''' </summary>
    Public fullName As String
    
    ''' <summary>
    ''' Kept as a String, so any leading zeros or letters in the identifier are kept as sent.
    ''' </summary>
    Public perIdNo As String
End Class

''' <summary>
''' Holds only the three result fields and is returned by validateProjectTask and
''' clientTestStubValidateProjectTask. Its type name and namespace must match the response for
''' deserializing to work.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute("gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation", "http://gov.privebex.ics.common.service.projectvalidation/ProjectValidationService.xsd")>  _
Public Class gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation
    
    ''' <summary>
    ''' Nothing when the element is absent; check valid before relying on a message.
    ''' </summary>
    Public errorMessage As String
    
    ''' <summary>
    ''' Read on its own; the code does not require it to appear together with errorMessage.
    ''' </summary>
    Public errorMessageCode As String
    
    ''' <summary>
    ''' Defaults to False when the element is missing, the same as in the detailed result type.
    ''' </summary>
    Public valid As Boolean
End Class
