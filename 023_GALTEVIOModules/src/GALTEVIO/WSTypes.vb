Namespace Global.GALTEVIO

    ''' <summary>The workflow service contract that ZalteVioWebService answers (GetProjects).</summary>
    <System.Web.Services.WebServiceBinding(Name:="IWorkflowServiceBinding", [Namespace]:="http://vendor.example/")>
    Public Interface IWorkflowServiceBinding
        <WebMethod()>
        Function GetProjects(Header As WSRequestBase, userID As String, dateRange As DateRange) As WSResponseBase
    End Interface

    ''' <summary>How bad a service message is; the response stack carries the highest one.</summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.partner.example/domain/ES")>
    Public Enum SeverityEnum
        None
        Fatal
    End Enum

    ''' <summary>One message of a response stack (for example a refused authentication token).</summary>
    <System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.partner.example/domain/ES")>
    Public Class ServiceMessage
        Public Code As String
        Public Message As String
        Public Description As String
        Public Severity As SeverityEnum
    End Class

    ''' <summary>A project's state as the workflow partner names it; GetProjects maps the site's status to it.</summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.partner.example/domain/Graphics")>
    Public Enum ProjectStatus
        CONCEPT
        EST
        OFA
        PENDING
        PRODUCTION
        REVIEW
        HOLD
        CANCEL
        COMPLETE
    End Enum

    ''' <summary>A task's state as the workflow partner names it; GetProjects maps the site's task status to it.</summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.partner.example/domain/Graphics")>
    Public Enum TaskStatus
        PENDING
        COMPLETED
        OTHERS
    End Enum

End Namespace
