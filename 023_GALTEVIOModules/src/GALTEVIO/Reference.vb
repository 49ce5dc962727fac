' Calls a remote SOAP service that checks a project and task combination, together with work
' order, expenditure type, expenditure date, person and non-labor resource, and returns a result
' object. ProjectValidationService inherits SoapHttpClientProtocol, so each operation passes its
' arguments to Invoke or BeginInvoke. These serialize the arguments in RPC style, using the action
' and namespaces on the method attribute, send the request to Url, and deserialize the reply into
' the result classes declared here. Every operation has a blocking form and a Begin/End pair,
' where End must receive the IAsyncResult returned by the matching Begin. The detailed operations
' return a type that adds employee, expenditure type, non-labor resource, project and task parts
' to the valid flag and error fields of the plain result.
Option Strict On
Option Explicit On

Imports GALTEVIO.Modules
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Global.GALTEVIO

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ProjectValidationServiceBinding", [Namespace]:="http://projectvalidation.lab.example/ProjectValidationService.wsdl")>  _
    Partial Public Class ProjectValidationService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The parameterless constructor targets a fixed endpoint. Use the other constructor when
        ''' the service is reached at a different address, because Url is where every Invoke and
        ''' BeginInvoke posts its request.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = "http://services.lab.example/services-public/ProjectValidation.ws"
        End Sub

        ''' <summary>
        ''' The address given here replaces the default for every later call on this instance. It is
        ''' not checked, so a bad value only shows up as an error when an operation is first called.
        ''' </summary>
        Public Sub New(ByVal sURL As String)
            MyBase.New
            Me.Url = sURL
        End Sub

        ''' <summary>
        ''' The first attribute argument is the SOAP action sent with the request. The request and
        ''' response namespaces qualify the RPC message elements, so all three have to agree with
        ''' the service description for the call and reply to map correctly.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService/validate" & _
            "ProjectTaskReturningDetails", RequestNamespace:="urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService", ResponseNamespace:="urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService")>  _
        Public Function validateProjectTaskReturningDetails(ByVal projectNumber As String, ByVal taskNumber As String, ByVal taskId As Long, ByVal workOrderNumber As String, ByVal expenditureType As String, ByVal expenditureItemDate As Date, ByVal personNumber As String, ByVal nonLaborResource As String) As <System.Xml.Serialization.SoapElementAttribute("return")> gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation
            ' Invoke matches the values in this array to this method's parameters by position.
            ' Reordering the array would serialize values under the wrong parameter names, for
            ' example the expenditure type under workOrderNumber.
            Dim results() As Object = Me.Invoke("validateProjectTaskReturningDetails", New Object() {projectNumber, taskNumber, taskId, workOrderNumber, expenditureType, expenditureItemDate, personNumber, nonLaborResource})
            ' Invoke returns the deserialized reply parts with the return value at index 0. The
            ' CType raises an exception if that element is of another type.
            Return CType(results(0),gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation)
        End Function

        Public Function BeginvalidateProjectTaskReturningDetails(ByVal projectNumber As String, ByVal taskNumber As String, ByVal taskId As Long, ByVal workOrderNumber As String, ByVal expenditureType As String, ByVal expenditureItemDate As Date, ByVal personNumber As String, ByVal nonLaborResource As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Sends the same request without blocking. The callback runs when the reply arrives,
            ' and asyncState is handed back through the returned IAsyncResult for the caller to
            ' recognise the call.
            Return Me.BeginInvoke("validateProjectTaskReturningDetails", New Object() {projectNumber, taskNumber, taskId, workOrderNumber, expenditureType, expenditureItemDate, personNumber, nonLaborResource}, callback, asyncState)
        End Function

        Public Function EndvalidateProjectTaskReturningDetails(ByVal asyncResult As System.IAsyncResult) As gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation
            ' EndInvoke waits for the reply if it has not arrived and rethrows any SOAP or
            ' transport error raised during the call. Failures of the asynchronous form therefore
            ' surface here rather than in the Begin method.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation)
        End Function

        ''' <summary>
        ''' Takes the same arguments and returns the same type as
        ''' validateProjectTaskReturningDetails. Only the SOAP action and the operation name passed
        ''' to Invoke differ.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService/clientTest" & _
            "StubValidateProjectTaskReturningDetails", RequestNamespace:="urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService", ResponseNamespace:="urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService")>  _
        Public Function clientTestStubValidateProjectTaskReturningDetails(ByVal projectNumber As String, ByVal taskNumber As String, ByVal taskId As Long, ByVal workOrderNumber As String, ByVal expenditureType As String, ByVal expenditureItemDate As Date, ByVal personNumber As String, ByVal nonLaborResource As String) As <System.Xml.Serialization.SoapElementAttribute("return")> gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation
            Dim results() As Object = Me.Invoke("clientTestStubValidateProjectTaskReturningDetails", New Object() {projectNumber, taskNumber, taskId, workOrderNumber, expenditureType, expenditureItemDate, personNumber, nonLaborResource})
            Return CType(results(0),gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation)
        End Function

        Public Function BeginclientTestStubValidateProjectTaskReturningDetails(ByVal projectNumber As String, ByVal taskNumber As String, ByVal taskId As Long, ByVal workOrderNumber As String, ByVal expenditureType As String, ByVal expenditureItemDate As Date, ByVal personNumber As String, ByVal nonLaborResource As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("clientTestStubValidateProjectTaskReturningDetails", New Object() {projectNumber, taskNumber, taskId, workOrderNumber, expenditureType, expenditureItemDate, personNumber, nonLaborResource}, callback, asyncState)
        End Function

        Public Function EndclientTestStubValidateProjectTaskReturningDetails(ByVal asyncResult As System.IAsyncResult) As gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation)
        End Function

        ''' <summary>
        ''' The plain validation returns only the valid flag and error fields, without the employee,
        ''' project, task and expenditure detail of the detailed form.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService/validate" & _
            "ProjectTask", RequestNamespace:="urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService", ResponseNamespace:="urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService")>  _
        Public Function validateProjectTask(ByVal projectNumber As String, ByVal taskNumber As String, ByVal taskId As Long, ByVal workOrderNumber As String, ByVal expenditureType As String, ByVal expenditureItemDate As Date, ByVal personNumber As String, ByVal nonLaborResource As String) As <System.Xml.Serialization.SoapElementAttribute("return")> gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation
            Dim results() As Object = Me.Invoke("validateProjectTask", New Object() {projectNumber, taskNumber, taskId, workOrderNumber, expenditureType, expenditureItemDate, personNumber, nonLaborResource})
            Return CType(results(0),gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation)
        End Function

        Public Function BeginvalidateProjectTask(ByVal projectNumber As String, ByVal taskNumber As String, ByVal taskId As Long, ByVal workOrderNumber As String, ByVal expenditureType As String, ByVal expenditureItemDate As Date, ByVal personNumber As String, ByVal nonLaborResource As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("validateProjectTask", New Object() {projectNumber, taskNumber, taskId, workOrderNumber, expenditureType, expenditureItemDate, personNumber, nonLaborResource}, callback, asyncState)
        End Function

        Public Function EndvalidateProjectTask(ByVal asyncResult As System.IAsyncResult) As gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation)
        End Function

        ''' <summary>
        ''' Mirrors validateProjectTask under a separate action and operation name. Argument order
        ''' and result type are identical, so callers can switch between the two by name alone.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService/clientTest" & _
            "StubValidateProjectTask", RequestNamespace:="urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService", ResponseNamespace:="urn:gov-privebex-ics-common-service-projectvalidation-ProjectValidationService")>  _
        Public Function clientTestStubValidateProjectTask(ByVal projectNumber As String, ByVal taskNumber As String, ByVal taskId As Long, ByVal workOrderNumber As String, ByVal expenditureType As String, ByVal expenditureItemDate As Date, ByVal personNumber As String, ByVal nonLaborResource As String) As <System.Xml.Serialization.SoapElementAttribute("return")> gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation
            Dim results() As Object = Me.Invoke("clientTestStubValidateProjectTask", New Object() {projectNumber, taskNumber, taskId, workOrderNumber, expenditureType, expenditureItemDate, personNumber, nonLaborResource})
            Return CType(results(0),gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation)
        End Function

        Public Function BeginclientTestStubValidateProjectTask(ByVal projectNumber As String, ByVal taskNumber As String, ByVal taskId As Long, ByVal workOrderNumber As String, ByVal expenditureType As String, ByVal expenditureItemDate As Date, ByVal personNumber As String, ByVal nonLaborResource As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("clientTestStubValidateProjectTask", New Object() {projectNumber, taskNumber, taskId, workOrderNumber, expenditureType, expenditureItemDate, personNumber, nonLaborResource}, callback, asyncState)
        End Function

        Public Function EndclientTestStubValidateProjectTask(ByVal asyncResult As System.IAsyncResult) As gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation)
        End Function
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation", "http://projectvalidation.lab.example/ProjectValidationService.xsd")>  _
    Partial Public Class gov_privebex_ics_service_client_projectvalidation_domain_DetailedProjectValidation

        ''' <summary>
        ''' Filled by the XML serializer from the reply. Each reference-typed part stays Nothing
        ''' when the reply omits its element, so callers need to test for Nothing before reading
        ''' nested values.
        ''' </summary>
        Public employee As gov_privebex_ics_service_client_projectvalidation_domain_Employee

        ''' <summary>
        ''' The message text and its code come back next to the valid flag. Both are strings and
        ''' stay Nothing when absent from the reply.
        ''' </summary>
        Public errorMessage As String

        Public errorMessageCode As String

        Public expenditureType As GALTEVIO.Framework.gov_privebex_ics_service_client_projectvalidation_domain_ExpenditureType

        Public nonLaborResource As GALTEVIO.Framework.gov_privebex_ics_service_client_projectvalidation_domain_NonLaborResource

        Public project As GALTEVIO.Framework.gov_privebex_ics_service_client_projectvalidation_domain_Project

        Public task As GALTEVIO.Framework.gov_privebex_ics_service_client_projectvalidation_domain_Task

        ''' <summary>
        ''' Boolean is a value type, so a reply that omits this element leaves it False, which reads
        ''' the same as an explicit not-valid answer.
        ''' </summary>
        Public valid As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("gov_privebex_ics_service_client_projectvalidation_domain_Employee", "http://projectvalidation.lab.example/ProjectValidationService.xsd")>  _
    Partial Public Class gov_privebex_ics_service_client_projectvalidation_domain_Employee

        ''' <summary>
        ''' The Date fields are value types, so an omitted date deserializes as the Date default
        ''' rather than Nothing. There is no flag here to tell a missing date from a real one.
        ''' </summary>
        Public effectiveEndDate As Date

        Public effectiveStartDate As Date

        Public fullName As String

        Public perIdNo As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation", "http://projectvalidation.lab.example/ProjectValidationService.xsd")>  _
    Partial Public Class gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation

        Public errorMessage As String

        Public errorMessageCode As String

        ''' <summary>
        ''' As in the detailed result, a missing valid element leaves this False.
        ''' </summary>
        Public valid As Boolean
    End Class

End Namespace
