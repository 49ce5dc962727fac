' Translates user-entered names, labels and dates into the numeric keys and codes used for
' projects, companies, invoices and estimates, and returns sentinel values when an entry is blank
' or not recognised. The lookup methods share one pattern: clear parameters with
' d.RemoveParameters(False), add the keyed parameters, run a named sp procedure, then read
' d.ReturnValue or the returned DataRow. Because every call reuses d's parameters and ReturnValue,
' each method must read its result before the next one runs. The remaining methods are Select Case
' tables; blank input often maps to -1 or to a caller-supplied override, and unknown text maps to
' 0, -1 or -2 depending on the method. ValidProjectDate combines a project's weekday flags with
' Weekday to decide whether a date is a working day.
Partial Public Class Functions
    'Global Variables

    Public Function ValidProjectDate(lProjectKey As Long, dteDate As Date) As Boolean

        ' Uses the project working days and the weekday of the date to 
        ' see if that date is a working day for that project.
        Dim bWorkDay(7) As Boolean
        Dim iWeekDay As Integer = 0
        Dim drProject As DataRow
        Dim lWorkDays As Long = 0

        ' Clears parameters left over from an earlier call before @ProjectKey is added; the same
        ' step comes before every procedure call in this class.
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", lProjectKey)
        drProject = d.ExecuteDataRow("sptProjectGet")
        ' An unknown project key returns no row, and the method then reports False instead of
        ' failing.
        If Not drProject Is Nothing Then
            bWorkDay(0) = True

            ' The column order follows Weekday numbering, so WorkSun lands at index 1 and WorkSat
            ' at index 7.
            bWorkDay(1) = u.DBBool(drProject("WorkSun"))
            bWorkDay(2) = u.DBBool(drProject("WorkMon"))
            bWorkDay(3) = u.DBBool(drProject("WorkTue"))
            bWorkDay(4) = u.DBBool(drProject("WorkWed"))
            bWorkDay(5) = u.DBBool(drProject("WorkThur"))
            bWorkDay(6) = u.DBBool(drProject("WorkFri"))
            bWorkDay(7) = u.DBBool(drProject("WorkSat"))

            ' If the project working days are not set then this screen does not set them.
            ' Set Monday through Friday as working days.
            lWorkDays = u.OverrideNull(drProject("WorkSun"), 0) + _
                        u.OverrideNull(drProject("WorkMon"), 0) + _
                        u.OverrideNull(drProject("WorkTue"), 0) + _
                        u.OverrideNull(drProject("WorkWed"), 0) + _
                        u.OverrideNull(drProject("WorkThur"), 0) + _
                        u.OverrideNull(drProject("WorkFri"), 0) + _
                        u.OverrideNull(drProject("WorkSat"), 0)
            ' If all flags are zero, a Wednesday date gives Weekday 4 and returns True. A Sunday
            ' gives 1 and returns False, because index 1 is not forced on.
            If lWorkDays = 0 Then
                bWorkDay(2) = True
                bWorkDay(3) = True
                bWorkDay(4) = True
                bWorkDay(5) = True
                bWorkDay(6) = True
            End If

            ' Find the days of the week of the current date.
            iWeekDay = Weekday(dteDate)

            ' Now see if that weekday is working day.
            Return bWorkDay(iWeekDay)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns d.ReturnValue unchanged, so unlike the other validators here, a zero or negative
    ''' result is passed straight through; userKey defaults to 0 when the caller has none.
    ''' </summary>
    Public Function validCMFolder(companyKey As Long, folderName As String, entity As String, Optional userKey As Long = 0, Optional overrideIfBlank As Long = -1) As Long
        ' Len treats Nothing as zero length, so a missing folderName returns overrideIfBlank
        ' without calling the procedure.
        If Len(folderName) = 0 Then
            Return overrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@FolderName", folderName)
            d.AddParameter("@Entity", entity)
            d.AddParameter("@UserKey", userKey)
            d.ExecNonQuery("sptCMFolderValid")
            Return d.ReturnValue
        End If
    End Function
    ''' <summary>
    ''' A positive return value is taken as the matching source key and anything else becomes 0, so
    ''' 0 means not found and -1 (by default) means blank.
    ''' </summary>
    Public Function validCompanySource(companyKey As Long, sourceName As String, Optional overrideIfBlank As Long = -1) As Long
        If Len(sourceName) = 0 Then
            Return overrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            ' The name is trimmed and cut to 200 characters. A whitespace-only name passes the Len
            ' check above and is sent as an empty string instead of returning overrideIfBlank.
            d.AddParameter("@SourceName", Left(sourceName.Trim, 200))
            d.ExecNonQuery("sptSourceValid")

            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns SourceKey from the row that comes back for the name, or 0 when no row is returned.
    ''' </summary>
    Public Function validCompanySourceName(companyKey As Long, sourceName As String, Optional overrideIfBlank As Long = -1) As Long
        If Len(sourceName) = 0 Then
            Return overrideIfBlank
        Else
            Dim dr As DataRow
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@SourceName", Left(sourceName.Trim, 200))
            d.ExecNonQuery("sptSourceGetByName")

            dr = d.ExecuteDataRow("sptSourceGetByName")
            If dr Is Nothing Then
                Return 0
            Else
                Return u.OverrideNull(dr.Item("SourceKey"))
            End If
        End If
    End Function
    ''' <summary>
    ''' Same shape as validCompanySource but with a 50-character limit on the trimmed type name:
    ''' positive keys pass through and everything else becomes 0.
    ''' </summary>
    Public Function validCompanyType(companyKey As Long, companyTypeName As String, Optional overrideIfBlank As Long = -1) As Long
        If Len(companyTypeName) = 0 Then
            Return overrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@CompanyTypeName", Left(companyTypeName.Trim, 50))
            d.ExecNonQuery("sptCompanyTypeValid")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function
    ''' <summary>
    ''' Group names are cut to 100 characters; a positive result is returned as the group key,
    ''' otherwise 0.
    ''' </summary>
    Public Function validReportGroup(companyKey As Long, groupName As String, Optional overrideIfBlank As Long = -1) As Long
        If Len(groupName) = 0 Then
            Return overrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@GroupName", Left(groupName.Trim, 100))
            d.ExecNonQuery("sptReportGroupValid")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function
    ''' <summary>
    ''' Project type names are cut to 100 characters, with the same rule that only a positive result
    ''' counts as a key.
    ''' </summary>
    Public Function validProjectType(companyKey As Long, projectTypeName As String, Optional overrideIfBlank As Long = -1) As Long
        If Len(projectTypeName) = 0 Then
            Return overrideIfBlank
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectTypeName", Left(projectTypeName.Trim, 100))
            d.ExecNonQuery("sptProjectTypeValid")
            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If
        End If
    End Function
    ''' <summary>
    ''' Unlike the validators that use ReturnValue, this one reads ProjectStatusKey from the
    ''' returned row. d.Populated is checked first, so the row is indexed only when it is reported
    ''' as filled.
    ''' </summary>
    Public Function validProjectStatus(companyKey As Long, projectStatus As String, Optional overrideIfBlank As Long = -1) As Long
        If Len(projectStatus) = 0 Then
            Return overrideIfBlank
        Else
            Dim dr As DataRow
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectStatusID", Left(projectStatus.Trim, 30))
            dr = d.ExecuteDataRow("sptProjectStatusGetByID")
            If Not d.Populated Then
                Return 0
            Else
                Return dr.Item("ProjectStatusKey")
            End If
        End If
    End Function
    Public Function validTaskPriority(companyKey As Long, priorityName As String, Optional returnDefaultIfBlank As Boolean = False) As Long
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@PriorityName", Left(priorityName.Trim, 30))
        d.AddParameter("@DefaultIfBlank", u.DBBoolValue(returnDefaultIfBlank))
        d.ExecNonQuery("sptTaskPriorityGetByName")

        Return d.ReturnValue
    End Function
    Public Function validProjectBillingStatus(companyKey As Long, projectBillingStatus As String, Optional overrideIfBlank As Long = -1) As Long
        ' The name is passed through u.OverrideBlank before the length test, instead of the plain
        ' Len check used by the methods above.
        If u.OverrideBlank(projectBillingStatus).Length = 0 Then
            Return overrideIfBlank
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProjectBillingStatusID", Left(projectBillingStatus.Trim, 30))
        d.ExecNonQuery("sptProjectBillingStatusValid")

        Return u.OverrideNull(d.ReturnValue, 0)
    End Function
