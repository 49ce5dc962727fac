' Computes sales tax for one invoice through the Avalara AvaTax service and stores the result
' against the invoice and its lines. calculateTaxesAvalara loads the invoice header, validates the
' company (from) address and, for North American or blank countries, the client (to) address, then
' reads the invoice detail and tags every labor, expense and manual line with a tax code, a tax
' address and a composite key. These lines are placed in data before a single create or adjust
' transaction call. A successful tax response replaces the stored tax rows, rebuilds per-line and
' invoice tax totals, then runs a split-bill update and summary or a full amount recalculation.
Imports System.Web
Imports GALTEVIO.Framework
Imports MELVOTRO.Helpers
Imports WJAPP.Modules.Admin
Imports WJAPP.Modules.Payroll
Imports WJAPP.Modules.Tax
Imports WJAPP.Modules.ClientAR
Imports WJAPP.Modules.Shared
Imports MELVOTRO
Imports GALTEVIO.Data
Imports System.Math
Imports System.Data
Imports System.Web.HttpContext
Imports WJAPP.Modules.Projects
Imports GALTEVIO.Integrations
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.Modules.Billing

    Partial Public Class ClientInvoice
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

#Region "public methods - avalara"

        Public Function calculateTaxesAvalara(ByVal request As ASObject) As ASObject
            ' When initRequest reports failure the current response is returned untouched and
            ' nothing below runs.
            If Not initRequest(request, True, False) Then Return response
            Dim lAvalaraEnabled As Long = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")
            ' A missing invoiceAddressKey parameter is passed to OverrideBlank with 0 as its
            ' fallback, so the invoice's own address can be taken below.
            Dim lAddressKey As Long = u.OverrideBlank(parms("invoiceAddressKey"), 0, "")
            Dim oFromAddress As New ASObject
            Dim oToAddress As New ASObject
            ' newTransaction chooses between creating a new tax transaction and adjusting the
            ' existing one; clearSalesInvoiceForAdvanceBill forces every line to the NT tax code
            ' instead of looking codes up.
            Dim bNewTransaction As Boolean = u.OverrideBlank(parms.Item("newTransaction"), False, "")
            Dim bClearSalesInvoiceForAdvanceBill As Boolean = u.OverrideBlank(parms.Item("clearSalesInvoiceForAdvanceBill"), False, "")
            Dim sDocType As String = "NT"
            ' deleteInvoice asks that the invoice row be removed whenever a tax code or sales tax
            ' record cannot be resolved, so a half-taxed invoice is not left behind.
            Dim bDeleteInvoice As Boolean = u.OverrideBlank(parms.Item("deleteInvoice"), False, "")

            ' invoiceKey is read with no fallback, unlike the other parameters.
            Dim lInvoiceKey As Long = parms.Item("invoiceKey")
            Dim oInvoice As ASObject = u.getASObjectFromDataRow(f.GetInvoiceRow(lInvoiceKey), False)

            ' Both 0 and -1 mean that no address was chosen by the caller, so the address stored
            ' on the invoice header is used instead.
            If lAddressKey = 0 Or lAddressKey = -1 Then
                lAddressKey = u.OverrideBlank(oInvoice.Item("AddressKey"), lAddressKey, "")
            End If

            ' VB's And binds tighter than Or, so this runs when the preference is nonzero and the
            ' invoice is either not an advance bill (0) or an advance bill (1) being cleared. For
            ' example, AdvanceBill = 1 with the clear flag off skips all tax work and just returns
            ' response.
            If lAvalaraEnabled And ((u.OverrideBlank(oInvoice.Item("AdvanceBill"), 0, "") = 0 Or u.OverrideBlank(oInvoice.Item("AdvanceBill"), 0, "") = 1 And bClearSalesInvoiceForAdvanceBill)) Then
                Dim htDefaultServiceLookups As New Hashtable
                Dim alLoadedLines As New ArrayList
                ' The GL company picks the from-address and is passed to the AvaTax client; when
                ' the invoice has none, the project's GL company is used.
                Dim lCompanyKey As Integer = u.OverrideBlank(oInvoice.Item("GLCompanyKey"), 0, "")
                data.Item("invoiceHeader") = oInvoice
                If u.OverrideBlank(oInvoice.Item("ProjectKey"), 0, "") > 0 And lCompanyKey = 0 Then
                    Dim oProject As ASObject = u.getASObjectFromDataRow(f.GetProjectRow(u.OverrideBlank(oInvoice.Item("ProjectKey"), 0, "")), False)
                    lCompanyKey = u.OverrideBlank(oProject.Item("GLCompanyKey"), 0, "")
                End If
                Dim avTax As New AvalaraAvaTax(companyKey, userKey, lCompanyKey, False)


                oFromAddress = f.GetCompanyAddress(lCompanyKey, companyKey)




                ' Every failure while checking the from-address returns -701 at once, before any
                ' lines are read or any tax rows are touched.
                If oFromAddress Is Nothing OrElse oFromAddress.Count = 0 Then
                    appendError("-701") 'company address missing
                    Return setResponse()
                End If
                Dim oResponse As New AvaTaxResponse(Nothing)
                oResponse = avTax.resolveAddress(oFromAddress)
                Dim bErr As Boolean = False
                If oResponse.hasError Then
                    appendError("-701") 'company address missing
                    Return setResponse()
                End If

                ' A resolve call without an error can still return no validated addresses; both a
                ' missing list and an empty list are treated as a bad company address.
                If oResponse.resp.Item("validatedAddresses") Is Nothing Then
                    appendError("-701") 'company address missing
                    Return setResponse()
                End If

                If oResponse.resp.Item("validatedAddresses") IsNot Nothing And oResponse.resp.Item("validatedAddresses").Length = 0 Then
                    appendError("-701") 'company address 
                    Return setResponse()
                End If


                ' The client address is looked up by the invoice's client and the chosen address
                ' key; it is also the fallback tax address for any line with no project address.
                oToAddress = f.GetClientAddress(oInvoice.Item("ClientKey"), lAddressKey)
                If oToAddress Is Nothing OrElse oToAddress.Count = 0 Then
                    appendError("-702") 'to adddress missing
                    Return setResponse()
                End If
                ' Only these country values (US, CA, blank, USA, CAN, Canada, United States) are
                ' checked with the address service; an address with any other country passes
                ' through without checks.
                If u.OverrideBlank(oToAddress.Item("Country")) = "US" Or u.OverrideBlank(oToAddress.Item("Country")) = "CA" Or u.OverrideBlank(oToAddress.Item("Country")) = "" Or u.OverrideBlank(oToAddress.Item("Country")) = "USA" Or u.OverrideBlank(oToAddress.Item("Country")) = "CAN" Or u.OverrideBlank(oToAddress.Item("Country")) = "Canada" Or u.OverrideBlank(oToAddress.Item("Country")) = "United States" Then
                    Dim oToResponse As New AvaTaxResponse(Nothing)
                    oToResponse = avTax.resolveAddress(oToAddress)
                    Dim bTErr As Boolean = False
                    If oToResponse.hasError Then
                        appendError("-702")
                        Return setResponse()
                    End If

                    If oToResponse.resp.Item("validatedAddresses") Is Nothing Then
                        appendError("-702")
                        Return setResponse()
                    End If

                    If oToResponse.resp.Item("validatedAddresses") IsNot Nothing And oToResponse.resp.Item("validatedAddresses").Length = 0 Then
                        appendError("-702")
                        Return setResponse()
                    End If
                End If
                ' fromAddress, toAddress and invoiceHeader are placed in data ahead of the line
                ' arrays.
                data.Item("fromAddress") = oFromAddress
                data.Item("toAddress") = oToAddress

                d.RemoveParameters()
                d.AddParameter("@InvoiceKey", lInvoiceKey)
                d.AddParameter("@AllDetails", 1)
                d.AddParameter("@Platinum", 1)
                ' The detail procedure returns several tables: table 1 holds the invoice lines
                ' (sections), table 2 the labor rows and table 3 the expense rows; table 0 is not
                ' used here.
                Dim ds As DataSet = d.ExecuteDataset("sptInvoiceGetDetail")
                Dim sections As Array = u.getArrayFromDataTable(ds.Tables(1))

                data.Item("invoiceLines") = sections

                Dim services As Array = u.getArrayFromDataTable(ds.Tables(2))
                Dim expenses As Array = u.getArrayFromDataTable(ds.Tables(3))

                ' Builds one entry per invoice line key with TotalTaxes reset to 0; if a key
                ' repeats, the first row is kept. The tax details written later add into these
                ' entries, and each entry's total is then saved, so a line with no returned tax
                ' ends with 0.
                For Each o In sections
                    If Not htDefaultServiceLookups.Contains(o.Item("InvoiceLineKey")) Then
                        o.Item("TotalTaxes") = 0
                        htDefaultServiceLookups.Add(o.Item("InvoiceLineKey"), o)
                    End If
                Next

                ' Each expense needs a tax code found through the client, campaign, project, task
                ' and billed item hierarchy. The Level and LevelKey that come back are passed as
                ' Ref1 and Ref2, with the expense's own type and billed item given to
                ' OverrideBlank as fallbacks.
                For Each o In expenses
                    If Not bClearSalesInvoiceForAdvanceBill Then
                        d.RemoveParameters()
                        d.AddParameter("@ClientKey", o.Item("ClientKey"))
                        d.AddParameter("@CampaignKey", oInvoice.Item("CampaignKey"))
                        d.AddParameter("@ProjectKey", o.Item("ProjectKey"))
                        d.AddParameter("@TaskKey", o.Item("TaskKey"))
                        d.AddParameter("@Entity", o.Item("Type"))
                        d.AddParameter("@EntityKey", o.Item("BilledItem"))
                        Dim oAvalara As DataRow = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                        ' Either no hierarchy row or a blank code stops the whole calculation with
                        ' -706; rows already tagged are not written anywhere.
                        If oAvalara Is Nothing OrElse u.OverrideNull(oAvalara.Item("AvalaraTaxCode")) = "" Then
                            If bDeleteInvoice Then
                                d.RemoveParameters()
                                d.AddParameter("@InvoiceKey", lInvoiceKey)
                                d.ExecNonQuery("sptInvoiceDelete")
                            End If
                            appendError("-706") 'tax code missing
                            Return setResponse()
                        End If
                        o.Item("Ref1") = u.OverrideBlank(oAvalara.Item("Level"), o.Item("Type"))
                        o.Item("Ref2") = u.OverrideBlank(oAvalara.Item("LevelKey"), o.Item("BilledItem"))
                        o.Item("AvalaraTaxCode") = oAvalara.Item("AvalaraTaxCode")
                    Else
                        o.Item("Ref1") = "tClient"
                        o.Item("Ref2") = u.OverrideBlank(o.Item("ClientKey"), u.OverrideBlank(oInvoice.Item("ClientKey"), 0, ""), "")
                        o.Item("AvalaraTaxCode") = "NT"
                    End If

                    o.Item("Entity") = o.Item("Type")
                    o.Item("EntityKey") = o.Item("BilledItem")
                    o.Item("Key") = o.Item("InvoiceLineKey") & "|" & o.Item("KeyFld")
                    o.Item("TaxAddress") = New ASObject
                    ' Every section row with the same invoice line key is checked, so if several
                    ' match, the last match decides the address. The section's project is
                    ' preferred, then the expense's own project.
                    For Each oLine In sections
                        If oLine.Item("InvoiceLineKey") = o.Item("InvoiceLineKey") Then
                            If u.OverrideBlank(oLine.Item("ProjectKey"), 0, "") > 0 Then
                                o.Item("TaxAddress") = f.GetProjectAddress(oLine.Item("ProjectKey"))
                            Else
                                o.Item("TaxAddress") = f.GetProjectAddress(o.Item("ProjectKey"))
                            End If

                        End If
                    Next
                    ' If no project address was found, the client's to-address is used, so every
                    ' expense carries a non-empty tax address unless the client address itself is
                    ' empty.
                    If o.Item("TaxAddress").Count = 0 Then
                        o.Item("TaxAddress") = oToAddress
                    End If

                    ' Records that this invoice line is already covered by labor or expense rows,
                    ' so it is not also sent as a manual line below.
                    If Not alLoadedLines.Contains(o.Item("InvoiceLineKey")) Then
                        alLoadedLines.Add(o.Item("InvoiceLineKey"))
                    End If
                Next
                data.Item("expenses") = expenses


                ' Labor rows follow the same steps as expenses but always use entity tService with
                ' BilledService as its key, and the client is not passed to the lookup.
                For Each o In services
                    If Not bClearSalesInvoiceForAdvanceBill Then
                        d.RemoveParameters()
                        d.AddParameter("@CampaignKey", oInvoice.Item("CampaignKey"))
                        d.AddParameter("@ProjectKey", o.Item("ProjectKey"))
                        d.AddParameter("@TaskKey", o.Item("TaskKey"))
                        d.AddParameter("@Entity", "tService")
                        d.AddParameter("@EntityKey", o.Item("BilledService"))
                        Dim oAvalara As DataRow = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                        If oAvalara Is Nothing OrElse u.OverrideNull(oAvalara.Item("AvalaraTaxCode")) = "" Then
                            If bDeleteInvoice Then
                                d.RemoveParameters()
                                d.AddParameter("@InvoiceKey", lInvoiceKey)
                                d.ExecNonQuery("sptInvoiceDelete")
                            End If
                            appendError("-706") 'tax code missing
                            Return setResponse()
                        End If
                        o.Item("Ref1") = u.OverrideBlank(oAvalara.Item("Level"), "tService")
                        o.Item("Ref2") = u.OverrideBlank(oAvalara.Item("LevelKey"), o.Item("BilledService"))
                        o.Item("AvalaraTaxCode") = oAvalara.Item("AvalaraTaxCode")
                    Else
                        o.Item("Ref1") = "tClient"
                        o.Item("Ref2") = u.OverrideBlank(o.Item("ClientKey"), u.OverrideBlank(oInvoice.Item("ClientKey"), 0, ""), "")
                        o.Item("AvalaraTaxCode") = "NT"
                    End If

                    o.Item("Entity") = "tService"
                    o.Item("EntityKey") = o.Item("BilledService")
                    o.Item("Key") = o.Item("InvoiceLineKey") & "|" & o.Item("TimeKey").ToString.ToUpper
                    o.Item("TaxAddress") = New ASObject
                    For Each oLine In sections
                        If oLine.Item("InvoiceLineKey") = o.Item("InvoiceLineKey") Then
                            If u.OverrideBlank(oLine.Item("ProjectKey"), 0, "") > 0 Then
                                o.Item("TaxAddress") = f.GetProjectAddress(oLine.Item("ProjectKey"))
                            Else
                                o.Item("TaxAddress") = f.GetProjectAddress(o.Item("ProjectKey"))
                            End If
                        End If
                    Next
                    If o.Item("TaxAddress").Count = 0 Then
                        o.Item("TaxAddress") = oToAddress
                    End If

                    If Not alLoadedLines.Contains(o.Item("InvoiceLineKey")) Then
                        alLoadedLines.Add(o.Item("InvoiceLineKey"))
                    End If
                Next
                data.Item("labor") = services

                'loop through detail lines of type line item on non-billable type bill and build 
                'manual lines for Avalara
                Dim alManualLines As New ArrayList
                ' Only section lines not yet covered by labor or expenses and with LineType 2
                ' become manual lines. A blank LineType is given to OverrideBlank with 1 as its
                ' fallback, so such a line is not sent.
                For Each oLine In sections
                    If Not alLoadedLines.Contains(oLine.Item("InvoiceLineKey")) Then 'not loaded as service or expense
                        If u.OverrideBlank(oLine.Item("LineType"), 1, "") = 2 Then
                            ' A retainer sets the entity first. A blank entity, or a service or
                            ' item with no key, then falls back in order to the work type, the
                            ' line's project, the invoice's project, the invoice's campaign, and
                            ' finally MN with key 0.
                            If u.OverrideBlank(oLine.Item("RetainerKey"), 0, "") > 0 Then
                                oLine.Item("Entity") = "tRetainer"
                                oLine.Item("EntityKey") = oLine.Item("RetainerKey")
                            End If
                            'look for milestones and billing rules as source:
                            If u.OverrideBlank(oLine.Item("Entity"), "") = "" Or ((oLine.Item("Entity") = "tService" Or oLine.Item("Entity") = "tItem") And u.OverrideBlank(oLine.Item("EntityKey"), 0, "") = 0) Then
                                If u.OverrideBlank(oLine.Item("WorkTypeKey"), 0, "") > 0 Then
                                    oLine.Item("Entity") = "tWorkType"
                                    oLine.Item("EntityKey") = oLine.Item("WorkTypeKey")
                                End If
                                ' Runs only when no work type was set. For example, a line with no
                                ' project on an invoice whose ProjectKey is 88 gets tProject and
                                ' 88.
                                If u.OverrideBlank(oLine.Item("Entity"), "") = "" Then
                                    If u.OverrideBlank(oLine.Item("ProjectKey"), 0, "") > 0 Then
                                        oLine.Item("Entity") = "tProject"
                                        oLine.Item("EntityKey") = oLine.Item("ProjectKey")
                                    ElseIf u.OverrideBlank(oInvoice.Item("ProjectKey"), 0, "") > 0 Then
                                        oLine.Item("Entity") = "tProject"
                                        oLine.Item("EntityKey") = oInvoice.Item("ProjectKey")
                                    ElseIf u.OverrideBlank(oInvoice.Item("CampaignKey"), 0, "") > 0 Then
                                        oLine.Item("Entity") = "tCampaign"
                                        oLine.Item("EntityKey") = oInvoice.Item("CampaignKey")
                                    Else
                                        oLine.Item("Entity") = "MN"
                                        oLine.Item("EntityKey") = 0
                                    End If
                                End If
                            End If
                            ' Last guard so the hierarchy lookup and the key below never get a
                            ' blank entity or key.
                            If u.OverrideBlank(oLine.Item("Entity")) = "" Then
                                oLine.Item("Entity") = "MN"
                            End If
                            If u.OverrideBlank(oLine.Item("EntityKey"), 0, "") = 0 Then
                                oLine.Item("EntityKey") = 0
                            End If
                            ' Manual lines use the same tax code lookup and the same -706 stop as
                            ' expenses, with the entity worked out above as the starting level.
                            If Not bClearSalesInvoiceForAdvanceBill Then
                                d.RemoveParameters()
                                d.AddParameter("@ClientKey", oLine.Item("ClientKey"))
                                d.AddParameter("@CampaignKey", oInvoice.Item("CampaignKey"))
                                d.AddParameter("@ProjectKey", oLine.Item("ProjectKey"))
                                d.AddParameter("@TaskKey", oLine.Item("TaskKey"))
                                d.AddParameter("@Entity", oLine.Item("Entity"))
                                d.AddParameter("@EntityKey", oLine.Item("EntityKey"))
                                Dim oAvalara As DataRow = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                                If oAvalara Is Nothing OrElse u.OverrideNull(oAvalara.Item("AvalaraTaxCode")) = "" Then
                                    If bDeleteInvoice Then
                                        d.RemoveParameters()
                                        d.AddParameter("@InvoiceKey", lInvoiceKey)
                                        d.ExecNonQuery("sptInvoiceDelete")
                                    End If
                                    appendError("-706") 'tax code missing
                                    Return setResponse()
                                End If
                                oLine.Item("Ref1") = u.OverrideBlank(oAvalara.Item("Level"), oLine.Item("Entity"))
                                oLine.Item("Ref2") = u.OverrideBlank(oAvalara.Item("LevelKey"), oLine.Item("EntityKey"))
                                oLine.Item("AvalaraTaxCode") = oAvalara.Item("AvalaraTaxCode")
                            Else
                                oLine.Item("Ref1") = "tClient"
                                oLine.Item("Ref2") = u.OverrideBlank(oLine.Item("ClientKey"), u.OverrideBlank(oInvoice.Item("ClientKey"), 0, ""), "")
                                oLine.Item("AvalaraTaxCode") = "NT"
                            End If

                            oLine.Item("Key") = oLine.Item("InvoiceLineKey") & "|" & u.OverrideBlank(oLine.Item("EntityKey"), u.OverrideBlank(oLine.Item("InvoiceOrder"), oLine.Item("DisplayOrder")))
                            oLine.Item("TaxAddress") = New ASObject
                            ' Unlike labor and expenses, manual lines look only at their own
                            ' project for a tax address before falling back to the client address.
                            If u.OverrideBlank(oLine.Item("ProjectKey"), 0, "") > 0 Then
                                oLine.Item("TaxAddress") = f.GetProjectAddress(oLine.Item("ProjectKey"))
                            End If
                            If oLine.Item("TaxAddress").Count = 0 Then
                                oLine.Item("TaxAddress") = oToAddress
                            End If

                            If Not alLoadedLines.Contains(oLine.Item("InvoiceLineKey")) Then
                                alLoadedLines.Add(oLine.Item("InvoiceLineKey"))
                            End If
                            alManualLines.Add(oLine)

                        End If
                    End If
                Next
                ' Manual lines are sent as a plain array beside labor and expenses; the section
                ' rows themselves are changed in place, so invoiceLines also shows the added
                ' fields.
                data.Item("manualLines") = alManualLines.ToArray


                Dim oTaxResponse As New AvaTaxResponse(Nothing)
                ' Both calls receive response after every data item above has been set.
                If bNewTransaction Then
                    oTaxResponse = avTax.createSalesTaxTransactionDORLEMEX(response, "tInvoice")
                Else
                    oTaxResponse = avTax.adjustTransactionDORLEMEX(response)
                End If
                ' The stored Avalara tax rows are deleted only after the response is checked. On
                ' a failed response the old rows are kept and no new ones are written.


                If u.OverrideBlank(oTaxResponse.errorMessage) = "" And Not oTaxResponse.hasError Then
                    d.RemoveParameters()
                    d.AddParameter("@InvoiceKey", lInvoiceKey)
                    ' All stored Avalara tax rows for the invoice are removed first, so the loop
                    ' below rebuilds the full set and rerunning the calculation does not double
                    ' the rows.
                    d.ExecNonQuery("sptInvoiceTaxAvalaraDelete")
                    For Each line In oTaxResponse.resp.Item("lines")
                        For Each oDetail In line.Item("details")
                            ' Rates come back as fractions and are stored as percentages, e.g.
                            ' 0.0625 becomes 6.25.
                            Dim dRate As Decimal = oDetail.Item("rate") * 100
                            ' itemCode is read as entity|key, e.g. "tService|42" gives entity
                            ' tService and key 42; the key part must convert to Integer.
                            Dim arItem As Array = line.Item("itemCode").Split("|")
                            Dim sApplicationEntity As String = arItem(0)
                            Dim lApplicationEntityKey As Integer = arItem(1)
                            Dim sKeyFld As String
                            Dim lLineNumber As Integer
                            Dim arLineNumber As Array = line.Item("lineNumber").Split("|")
                            lLineNumber = arLineNumber(0)
                            sKeyFld = arLineNumber(1)

                            ' The jurisdiction fields of each tax detail go to
                            ' sptSalesTaxAvalaraGetUpdate; the SalesTaxKey it returns ties the
                            ' invoice tax row and the line tax row to a company sales tax record.
                            d.RemoveParameters()
                            d.AddParameter("@CompanyKey", companyKey)
                            d.addParameter("@AvalaraTaxCode", line.Item("taxCode"))
                            d.AddParameter("@TaxName", oDetail.Item("taxName"))
                            d.AddParameter("@TaxRate", SqlDbType.Decimal, 16, dRate, 24, 12)
                            d.AddParameter("@RegionID", SqlDbType.Int, u.OverrideBlank(oDetail.Item("taxRegionId"), 0, ""))
                            d.addParameter("@Region", oDetail.Item("region"))
                            d.addParameter("@JurisTypeCode", oDetail.Item("jurisType"))
                            d.addParameter("@JurisType", oDetail.Item("jurisdictionType"))
                            d.addParameter("@JurisCode", oDetail.Item("jurisCode"))
                            d.AddParameter("@JurisID", SqlDbType.BigInt, u.OverrideBlank(oDetail.Item("jurisdictionId"), 0, ""))
                            d.AddParameter("@JurisName", oDetail.Item("jurisName"))
                            d.addParameter("@RateRuleID", u.OverrideBlank(oDetail.Item("rateRuleId")))
                            ' This returns the company's sales tax record for the jurisdiction. If
                            ' no row or no key comes back, the invoice is deleted when
                            ' deleteInvoice was passed, and -705 is returned.
                            Dim oSalesTax As DataRow = d.ExecuteDataRow("sptSalesTaxAvalaraGetUpdate")
                            ' A failure here stops partway through: tax rows already inserted for
                            ' earlier details stay, while line totals and the invoice total are
                            ' not updated.
                            If Not oSalesTax Is Nothing Then
                                If u.OverrideNull(oSalesTax.Item("SalesTaxKey")) = "" Then
                                    If bDeleteInvoice Then
                                        d.RemoveParameters()
                                        d.AddParameter("@InvoiceKey", lInvoiceKey)
                                        d.ExecNonQuery("sptInvoiceDelete")
                                    End If
                                    appendError("-705") 'sales tax did not update
                                    Return setResponse()
                                End If
                            Else
                                If bDeleteInvoice Then
                                    d.RemoveParameters()
                                    d.AddParameter("@InvoiceKey", lInvoiceKey)
                                    d.ExecNonQuery("sptInvoiceDelete")
                                End If
                                appendError("-705") 'sales tax did not update
                                Return setResponse()
                            End If
                            Dim lSalesTaxKey As Integer = oSalesTax.Item("SalesTaxKey")
                            d.RemoveParameters()
                            d.AddParameter("@InvoiceKey", lInvoiceKey)
                            d.AddParameter("@InvoiceLineKey", lLineNumber)
                            d.AddParameter("@KeyFld", sKeyFld)
                            d.AddParameter("@Entity", sApplicationEntity)
                            d.AddParameter("@EntityKey", lApplicationEntityKey)
                            ' The code level falls back to the entity and key parsed from itemCode
                            ' when the response lines carry no ref1 or ref2.
                            d.AddParameter("@CodeLevelEntity", u.OverrideBlank(line.Item("ref1"), sApplicationEntity))
                            d.AddParameter("@CodeLevelEntityKey", u.OverrideBlank(line.Item("ref2"), lApplicationEntityKey, ""))
                            d.AddParameter("@AvalaraTaxCode", line.Item("taxCode"))
                            d.AddParameter("@TaxName", oDetail.Item("taxName"))
                            d.AddParameter("@TaxableAmount", SqlDbType.Money, 16, oDetail.Item("taxableAmount"))
                            d.AddParameter("@TaxRate", SqlDbType.Decimal, 16, dRate, 24, 12)
                            d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, oDetail.Item("tax"))
                            d.AddParameter("@AvalaraTransactionID", oTaxResponse.resp.Item("id"))
                            d.AddParameter("@RegionID", SqlDbType.Int, oDetail.Item("taxRegionId"))
                            d.addParameter("@Region", oDetail.Item("region"))
                            d.addParameter("@JurisTypeCode", oDetail.Item("jurisType"))
                            d.addParameter("@JurisType", oDetail.Item("jurisdictionType"))
                            d.addParameter("@JurisCode", oDetail.Item("jurisCode"))
                            d.AddParameter("@JurisID", SqlDbType.BigInt, oDetail.Item("jurisdictionId"))
                            d.AddParameter("@JurisName", oDetail.Item("jurisName"))
                            d.AddParameter("@SalesTaxKey", lSalesTaxKey)
                            d.AddParameter("@TotalAmount", SqlDbType.Money, 16, line.Item("lineAmount"))
                            ' The new row's identity is read right after the insert and links the
                            ' line tax row below to this Avalara tax row.
                            d.AddIdentity()
                            d.ExecNonQuery("sptInvoiceTaxAvalaraInsert")
                            Dim lInvoiceTaxAvalaraKey As Integer = d.GetIdentity

                            ' Adds this detail's tax into the running total for its invoice line,
                            ' found by the line number parsed from the response.
                            Dim oLineHolder As ASObject = htDefaultServiceLookups.Item(lLineNumber)
                            oLineHolder.Item("TotalTaxes") += oDetail.Item("tax")

                            d.RemoveParameters()
                            d.AddParameter("@InvoiceLineKey", lLineNumber)
                            d.AddParameter("@SalesTaxKey", lSalesTaxKey)
                            d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, oDetail.Item("tax"))
                            d.AddParameter("@InvoiceTaxAvalaraKey", lInvoiceTaxAvalaraKey)
                            d.AddIdentity()
                            d.ExecNonQuery("sptInvoiceLineTaxInsert")

                        Next
                    Next

                    ' Every invoice line collected from the detail sections is updated, including
                    ' lines that got no tax, which are set to 0.
                    For Each ht As DictionaryEntry In htDefaultServiceLookups
                        Dim oTaxLine As ASObject = ht.Value
                        Dim lInvoiceLineKey As Integer = ht.Key
                        d.RemoveParameters()
                        d.AddParameter("@InvoiceLineKey", lInvoiceLineKey)
                        d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, oTaxLine.Item("TotalTaxes"))
                        d.ExecNonQuery("sptInvoiceLineUpdateTaxAvalara")
                    Next
                    ' The invoice total comes from the transaction's totalTax, not from adding up
                    ' the line totals above.
                    d.RemoveParameters()
                    d.AddParameter("@InvoiceKey", lInvoiceKey)
                    d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, oTaxResponse.resp.Item("totalTax"))
                    d.ExecNonQuery("sptInvoiceUpdateTaxAvalara")
                    ' An invoice with a parent runs the split-bill tax update and then the summary
                    ' procedure; any other invoice gets a full amount recalculation.
                    If u.OverrideBlank(oInvoice.Item("ParentInvoiceKey"), 0, "") > 0 Then
                        d.RemoveParameters()
                        d.AddParameter("@InvoiceKey", lInvoiceKey)
                        d.ExecNonQuery("sptInvoiceTaxUpdateAvalaraSplitBill")

                        d.RemoveParameters()
                        d.AddParameter("@InvoiceKey", lInvoiceKey)
                        d.ExecNonQuery("sptInvoiceSummary")
                    Else

                        'recalc everything
                        d.RemoveParameters()
                        d.AddParameter("@InvoiceKey", lInvoiceKey)
                        d.ExecNonQuery("sptInvoiceRecalcAmounts")

                    End If
                End If
            End If
            ' Reached when the preference or advance bill test skips the tax work, or after a
            ' successful or failed tax call; the error paths above return setResponse instead.
            Return response
        End Function


#End Region

    End Class


End Namespace
