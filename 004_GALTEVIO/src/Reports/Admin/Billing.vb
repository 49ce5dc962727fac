' Runs the admin invoice report on one invoice's print detail and exports it as a PDF, returning
' the file path, or an empty string when the query finds no rows. The PDF goes in a folder named
' from the batch key, the invoice key and the current time.
Namespace Reports.Admin
''' <summary>
''' Class for accessing administration information
''' </summary>
Public Class Billing

    ''' <summary>
    ''' Prints a pdf of this invoice and returns the filepath.
    ''' </summary>
    ''' <returns>string of the location of the pdf</returns>
    Function printInvoice(ByVal invoiceKey As Long) As String
        Dim objRpt As New GALTEVIO.Reports.StandardReports.rptAdminInvoice
        Dim objDAL As New GALTEVIO.Framework.DAL
        Dim objUtil As New GALTEVIO.Framework.Utilities

        objDAL.RemoveParameters(False)
        objDAL.AddParameter("@InvoiceKey", invoiceKey, 0, 0)
        Dim dv As DataView = objDAL.ExecuteDataView("sptInvoicePrintDetail")

        ' With no rows, no report runs and no file is written, so callers must check for the empty
        ' string.
        If Not objDAL.Populated Then
            Return ""
        End If
        objRpt.DataSource = dv
        objRpt.Run(False)

        Dim objPdfExp As New GrapeCity.ActiveReports.Export.Pdf.Section.PdfExport
        Dim batchKey As String = dv(0)("BatchKey").ToString
        ' Time parts are joined without padding or separators, so the stamp's length varies and
        ' different moments can give the same text.
        Dim vpath As String = batchKey & "\" & invoiceKey.ToString & "_" &
            Now.Month.ToString() & Now.Day.ToString() & Now.Year.ToString() & Now.Hour.ToString() & Now.Minute.ToString() & Now.Second.ToString() & Now.Millisecond.ToString()
        Dim filePath As String = (Web.HttpContext.Current.Server.MapPath("report_files\" & vpath))
        objUtil.FolderExists(filePath, True)
        Dim vinv As String = dv(0)("InvoiceNumber").ToString
        Dim vfile As String = filePath & "\evrebex_invoice_" & vinv & ".pdf"
        ' Deletes any existing file with the same name so that the export writes a new one.
        IO.File.Delete(vfile)
        objPdfExp.Export(objRpt.Document, vfile)
        Return vfile
    End Function

End Class
End Namespace
