' Copies lookup and settings tables sent by a remote client into the data store, one table per
' loader method. Each loader takes an array of Fluorine ASObject rows from the shared tables
' collection by a fixed key. It passes each row's fields through OverrideNull, usually with a
' default, to a matching Insert routine, then appends an HTML status line to the shared msbStatus
' builder. Row errors are caught and written to msbStatus instead of being thrown.
' LoadCalendarDefault differs: it runs a stored procedure for the shared companyKey through d and
' lets any failure reach its caller.
Imports System.Web.UI.WebControls
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Admin

    Partial Public Class LoadSettingsX
        Inherits RemoteObjectHandler

#Region "Tables for Projects"

        ''' <summary>
        ''' Only the Name column comes from the source row; the other eight arguments to
        ''' InsertProjectType are always empty strings.
        ''' </summary>
        Protected Sub LoadProjectTypes()

            Dim row As com.TheSilentGroup.Fluorine.ASObject
            ' The table lookup sits outside the Try, so a failure while fetching it reaches the
            ' caller rather than msbStatus; each table loader below follows this same layout.
            Dim rows As System.Array = tables("ProjectType")

            ' The first failing row ends the loop, and rows inserted before it are not undone
            ' here. Only the exception message is recorded, and the success line is skipped.
            Try

                For Each row In rows
                    ' OverrideNull gets no explicit default here, unlike most calls below, so a
                    ' null Name is handled by whatever OverrideNull does with one argument.
                    InsertProjectType(OverrideNull(row("Name")), "", "", "", "", "", "", "", "")
                Next

                ' Each status entry starts with <br>, so the accumulated msbStatus text shows one
                ' line per loader when rendered as HTML.
                msbStatus.Append("<br>Loaded Project Types")

            Catch ex As Exception
                msbStatus.Append("<br>Project Types Error: " & ex.Message)

            End Try

        End Sub

        ''' <summary>
        ''' The whole row object goes to InsertTaskPriority, so field selection and null handling
        ''' for priorities happen inside that routine, not in this loop.
        ''' </summary>
        Protected Sub LoadTaskPriorities()

            Dim row As com.TheSilentGroup.Fluorine.ASObject
            Dim rows As System.Array = tables("TaskPriority")

            Try

                For Each row In rows

                    ' A row that is not an ASObject fails the cast in For Each, which throws into
                    ' the Catch below like an insert error.
                    InsertTaskPriority(row)

                Next

                msbStatus.Append("<br>Loaded Task Priorities")

            Catch ex As Exception
                msbStatus.Append("<br>Task Priority Error: " & ex.Message)

            End Try

        End Sub

#End Region

