' Fills two text boxes in each third-level group header with the NET and gross invoice numbers for
' that group, listed without repeats across detail rows. When details are hidden, it narrows the
' shared invoice DataView by appending this group's clause to the filters in sGroupRowFilter and
' sGroup2RowFilter, then walks the filtered rows. The clause starts with " AND ", so the outer
' filter strings must supply the leading conditions.
Namespace Reports.StandardReports
Partial Public Class rptMediaDiscrpency
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    '
    '   Public variables for this partial class file.

    Private Sub GroupHeader3_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader3.Format
        '
        '   This sorta sucks, but it works.  The HideDetail is done by using the row filter in the
        '   Data View.  Gotta do some thing kinky to show the invoice numbers without repeating.
        '
        Dim sGrossNo As String = ""
        Dim sNetNo As String = ""
        Dim drv As Object
        Dim sGroupVal As String


        ' Reset first because the clause is built with &=, so the previous group's condition would
        ' otherwise pile up.
        sGroup3RowFilter = ""
        ' Lists are built only when the view exists, a third grouping field is set and
        ' miHideDetails is 1; every other case blanks both boxes.
        If IsNothing(mdvInvoices) = False And sGroupBy3.Length > 0 And miHideDetails = 1 Then
            ' A grouping name not listed here leaves RowFilter as it was, so the loop lists
            ' whatever rows the view already shows.
            Select Case sGroupBy3
                Case "CompanyName"
                    sGroupVal = OverrideNull(Me.Fields("CompanyName").Value, "")
                    ' Doubling single quotes escapes them inside the RowFilter literal, e.g.
                    ' O'Brien becomes 'O''Brien'.
                    sGroup3RowFilter &= " AND CompanyName = '" & sGroupVal.Replace("'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter & sGroup3RowFilter
                Case "StationName"
                    sGroupVal = OverrideNull(Me.Fields("StationName").Value, "")
                    sGroup3RowFilter &= " AND StationName = '" & sGroupVal.Replace("'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter & sGroup3RowFilter
                Case "ProjectName"
                    sGroupVal = OverrideNull(Me.Fields("ProjectName").Value, "")
                    sGroup3RowFilter &= " AND ProjectName = '" & sGroupVal.Replace("'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter & sGroup3RowFilter
                Case "EstimateName"
                    sGroupVal = OverrideNull(Me.Fields("EstimateName").Value, "")
                    sGroup3RowFilter &= " AND EstimateName = '" & sGroupVal.Replace("'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter & sGroup3RowFilter
                Case "TransactionType"
                    sGroupVal = OverrideNull(Me.Fields("TransactionType").Value, "")
                    sGroup3RowFilter &= " AND TransactionType = '" & sGroupVal.Replace("'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter & sGroup3RowFilter
                Case "TransactionMonth"
                    sGroupVal = OverrideNull(Me.Fields("TransactionMonth").Value, "")
                    sGroup3RowFilter &= " AND TransactionMonth = '" & sGroupVal.Replace("'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter & sGroup3RowFilter
                Case "VendorName"
                    sGroupVal = OverrideNull(Me.Fields("VendorName").Value, "")
                    ' Vendor names drop apostrophes instead of doubling them, so O'Neil is
                    ' compared as 'ONeil'.
                    sGroupVal = sGroupVal.Replace("'", "")
                    sGroup3RowFilter &= " AND VendorName = '" & sGroupVal & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter & sGroup3RowFilter
                Case "MarketName"
                    sGroupVal = OverrideNull(Me.Fields("MarketName").Value, "")
                    sGroup3RowFilter &= " AND MarketName = '" & sGroupVal.Replace("'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter & sGroup3RowFilter
            End Select


            ' Count reflects the filter just applied, so an empty group yields two blank lists.
            If mdvInvoices.Count > 0 Then
                For Each drv In mdvInvoices
                    ' A null InvoiceType is read as 0L before comparing; rows whose type is not
                    ' NET go to the gross list.
                    If OverrideNull(drv("InvoiceType"), 0L) = EdiInvoiceType.NET Then
                        ' The first number is stored bare and later ones get ", " before them,
                        ' e.g. 101 then 102 gives "101, 102".
                        If Len(sNetNo) = 0 Then
                            sNetNo = OverrideNull(drv("InvoiceNumber"), "")
                        Else : sNetNo &= ", " & OverrideNull(drv("InvoiceNumber"), "")
                        End If
                    Else
                        If Len(sGrossNo) = 0 Then
                            sGrossNo = OverrideNull(drv("InvoiceNumber"), "")
                        Else : sGrossNo &= ", " & OverrideNull(drv("InvoiceNumber"), "")
                        End If
                    End If
                Next
            Else
                sNetNo = ""
                sGrossNo = ""
            End If
        Else
            sNetNo = ""
            sGrossNo = ""
        End If

        ' Both boxes are written on every header format, so blanks overwrite the previous group's
        ' numbers.
        txtGrp3NetInvoices.Text = sNetNo
        txtGrp3GrsInvoices.Text = sGrossNo

    End Sub


End Class
End Namespace