#Region " Invoice/Estimate Functions "
    Public Function validContactMethod(value As String) As Integer
        ' Matching is case-insensitive through ToLower, so "EMAIL" gives 3; a Nothing value would
        ' throw instead of counting as blank.
        Select Case value.ToLower
            Case ""
                Return -1     ' Blank is Valid
            Case "phone"
                Return 1
            Case "fax"
                Return 2
            Case "email"
                Return 3
            Case "mail"
                Return 4
            Case Else
                ' Completely out of bounds
                Return -2
        End Select
    End Function
    ''' <summary>
    ''' Blank gives -1 and unknown text gives -2, so callers can tell an omitted frequency from an
    ''' invalid one.
    ''' </summary>
    Public Function validRetainerFrequency(value As String) As Integer
        Select Case value.ToLower
            Case ""
                Return -1     ' Blank is Valid
            Case "monthly"
                Return 1
            Case "quarterly"
                Return 2
            Case "yearly"
                Return 3
            Case "weekly"
                Return 4
            Case Else
                ' Completely out of bounds
                Return -2
        End Select
    End Function
    ''' <summary>
    ''' Blank returns overrideIfBlank, while text that is present but unknown returns 0; both the
    ''' abbreviation and the full phrase for time and materials give 1.
    ''' </summary>
    Public Function validBillingMethod(value As String, Optional overrideIfBlank As Long = -1) As Integer
        If u.OverrideBlank(value).Length = 0 Then
            Return overrideIfBlank
        Else
            Select Case value.ToLower
                Case "t&m", "time and materials"
                    Return 1
                Case "fixed fee"
                    Return 2
                Case "retainer"
                    Return 3
                Case Else
                    Return 0
            End Select
        End If
    End Function
