' Builds contact snapshot output from user and company query results. run renders one
' rptContactSnapshot for a single UserKey. multiPrint renders a fresh rptContactSnapshot for each
' entry in a Contacts array and collects their pages into one SectionReport, which it exports
' once. getUser and getCompanyDetails skip rendering and return the raw result tables in a
' Fluorine.ASObject. The methods share d, parms, dv, rpt, data and response from
' StandardReportBase, which is why most of them clear the parameters on d before adding their own.
Imports com.TheSilentGroup
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports

    Public Class ContactSnapshot
        Inherits StandardReportBase

        '7/14/11 JIRA WJ-635 Add 'Get' report
        Public Overrides Function run(request As Fluorine.ASObject) As Fluorine.ASObject
            ' run passes False, False to initReport, while multiPrint uses the defaults. Nothing
            ' below runs unless initReport returns True.
            If initReport(request, False, False) Then
                reportName = "ContactSnapshot"
                rpt = New rptContactSnapshot

                d.RemoveParameters()
                d.AddParameter("@UserKey", u.OverrideBlank(parms("UserKey"), 0))
                dv = d.ExecuteDataView("sptUserInfoGet")
                If d.Populated Then
                    rpt.DataSource = dv
                    ' ContactUserKey is the contact whose data is shown. UserKey is the base
                    ' class's own userKey, not the request value.
                    rpt.ContactUserKey = u.OverrideBlank(parms("UserKey"), 0)
                    rpt.UserKey = userKey
                    rpt.ViewOtherActivitiesRight = u.OverrideBlank(parms("ViewOtherActivitiesRight"), 0)
                    rpt.UseActivityFolders = u.OverrideBlank(parms("UseActivityFolders"), 0)
                    rpt.FolderKeys = u.OverrideBlank(parms("ActivityFolderKeys"), "")

                Else
                    ' Appending this error makes errorsExist true, so runReport on the next step
                    ' is skipped and the response carries the error instead of a document.
                    appendError("No Data Found", "row")
                End If

                If Not errorsExist Then runReport()
                setEndTime()
            End If
            Return response
        End Function

        Public Function multiPrint(request As Fluorine.ASObject) As Fluorine.ASObject
            If initReport(request) Then
                reportName = "ContactSnapshot"
                ' The outer report starts empty and only gathers pages. Each contact gets a new
                ' rptContactSnapshot, so one contact's data source and pages are never reused for
                ' the next.
                rpt = New GrapeCity.ActiveReports.SectionReport
                Dim contactReport As New rptContactSnapshot
                Dim usersToReport As Array = parms("Contacts")
                Dim userToReport As Fluorine.ASObject
                For i As Integer = 0 To usersToReport.Length - 1

                    contactReport = New rptContactSnapshot

                    userToReport = usersToReport(i)
                    d.RemoveParameters()
                    d.AddParameter("@UserKey", u.OverrideBlank(userToReport("UserKey"), 0))
                    dv = d.ExecuteDataView("sptUserInfoGet")
                    If d.Populated Then
                        contactReport.DataSource = dv
                        contactReport.ContactUserKey = u.OverrideBlank(userToReport("UserKey"), 0)
                        contactReport.UserKey = userKey
                        contactReport.ViewOtherActivitiesRight = u.OverrideBlank(parms("ViewOtherActivitiesRight"), 0)
                        contactReport.UseActivityFolders = u.OverrideBlank(parms("UseActivityFolders"), 0)
                        contactReport.FolderKeys = u.OverrideBlank(parms("ActivityFolderKeys"), "")

                        ' Scope is set only in multiPrint; run never assigns it.
                        contactReport.Scope = u.OverrideBlank(parms("Scope"), 0)
                        ' Each contact is rendered without exporting, and its pages are then
                        ' appended in array order. A contact whose query returns no rows adds no
                        ' pages and no error.
                        runOnly(contactReport)
                        rpt.Document.Pages.AddRange(contactReport.Document.Pages)
                    End If
                Next

                ' Export happens once, after the loop, so every rendered contact ends up in one
                ' output.
                If Not errorsExist Then exportOnly()

                setEndTime()
            End If
            Return response
        End Function


        '7/14/11 JIRA WJ-635 Add 'Get' report
        Public Function getUser(ByVal userKey As Long) As Fluorine.ASObject
            Dim response As New Fluorine.ASObject
            Dim data As New Fluorine.ASObject

            'Contact Info
            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            ' The tables are read by fixed index, so sptUserGet must return at least eleven result
            ' sets in this order, each stored under the key shown.
            With d.ExecuteDataset("sptUserGet")
                data.Add("contact", .Tables(0))
                data.Add("lastActivity", .Tables(1))
                data.Add("nextActivity", .Tables(2))

                data.Add("skills", .Tables(3))
                data.Add("specialties", .Tables(4))

                data.Add("notifications", .Tables(5))
                data.Add("preferences", .Tables(6))
                data.Add("services", .Tables(7))
                data.Add("marketingLists", .Tables(8))
                data.Add("addressListUser", .Tables(9))
                data.Add("levelHistory", .Tables(10))

                'Custom Fields
                Dim cf As New CustomFields
                ' Custom fields are gathered against the contact table, keyed by UserKey, and
                ' added into the same data object.
                cf.getData(data, "Contact", .Tables(0), "UserKey", , companyKey)

                'Company Info
                d.AddParameter("@CompanyKey", DBNull.Value)
                With d.ExecuteDataset("sptUserGetCompanyDetails")
                    data.Add("company", .Tables(0))
                    data.Add("products", .Tables(1))
                    data.Add("divisions", .Tables(2))
                    data.Add("reportsto", .Tables(3))
                    data.Add("addressListCompany", .Tables(4))
                End With


            End With

            ' getUser never calls initRequest and never touches the shared response. It returns a
            ' new ASObject whose data member holds every table gathered above.
            response!data = data
            Return response
        End Function

        Public Function getCompanyDetails(request As Fluorine.ASObject) As Fluorine.ASObject
            If initRequest(request) Then
                Dim lUserKey As Long = u.OverrideBlank(parms("userKey"), 0)

                d.RemoveParameters()
                ' Both keys come from the request here, whereas getUser sends only its userKey
                ' argument and a null company key.
                d.AddParameter("@UserKey", u.DBValue(u.OverrideBlank(parms("userKey"), 0), 0))
                d.AddParameter("@CompanyKey", u.DBValue(u.OverrideBlank(parms("companyKey"), 0), 0))
                With d.ExecuteDataset("sptUserGetCompanyDetails")
                    data.Add("company", .Tables(0))
                    data.Add("products", .Tables(1))
                    data.Add("divisions", .Tables(2))
                    data.Add("reportsto", .Tables(3))
                    data.Add("addressListCompany", .Tables(4))
                End With

                Dim cf As New CustomFields

                setEndTime()
            End If
            Return response
        End Function

    End Class


End Namespace
