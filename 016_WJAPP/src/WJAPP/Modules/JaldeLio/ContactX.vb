' Serves remote requests that set up, read, update, insert and delete company contacts through
' stored procedures. Every method starts with initRequest and a rights check, and returns early
' with the response or an access-denied result if either fails. Results are written into data and
' sent back by setResponse. The update, insert and delete methods treat a procedure return value
' of -1 as failure. They report that failure, or any exception, through appendError with codes
' -500 to -505 and still return a normal response.
Imports System.Web
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO

Namespace WJAPP.Modules.JaldeLio
    Public Class ContactX
        Inherits RemoteObjectHandler
        Public Function loadAddModule(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            ' Both company-setup rights are checked as a pair. The setup package also carries the
            ' userpasswords right so the add form gets it with the rest.
            If hasRight("bill_companysetup,bill_companysetupedit", True) = False Then Return setResponseAccessDenied()
            packageSetup(data, , "bill_companysetup,bill_companysetupedit,userpasswords")

            Return setResponse()

        End Function
        Public Function loadContact(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If hasRight("bill_companysetup,bill_companysetupedit", False) = False Then Return setResponseAccessDenied()
            ' Setup is packaged only when the request has no "loaded" flag, so later loads skip
            ' it. Unlike loadAddModule, this list also includes the delete right.
            If Not loaded("loaded") Then packageSetup(data, , "bill_companysetup,bill_companysetupedit,bill_companysetupdelete,userpasswords")
            d.RemoveParameters()
            ' The key is read from parms under "companyContactKey", with a lowercase first letter.
            d.AddParameter("@CompanyContactKey", parms("companyContactKey"))
            data("contact") = d.ExecuteDataTable("sptCompanyContactGet")
            Return setResponse()

        End Function

        Public Function updateData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If hasRight("bill_companysetup") = False Then Return setResponseAccessDenied()

            ' The contact arrives as one object. Each of its fields goes through DBValue before it
            ' is bound.
            Dim row As ASObject = parms("contact")
            Dim k As Long
            Try
                d.RemoveParameters()
                ' CompanyContactKey selects the row to change. CompanyKey and the other fields are
                ' written from the same client object.
                d.AddParameter("@CompanyContactKey", DBValue(row("CompanyContactKey")))
                d.AddParameter("@CompanyKey", DBValue(row("CompanyKey")))
                d.AddParameter("@Name ", DBValue(row("Name")))
                d.AddParameter("@Email", DBValue(row("Email")))
                d.AddParameter("@SendEmail", DBValue(row("SendEmail")))
                d.AddParameter("@UserID", DBValue(row("UserID")))
                d.AddParameter("@Password", DBValue(row("Password")))
                d.AddParameter("@Active", DBValue(row("Active")))
                d.AddParameter("@Administrator", DBValue(row("Administrator")))

                d.ExecNonQuery("sptCompanyContactUpdate")
                k = d.ReturnValue
                ' Only -1 counts as failure. Any other return value, such as 0 or a key, leaves
                ' the response without errors.
                If k <> -1 Then
                Else
                    appendError("-500", "row", "", "NJAdmin")
                End If
            Catch ex As Exception
                ' An exception is reduced to code -501 and its message is not passed on.
                appendError("-501", "row", "", "NJAdmin")
            End Try
            Return setResponse()
        End Function

        Public Function newContact(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If hasRight("bill_companysetup") = False Then Return setResponseAccessDenied()

            Dim row As ASObject = parms("contact")
            Dim newId As Integer
            Try
                d.RemoveParameters()
                ' CompanyKey comes from the top-level parms here, not from the contact object as
                ' in updateData.
                d.AddParameter("@CompanyKey", DBValue(parms("companyKey")))
                d.AddParameter("@Name ", DBValue(row("Name")))
                d.AddParameter("@Email", DBValue(row("Email")))
                d.AddParameter("@SendEmail", DBValue(row("SendEmail")))
                d.AddParameter("@UserID", DBValue(row("UserID")))
                d.AddParameter("@Password", DBValue(row("Password")))
                d.AddParameter("@Active", DBValue(row("Active")))
                d.AddParameter("@Administrator", DBValue(row("Administrator")))
                ' This output parameter receives the identity of the new row once
                ' sptCompanyContactInsert has run.
                d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

                d.ExecNonQuery("sptCompanyContactInsert")
                Dim k As Long = d.ReturnValue
                If k <> -1 Then
                    ' A null output becomes 0 through OverrideNull, so the client receives 0
                    ' rather than nothing. The key goes back as data("companyContactKey").
                    newId = CInt(OverrideNull(d.GetParameterValue("@oIdentity"), 0))
                    data("companyContactKey") = newId
                Else
                    appendError("-502", "row", "", "NJAdmin")
                End If
            Catch ex As Exception
                appendError("-503", "row", "", "NJAdmin")
            End Try
            Return setResponse()
        End Function

        Public Function deleteContact(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If hasRight("bill_companysetupdelete") = False Then Return setResponseAccessDenied()
            Try
                d.RemoveParameters()
                ' The key is read under "CompanyContactKey", with a capital first letter, and is
                ' passed without DBValue, unlike the other methods.
                d.AddParameter("@CompanyContactKey", parms("CompanyContactKey"))
                d.ExecNonQuery("sptCompanyContactDelete")
                Dim k As Long = d.ReturnValue
                If k <> -1 Then
                Else
                    ' -504 marks a -1 return from the delete procedure. -505 below marks an
                    ' exception.
                    appendError("-504", "row", "", "NJAdmin")
                End If
            Catch ex As Exception
                appendError("-505", "row", "", "NJAdmin")

            End Try
            Return setResponse()
        End Function

    End Class
End Namespace
