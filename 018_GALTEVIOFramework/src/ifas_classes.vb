''' <summary>
''' Plain data holders that XmlSerializer maps to SOAP-encoded types named in the project validation
''' service schema, one class for each of task, project, non-labor resource and expenditure type.
''' They hold only public fields and no logic, so a field's value passes straight between the object
''' and its element in the SOAP message.
''' </summary>
<System.Xml.Serialization.SoapType("gov_privebex_ics_service_client_projectvalidation_domain_Task", "http://gov.privebex.ics.common.service.projectvalidation/ProjectValidationService.xsd")> _
Public Class gov_privebex_ics_service_client_projectvalidation_domain_Task
    Public chargeableFlag As String
    ''' <summary>
    ''' Date is a value type, so an unset completion or start date keeps Date's default value rather
    ''' than Nothing.
    ''' </summary>
    Public completionDate As Date
    Public startDate As Date
    ''' <summary>
    ''' An unset Long id stays zero.
    ''' </summary>
    Public taskId As Long
    Public taskName As String
    Public taskNumber As String
End Class

<System.Xml.Serialization.SoapType("gov_privebex_ics_service_client_projectvalidation_domain_Project", "http://gov.privebex.ics.common.service.projectvalidation/ProjectValidationService.xsd")> _
Public Class gov_privebex_ics_service_client_projectvalidation_domain_Project
    ''' <summary>
    ''' A Date field cannot hold Nothing, so a project with no closed date still carries Date's
    ''' default here.
    ''' </summary>
    Public closedDate As Date
    Public completionDate As Date
    Public description As String
    Public executingOrganizationName As String
    Public name As String
    Public projectNumber As String
    Public owningOrganizationName As String
    Public projectId As Long
    Public startDate As Date
    Public statusCode As String
    Public type As String
    Public typeClassCode As String
End Class

<System.Xml.Serialization.SoapType("gov_privebex_ics_service_client_projectvalidation_domain_NonLaborResource", "http://gov.privebex.ics.common.service.projectvalidation/ProjectValidationService.xsd")> _
Public Class gov_privebex_ics_service_client_projectvalidation_domain_NonLaborResource
    Public endDateActive As Date
    Public expenditureType As String
    ''' <summary>
    ''' An unset rate stays zero.
    ''' </summary>
    Public rate As Double
    Public startDateActive As Date
    Public unitOfMeasure As String
End Class

<System.Xml.Serialization.SoapType("gov_privebex_ics_service_client_projectvalidation_domain_ExpenditureType", "http://gov.privebex.ics.common.service.projectvalidation/ProjectValidationService.xsd")> _
Public Class gov_privebex_ics_service_client_projectvalidation_domain_ExpenditureType
    ''' <summary>
    ''' These active dates fall back to Date's default when unset.
    ''' </summary>
    Public endDateActive As Date
    Public expenditureCategory As String
    Public revenueCategoryCode As String
    Public startDateActive As Date
End Class
