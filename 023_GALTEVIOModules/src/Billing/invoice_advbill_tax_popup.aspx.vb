' Lets a user set, per sales tax key, how much tax is applied between an invoice and its
' advance-bill invoice. Each load reads the advance-bill link row by InvoiceAdvanceBillKey to get
' both invoice keys, the link amount and the invoice's posted flag. A Save postback collects the
' APPLIED_ text boxes rendered by FormatAppliedAmount into a temp table, passes them to a stored
' procedure, and asks the opener window to refresh. The tax list is then reloaded into the grid,
' and Save and Cancel appear only while the invoice is unposted. The link read must come first
' because both later calls depend on its keys.
Imports GALTEVIO.Framework.Utility
Imports GALTEVIO.Framework.Communication
Imports GALTEVIO.Framework.Utility.Validation
Imports GALTEVIO.Framework.Controls


Namespace Billing

    Public Class invoice_advbill_tax_popup
        Inherits GALTEVIO.Framework.Page

        Protected mlInvoiceKey As Long
        Protected mlAdvBillInvoiceKey As Long
        Protected mlInvoiceAdvanceBillKey As Long
        Protected PageList As GALTEVIO.Framework.Controls.DataGrid
        Protected mdOpenSalesTax, mdAdvBillOpenSalesTax, mdAdvBillAppliedAmount, mdTaxAppliedAmount As Double
        ''' <summary>
        ''' Nonzero means the invoice is posted, which suppresses the Save and Cancel buttons.
        ''' </summary>
        Protected miPosted As Integer

        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            '
            ' CODEGEN: This method call is required by the Web Form Designer
            ' Do not modify it using the code editor.
            '
            InitializeComponent()
        End Sub

#Region " Web Form Designer Generated Code "

        '
        'This call is required by the Web Form Designer.
        '
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

#End Region

        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            DualModeQS = True
            Call InitPage("billingeditinvoice", "")

            ' A missing or blank key becomes 0, which should match no row and leave every key at
            ' 0.
            mlInvoiceAdvanceBillKey = u.OverrideBlank(QS("InvoiceAdvanceBillKey", False), 0L, "")

            Dim lsSQL As String

            lsSQL = "Select i.Posted, iab.* From tInvoiceAdvanceBill iab (NOLOCK) "
            lsSQL = lsSQL & " Inner Join tInvoice i (NOLOCK) On iab.InvoiceKey = i.InvoiceKey "
            lsSQL = lsSQL & " Where iab.InvoiceAdvanceBillKey = @InvoiceAdvanceBillKey"
            d.RemoveParameters(False)
            d.AddParameter("@InvoiceAdvanceBillKey", SqlDbType.BigInt, mlInvoiceAdvanceBillKey)
            row = d.ExecuteDataRow(CommandType.Text, lsSQL)
            ' When no row is found, both invoice keys and the posted flag keep their defaults of
            ' 0.
            If d.Populated Then
                mlInvoiceKey = u.OverrideNull(row("InvoiceKey"), 0L)
                mlAdvBillInvoiceKey = u.OverrideNull(row("AdvBillInvoiceKey"), 0L)
                mdAdvBillAppliedAmount = u.OverrideNull(row("Amount"), 0.0, 2)
                miPosted = u.OverrideNull(row("Posted"), 0L)
            End If

            If IsPostBack() Then
                GetButton("Save", "CommandButton")
                Select Case msCommandButton
                    Case "Save"
                        Dim oDataView As DataView
                        Dim oDataRow As DataRowView
                        Dim sValue As String

                        d.RemoveParameters(False)
                        d.AddParameter("@InvoiceKey", SqlDbType.Int, mlInvoiceKey)
                        d.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, mlAdvBillInvoiceKey)
                        oDataView = d.ExecuteDataView("sptInvoiceAdvanceBillTaxGetList")
                        ' Keeps one connection open so the #Applied temp table survives from its
                        ' creation through the inserts to the stored procedure call; it is
                        ' switched back at the end of the save.
                        d.AutoCloseConnection = False


                        lsSQL = "create table #Applied ( "
                        lsSQL = lsSQL & " SalesTaxKey INT NULL, "
                        lsSQL = lsSQL & " SalesTaxID VARCHAR(100) null, "
                        lsSQL = lsSQL & " Amount money null, "
                        lsSQL = lsSQL & " ErrorReturn int null "
                        lsSQL = lsSQL & ")"
                        d.RemoveParameters(False)
                        d.ExecNonQuery(CommandType.Text, lsSQL, True)

                        For Each oDataRow In oDataView
                            ' The field name APPLIED_ plus the tax key matches the input built by
                            ' FormatAppliedAmount, so only keys present in the list are read.
                            sValue = u.OverrideBlank(Request.Form("APPLIED_" & oDataRow.Item("SalesTaxKey")))

                            ' Blank, non-numeric and zero entries are skipped. For example, "abc"
                            ' and "0" insert nothing, while "12.50" inserts 12.50 for that key.
                            If sValue.Length > 0 Then
                                If IsNumeric(sValue) Then
                                    If CDbl(sValue) <> 0 Then
                                        lsSQL = "insert #Applied (SalesTaxKey, Amount) "
                                        lsSQL = lsSQL & " values (@SalesTaxKey, @Amount)"
                                        d.RemoveParameters(False)
                                        d.AddParameter("@SalesTaxKey", SqlDbType.Int, oDataRow.Item("SalesTaxKey"))
                                        d.AddParameter("@Amount", SqlDbType.Money, CDec(sValue))
                                        d.ExecNonQuery(CommandType.Text, lsSQL, True)
                                    End If

                                End If
                            End If
                        Next
                        d.RemoveParameters(False)
                        d.AddParameter("@InvoiceKey", SqlDbType.Int, mlInvoiceKey)
                        d.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, mlAdvBillInvoiceKey)
                        ' Runs on the same open connection, so the #Applied rows inserted above
                        ' are visible to it.
                        d.ExecNonQuery("sptInvoiceAdvanceBillTaxInsertMultiple")
                        d.AutoCloseConnection = True


                        ' Makes the opener window post back with RefreshParent so it shows the new
                        ' amounts.
                        AddScript("refresh", "window.opener.Submit('RefreshParent');")
                End Select

            End If

            Dim oData1 As DataView
            d.RemoveParameters(False)
            d.AddParameter("@InvoiceKey", SqlDbType.Int, mlInvoiceKey)
            d.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, mlAdvBillInvoiceKey)
            ' Reloads after any save so the grid shows the stored amounts rather than the posted
            ' text.
            oData1 = d.ExecuteDataView("sptInvoiceAdvanceBillTaxGetList")

            If d.Populated Then
                ' Totals come from the first list row; with an empty list they stay at 0.
                mdOpenSalesTax = CDbl(oData1(0)("OpenSalesTax"))
                mdAdvBillOpenSalesTax = CDbl(oData1(0)("AdvBillOpenSalesTax"))
            End If

            PageList.s = s
            PageList.Theme = mlTheme
            PageList.DataSource = oData1
            PageList.DataBind()

            If miPosted = 0 Then
                ctlFormButtons.AddButton(" Save ")
                ctlFormButtons.AddButton("Cancel")
            End If

            AddSecondButton()

            ' Writes the key into the form so it is sent back with the Save postback.
            AddField("InvoiceAdvanceBillKey", CStr(mlInvoiceAdvanceBillKey))

        End Sub

        ''' <summary>
        ''' Returns an editable amount box only when EnableEdit is 1, otherwise a non-breaking
        ''' space. For example, key 7 with an applied amount of 12.5 yields an input named
        ''' APPLIED_7, whose value is rounded to 2 places.
        ''' </summary>
        Protected Function FormatAppliedAmount(ByVal row As System.Data.DataRowView) As String

            Dim lsReturn As String

            lsReturn = "<input type=text size=15 class='numbertextbox' name='APPLIED_"
            lsReturn = lsReturn & u.OverrideNull(row("SalesTaxKey"), 0L) & "' value='" & u.OverrideNull(row("AppliedAmount"), 0.0, 2) & "' >"

            If u.OverrideNull(row("EnableEdit"), 0L) = 1L Then
                Return lsReturn
            Else
                Return "&nbsp;"
            End If

        End Function

    End Class
End Namespace