#End Region
#Region " WWP Functions "
    ''' <summary>
    ''' Matching is case-sensitive and there is no error value, so lower-case "action", a blank or
    ''' any typo all give 1.
    ''' </summary>
    Public Function validWWPLevel(value As String) As Integer
        Select Case value
            Case "Contemplating"
                Return 2
            Case "Planning"
                Return 3
            Case "Action"
                Return 4
            Case Else
                ' defaults to Belief on any bad entry
                Return 1
        End Select
    End Function
#End Region
#Region " Invoice Estimate Rules Functions "
    ''' <summary>
    ''' Matching is case-sensitive. Blank gives -1, unknown text gives -2, and "Project" is the only
    ''' label that maps to 0.
    ''' </summary>
    Public Function validOneInvoicePer(value As String) As Integer
        Select Case value
            Case ""
                Return -1
            Case "Project"
                Return 0
            Case "Client"
                Return 1
            Case "Parent Client"
                Return 2
            Case "Division"
                Return 3
            Case "Product"
                Return 4
            Case "Campaign"
                Return 5
            Case Else
                Return -2
        End Select
    End Function
    ''' <summary>
    ''' Converts a one-line-per label into its code. Which labels are accepted depends on the
    ''' layouts preference and on InvoicePer: when it is 0, the modes chosen accept "Invoice" in
    ''' place of "Project".
    ''' </summary>
    Public Function validOneLinePer(InvoicePer As Integer, value As String, companyKey As Long) As Integer
        Dim mode As Integer
        Dim returnVal As Integer = -2
        ' A separate Functions instance is created only to read the preference.
        Dim otherFunctions As New Functions

        ' What mode do we return?
        If u.OverrideBlank(otherFunctions.GetPreference(companyKey, "EnableInvoiceEstimateLayouts"), False, "") Then
            If InvoicePer = 0 Then
                mode = 4        ' Empty One Invoice Per
            Else
                mode = 3
            End If
        Else
            If InvoicePer = 0 Then
                mode = 1        ' Empty One Invoice Per
            Else
                ' If layouts are off and InvoicePer is negative (for example -1 or -2 from
                ' validOneInvoicePer), mode stays 0 and no inner table matches. A non-blank value
                ' then keeps -2 unless the table at the end catches it.
                If InvoicePer > 0 Then
                    mode = 2
                End If
            End If
        End If

        ' A Nothing value would throw here. An empty value gives -1 in every mode, and the closing
        ' table cannot change that because none of its labels is empty.
        If value.Length = 0 Then
            returnVal = -1
        Else
            ' Each mode has its own table. For example, "Task" gives 1 in modes 1, 3 and 4 but
            ' stays -2 in mode 2, and "Billing Item and Item" gives 8 in mode 1 but 9 in modes 3
            ' and 4.
            Select Case mode
                Case 1
                    Select Case value
                        Case "Invoice"
                            returnVal = 0
                        Case "Task"
                            returnVal = 1
                        Case "Project and Task"
                            returnVal = 1
                        Case "Service"
                            returnVal = 2
                        Case "Project and Service"
                            returnVal = 2
                        Case "Billing Item"
                            returnVal = 3
                        Case "Billing Item and Item"
                            returnVal = 8
                    End Select
                Case 2
                    Select Case value
                        Case "Project"
                            returnVal = 0
                        Case "Project and Task"
                            returnVal = 1
                        Case "Service"
                            returnVal = 2
                        Case "Project and Service"
                            returnVal = 2
                        Case "Project and Billing Item"
                            returnVal = 3
                        Case "Project then Billing Item and Item"
                            returnVal = 8
                    End Select
                Case 3
                    Select Case value
                        Case "Project"
                            returnVal = 0
                        Case "Project and Task"
                            returnVal = 1
                        Case "Task"
                            returnVal = 1
                        Case "Service"
                            returnVal = 2
                        Case "Project and Service"
                            returnVal = 2
                        Case "Billing Item and Item"
                            returnVal = 9
                        Case "Project then Billing Item and Item"
                            returnVal = 8
                    End Select
                Case 4
                    Select Case value
                        Case "Invoice"
                            returnVal = 0
                        Case "Project and Task"
                            returnVal = 1
                        Case "Task"
                            returnVal = 1
                        Case "Service"
                            returnVal = 2
                        Case "Billing Item and Item"
                            returnVal = 9
                        Case "Project then Billing Item and Item"
                            returnVal = 8
                    End Select
            End Select
        End If
        ' These four labels are checked after the mode tables and return their codes in every
        ' mode, replacing whatever the tables produced; "Billing Title" gives 11 even when mode is
        ' 0.
        Select Case value
            Case "Service/Item"
                Return 14
            Case "Billing Title"
                Return 11
            Case "Billing Title and Service"
                Return 12
            Case "Service and Billing Title"
                Return 13
        End Select

        Return returnVal
    End Function
    ''' <summary>
    ''' Blank and both one-line spellings give 0, and OverrideIfBlank is not used; unknown text
    ''' gives -2.
    ''' </summary>
    Public Function validFFLineFormat(value As String, Optional OverrideIfBlank As Long = -1) As Integer
        Select Case value.ToLower
            Case "", "one line", "one line item"
                Return 0
            Case "task"
                Return 1
            Case "service/item"
                Return 2
            Case "billing item"
                Return 3
            Case "billing item and item"
                Return 4
            Case Else
                Return -2
        End Select
    End Function
    ''' <summary>
    ''' Uses a different scale from most validators here: blank gives 0 and unknown text gives -1.
    ''' </summary>
    Public Function validCampaignBillBy(value As String, Optional OverrideIfBlank As Long = -1) As Integer
        Select Case value.ToLower
            Case ""
                Return 0
            Case "project"
                Return 1
            Case "campaign"
                Return 2
            Case Else
                Return -1
        End Select
    End Function
    ''' <summary>
    ''' Blank has no case of its own and falls into Case Else with unknown text, giving -1; the
    ''' codes 0, 1, 8 and 9 match those used by validOneLinePer.
    ''' </summary>
    Public Function validCampaignOneLinePer(value As String, Optional OverrideIfBlank As Long = -1) As Integer
        Select Case value.ToLower
            Case "project"
                Return 0
            Case "billing item and item"
                Return 9
            Case "project, billing item and item"
                Return 8
            Case "project and task"
                Return 1
            Case Else
                Return -1
        End Select
    End Function
    ''' <summary>
    ''' Blank and "one line" both give 1, so an omitted format means one line; unknown text gives
    ''' -2.
    ''' </summary>
    Public Function validRetainerLineFormat(value As String, Optional OverrideIfBlank As Long = -1) As Integer
        Select Case value.ToLower
            Case ""
                Return 1
            Case "one line"
                Return 1
            Case "one line per project"
                Return 2
            Case Else
                Return -2
        End Select
    End Function

    ''' <summary>
    ''' Accepts either a numeric code or its name and returns the same code, so "3" and "Project
    ''' User" both give 3.
    ''' </summary>
    Public Function validRateFrom(value As String, Optional OverrideIfBlank As Long = -1) As Integer
        ' IsNumeric is False for an empty string, so a blank reaches the name table and returns
        ' OverrideIfBlank.
        If IsNumeric(value) Then
            If value > 0 Then
                ' Only codes 1 to 6, 9 and 10 are accepted; a numeric 0, 7, 8 or 11 skips this
                ' block and falls through to the final Return 0.
                If value = 1 Or _
                   value = 2 Or _
                   value = 3 Or _
                   value = 4 Or _
                   value = 5 Or _
                   value = 6 Or _
                   value = 9 Or _
                   value = 10 Then
                    Return value
                End If
            End If
        Else
            Select Case value.ToLower
                Case ""
                    Return OverrideIfBlank
                Case "client"
                    Return 1
                Case "project"
                    Return 2
                Case "project user"
                    Return 3
                Case "service"
                    Return 4
                Case "service rate sheet"
                    Return 5
                Case "task"
                    Return 6
                Case "billing title"
                    Return 9
                Case "billing title rate sheet"
                    Return 10

            End Select
        End If
        ' 0 is the shared result for an unrecognised code or name.
        Return 0
    End Function
    ''' <summary>
    ''' Unlike validRateFrom, matching is case-sensitive and numeric codes are not accepted, so
    ''' "client" and "1" both give 0.
    ''' </summary>
    Public Function validMarkupFrom(value As String, Optional OverrideIfBlank As Long = -1) As Integer
        Select Case value
            Case ""
                Return OverrideIfBlank
            Case "Client"
                Return 1
            Case "Project"
                Return 2
            Case "Item"
                Return 3
            Case "Item Rate Sheet"
                Return 4
            Case "Task"
                Return 5
            Case Else
                Return 0
        End Select
    End Function
#End Region
End Class