#Region "Tables for Payables"

        ''' <summary>
        ''' Loads write-off reasons; both text columns fall back to empty strings.
        ''' </summary>
        Protected Sub LoadWriteOffReasons()

            Dim row As com.TheSilentGroup.Fluorine.ASObject
            Dim rows As System.Array = tables("WriteOffReason")

            Try

                For Each row In rows

                    ' For example, a row with ReasonName "Damaged" and no Description inserts
                    ' ("Damaged", "").
                    InsertWriteOffReason(OverrideNull(row("ReasonName"), ""), OverrideNull(row("Description"), ""))

                Next

                msbStatus.Append("<br>Loaded Write Off Reasons")

            Catch ex As Exception
                msbStatus.Append("<br>Write Off Reasons Error: " & ex.Message)

            End Try


        End Sub

#End Region

#Region "Tables for Billing "

        ''' <summary>
        ''' Loads billing status codes with their display order.
        ''' </summary>
        Protected Sub LoadBillingStatusCodes()

            Dim row As com.TheSilentGroup.Fluorine.ASObject
            Dim rows As System.Array = tables("BillingStatusCode")

            Try

                For Each row In rows

                    ' Text columns default to "" and DisplayOrder to 0. For example, a row with
                    ' only ProjectBillingStatusID "B1" inserts ("B1", "", 0).
                    InsertBillingStatusCode(OverrideNull(row("ProjectBillingStatusID"), ""), OverrideNull(row("ProjectBillingStatus"), ""), OverrideNull(row("DisplayOrder"), 0))

                Next

                msbStatus.Append("<br>Loaded Billing Status Codes")

            Catch ex As Exception
                msbStatus.Append("<br>Billing Status Codes Error: " & ex.Message)

            End Try


        End Sub

        ''' <summary>
        ''' Loads sales tax rates; five text columns default to "" and the rate to 0.
        ''' </summary>
        Protected Sub LoadSalesTaxRates()

            Dim row As com.TheSilentGroup.Fluorine.ASObject
            Dim rows As System.Array = tables("SalesTaxRate")

            Try

                For Each row In rows

                    ' A null TaxRate becomes 0, so such a row is stored with a zero rate rather
                    ' than skipped.
                    InsertSalesTaxRate(OverrideNull(row("SalesTaxID"), ""), OverrideNull(row("SalesTaxName"), ""), OverrideNull(row("Description"), ""), OverrideNull(row("PayTo"), ""), OverrideNull(row("PayableAccountNumber"), ""), OverrideNull(row("TaxRate"), 0))

                Next

                msbStatus.Append("<br>Loaded Sales Tax Rates")

            Catch ex As Exception
                msbStatus.Append("<br> Sales Tax Rates Error: " & ex.Message)

            End Try


        End Sub
        ''' <summary>
        ''' Loads invoice templates, reading most columns through GetField instead of the row
        ''' indexer.
        ''' </summary>
        Protected Sub LoadInvoiceTemplates()

            Dim row As com.TheSilentGroup.Fluorine.ASObject
            Dim rows As System.Array = tables("InvoiceTemplate")

            Try

                For Each row In rows

                    ' Arguments are positional, so their order must match InsertInvoiceTemplate's
                    ' parameter list exactly. GetField gets False for the flag and level columns,
                    ' which default to 0. It gets True for QtyDescription, the labels and
                    ' FooterMessage, which get no explicit default. TemplateName is read straight
                    ' from the row.
                    InsertInvoiceTemplate(
                        (OverrideNull(row("TemplateName"))),
                        OverrideNull(GetField(row, "ShowAmountsAtSummary", False), 0), ' ShowAmountsAtSummary bit NOT NULL,
                        OverrideNull(GetField(row, "ShowDetailLines", False), 0), ' ShowDetailLines bit NOT NULL,
                        OverrideNull(GetField(row, "ShowTime", False), 0), ' ShowTime bit NOT NULL,
                        OverrideNull(GetField(row, "TimeSummaryLevel", False), 0), ' TimeSummaryLevel  int NOT NULL ,
                        OverrideNull(GetField(row, "ShowComments", False), 0), ' ShowComments bit NOT NULL,
                        OverrideNull(GetField(row, "ShowExpenses", False), 0), ' ShowExpenses bit NOT NULL,
                        OverrideNull(GetField(row, "ShowProjectCustFields", False), 0), ' ShowProjectCustFields bit NOT NULL,
                        OverrideNull(GetField(row, "ShowProjectNumber", False), 0), ' ShowProjectNumber  bit NOT NULL,
                        OverrideNull(GetField(row, "ShowClientProjectNumber", False), 0), ' ShowClientProjectNumber   bit NOT NULL 
                        OverrideNull(GetField(row, "ShowProjectDescription", False), 0), 'ShowProjectDescription bit not null,
                        CInt(OverrideNull(GetField(row, "QtyDescription", True))), 'QtyDescription int NOT NULL ,
                        OverrideNull(GetField(row, "ClientProjectNumberLabel", True)), 'ClientProjectNumberLabel nvarchar(50),
                        OverrideNull(GetField(row, "LabelUserDefined1", True)), 'LabelUserDefined1 nvarchar(50),
                        OverrideNull(GetField(row, "LabelUserDefined2", True)), ' LabelUserDefined2 nvarchar(50),
                        OverrideNull(GetField(row, "LabelUserDefined3", True)), ' LabelUserDefined3 nvarchar(50),
                        OverrideNull(GetField(row, "LabelUserDefined4", True)), ' LabelUserDefined4 nvarchar(50),
                        OverrideNull(GetField(row, "LabelUserDefined5", True)), ' LabelUserDefined5 nvarchar(50),
                        OverrideNull(GetField(row, "LabelUserDefined6", True)),
                        OverrideNull(GetField(row, "LabelUserDefined7", True)),
                        OverrideNull(GetField(row, "LabelUserDefined8", True)),
                        OverrideNull(GetField(row, "LabelUserDefined9", True)),
                        OverrideNull(GetField(row, "LabelUserDefined10", True)),
                        OverrideNull(GetField(row, "FooterMessage", True)), 'FooterMessage varchar(1000)
                         OverrideNull(GetField(row, "ShowAE", False), 0), 'ShowAE bit
                         OverrideNull(GetField(row, "ShowPM", False), 0), 'ShowPM bit
                         OverrideNull(GetField(row, "ShowClientUserDefined", False), 0), 'bool? ShowClientUserDefined 
                         OverrideNull(GetField(row, "RepeatHeader", False), 0), 'bool? RepeatHeader 
                         OverrideNull(GetField(row, "HidePageNumbers", False), 0), 'bool? HidePageNumbers 
                         OverrideNull(GetField(row, "HideZeroReceipts", False), 0), 'bool? HideZeroReceipts 
                         OverrideNull(GetField(row, "ShowLaborHrs", False), 0), 'bool? ShowLaborHrs 
                         OverrideNull(GetField(row, "ShowLaborRate", False), 0), 'bool? ShowLaborRate 
                         OverrideNull(GetField(row, "ShowTitle", False), 0), 'bool? ShowTitle 
                         OverrideNull(GetField(row, "GroupLaborDetailBy", False), 0), 'bool? GroupLaborDetailBy 
                         OverrideNull(GetField(row, "ShowExpDate", False), 0), 'bool? ShowExpDate 
                         OverrideNull(GetField(row, "ShowExpDescription", False), 0), 'bool? ShowExpDescription 
                         OverrideNull(GetField(row, "ShowExpItemDesc", False), 0), 'bool? ShowExpItemDesc 
                         OverrideNull(GetField(row, "ShowExpQty", False), 0), 'bool? ShowExpQty 
                         OverrideNull(GetField(row, "ShowExpRate", False), 0), 'bool? ShowExpRate 
                         OverrideNull(GetField(row, "ShowExpNet", False), 0), 'bool? ShowExpNet 
                         OverrideNull(GetField(row, "ShowExpMarkup", False), 0), 'bool? ShowExpMarkup 
                         OverrideNull(GetField(row, "ShowExpGross", False), 0), 'bool? ShowExpGross 
                         OverrideNull(GetField(row, "SortExpBy", False), 0), 'bool? SortExpBy 
                         OverrideNull(GetField(row, "GroupExpByItem", False), 0) 'bool? GroupExpByItem
                        )

                Next

                ' The status text calls these invoice layouts, although the source table is
                ' InvoiceTemplate.
                msbStatus.Append("<br>Loaded Invoice Layouts")

            Catch ex As Exception
                msbStatus.Append("<br> Invoice Layouts Error: " & ex.Message)

            End Try


        End Sub
        ''' <summary>
        ''' Loads estimate templates with the same GetField and OverrideNull pattern as the invoice
        ''' loader.
        ''' </summary>
        Protected Sub LoadEstimateTemplates()

            Dim row As com.TheSilentGroup.Fluorine.ASObject
            Dim rows As System.Array = tables("EstimateTemplate")

            Try

                For Each row In rows

                    ' Positional again, so the argument order must follow InsertEstimateTemplate.
                    ' ShowProjectDescription is the one column read with True that still has a
                    ' default of 0. The two text columns, FooterText and ContingencyText, get no
                    ' explicit default.
                    InsertEstimateTemplate(
                        OverrideNull(GetField(row, "TemplateName", True)),
                        OverrideNull(GetField(row, "EstDisplayMode", False), 0), 'EstDisplayMode int NOT NULL,
                        OverrideNull(GetField(row, "EstShowQuantity", False), 0), 'EstShowQuantity  int NOT NULL,
                        OverrideNull(GetField(row, "EstShowSubTasks", False), 0), 'EstShowSubTasks bit,
                        OverrideNull(GetField(row, "EstShowZeroAmounts", False), 0), 'EstShowZeroAmounts bit,
                        OverrideNull(GetField(row, "EstShowDetail", False), 0), 'EstShowDetail bit,
                        OverrideNull(GetField(row, "EstShowQuantityText", False), 0), ' EstShowQuantityText bit,
                        OverrideNull(GetField(row, "EstBreakoutExpenses", False), 0), ' EstBreakoutExpenses bit,
                        OverrideNull(GetField(row, "EstShowRate", False), 0), ' EstShowRate bit,
                        OverrideNull(GetField(row, "EstShowExpRate", False), 0), ' EstShowExpRate bit,
                        OverrideNull(GetField(row, "EstShowExpQuantity", False), 0), ' EstShowExpQuantity bit,
                        OverrideNull(GetField(row, "ShowProjectDescription", True), 0), '  ShowProjectDescription  bit NOT NULL ,
                        OverrideNull(GetField(row, "GroupByBillingItem", False), 0), ' GroupByBillingItem bit,
                        OverrideNull(GetField(row, "ShowAmountOnSummary", False), 0), ' ShowAmountOnSummary bit,
                        OverrideNull(GetField(row, "FooterText", True)),
                        OverrideNull(GetField(row, "ContingencyText", True))
                          )

                Next

                msbStatus.Append("<br>Loaded Estimate Layouts")

            Catch ex As Exception
                msbStatus.Append("<br> Estimate Layouts Error: " & ex.Message)

            End Try


        End Sub
        ''' <summary>
        ''' Loads project status codes with their ordering, category and several flags.
        ''' </summary>
        Protected Sub LoadProjectStatus()

            Dim row As com.TheSilentGroup.Fluorine.ASObject
            Dim rows As System.Array = tables("ProjectStatusCode")

            Try

                For Each row In rows

                    ' DisplayOrder and StatusCategory default to the string "0", while the six
                    ' flag columns default to numeric 0. Any conversion to
                    ' InsertProjectStatusCode's parameter types is left to that call.
                    InsertProjectStatusCode(OverrideNull(row("ProjectStatusID"), ""), OverrideNull(row("ProjectStatus"), ""), OverrideNull(row("DisplayOrder"), "0"), OverrideNull(row("StatusCategory"), "0"), OverrideNull(row("IsActive"), 0), OverrideNull(row("TimeActive"), 0), OverrideNull(row("ExpenseActive"), 0), OverrideNull(row("IncludeInForecast"), 0), OverrideNull(row("Locked"), 0), OverrideNull(row("OnHold"), 0))

                Next

                msbStatus.Append("<br>Loaded Project Status")

            Catch ex As Exception
                ' Unlike the other loaders, the error line here begins with "Loaded", so search
                ' msbStatus for "Error" rather than for a prefix.
                msbStatus.Append("<br>Loaded Project Status Error:" & ex.Message)

            End Try

        End Sub
        ''' <summary>
        ''' Loads payment terms, each a name and a number of due days.
        ''' </summary>
        Protected Sub LoadTerms()

            Dim row As com.TheSilentGroup.Fluorine.ASObject
            Dim rows As System.Array = tables("Term")

            Try

                For Each row In rows

                    ' DueDays skips OverrideNull, so a null value reaches InsertTerm unchanged,
                    ' while TermName falls back to "".
                    InsertTerm(OverrideNull(row("TermName"), ""), row("DueDays"))

                Next

                msbStatus.Append("<br>Loaded Terms")

            Catch ex As Exception
                msbStatus.Append("<br>Terms Error:" & ex.Message)

            End Try


        End Sub
        ''' <summary>
        ''' Source rows come from CheckMethod, but the status text reports them as payment methods.
        ''' </summary>
        Protected Sub LoadCheckMethods()

            Dim row As com.TheSilentGroup.Fluorine.ASObject
            Dim rows As System.Array = tables("CheckMethod")

            Try

                For Each row In rows

                    ' Each row supplies one column, with "" used when it is null.
                    InsertCheckMethod(OverrideNull(row("CheckMethod"), ""))

                Next

                msbStatus.Append("<br>Loaded Payment Methods")

            Catch ex As Exception
                msbStatus.Append("<br> Payment Methods Error:" & ex.Message)

            End Try


        End Sub
        ''' <summary>
        ''' Loads company types by name only.
        ''' </summary>
        Protected Sub LoadCompanyTypes()

            Dim row As com.TheSilentGroup.Fluorine.ASObject
            Dim rows As System.Array = tables("CompanyType")

            Try

                For Each row In rows

                    InsertCompanyType(OverrideNull(row("CompanyTypeName"), ""))

                Next

                msbStatus.Append("<br>Loaded Company Types")

            Catch ex As Exception
                msbStatus.Append("<br>Company Types Error:" & ex.Message)

            End Try


        End Sub

#End Region

#Region "Calendar"

        ''' <summary>
        ''' Loads calendar types with a color and an order.
        ''' </summary>
        Protected Sub LoadCalendarTypes()

            Dim row As com.TheSilentGroup.Fluorine.ASObject
            Dim rows As System.Array = tables("CalendarType")

            Try

                For Each row In rows

                    ' TypeColor defaults to "" and DisplayOrder to 0. For example, a row with
                    ' TypeName "Meeting" alone inserts ("Meeting", "", 0).
                    InsertCalendarType(OverrideNull(row("TypeName"), ""), OverrideNull(row("TypeColor"), ""), OverrideNull(row("DisplayOrder"), 0))
                Next

                msbStatus.Append("<br>Loaded Calendar Types")


            Catch ex As Exception
                msbStatus.Append("<br>Calendar Types Error:" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Does not read the tables collection. It has no Try, so a database error propagates to
        ''' the caller and adds nothing to msbStatus.
        ''' </summary>
        Protected Sub LoadCalendarDefault()
            '
            ' Create Standard Calendar
            '
            d.RemoveParameters(False)
            ' The shared parameter list on d is cleared just before this, so parameters left over
            ' from an earlier call are not sent to the procedure.
            d.AddParameter("@CompanyKey", companyKey)
            ' Only companyKey is passed; which calendar rows get created is decided entirely
            ' inside spLoadStandardCalendar.
            d.ExecNonQuery("spLoadStandardCalendar")

        End Sub

        ''' <summary>
        ''' Loads calendar resources by name.
        ''' </summary>
        Protected Sub LoadCalendarResources()

            Dim row As com.TheSilentGroup.Fluorine.ASObject
            Dim rows As System.Array = tables("CalendarResource")

            Try

                For Each row In rows

                    ' A null ResourceName is inserted as "".
                    InsertCalendarResource(OverrideNull(row("ResourceName"), ""))
                Next


                msbStatus.Append("<br>Loaded Calendar Resources")

            Catch ex As Exception
                msbStatus.Append("<br>Calendar Resources Error:" & ex.Message)

            End Try

        End Sub
#End Region

#Region "Marketing"

        ''' <summary>
        ''' Loads lead outcomes with a positive-outcome flag.
        ''' </summary>
        Protected Sub LoadLeadOutCome()

            Dim row As com.TheSilentGroup.Fluorine.ASObject
            Dim rows As System.Array = tables("LeadOutCome")

            Try

                For Each row In rows

                    ' PositiveOutcome defaults to 0 when null, and Name defaults to "".
                    InsertLeadOutcome(OverrideNull(row("Name"), ""), OverrideNull(row("PositiveOutcome"), 0))

                Next

                msbStatus.Append("<br>Loaded Lead Outcome")

            Catch ex As Exception
                msbStatus.Append("<br>Lead Outcome Error:" & ex.Message)

            End Try


        End Sub
        ''' <summary>
        ''' Loads lead statuses with their order and active flag.
        ''' </summary>
        Protected Sub LoadLeadStatus()

            Dim row As com.TheSilentGroup.Fluorine.ASObject
            Dim rows As System.Array = tables("LeadStatus")

            Try

                For Each row In rows

                    ' Both DisplayOrder and Active default to 0, so a row missing both is stored
                    ' first in order and not active, assuming 0 means false to InsertLeadStatus.
                    InsertLeadStatus(OverrideNull(row("Name"), ""), OverrideNull(row("DisplayOrder"), 0), OverrideNull(row("Active"), 0))

                Next

                msbStatus.Append("<br>Loaded Lead Status")

            Catch ex As Exception
                msbStatus.Append("<br>Lead Status Error:" & ex.Message)

            End Try


        End Sub

#End Region


    End Class

End Namespace
