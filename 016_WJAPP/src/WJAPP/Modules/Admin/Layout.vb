' Remote handlers, called with ActionScript objects through the Fluorine gateway, that list, edit,
' copy and delete estimate templates, invoice templates and billing layouts, and that store or
' remove a template's logo image. Most public handlers open with initRequest and a check of the
' adminsetup_billing right, read inputs from parms, run stored procedures or parameterised SQL
' through objData, put results into data and end with setResponse. objData is used by every
' handler and helper here, and each command in this class is preceded by RemoveParameters so no
' parameter leaks from one statement into the next. Logo files sit in the LogoPath folder under
' the template type plus key, such as Estimate12, and copying a template copies that file to the
' new key. updateData saves a layout, its billing lines and its estimate and invoice report
' designs in one transaction, through protected helpers that catch exceptions inside their Try
' blocks and pass them to appendError.
#Region " Imports "
Imports System.Text
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.IO
Imports System.IO.Compression
Imports System.Web.Mail
Imports System.Environment
Imports System.Drawing
Imports System.Drawing.Imaging

Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Imports WJAPP.Modules
Imports GALTEVIO.Fuse
Imports GALTEVIO.Framework.Functions
Imports System.Data.SqlClient
Imports Aspose.Pdf
Imports System.Web.UI.WebControls.Expressions

#End Region

Namespace WJAPP.Modules.Admin

''' <summary>
''' Members used below without a declaration in this class (parms, data, response, objData,
''' companyKey, userKey, dt, [oF] and helpers such as OverrideBlank or appendError) come from
''' RemoteObjectHandler or the imported framework, so each public function is one remote call
''' working on that per-request state.
''' </summary>
Public Class Layout
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Returns the company's estimate templates as a table named list. If initRequest returns
    ''' False, the response it prepared is returned as it stands, and a caller without the
    ''' adminsetup_billing right gets the access-denied response before any query runs.
    ''' </summary>
    Public Function loadEstimateLayouts(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        If Not checkAccess("", 0, "adminsetup_billing") Then
            Return setResponseAccessDenied()
        End If

        ' packageSetup runs only while loaded("loaded") is False, so a request that already
        ' reports itself loaded gets the list without the setup package for the two named rights.
        If Not loaded("loaded") Then
            Dim txt As String = "adminsetup_billing,cm_editcontacts"
            Dim view As String = ""

            packageSetup(data, "", txt, view, "")
        End If

        objData.RemoveParameters()
        objData.AddParameter("@CompanyKey", companyKey)
        objData.AddParameter("@Active", 0)
        addTable(objData.ExecuteDataTable("sptEstimateTemplateGetList"), "list")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Supplies the template editor with the font list from [oF].getFontList as a table named font;
    ''' the template itself is not read in this call.
    ''' </summary>
    Public Function loadEstimateLayoutEdit(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        If Not checkAccess("", 0, "adminsetup_billing") Then
            Return setResponseAccessDenied()
        End If

        If Not loaded("loaded") Then
            Dim txt As String = "adminsetup_billing,cm_editcontacts"
            Dim view As String = ""

            packageSetup(data, "", txt, view, "")
        End If

        addTable([oF].getFontList(), "font")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Saves one estimate template, or copies it when copyFlag is 1. Every template setting arrives
    ''' as its own request field and goes to sptEstimateTemplateUpdate; the procedure's return value
    ''' is then taken as the template key, returned to the client, used to read the stored name back
    ''' and, when copying, used to name the copied logo file.
    ''' </summary>
    Public Function updateEstimateData(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        If Not checkAccess("", 0, "adminsetup_billing") Then
            Return setResponseAccessDenied()
        End If


        ' keyValue may be set to 0 by the copy branch; the logo copy at the end reads
        ' EstimateTemplateKey from parms again for the source file name, so the two values must
        ' stay separate.
        Dim keyValue As Long = OverrideBlank(parms.Item("EstimateTemplateKey"), 0)
        Dim templateName As String = OverrideBlank(parms.Item("TemplateName"), "")
        ' CustomLogo from the request tells whether the source template has a logo file; it only
        ' matters in the copy branch at the end of the method.
        Dim customLogo As Long = OverrideBlank(parms.Item("CustomLogo"), 0)
        Dim prefix = "Estimate"
        ' copyFlag is kept as an Object, so copy = 1 is a late-bound comparison; a flag that is
        ' absent is compared as Nothing, which is not equal to 1, and the request is handled as a
        ' plain save.
        Dim copy As Object = parms.Item("copyFlag")

        ' For a copy, the source template is read by its key to take its name, the name is
        ' prefixed with Copy Of, and keyValue is reset to 0 so the save below is not sent the
        ' source key. Copying template 12 named Standard sends Copy Of Standard with key 0.
        If copy = 1 Then
            templateName = ""
            objData.RemoveParameters()
            objData.AddParameter("@EstimateTemplateKey", keyValue)
            Dim templateRow As ASObject = Me.getASObjectFromDataRow(objData.ExecuteDataRow("sptEstimateTemplateGet"))
            templateName = OverrideBlank(templateRow.Item("TemplateName"), "EstimateTemplate")
            templateName = "Copy Of " & OverrideBlank(templateRow.Item("TemplateName"))
            keyValue = 0
        End If


        ' Each parameter name must match a parameter of sptEstimateTemplateUpdate; a new template
        ' setting needs an entry here, a field in the request and a matching procedure parameter.
        objData.RemoveParameters()
        objData.AddParameter("@EstimateTemplateKey", keyValue)
        objData.AddParameter("@CompanyKey", companyKey)
        objData.AddParameter("@TemplateName", templateName)
        objData.AddParameter("@EstDisplayMode", DBValue(OverrideBlank(parms.Item("EstDisplayMode"), 0)))
        objData.AddParameter("@EstShowQuantity", DBValue(OverrideBlank(parms.Item("EstShowQuantity"), 0)))
        objData.AddParameter("@EstShowRate", DBValue(OverrideBlank(parms.Item("EstShowRate"), 0)))
        objData.AddParameter("@EstShowExpQuantity", DBValue(OverrideBlank(parms.Item("EstShowExpQuantity"), 0)))
        objData.AddParameter("@EstShowExpRate", DBValue(OverrideBlank(parms.Item("EstShowExpRate"), 0)))
        objData.AddParameter("@EstShowSubTasks", DBValue(OverrideBlank(parms.Item("EstShowSubTasks"), 0)))
        objData.AddParameter("@EstShowZeroAmounts", DBValue(OverrideBlank(parms.Item("EstShowZeroAmounts"), 0)))
        ' EstShowZeroTaxes is the one display flag in this group whose second OverrideBlank
        ' argument is 1 rather than 0, so it is sent as 1 when the field is blank.
        objData.AddParameter("@EstShowZeroTaxes", DBValue(OverrideBlank(parms.Item("EstShowZeroTaxes"), 1)))
        objData.AddParameter("@EstShowDetail", DBValue(OverrideBlank(parms.Item("EstShowDetail"), 0)))
        objData.AddParameter("@EstShowQuantityText", DBValue(OverrideBlank(parms.Item("EstShowQuantityText"), 0)))
        objData.AddParameter("@EstBreakoutExpenses", DBValue(OverrideBlank(parms.Item("EstBreakoutExpenses"), 0)))
        objData.AddParameter("@FooterText", DBValue(OverrideBlank(parms.Item("FooterText"))))
        objData.AddParameter("@ContingencyText", DBValue(OverrideBlank(parms.Item("ContingencyText"))))
        objData.AddParameter("@ShowProjectDescription", DBValue(OverrideBlank(parms.Item("ShowProjectDescription"), 0)))
        objData.AddParameter("@GroupByBillingItem", DBValue(OverrideBlank(parms.Item("GroupByBillingItem"), 0)))
        objData.AddParameter("@ShowAmountOnSummary", DBValue(OverrideBlank(parms.Item("ShowAmountOnSummary"), 0)))
        objData.AddParameter("@RepeatHeader", DBValue(OverrideBlank(parms.Item("RepeatHeader"), 0)))
        objData.AddParameter("@ShowApproverName", DBValue(OverrideBlank(parms.Item("ShowApproverName"), 0)))
        objData.AddParameter("@LabelUserDefined1", DBValue(OverrideBlank(parms.Item("LabelUserDefined1"))))
        objData.AddParameter("@LabelUserDefined2", DBValue(OverrideBlank(parms.Item("LabelUserDefined2"))))
        objData.AddParameter("@LabelUserDefined3", DBValue(OverrideBlank(parms.Item("LabelUserDefined3"))))
        objData.AddParameter("@LabelUserDefined4", DBValue(OverrideBlank(parms.Item("LabelUserDefined4"))))
        objData.AddParameter("@LabelUserDefined5", DBValue(OverrideBlank(parms.Item("LabelUserDefined5"))))
        objData.AddParameter("@LabelUserDefined6", DBValue(OverrideBlank(parms.Item("LabelUserDefined6"))))
        objData.AddParameter("@LabelUserDefined7", DBValue(OverrideBlank(parms.Item("LabelUserDefined7"))))
        objData.AddParameter("@LabelUserDefined8", DBValue(OverrideBlank(parms.Item("LabelUserDefined8"))))
        objData.AddParameter("@LabelUserDefined9", DBValue(OverrideBlank(parms.Item("LabelUserDefined9"))))
        objData.AddParameter("@LabelUserDefined10", DBValue(OverrideBlank(parms.Item("LabelUserDefined10"))))
        ' From here several flags are passed through OverrideBlank alone, without the DBValue
        ' wrapper used for the Est display flags above.
        objData.AddParameter("@HideCompanyName", OverrideBlank(parms.Item("HideCompanyName"), 0))
        objData.AddParameter("@HideClientName", OverrideBlank(parms.Item("HideClientName"), 0))
        objData.AddParameter("@ShowEstimateNumber", OverrideBlank(parms.Item("ShowEstimateNumber"), 1))
        objData.AddParameter("@EstShowProduct", DBValue(OverrideBlank(parms.Item("EstShowProduct"), 0)))
        objData.AddParameter("@EstShowDivision", DBValue(OverrideBlank(parms.Item("EstShowDivision"), 0)))
        objData.AddParameter("@KeepFooterTogether", DBValue(OverrideBlank(parms.Item("KeepFooterTogether"), 0)))
        objData.AddParameter("@ShowLaborExpenseSubtotals", OverrideBlank(parms.Item("ShowLaborExpenseSubtotals"), 0))
        objData.AddParameter("@HidePageNumbers", OverrideBlank(parms.Item("HidePageNumbers"), 0))
        objData.AddParameter("@CompareToOriginal", OverrideBlank(parms.Item("CompareToOriginal"), 0))
        objData.AddParameter("@HideEstimateApprovalLine", OverrideBlank(parms.Item("HideEstimateApprovalLine"), 0))
        objData.AddParameter("@ShowClientProjectNumber", OverrideBlank(parms.Item("ShowClientProjectNumber"), 0))
        ' Positions and widths of the logo, the company and client address blocks and the label
        ' all use the four-argument OverrideBlank form with 0, an empty string and 2.
        objData.AddParameter("@LogoTop", OverrideBlank(parms.Item("LogoTop"), 0, "", 2))
        objData.AddParameter("@LogoLeft", OverrideBlank(parms.Item("LogoLeft"), 0, "", 2))
        objData.AddParameter("@LogoHeight", OverrideBlank(parms.Item("LogoHeight"), 0, "", 2))
        objData.AddParameter("@LogoWidth", OverrideBlank(parms.Item("LogoWidth"), 0, "", 2))
        objData.AddParameter("@CompanyAddressTop", OverrideBlank(parms.Item("CompanyAddressTop"), 0, "", 2))
        objData.AddParameter("@CompanyAddressLeft", OverrideBlank(parms.Item("CompanyAddressLeft"), 0, "", 2))
        objData.AddParameter("@CompanyAddressWidth", OverrideBlank(parms.Item("CompanyAddressWidth"), 0, "", 2))
        objData.AddParameter("@ClientAddressTop", OverrideBlank(parms.Item("ClientAddressTop"), 0, "", 2))
        objData.AddParameter("@ClientAddressLeft", OverrideBlank(parms.Item("ClientAddressLeft"), 0, "", 2))
        objData.AddParameter("@ClientAddressWidth", OverrideBlank(parms.Item("ClientAddressWidth"), 0, "", 2))
        objData.AddParameter("@LabelTop", OverrideBlank(parms.Item("LabelTop"), 0, "", 2))
        objData.AddParameter("@LabelLeft", OverrideBlank(parms.Item("LabelLeft"), 0, "", 2))
        objData.AddParameter("@LabelWidth", OverrideBlank(parms.Item("LabelWidth"), 0, "", 2))
        objData.AddParameter("@LabelSize", OverrideBlank(parms.Item("LabelSize"), 0))
        objData.AddParameter("@LabelFontName", OverrideBlank(parms.Item("LabelFontName")))
        objData.AddParameter("@LabelText", OverrideBlank(parms.Item("LabelText")))
        ' Each text area has a font quartet of name, size, bold and italic; the name's second
        ' OverrideBlank argument is Arial and the size's is 8, the flags' is 0.
        objData.AddParameter("@SSubjectFont", OverrideBlank(parms.Item("SSubjectFont"), "Arial"))
        objData.AddParameter("@SSubjectSize", OverrideBlank(parms.Item("SSubjectSize"), 8))
        objData.AddParameter("@SSubjectBold", OverrideBlank(parms.Item("SSubjectBold"), 0))
        objData.AddParameter("@SSubjectItalic", OverrideBlank(parms.Item("SSubjectItalic"), 0))
        objData.AddParameter("@SDescFont", OverrideBlank(parms.Item("SDescFont"), "Arial"))
        objData.AddParameter("@SDescSize", OverrideBlank(parms.Item("SDescSize"), 8))
        objData.AddParameter("@SDescBold", OverrideBlank(parms.Item("SDescBold"), 0))
        objData.AddParameter("@SDescItalic", OverrideBlank(parms.Item("SDescItalic"), 0))
        objData.AddParameter("@TSubjectFont", OverrideBlank(parms.Item("TSubjectFont"), "Arial"))
        objData.AddParameter("@TSubjectSize", OverrideBlank(parms.Item("TSubjectSize"), 8))
        objData.AddParameter("@TSubjectBold", OverrideBlank(parms.Item("TSubjectBold"), 0))
        objData.AddParameter("@TSubjectItalic", OverrideBlank(parms.Item("TSubjectItalic"), 0))
        objData.AddParameter("@TDescFont", OverrideBlank(parms.Item("TDescFont"), "Arial"))
        objData.AddParameter("@TDescSize", OverrideBlank(parms.Item("TDescSize"), 8))
        objData.AddParameter("@TDescBold", OverrideBlank(parms.Item("TDescBold"), 0))
        objData.AddParameter("@TDescItalic", OverrideBlank(parms.Item("TDescItalic"), 0))
        objData.AddParameter("@DHeaderFont", OverrideBlank(parms.Item("DHeaderFont"), "Arial"))
        objData.AddParameter("@DHeaderSize", OverrideBlank(parms.Item("DHeaderSize"), 8))
        objData.AddParameter("@DHeaderBold", OverrideBlank(parms.Item("DHeaderBold"), 0))
        objData.AddParameter("@DHeaderItalic", OverrideBlank(parms.Item("DHeaderItalic"), 0))
        objData.AddParameter("@DHeaderBorderStyle", OverrideBlank(parms.Item("DHeaderBorderStyle"), 0))
        objData.AddParameter("@DDetailFont", OverrideBlank(parms.Item("DDetailFont"), "Arial"))
        objData.AddParameter("@DDetailSize", OverrideBlank(parms.Item("DDetailSize"), 8))
        objData.AddParameter("@DDetailBold", OverrideBlank(parms.Item("DDetailBold"), 0))
        objData.AddParameter("@DDetailItalic", OverrideBlank(parms.Item("DDetailItalic"), 0))
        objData.AddParameter("@AddressFont", OverrideBlank(parms.Item("AddressFont"), "Arial"))
        objData.AddParameter("@AddressSize", OverrideBlank(parms.Item("AddressSize"), 8))
        objData.AddParameter("@AddressBold", OverrideBlank(parms.Item("AddressBold"), 0))
        objData.AddParameter("@AddressItalic", OverrideBlank(parms.Item("AddressItalic"), 0))
        objData.AddParameter("@HeaderFont", OverrideBlank(parms.Item("HeaderFont"), "Arial"))
        objData.AddParameter("@HeaderSize", OverrideBlank(parms.Item("HeaderSize"), 8))
        objData.AddParameter("@HeaderBold", OverrideBlank(parms.Item("HeaderBold"), 0))
        objData.AddParameter("@HeaderItalic", OverrideBlank(parms.Item("HeaderItalic"), 0))
        objData.AddParameter("@FooterFont", OverrideBlank(parms.Item("FooterFont"), "Arial"))
        objData.AddParameter("@FooterSize", OverrideBlank(parms.Item("FooterSize"), 8))
        objData.AddParameter("@FooterBold", OverrideBlank(parms.Item("FooterBold"), 0))
        objData.AddParameter("@FooterItalic", OverrideBlank(parms.Item("FooterItalic"), 0))
        objData.AddParameter("@AddPhoneFaxToAddress", OverrideBlank(parms.Item("AddPhoneFaxToAddress"), 0))
        objData.AddParameter("@AddressKey", OverrideBlank(parms.Item("AddressKey"), 0))
        ' @Active takes the request value as it is, with neither OverrideBlank nor DBValue around
        ' it.
        objData.AddParameter("@Active", parms.Item("Active"))

        objData.ExecNonQuery("sptEstimateTemplateUpdate")
        ' From here the procedure's return value is the key for the rest of the method, both for a
        ' save of an existing template and for a copy.
        Dim newEstimateTemplateKey As Long = objData.ReturnValue

        data.Add("EstimateTemplateKey", newEstimateTemplateKey)

        Dim sql As String
        objData.RemoveParameters()
        objData.AddParameter("newKey", SqlDbType.Int, newEstimateTemplateKey)
        ' The name is read back from the table by the returned key instead of echoing
        ' templateName, so the client gets the stored name; NOLOCK lets the read proceed without
        ' waiting on locks held by other sessions.
        sql = "Select TemplateName from tEstimateTemplate (NOLOCK) where EstimateTemplateKey = @newKey"
        Dim rowData As DataRow = objData.ExecuteDataRow(CommandType.Text, sql)
        ' EstimateTemplateName is added only when objData.Populated is True after the query;
        ' otherwise the response carries only the key.
        If objData.Populated Then
            data.Add("EstimateTemplateName", rowData("TemplateName"))
        End If

        ' Logo files are named prefix plus key, so copying template 12 into new key 40 copies
        ' Estimate12 to Estimate40 in the LogoPath folder and sets CustomLogo on row 40. Nothing
        ' is copied when the source file does not exist, and the new row's CustomLogo is then left
        ' as the procedure stored it.
        If copy = 1 And customLogo = 1 Then
            Dim path As String = LogoPath("")
            Dim fileName As String = prefix + OverrideBlank(parms.Item("EstimateTemplateKey"), 0, "").ToString
            Dim newFileName As String = prefix + newEstimateTemplateKey.ToString
            If File.Exists(EndsWith(path, "\") & fileName) Then

                ' File.Copy is called without the overwrite flag, so a file already present under
                ' the new name makes it throw an IOException, and nothing in this method catches
                ' it.
                File.Copy(EndsWith(path, "\") & fileName, EndsWith(path, "\") & newFileName)
                objData.RemoveParameters()
                objData.AddParameter("newKey", SqlDbType.Int, newEstimateTemplateKey.ToString)
                objData.ExecNonQuery(CommandType.Text, "UPDATE tEstimateTemplate SET CustomLogo = 1 WHERE EstimateTemplateKey = @newKey", True)
            End If
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Deletes one estimate template through sptEstimateTemplateDelete; a blank key goes in through
    ''' the three-argument OverrideBlank form, and the procedure's return value is not inspected
    ''' here.
    ''' </summary>
    Public Function deleteEstimateData(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        If Not checkAccess("", 0, "adminsetup_billing") Then
            Return setResponseAccessDenied()
        End If

        objData.RemoveParameters()
        objData.AddParameter("@EstimateTemplateKey", OverrideBlank(parms.Item("EstimateTemplateKey"), 0, ""))
        objData.ExecNonQuery("sptEstimateTemplateDelete")


        Return setResponse()

    End Function

    ''' <summary>
    ''' Turns an uploaded image in the report_files folder into a template logo. The source is found
    ''' from the path and fileName fields, redrawn onto a new bitmap, and saved in the LogoPath
    ''' folder as type plus key, such as Invoice7, with no extension; the template's CustomLogo flag
    ''' is then set. Width and height go back in inches. Error codes: -5 when a path, name or key
    ''' check fails, -4 for an unsupported extension, -2 for any exception.
    ''' </summary>
    Public Function makeLogo(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim path As String = parms.Item("path")
        Dim fileName As String = parms.Item("fileName")
        ' MapPath turns the application-relative report_files folder into a physical directory;
        ' IsInsideFolder below requires the source file to resolve inside it.
        Dim tempDir As String = HttpContext.Current.Server.MapPath("~/report_files")
        Dim saveDir As String = LogoPath("")
        Dim type As String = OverrideBlank(parms.Item("type"))
        Dim key As Long = OverrideBlank(parms.Item("key"), 0)
        Try
            ' All four tests must pass: the combined source path still lies inside report_files
            ' after any .. segments in path or fileName are resolved, type plus key is one plain
            ' file name, the source file exists, and key is positive. With type Estimate and key 0
            ' the call fails with -5 even when the file exists.
            If IsInsideFolder(tempDir, EndsWith(tempDir, "\") & path & "\" & fileName) AndAlso IsPlainFileName(type + key.ToString) AndAlso File.Exists((EndsWith(tempDir, "\") & path & "\" & fileName)) And key > 0 Then

                ' The source is loaded into image1 and drawn onto a fresh bitmap of the same pixel
                ' size, so the saved logo is a re-encoded copy; image1 holds the source file open
                ' until it is disposed further down.
                Dim image1 As New Bitmap(EndsWith(tempDir, "\") & path & "\" & fileName)
                Dim origWidth As Integer = image1.Width
                Dim origHeight As Integer = image1.Height
                Dim outputImage As New Bitmap(origWidth, origHeight)

                Dim graphic1 As Graphics = Graphics.FromImage(outputImage)

                ' Only the extension of the uploaded name decides the output format below; the
                ' bitmap itself is loaded from whatever image data the file holds.
                Dim extension As String = New System.IO.FileInfo(fileName).Extension

                Dim imageFormat As ImageFormat

                ' Inches are the pixel count divided by the new bitmap's resolution, not the
                ' source's, rounded to three places; at 96 dpi a 300 by 100 pixel image gives
                ' 3.125 and 1.042.
                Dim width As Single = Math.Round(origWidth / outputImage.HorizontalResolution, 3)
                Dim height As Single = Math.Round(origHeight / outputImage.VerticalResolution, 3)
                ' fileName now names the saved logo, type plus key, and no longer the uploaded
                ' file; the extension was taken from the uploaded name just before.
                fileName = type + key.ToString
                Select Case extension.ToLower
                    Case ".jpg", ".jpeg"
                        imageFormat = imageFormat.Jpeg
                    Case ".bmp"
                        imageFormat = imageFormat.Bmp
                    Case ".gif"
                        imageFormat = imageFormat.Gif
                    Case ".tif", ".tiff"
                        imageFormat = imageFormat.Tiff
                    Case ".png"
                        imageFormat = imageFormat.Png
                    ' Any other extension ends the call with error -4 before an existing logo is
                    ' removed or anything is written.
                    Case Else
                        appendError("-4", "row")
                        Return setResponse()
                End Select

                ' An existing logo under the same name is deleted before saving, so a new upload
                ' replaces the earlier logo for that template.
                If File.Exists((EndsWith(saveDir, "\") & fileName)) Then
                    System.IO.File.Delete((EndsWith(saveDir, "\") & fileName))
                    System.IO.File.Delete((EndsWith(saveDir, "\") & fileName))
                End If

                ' Drawing one pixel wider and taller than the target makes the scaled copy reach
                ' the last row and column of the output bitmap.
                graphic1.DrawImage(image1, 0, 0, outputImage.Width + 1, outputImage.Height + 1)
                outputImage.Save(EndsWith(saveDir, "\") & fileName, imageFormat)
                image1.Dispose()
                outputImage.Dispose()
                outputImage.Dispose()
                ' width and height are the inch values computed before the format check, rounded
                ' to three places.
                data.Add("width", width)
                data.Add("height", height)

                objData.RemoveParameters()
                objData.AddParameter("key", SqlDbType.Int, key.ToString)
                Dim sql As String = ""
                ' type picks the table whose CustomLogo flag is set to 1: Invoice updates
                ' tInvoiceTemplate and Estimate updates tEstimateTemplate, both keyed by the same
                ' key used in the file name.
                If type = "Invoice" Then
                    sql = "UPDATE tInvoiceTemplate SET CustomLogo = 1 WHERE InvoiceTemplateKey = @key"
                End If
                If type = "Estimate" Then
                    sql = "UPDATE tEstimateTemplate SET CustomLogo = 1 WHERE EstimateTemplateKey = @key"
                End If
                objData.ExecNonQuery(CommandType.Text, sql, True)

            Else
                appendError("-5", "row")
            End If

        Catch ex As System.Exception
            ' Any exception while loading, drawing, saving or updating the row is reported as -2
            ' and the call still returns a normal response.
            appendError("-2", "row")
        End Try

        Return setResponse()

    End Function

    ''' <summary>
    ''' Deletes the logo file named type plus key from the LogoPath folder when present, then sets
    ''' CustomLogo back to 0 on the matching template row. The flag is cleared even when no file was
    ''' found. Any exception is reported as error -5.
    ''' </summary>
    Public Function removeLogo(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim saveDir As String = LogoPath("")
        Dim key As Long = OverrideBlank(parms.Item("key"), 0)
        Dim type As String = OverrideBlank(parms.Item("type"))
        Dim dirInfo As DirectoryInfo = New DirectoryInfo(saveDir)
        Dim fileName As String = type + key.ToString
        Try
            ' IsPlainFileName keeps the delete inside saveDir: a type value with a directory part,
            ' such as ..\x, fails the check and no file is touched, though the flag update below
            ' still runs.
            If IsPlainFileName(fileName) AndAlso File.Exists((EndsWith(saveDir, "\") & fileName)) Then
                System.IO.File.Delete((EndsWith(saveDir, "\") & fileName))
            End If
            objData.RemoveParameters()
            objData.AddParameter("key", SqlDbType.Int, key.ToString)
            Dim sql As String = ""
            If type = "Invoice" Then
                sql = "UPDATE tInvoiceTemplate SET CustomLogo = 0 WHERE InvoiceTemplateKey = @key"
            End If
            If type = "Estimate" Then
                sql = "UPDATE tEstimateTemplate SET CustomLogo = 0 WHERE EstimateTemplateKey = @key"
            End If
            objData.ExecNonQuery(CommandType.Text, sql, True)

        Catch ex As System.Exception
            appendError("-5", "row")
        End Try

        Return setResponse()

    End Function

    Private Function IsInsideFolder(ByVal baseDir As String, ByVal fullName As String) As Boolean
        Dim root As String = System.IO.Path.GetFullPath(baseDir).TrimEnd("\"c, "/"c) & "\"
        Dim target As String = System.IO.Path.GetFullPath(fullName)
        Return target.StartsWith(root, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A name passes only when it is not empty and GetFileName returns it unchanged, meaning it has
    ''' no directory or drive part; . and .. are rejected on their own because GetFileName returns
    ''' them as they are. Estimate12 passes, while sub\Estimate12 and ..\Estimate12 fail.
    ''' </summary>
    Private Function IsPlainFileName(ByVal name As String) As Boolean
        Return Not String.IsNullOrEmpty(name) AndAlso name = System.IO.Path.GetFileName(name) AndAlso name <> "." AndAlso name <> ".."
    End Function

    ''' <summary>
    ''' Returns the company's invoice templates as a table named list, with the same access check
    ''' and first-load setup as the estimate list.
    ''' </summary>
    Public Function loadInvoiceLayouts(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        If Not checkAccess("", 0, "adminsetup_billing") Then
            Return setResponseAccessDenied()
        End If

        If Not loaded("loaded") Then
            Dim txt As String = "adminsetup_billing, cm_editcontacts"
            Dim view As String = ""

            packageSetup(data, "", txt, view, "")
        End If

        objData.RemoveParameters()
        objData.AddParameter("@CompanyKey", companyKey)
        objData.AddParameter("@Active", 0)
        addTable(objData.ExecuteDataTable("sptInvoiceTemplateGetList"), "list")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Besides the font list, sends two lists of user date labels: mediaBODates from
    ''' MediaBroadcast1 to 6 and mediaIODates from MediaPrint1 to 6, read through oDB.LangS after
    ''' loading the session for the current user. Each entry pairs a field key k, UserDate1 to
    ''' UserDate6, with its label l, and a slot whose label is empty is left out, so if only
    ''' MediaPrint2 has text, mediaIODates holds the single entry UserDate2.
    ''' </summary>
    Public Function loadInvoiceLayoutEdit(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        If Not checkAccess("", 0, "adminsetup_billing") Then
            Return setResponseAccessDenied()
        End If

        If Not loaded("loaded") Then
            Dim txt As String = "adminsetup_billing,cm_editcontacts"
            Dim view As String = ""

            packageSetup(data, "", txt, view, "")
        End If

        Dim mediaDates As New ArrayList()
        Dim addObj As ASObject
        Dim oDB As New GALTEVIO.Framework.DBSession
        oDB.Load("user", userKey)

        If oDB.LangS("MediaBroadcast1").Length > 0 Then
            addObj = New ASObject
            addObj.Add("k", "UserDate1")
            addObj.Add("l", oDB.LangS("MediaBroadcast1"))
            mediaDates.Add(addObj)
        End If
        If oDB.LangS("MediaBroadcast2").Length > 0 Then
            addObj = New ASObject
            addObj.Add("k", "UserDate2")
            addObj.Add("l", oDB.LangS("MediaBroadcast2"))
            mediaDates.Add(addObj)
        End If
        If oDB.LangS("MediaBroadcast3").Length > 0 Then
            addObj = New ASObject
            addObj.Add("k", "UserDate3")
            addObj.Add("l", oDB.LangS("MediaBroadcast3"))
            mediaDates.Add(addObj)
        End If
        If oDB.LangS("MediaBroadcast4").Length > 0 Then
            addObj = New ASObject
            addObj.Add("k", "UserDate4")
            addObj.Add("l", oDB.LangS("MediaBroadcast4"))
            mediaDates.Add(addObj)
        End If
        If oDB.LangS("MediaBroadcast5").Length > 0 Then
            addObj = New ASObject
            addObj.Add("k", "UserDate5")
            addObj.Add("l", oDB.LangS("MediaBroadcast5"))
            mediaDates.Add(addObj)
        End If
        If oDB.LangS("MediaBroadcast6").Length > 0 Then
            addObj = New ASObject
            addObj.Add("k", "UserDate6")
            addObj.Add("l", oDB.LangS("MediaBroadcast6"))
            mediaDates.Add(addObj)
        End If
        ' ToArray copies the entries into a new array, which is why the same ArrayList can be
        ' cleared and refilled for the second list without changing the first.
        data.Add("mediaBODates", mediaDates.ToArray)

        mediaDates.Clear()

        If oDB.LangS("MediaPrint1").Length > 0 Then
            addObj = New ASObject
            addObj.Add("k", "UserDate1")
            addObj.Add("l", oDB.LangS("MediaPrint1"))
            mediaDates.Add(addObj)
        End If
        If oDB.LangS("MediaPrint2").Length > 0 Then
            addObj = New ASObject
            addObj.Add("k", "UserDate2")
            addObj.Add("l", oDB.LangS("MediaPrint2"))
            mediaDates.Add(addObj)
        End If
        If oDB.LangS("MediaPrint3").Length > 0 Then
            addObj = New ASObject
            addObj.Add("k", "UserDate3")
            addObj.Add("l", oDB.LangS("MediaPrint3"))
            mediaDates.Add(addObj)
        End If
        If oDB.LangS("MediaPrint4").Length > 0 Then
            addObj = New ASObject
            addObj.Add("k", "UserDate4")
            addObj.Add("l", oDB.LangS("MediaPrint4"))
            mediaDates.Add(addObj)
        End If
        If oDB.LangS("MediaPrint5").Length > 0 Then
            addObj = New ASObject
            addObj.Add("k", "UserDate5")
            addObj.Add("l", oDB.LangS("MediaPrint5"))
            mediaDates.Add(addObj)
        End If
        If oDB.LangS("MediaPrint6").Length > 0 Then
            addObj = New ASObject
            addObj.Add("k", "UserDate6")
            addObj.Add("l", oDB.LangS("MediaPrint6"))
            mediaDates.Add(addObj)
        End If
        data.Add("mediaIODates", mediaDates.ToArray)

        addTable([oF].getFontList(), "font")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Saves one invoice template, or copies it when copyFlag is 1, in the same steps as
    ''' updateEstimateData: build the parameter list, call sptInvoiceTemplateUpdate, take its return
    ''' value as the key, read the stored name back, and copy the logo file for a copy.
    ''' </summary>
    Public Function updateInvoiceData(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        If Not checkAccess("", 0, "adminsetup_billing") Then
            Return setResponseAccessDenied()
        End If

        ' keyValue may be reset to 0 by the copy branch, while the logo copy reads
        ' InvoiceTemplateKey from parms again for the source file name.
        Dim keyValue As Long = OverrideBlank(parms.Item("InvoiceTemplateKey"), 0)
        Dim templateName As String = OverrideBlank(parms.Item("TemplateName"), "")
        Dim customLogo As Long = OverrideBlank(parms.Item("CustomLogo"), 0)
        Dim prefix = "Invoice"
        Dim copy As Object = parms.Item("copyFlag")

        ' For a copy, the source template's name is read by its key, prefixed with Copy Of, and
        ' keyValue is reset to 0 so the save below is not sent the source key.
        If copy = 1 Then
            templateName = ""
            objData.RemoveParameters()
            objData.AddParameter("@InvoiceTemplateKey", keyValue)
            Dim templateRow As ASObject = Me.getASObjectFromDataRow(objData.ExecuteDataRow("sptInvoiceTemplateGet"))
            templateName = OverrideBlank(templateRow.Item("TemplateName"), "InvTemplate")
            templateName = "Copy Of " & OverrideBlank(templateRow.Item("TemplateName"))
            keyValue = 0
        End If

        objData.RemoveParameters()
        objData.AddParameter("@InvoiceTemplateKey", keyValue)
        objData.AddParameter("@CompanyKey", companyKey)
        objData.AddParameter("@TemplateName", templateName)
        ' Each parameter name must match a parameter of sptInvoiceTemplateUpdate; a new invoice
        ' setting needs an entry here as well as in the request and the procedure.
        objData.AddParameter("@ShowAmountsAtSummary", OverrideBlank(parms.Item("ShowAmountsAtSummary"), 0))
        objData.AddParameter("@ShowDetailLines", OverrideBlank(parms.Item("ShowDetailLines"), 0))
        objData.AddParameter("@ShowTime", OverrideBlank(parms.Item("ShowTime"), 0))
        ' TimeSummaryLevel is the one setting in this block whose second OverrideBlank argument is
        ' 1 rather than 0.
        objData.AddParameter("@TimeSummaryLevel", OverrideBlank(parms.Item("TimeSummaryLevel"), 1))
        objData.AddParameter("@ShowComments", OverrideBlank(parms.Item("ShowComments"), 0))
        objData.AddParameter("@ShowExpenses", OverrideBlank(parms.Item("ShowExpenses"), 0))
        objData.AddParameter("@ShowProjectCustFields", OverrideBlank(parms.Item("ShowProjectCustFields"), 0))
        objData.AddParameter("@ShowProjectNumber", OverrideBlank(parms.Item("ShowProjectNumber"), 0))
        objData.AddParameter("@ShowClientProjectNumber", OverrideBlank(parms.Item("ShowClientProjectNumber"), 0))
        objData.AddParameter("@ShowProjectDescription", OverrideBlank(parms.Item("ShowProjectDescription"), 0))
        objData.AddParameter("@QtyDescription", OverrideBlank(parms.Item("QtyDescription"), 0))
        objData.AddParameter("@ClientProjectNumberLabel", DBValue(OverrideBlank(parms.Item("ClientProjectNumberLabel"), "")))
        objData.AddParameter("@LabelUserDefined1", DBValue(OverrideBlank(parms.Item("LabelUserDefined1"), "")))
        objData.AddParameter("@LabelUserDefined2", DBValue(OverrideBlank(parms.Item("LabelUserDefined2"), "")))
        objData.AddParameter("@LabelUserDefined3", DBValue(OverrideBlank(parms.Item("LabelUserDefined3"), "")))
        objData.AddParameter("@LabelUserDefined4", DBValue(OverrideBlank(parms.Item("LabelUserDefined4"), "")))
        objData.AddParameter("@LabelUserDefined5", DBValue(OverrideBlank(parms.Item("LabelUserDefined5"), "")))
        objData.AddParameter("@LabelUserDefined6", DBValue(OverrideBlank(parms.Item("LabelUserDefined6"), "")))
        objData.AddParameter("@LabelUserDefined7", DBValue(OverrideBlank(parms.Item("LabelUserDefined7"), "")))
        objData.AddParameter("@LabelUserDefined8", DBValue(OverrideBlank(parms.Item("LabelUserDefined8"), "")))
        objData.AddParameter("@LabelUserDefined9", DBValue(OverrideBlank(parms.Item("LabelUserDefined9"), "")))
        objData.AddParameter("@LabelUserDefined10", DBValue(OverrideBlank(parms.Item("LabelUserDefined10"), "")))
        objData.AddParameter("@FooterMessage", DBValue(OverrideBlank(parms.Item("FooterMessage"), "")))
        objData.AddParameter("@ShowAE", OverrideBlank(parms.Item("ShowAE"), 0))
        objData.AddParameter("@ShowPM", OverrideBlank(parms.Item("ShowPM"), 0))
        objData.AddParameter("@ShowClientUserDefined", OverrideBlank(parms.Item("ShowClientUserDefined"), 0))
        objData.AddParameter("@RepeatHeader", OverrideBlank(parms.Item("RepeatHeader"), 0))
        objData.AddParameter("@HidePageNumbers", OverrideBlank(parms.Item("HidePageNumbers"), 0))
        objData.AddParameter("@HideZeroReceipts", OverrideBlank(parms.Item("HideZeroReceipts"), 0))
        objData.AddParameter("@ShowLaborHrs", OverrideBlank(parms.Item("ShowLaborHrs"), 0))
        objData.AddParameter("@ShowLaborRate", OverrideBlank(parms.Item("ShowLaborRate"), 0))
        objData.AddParameter("@ShowTitle", OverrideBlank(parms.Item("ShowTitle"), 0))
        objData.AddParameter("@GroupLaborDetailBy", OverrideBlank(parms.Item("GroupLaborDetailBy"), 0))
        objData.AddParameter("@ShowExpDate", OverrideBlank(parms.Item("ShowExpDate"), 0))
        objData.AddParameter("@ShowExpDescription", OverrideBlank(parms.Item("ShowExpDescription"), 0))
        objData.AddParameter("@ShowExpComments", OverrideBlank(parms.Item("ShowExpComments"), 0))
        objData.AddParameter("@ShowExpItemDesc", OverrideBlank(parms.Item("ShowExpItemDesc"), 0))
        objData.AddParameter("@ShowExpQty", OverrideBlank(parms.Item("ShowExpQty"), 0))
        objData.AddParameter("@ShowExpRate", OverrideBlank(parms.Item("ShowExpRate"), 0))
        objData.AddParameter("@ShowExpNet", OverrideBlank(parms.Item("ShowExpNet"), 0))
        objData.AddParameter("@ShowExpMarkup", OverrideBlank(parms.Item("ShowExpMarkup"), 0))
        objData.AddParameter("@ShowExpGross", OverrideBlank(parms.Item("ShowExpGross"), 0))
        objData.AddParameter("@SortExpBy", OverrideBlank(parms.Item("SortExpBy"), 0))
        objData.AddParameter("@GroupExpByItem", OverrideBlank(parms.Item("GroupExpByItem"), 0))
        objData.AddParameter("@ShowZeroTaxes", OverrideBlank(parms.Item("ShowZeroTaxes"), 0))
        objData.AddParameter("@ShowLineQuantityRate", OverrideBlank(parms.Item("ShowLineQuantityRate"), 0))
        objData.AddParameter("@HideCompanyName", OverrideBlank(parms.Item("HideCompanyName"), 0))
        objData.AddParameter("@HideClientName", OverrideBlank(parms.Item("HideClientName"), 0))
        objData.AddParameter("@ShowProduct", OverrideBlank(parms.Item("ShowProduct"), 0))
        objData.AddParameter("@ShowDivision", OverrideBlank(parms.Item("ShowDivision"), 0))
        objData.AddParameter("@ShowBillingSummary", OverrideBlank(parms.Item("ShowBillingSummary"), 0))
        objData.AddParameter("@ShowCampaign", OverrideBlank(parms.Item("ShowCampaign"), 0))
        ' Unlike the estimate save, the position and width values here are wrapped in DBValue
        ' after the four-argument OverrideBlank.
        objData.AddParameter("@LogoTop", DBValue(OverrideBlank(parms.Item("LogoTop"), 0, "", 2)))
        objData.AddParameter("@LogoLeft", DBValue(OverrideBlank(parms.Item("LogoLeft"), 0, "", 2)))
        objData.AddParameter("@LogoHeight", DBValue(OverrideBlank(parms.Item("LogoHeight"), 0, "", 2)))
        objData.AddParameter("@LogoWidth", DBValue(OverrideBlank(parms.Item("LogoWidth"), 0, "", 2)))
        objData.AddParameter("@CompanyAddressTop", DBValue(OverrideBlank(parms.Item("CompanyAddressTop"), 0, "", 2)))
        objData.AddParameter("@CompanyAddressLeft", DBValue(OverrideBlank(parms.Item("CompanyAddressLeft"), 0, "", 2)))
        objData.AddParameter("@CompanyAddressWidth", DBValue(OverrideBlank(parms.Item("CompanyAddressWidth"), 0, "", 2)))
        objData.AddParameter("@ClientAddressTop", DBValue(OverrideBlank(parms.Item("ClientAddressTop"), 0, "", 2)))
        objData.AddParameter("@ClientAddressLeft", DBValue(OverrideBlank(parms.Item("ClientAddressLeft"), 0, "", 2)))
        objData.AddParameter("@ClientAddressWidth", DBValue(OverrideBlank(parms.Item("ClientAddressWidth"), 0, "", 2)))
        objData.AddParameter("@AddressKey", DBValue(OverrideBlank(parms.Item("AddressKey"), 0)))
        objData.AddParameter("@NumberTop", DBValue(OverrideBlank(parms.Item("NumberTop"), 0, "", 2)))
        objData.AddParameter("@NumberLeft", DBValue(OverrideBlank(parms.Item("NumberLeft"), 0, "", 2)))
        objData.AddParameter("@ShowInvoiceNum", OverrideBlank(parms.Item("ShowInvoiceNum"), 0))
        objData.AddParameter("@ShowInvoiceDate", OverrideBlank(parms.Item("ShowInvoiceDate"), 0))
        objData.AddParameter("@ShowTerms", OverrideBlank(parms.Item("ShowTerms"), 0))
        objData.AddParameter("@ShowDueDate", OverrideBlank(parms.Item("ShowDueDate"), 0))
        objData.AddParameter("@LabelTop", DBValue(OverrideBlank(parms.Item("LabelTop"), 0, "", 2)))
        objData.AddParameter("@LabelLeft", DBValue(OverrideBlank(parms.Item("LabelLeft"), 0, "", 2)))
        objData.AddParameter("@LabelWidth", DBValue(OverrideBlank(parms.Item("LabelWidth"), 0, "", 2)))
        objData.AddParameter("@InvoiceLabel", DBValue(OverrideBlank(parms.Item("InvoiceLabel"), "")))
        objData.AddParameter("@InvoiceLabelSize", DBValue(OverrideBlank(parms.Item("InvoiceLabelSize"), 0, "", 2)))
        objData.AddParameter("@InvoiceLabelForAll", DBValue(OverrideBlank(parms.Item("InvoiceLabelForAll"), 0)))
        ' FontName with HeaderFontSize and DetailFontSize form a separate group from the per-area
        ' font quartets that follow, each of which falls back to Arial and 8.
        objData.AddParameter("@FontName", OverrideBlank(parms.Item("FontName"), "Arial"))
        objData.AddParameter("@HeaderFontSize", OverrideBlank(parms.Item("HeaderFontSize"), 8))
        objData.AddParameter("@DetailFontSize", OverrideBlank(parms.Item("DetailFontSize"), 8))
        objData.AddParameter("@AddressFont", OverrideBlank(parms.Item("AddressFont"), "Arial"))
        objData.AddParameter("@AddressSize", OverrideBlank(parms.Item("AddressSize"), 8))
        objData.AddParameter("@AddressBold", OverrideBlank(parms.Item("AddressBold"), 0))
        objData.AddParameter("@AddressItalic", OverrideBlank(parms.Item("AddressItalic"), 0))
        objData.AddParameter("@HeaderFont", OverrideBlank(parms.Item("HeaderFont"), "Arial"))
        objData.AddParameter("@HeaderSize", OverrideBlank(parms.Item("HeaderSize"), 8))
        objData.AddParameter("@HeaderBold", OverrideBlank(parms.Item("HeaderBold"), 0))
        objData.AddParameter("@HeaderItalic", OverrideBlank(parms.Item("HeaderItalic"), 0))
        objData.AddParameter("@SummaryLineFont", OverrideBlank(parms.Item("SummaryLineFont"), "Arial"))
        objData.AddParameter("@SummaryLineSize", OverrideBlank(parms.Item("SummaryLineSize"), 8))
        objData.AddParameter("@SummaryLineBold", OverrideBlank(parms.Item("SummaryLineBold"), 0))
        objData.AddParameter("@SummaryLineItalic", OverrideBlank(parms.Item("SummaryLineItalic"), 0))
        objData.AddParameter("@SummaryDescFont", OverrideBlank(parms.Item("SummaryDescFont"), "Arial"))
        objData.AddParameter("@SummaryDescSize", OverrideBlank(parms.Item("SummaryDescSize"), 8))
        objData.AddParameter("@SummaryDescBold", OverrideBlank(parms.Item("SummaryDescBold"), 0))
        objData.AddParameter("@SummaryDescItalic", OverrideBlank(parms.Item("SummaryDescItalic"), 0))
        objData.AddParameter("@DetailLineFont", OverrideBlank(parms.Item("DetailLineFont"), "Arial"))
        objData.AddParameter("@DetailLineSize", OverrideBlank(parms.Item("DetailLineSize"), 8))
        objData.AddParameter("@DetailLineBold", OverrideBlank(parms.Item("DetailLineBold"), 0))
        objData.AddParameter("@DetailLineItalic", OverrideBlank(parms.Item("DetailLineItalic"), 0))
        objData.AddParameter("@DetailDescFont", OverrideBlank(parms.Item("DetailDescFont"), "Arial"))
        objData.AddParameter("@DetailDescSize", OverrideBlank(parms.Item("DetailDescSize"), 8))
        objData.AddParameter("@DetailDescBold", OverrideBlank(parms.Item("DetailDescBold"), 0))
        objData.AddParameter("@DetailDescItalic", OverrideBlank(parms.Item("DetailDescItalic"), 0))
        objData.AddParameter("@DetailsHeaderFont", OverrideBlank(parms.Item("DetailsHeaderFont"), "Arial"))
        objData.AddParameter("@DetailsHeaderSize", OverrideBlank(parms.Item("DetailsHeaderSize"), 8))
        objData.AddParameter("@DetailsHeaderBold", OverrideBlank(parms.Item("DetailsHeaderBold"), 0))
        objData.AddParameter("@DetailsHeaderItalic", OverrideBlank(parms.Item("DetailsHeaderItalic"), 0))
        objData.AddParameter("@DetailsFont", OverrideBlank(parms.Item("DetailsFont"), "Arial"))
        objData.AddParameter("@DetailsSize", OverrideBlank(parms.Item("DetailsSize"), 8))
        objData.AddParameter("@DetailsBold", OverrideBlank(parms.Item("DetailsBold"), 0))
        objData.AddParameter("@DetailsItalic", OverrideBlank(parms.Item("DetailsItalic"), 0))
        objData.AddParameter("@FooterFont", OverrideBlank(parms.Item("FooterFont"), "Arial"))
        objData.AddParameter("@FooterSize", OverrideBlank(parms.Item("FooterSize"), 8))
        objData.AddParameter("@FooterBold", OverrideBlank(parms.Item("FooterBold"), 0))
        objData.AddParameter("@FooterItalic", OverrideBlank(parms.Item("FooterItalic"), 0))
        objData.AddParameter("@DetailsHeaderBorder", OverrideBlank(parms.Item("DetailsHeaderBorder"), 0))
        objData.AddParameter("@AddPhoneFaxToAddress", OverrideBlank(parms.Item("AddPhoneFaxToAddress"), 0))
        objData.AddParameter("@KeepFooterTogether", OverrideBlank(parms.Item("KeepFooterTogether"), 0))
        ' BC and IO each carry five group and total pairs and a set of column names with widths,
        ' eight columns for BC and seven for IO; another column means another name and width pair
        ' here and in the procedure.
        objData.AddParameter("@BCGroup1", OverrideBlank(parms.Item("BCGroup1"), 0))
        objData.AddParameter("@BCTotal1", OverrideBlank(parms.Item("BCTotal1"), 0))
        objData.AddParameter("@BCGroup2", OverrideBlank(parms.Item("BCGroup2"), 0))
        objData.AddParameter("@BCTotal2", OverrideBlank(parms.Item("BCTotal2"), 0))
        objData.AddParameter("@BCGroup3", OverrideBlank(parms.Item("BCGroup3"), 0))
        objData.AddParameter("@BCTotal3", OverrideBlank(parms.Item("BCTotal3"), 0))
        objData.AddParameter("@BCGroup4", OverrideBlank(parms.Item("BCGroup4"), 0))
        objData.AddParameter("@BCTotal4", OverrideBlank(parms.Item("BCTotal4"), 0))
        objData.AddParameter("@BCGroup5", OverrideBlank(parms.Item("BCGroup5"), 0))
        objData.AddParameter("@BCTotal5", OverrideBlank(parms.Item("BCTotal5"), 0))
        objData.AddParameter("@BCCol1", OverrideBlank(parms.Item("BCCol1"), ""))
        objData.AddParameter("@BCColWidth1", OverrideBlank(parms.Item("BCColWidth1"), 0, "", 2))
        objData.AddParameter("@BCCol2", OverrideBlank(parms.Item("BCCol2"), ""))
        objData.AddParameter("@BCColWidth2", OverrideBlank(parms.Item("BCColWidth2"), 0, "", 2))
        objData.AddParameter("@BCCol3", OverrideBlank(parms.Item("BCCol3"), ""))
        objData.AddParameter("@BCColWidth3", OverrideBlank(parms.Item("BCColWidth3"), 0, "", 2))
        objData.AddParameter("@BCCol4", OverrideBlank(parms.Item("BCCol4"), ""))
        objData.AddParameter("@BCColWidth4", OverrideBlank(parms.Item("BCColWidth4"), 0, "", 2))
        objData.AddParameter("@BCCol5", OverrideBlank(parms.Item("BCCol5"), ""))
        objData.AddParameter("@BCColWidth5", OverrideBlank(parms.Item("BCColWidth5"), 0, "", 2))
        objData.AddParameter("@BCCol6", OverrideBlank(parms.Item("BCCol6"), ""))
        objData.AddParameter("@BCColWidth6", OverrideBlank(parms.Item("BCColWidth6"), 0, "", 2))
        objData.AddParameter("@BCCol7", OverrideBlank(parms.Item("BCCol7"), ""))
        objData.AddParameter("@BCColWidth7", OverrideBlank(parms.Item("BCColWidth7"), 0, "", 2))
        objData.AddParameter("@BCCol8", OverrideBlank(parms.Item("BCCol8"), ""))
        objData.AddParameter("@BCColWidth8", OverrideBlank(parms.Item("BCColWidth8"), 0, "", 2))
        objData.AddParameter("@BCHideDetails", OverrideBlank(parms.Item("BCHideDetails"), 0))
        objData.AddParameter("@BCGroupByOrder", OverrideBlank(parms.Item("BCGroupByOrder"), 0))
        objData.AddParameter("@IOGroup1", OverrideBlank(parms.Item("IOGroup1"), 0))
        objData.AddParameter("@IOTotal1", OverrideBlank(parms.Item("IOTotal1"), 0))
        objData.AddParameter("@IOGroup2", OverrideBlank(parms.Item("IOGroup2"), 0))
        objData.AddParameter("@IOTotal2", OverrideBlank(parms.Item("IOTotal2"), 0))
        objData.AddParameter("@IOGroup3", OverrideBlank(parms.Item("IOGroup3"), 0))
        objData.AddParameter("@IOTotal3", OverrideBlank(parms.Item("IOTotal3"), 0))
        objData.AddParameter("@IOGroup4", OverrideBlank(parms.Item("IOGroup4"), 0))
        objData.AddParameter("@IOTotal4", OverrideBlank(parms.Item("IOTotal4"), 0))
        objData.AddParameter("@IOGroup5", OverrideBlank(parms.Item("IOGroup5"), 0))
        objData.AddParameter("@IOTotal5", OverrideBlank(parms.Item("IOTotal5"), 0))
        objData.AddParameter("@IOHideDetails", OverrideBlank(parms.Item("IOHideDetails"), 0))
        objData.AddParameter("@IOGroupByOrder", OverrideBlank(parms.Item("IOGroupByOrder"), 0))
        objData.AddParameter("@IOCol1", OverrideBlank(parms.Item("IOCol1"), ""))
        objData.AddParameter("@IOColWidth1", OverrideBlank(parms.Item("IOColWidth1"), 0, "", 2))
        objData.AddParameter("@IOCol2", OverrideBlank(parms.Item("IOCol2"), ""))
        objData.AddParameter("@IOColWidth2", OverrideBlank(parms.Item("IOColWidth2"), 0, "", 2))
        objData.AddParameter("@IOCol3", OverrideBlank(parms.Item("IOCol3"), ""))
        objData.AddParameter("@IOColWidth3", OverrideBlank(parms.Item("IOColWidth3"), 0, "", 2))
        objData.AddParameter("@IOCol4", OverrideBlank(parms.Item("IOCol4"), ""))
        objData.AddParameter("@IOColWidth4", OverrideBlank(parms.Item("IOColWidth4"), 0, "", 2))
        objData.AddParameter("@IOCol5", OverrideBlank(parms.Item("IOCol5"), ""))
        objData.AddParameter("@IOColWidth5", OverrideBlank(parms.Item("IOColWidth5"), 0, "", 2))
        objData.AddParameter("@IOCol6", OverrideBlank(parms.Item("IOCol6"), ""))
        objData.AddParameter("@IOColWidth6", OverrideBlank(parms.Item("IOColWidth6"), 0, "", 2))
        objData.AddParameter("@IOCol7", OverrideBlank(parms.Item("IOCol7"), ""))
        objData.AddParameter("@IOColWidth7", OverrideBlank(parms.Item("IOColWidth7"), 0, "", 2))
        ' Here @Active goes through OverrideBlank with 0 as its second argument.
        objData.AddParameter("@Active", OverrideBlank(parms.Item("Active"), 0))
        objData.AddParameter("@InvoiceNameFontColor", OverrideBlank(parms.Item("InvoiceNameFontColor"), ""))

        objData.ExecNonQuery("sptInvoiceTemplateUpdate")

        ' The procedure's return value becomes the key sent back as InvoiceTemplateKey and the key
        ' used for the name query and the logo copy.
        Dim newInvoiceTemplateKey As Long = objData.ReturnValue

        data.Add("InvoiceTemplateKey", newInvoiceTemplateKey)

        Dim sql As String
        objData.RemoveParameters()
        objData.AddParameter("newKey", SqlDbType.Int, newInvoiceTemplateKey)
        sql = "Select TemplateName"
        sql &= " from tInvoiceTemplate (NOLOCK) "
        sql &= " where InvoiceTemplateKey = @newKey"

        ' Parameters are cleared and added again right before the query runs, so newKey is the
        ' only parameter sent with it.
        objData.RemoveParameters()
        objData.AddParameter("newKey", SqlDbType.Int, newInvoiceTemplateKey)
        Dim rowData As DataRow = objData.ExecuteDataRow(CommandType.Text, sql)
        ' InvoiceTemplateName is added only when objData.Populated is True after the query.
        If objData.Populated Then
            data.Add("InvoiceTemplateName", rowData("TemplateName"))
        End If

        ' Copying template 5 into new key 41 copies Invoice5 to Invoice41 in the LogoPath folder
        ' and sets CustomLogo on row 41; nothing happens when the source file is absent. File.Copy
        ' without overwrite throws if Invoice41 already exists.
        If copy = 1 And customLogo = 1 Then
            Dim path As String = LogoPath("")
            Dim fileName As String = prefix + OverrideBlank(parms.Item("InvoiceTemplateKey"), 0, "").ToString
            Dim newFileName As String = prefix + newInvoiceTemplateKey.ToString
            If File.Exists(EndsWith(path, "\") & fileName) Then

                File.Copy(EndsWith(path, "\") & fileName, EndsWith(path, "\") & newFileName)
                objData.RemoveParameters()
                objData.AddParameter("newKey", SqlDbType.Int, newInvoiceTemplateKey.ToString)
                objData.ExecNonQuery(CommandType.Text, "UPDATE tInvoiceTemplate SET CustomLogo = 1 WHERE InvoiceTemplateKey = @newKey", True)
            End If
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Deletes one invoice template. A return value of -1 from sptInvoiceTemplateDelete is sent to
    ''' the client as the code -1, any other negative value as a fixed message, and zero or positive
    ''' values leave the response without an error.
    ''' </summary>
    Public Function deleteInvoiceData(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        If Not checkAccess("", 0, "adminsetup_billing") Then
            Return setResponseAccessDenied()
        End If

        objData.RemoveParameters()
        objData.AddParameter("@InvoiceTemplateKey", OverrideBlank(parms.Item("InvoiceTemplateKey"), 0, ""))
        objData.ExecNonQuery("sptInvoiceTemplateDelete")
        If objData.ReturnValue < 0 Then
            Select Case objData.ReturnValue
                Case -1
                    appendError("-1", "row")
                Case Else
                    appendError("An error occured while deleting this template", "row")
            End Select
        End If
        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns the company's billing layouts as a table named list; the Entity value billing
    ''' matches the one UpdateLayoutHeader and addLayout store.
    ''' </summary>
    Public Function loadLayouts(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        If Not checkAccess("", 0, "adminsetup_billing") Then
            Return setResponseAccessDenied()
        End If

        If Not loaded("loaded") Then
            Dim txt As String = "adminsetup_billing"
            Dim view As String = ""

            packageSetup(data, "", txt, view, "")
        End If

        objData.RemoveParameters()
        objData.AddParameter("@CompanyKey", companyKey)
        objData.AddParameter("@Entity", "billing")
        addTable(objData.ExecuteDataTable("sptLayoutGetList"), "list")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Gathers what the layout designer needs for one layout key: the layout header, the estimate
    ''' and invoice report designs with their sections and items, the billing line options, the font
    ''' list and the custom field definitions of four field sets. A missing LayoutKey is sent as 0.
    ''' </summary>
    Public Function getLayoutData(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        If Not loaded("loaded") Then
            Dim txt As String = "adminsetup_billing"
            Dim view As String = "UseBillingTitles"

            packageSetup(data, "", txt, view, "")
        End If




        Dim layoutKey As Long = OverrideBlank(parms.Item("LayoutKey"), 0)

        Dim obj As New ASObject
        Dim ds As DataSet
        Dim rpt As ASObject

        'Estimate report detail
        ds = Me.GetReportDetail(layoutKey, "estimate")
        ' The dataset from sptLayoutGetDetail is read as table 0 the layout header, which must
        ' have a row or Rows(0) throws, table 1 the report settings, table 2 the sections and
        ' table 3 the items; a report without a row in table 1 becomes an empty object.
        data.Add("layout", getASObjectFromDataRow(ds.Tables(0).Rows(0), False))
        If ds.Tables(1).Rows.Count > 0 Then
            rpt = getASObjectFromDataRow(ds.Tables(1).Rows(0), False)
        Else
            rpt = New ASObject
        End If
        obj.Add("report", rpt)
        obj.Add("sections", ds.Tables(2))
        obj.Add("items", ds.Tables(3))
        data.Add("estimate", obj)

        'Invoice report detail
        obj = New ASObject
        ' The invoice call is read with the same table shape, but its table 0 is skipped because
        ' the header was already taken from the estimate call.
        ds = Me.GetReportDetail(layoutKey, "invoice")
        If ds.Tables(1).Rows.Count > 0 Then
            rpt = getASObjectFromDataRow(ds.Tables(1).Rows(0), False)
        Else
            rpt = New ASObject
        End If
        obj.Add("report", rpt)
        obj.Add("sections", ds.Tables(2))
        obj.Add("items", ds.Tables(3))
        data.Add("invoice", obj)

        'Estimate line options
        addTable(getEstimateLineOptions(layoutKey), "lines")

        'Fonts
        Dim [oF] As New GALTEVIO.Framework.Functions
        ' The table is named fonts here, while the template edit handlers send the same list as
        ' font.
        addTable([oF].getFontList(), "fonts")

        'Custom fields
        Dim oCF As New GALTEVIO.Framework.CFManager
        ' Each custom field set key is looked up by set name and company, then its fields are
        ' loaded for the current user; Project, Campaign, Retainer and Company results go out
        ' under four separate names.
        Dim cfKey As Long = oCF.getFieldSetKey("Project", companyKey)
        data.Add("projectCustomFields", oCF.loadCF(cfKey, 0, False, userKey))
        cfKey = oCF.getFieldSetKey("Campaign", companyKey)
        data.Add("campaignCustomFields", oCF.loadCF(cfKey, 0, False, userKey))
        cfKey = oCF.getFieldSetKey("Retainer", companyKey)
        data.Add("retainerCustomFields", oCF.loadCF(cfKey, 0, False, userKey))
        cfKey = oCF.getFieldSetKey("Company", companyKey)
        data.Add("clientCustomFields", oCF.loadCF(cfKey, 0, False, userKey))

        Return setResponse()

    End Function

    ''' <summary>
    ''' Remote entry that returns only the billing line options for LayoutKey as the table lines,
    ''' the same table getLayoutData includes.
    ''' </summary>
    Public Function getEstimateLineOptions(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim layoutKey As Long = OverrideBlank(parms.Item("LayoutKey"), 0)

        addTable(getEstimateLineOptions(layoutKey), "lines")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Loads billing line options for a layout and the current company through sptLayoutBillingGet.
    ''' The table is stored in the dt field as well as returned, so dt holds it until the next
    ''' assignment in the same request.
    ''' </summary>
    Private Function getEstimateLineOptions(ByVal LayoutKey As Long) As DataTable
        objData.RemoveParameters()
        objData.AddParameter("@LayoutKey", LayoutKey)
        objData.AddParameter("@CompanyKey", companyKey)
        dt = objData.ExecuteDataTable("sptLayoutBillingGet")

        Return dt

    End Function

    ''' <summary>
    ''' Returns the whole dataset of sptLayoutGetDetail for one layout and entity, estimate or
    ''' invoice; getLayoutData reads tables 0 to 3 from it.
    ''' </summary>
    Protected Function GetReportDetail(ByVal LayoutKey As Long, ByVal Entity As String) As DataSet
        objData.RemoveParameters()
        objData.AddParameter("@LayoutKey", LayoutKey)
        objData.AddParameter("@Entity", Entity)
        Return objData.ExecuteDataset("sptLayoutGetDetail")

    End Function

    ''' <summary>
    ''' Saves a whole layout from the designer in one transaction: header, billing lines, then the
    ''' estimate and invoice reports with their sections and items. Children are replaced, not
    ''' merged: existing billing lines, sections and items are deleted and every object sent is
    ''' inserted again, so each request must carry complete lists. The response carries key, plus
    ''' estimateReportKey and invoiceReportKey for reports that were saved.
    ''' </summary>
    Public Function updateData(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not checkAccess("", 0, "adminsetup_billing") Then
            Return setResponseAccessDenied()
        End If

        Dim layoutObj As ASObject = CType(parms.Item("layout"), ASObject)
        Dim billingItems As Array = CType(parms.Item("lines"), Array)
        ' estimateReport and invoiceReport arrive as arrays and only their first element is used
        ' as the report object.
        Dim estReportObj As ASObject = parms.Item("estimateReport")(0)
        Dim estSecObjs As Array = CType(parms.Item("estimateBands"), Array)
        Dim estItemObjs As Array = CType(parms.Item("estimateItems"), Array)

        Dim invReportObj As ASObject = parms.Item("invoiceReport")(0)
        ' Absent invoiceBands or invoiceItems become empty arrays so the invoice loops run zero
        ' times; IIf evaluates both branches, so the empty array is built even when the field is
        ' present.
        Dim invSecObjs As Array = CType(IIf(IsNothing(parms.Item("invoiceBands")), New ArrayList().ToArray(), parms.Item("invoiceBands")), Array)
        Dim invItemObjs As Array = CType(IIf(IsNothing(parms.Item("invoiceItems")), New ArrayList().ToArray(), parms.Item("invoiceItems")), Array)

        ' -9999 marks no key; it is what response key carries when the header save gives no
        ' positive key.
        Dim layoutKey As Long = -9999
        Dim reportKey As Long = -9999

        ' AutoCloseConnection is turned off so every command below runs on the one connection
        ' holding the transaction; the Finally block closes it.
        objData.AutoCloseConnection = False
        objData.BeginTransaction()
        Try
        ' UpdateLayoutHeader catches its own exceptions and then returns -9999, so a failed header
        ' skips every child save, and the error it recorded leads to the rollback below.
        layoutKey = UpdateLayoutHeader(layoutObj)
        If layoutKey > 0 Then
            'Delete current children
            objData.RemoveParameters()
            objData.AddParameter("@LayoutKey", layoutKey)
            ' All billing lines of the layout are deleted before the loop, so the lines in the
            ' request become the full set; a line left out of the request is gone after commit.
            objData.ExecNonQuery("sptLayoutBillingDelete")

            'Update/insert billing
            Dim obj As ASObject
            ' Each line is saved separately; a failure in one is caught inside UpdateLayoutBilling
            ' and recorded, the loop carries on, and the recorded error later rolls the whole
            ' transaction back.
            For Each obj In billingItems
                UpdateLayoutBilling(obj, layoutKey)
            Next

            'Update/insert estimate report
            reportKey = UpdateLayoutReport(estReportObj, layoutKey)
            ' reportKey is reused for the invoice report below, so the estimate report's key is
            ' kept only in response.
            If reportKey > 0 Then
                response("estimateReportKey") = reportKey

                'Clear out existing sections/items (delete was a problem because of expression binding)
                objData.RemoveParameters()
                objData.AddParameter("@LayoutReportKey", DBValue(reportKey, 0))
                ' Sections are cleared for this report key and the sent sections are inserted
                ' afresh; items follow the same pattern after them.
                objData.ExecNonQuery("sptLayoutSectionDeleteReportSections")
                For Each obj In estSecObjs
                    UpdateLayoutSection(obj, reportKey)
                Next
                objData.RemoveParameters()
                objData.AddParameter("@LayoutReportKey", DBValue(reportKey, 0))
                objData.ExecNonQuery("sptLayoutItemsDeleteReportItems")
                For Each obj In estItemObjs
                    UpdateLayoutItems(obj, reportKey)
                Next
            End If

            'Update/insert invoice report
            reportKey = UpdateLayoutReport(invReportObj, layoutKey)
            ' The invoice report follows the same clear-and-insert steps, using the key returned
            ' for the invoice report.
            If reportKey > 0 Then
                response("invoiceReportKey") = reportKey

                'Clear out existing sections/items (delete was a problem because of expression binding)
                objData.RemoveParameters()
                objData.AddParameter("@LayoutReportKey", DBValue(reportKey, 0))
                objData.ExecNonQuery("sptLayoutSectionDeleteReportSections")
                For Each obj In invSecObjs
                    UpdateLayoutSection(obj, reportKey)
                Next
                objData.RemoveParameters()
                objData.AddParameter("@LayoutReportKey", DBValue(reportKey, 0))
                objData.ExecNonQuery("sptLayoutItemsDeleteReportItems")
                For Each obj In invItemObjs
                    UpdateLayoutItems(obj, reportKey)
                Next
            End If

        End If
        ' The helpers record failures with appendError instead of throwing, so commit or rollback
        ' rests on whether response holds an errors entry; any recorded error undoes every
        ' statement above.
        If response.ContainsKey("errors") Then
            objData.RollbackTransaction()
        Else
            objData.CommitTransaction()
        End If
        Catch
            ' Exceptions that escape, such as a failed delete procedure or an undecodable
            ' watermark or item image, roll back and are rethrown once the Finally block has
            ' closed the connection.
            objData.RollbackTransaction()
            Throw
        Finally
            objData.CloseConnection()
        End Try

        ' key is written whether the transaction was committed or rolled back.
        response("key") = layoutKey
        Return setResponse()

    End Function

    ''' <summary>
    ''' Inserts or updates one billing line of a layout through sptLayoutBillingUpdate. An exception
    ''' is caught and passed to appendError together with the line's Entity and EntityKey, so the
    ''' failing line can be named and the caller's loop continues.
    ''' </summary>
    Private Sub UpdateLayoutBilling(ByVal line As ASObject, ByVal layoutKey As Long)
        Try
            objData.RemoveParameters()
            objData.AddParameter("@LayoutKey", layoutKey)
            objData.AddParameter("@Entity", OverrideBlank(line.Item("Entity")))
            objData.AddParameter("@EntityKey", OverrideBlank(line.Item("EntityKey"), 0))
            objData.AddParameter("@ParentEntity", OverrideBlank(line.Item("ParentEntity")))
            objData.AddParameter("@ParentEntityKey", OverrideBlank(line.Item("ParentEntityKey"), 0))
            objData.AddParameter("@DisplayOption", OverrideBlank(line.Item("DisplayOption"), 0))
            objData.AddParameter("@DisplayOrder", OverrideBlank(line.Item("DisplayOrder"), 0))
            objData.AddParameter("@LayoutOrder", OverrideBlank(line.Item("LayoutOrder"), 0))
            objData.AddParameter("@LayoutLevel", OverrideBlank(line.Item("LayoutLevel"), 0))
            objData.ExecNonQuery("sptLayoutBillingUpdate")

        Catch ex As Exception
            Me.appendError(ex.Message, OverrideBlank(line.Item("Entity")), OverrideBlank(line.Item("EntityKey"), 0))
        End Try
    End Sub

    ''' <summary>
    ''' Saves the layout header and its billing lines one by one; unlike updateData, no transaction
    ''' is opened, existing lines are not deleted first, and report designs are left alone.
    ''' </summary>
    Public Function UpdateLayout(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim layoutObj As ASObject = CType(parms.Item("layout"), ASObject)
        Dim billingItems As Array = CType(parms.Item("lines"), Array)

        Dim layoutKey As Long = UpdateLayoutHeader(layoutObj)
        If layoutKey > 0 Then
            'Update/insert billing
            For Each obj As ASObject In billingItems
                UpdateLayoutBilling(obj, layoutKey)
            Next
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Saves the layout header through sptLayoutUpdate and returns the procedure's return value as
    ''' the layout key, or -9999 when an exception was caught and recorded. Entity is billing in
    ''' every call; Active falls back to 1 and EstLineFormat to 2 through OverrideBlank's second
    ''' argument.
    ''' </summary>
    Protected Function UpdateLayoutHeader(ByVal layout As ASObject) As Long
        Dim layoutKey As Long = -9999
        Try
            objData.RemoveParameters()
            ' LayoutKey goes through DBValue with 0 as its second argument; addLayout creates new
            ' layouts by passing 0 for this parameter.
            objData.AddParameter("@LayoutKey", DBValue(layout.Item("LayoutKey"), 0))
            objData.AddParameter("@CompanyKey", companyKey)
            objData.AddParameter("@LayoutName", DBValue(layout.Item("LayoutName")))
            objData.AddParameter("@Entity", "billing")
            objData.AddParameter("@Active", OverrideBlank(layout.Item("Active"), 1))
            objData.AddParameter("@TaskDetailOption", OverrideBlank(layout.Item("TaskDetailOption"), 0))
            objData.AddParameter("@TaskShowTransactions", OverrideBlank(layout.Item("TaskShowTransactions"), 0))
            objData.AddParameter("@EstLineFormat", OverrideBlank(layout.Item("EstLineFormat"), 2))

            objData.ExecNonQuery("sptLayoutUpdate")
            layoutKey = objData.ReturnValue

        Catch ex As Exception
            Me.appendError(ex.Message)
        End Try

        Return layoutKey

    End Function

    ''' <summary>
    ''' Saves one report design for a layout (page, margins, watermark and default font) and returns
    ''' the procedure's key, or -9999 when report is Nothing, its Entity is blank, or a caught
    ''' exception occurred; updateData skips sections and items unless the key is positive.
    ''' </summary>
    Protected Function UpdateLayoutReport(ByVal report As ASObject, ByVal layoutKey As Long) As Long
        Dim reportKey As Long = -9999
        Dim ImageData As String = If(report Is Nothing, "", OverrideBlank(report.Item("Watermark"), ""))
        ' Everything up to and including the last comma of Watermark is dropped before Base64
        ' decoding, so a value shaped header,payload decodes payload and a value without a comma
        ' is decoded whole. This runs before the Try, so a value that is not valid Base64 raises
        ' out of this method rather than being recorded.
        Dim imageBytes As Byte() = System.Convert.FromBase64String(ImageData.Substring(ImageData.LastIndexOf(",") + 1))
        Try

            If Not report Is Nothing Then
                If OverrideBlank(report.Item("Entity")) <> "" Then
                    objData.RemoveParameters()
                    objData.AddParameter("@LayoutReportKey", DBValue(report.Item("LayoutReportKey"), 0))
                    objData.AddParameter("@LayoutKey", DBValue(layoutKey))
                    objData.AddParameter("@Entity", DBValue(report.Item("Entity")))
                    objData.AddParameter("@PaperType", DBValue(report.Item("PaperType")))
                    objData.AddParameter("@PaperWidth", DBValue(report.Item("PaperWidth")))
                    objData.AddParameter("@PaperHeight", DBValue(report.Item("PaperHeight")))
                    objData.AddParameter("@PaperOrientation", DBValue(report.Item("PaperOrientation")))
                    objData.AddParameter("@MarginTop", DBValue(report.Item("MarginTop")))
                    objData.AddParameter("@MarginBottom", DBValue(report.Item("MarginBottom")))
                    objData.AddParameter("@MarginLeft", DBValue(report.Item("MarginLeft")))
                    objData.AddParameter("@MarginRight", DBValue(report.Item("MarginRight")))
                    ' The decoded watermark bytes are sent as an Image typed parameter rather than
                    ' through DBValue.
                    objData.AddParameter("@Watermark", SqlDbType.Image, imageBytes)

                    objData.AddParameter("@WatermarkSizeMode", DBValue(report.Item("WatermarkSizeMode")))
                    objData.AddParameter("@WatermarkAlignment", DBValue(report.Item("WatermarkAlignment")))
                    objData.AddParameter("@FontFamily", DBValue(report.Item("FontFamily")))
                    objData.AddParameter("@FontSize", DBValue(report.Item("FontSize")))

                    objData.ExecNonQuery("sptLayoutReportUpdate")
                    reportKey = objData.ReturnValue
                End If
            End If

        Catch ex As Exception
            Me.appendError(ex.Message)
        End Try

        Return reportKey

    End Function

    ''' <summary>
    ''' Inserts one section of a report design through sptLayoutSectionUpdate, linked to its report
    ''' by reportKey and to its parent by ParentID. Flags such as the four borders, Shadow, CanGrow,
    ''' CanShrink, PrintAtBottom and KeepTogether go through DBBoolValue, other values through
    ''' DBValue; exceptions are recorded with appendError.
    ''' </summary>
    Protected Sub UpdateLayoutSection(ByVal section As ASObject, ByVal reportKey As Long)
        Try
            objData.RemoveParameters()
            objData.AddParameter("@LayoutReportKey", DBValue(reportKey))
            objData.AddParameter("@ElementID", DBValue(section.Item("ElementID")))
            objData.AddParameter("@ParentID", DBValue(section.Item("ParentID")))
            objData.AddParameter("@ReportTag", DBValue(section.Item("ReportTag")))
            objData.AddParameter("@Type", DBValue(section.Item("Type")))
            objData.AddParameter("@Name", DBValue(section.Item("Name")))
            objData.AddParameter("@BackColor", DBValue(section.Item("BackColor")))
            objData.AddParameter("@BorderColor", DBValue(section.Item("BorderColor")))
            objData.AddParameter("@BorderStyle", DBValue(section.Item("BorderStyle")))
            objData.AddParameter("@BorderLeft", DBBoolValue(section.Item("BorderLeft")))
            objData.AddParameter("@BorderRight", DBBoolValue(section.Item("BorderRight")))
            objData.AddParameter("@BorderTop", DBBoolValue(section.Item("BorderTop")))
            objData.AddParameter("@BorderBottom", DBBoolValue(section.Item("BorderBottom")))
            objData.AddParameter("@BorderThickness", DBValue(section.Item("BorderThickness")))
            objData.AddParameter("@Shadow", DBBoolValue(section.Item("Shadow")))
            objData.AddParameter("@X", DBValue(section.Item("X")))
            objData.AddParameter("@Y", DBValue(section.Item("Y")))
            objData.AddParameter("@Height", DBValue(section.Item("Height")))
            objData.AddParameter("@Width", DBValue(section.Item("Width")))
            objData.AddParameter("@CanGrow", DBBoolValue(section.Item("CanGrow")))
            objData.AddParameter("@CanShrink", DBBoolValue(section.Item("CanShrink")))
            objData.AddParameter("@PrintAtBottom", DBBoolValue(section.Item("PrintAtBottom")))
            objData.AddParameter("@KeepTogether", DBBoolValue(section.Item("KeepTogether")))
            objData.ExecNonQuery("sptLayoutSectionUpdate")

        Catch ex As Exception
            Me.appendError(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves one report item with its drawing, text, line, image and data-binding properties
    ''' through sptLayoutItemsUpdate. Boolean properties use DBBoolValue; DecimalPlaces falls back
    ''' to 0 and ShapeType goes through OverrideBlank instead of DBValue.
    ''' </summary>
    Protected Sub UpdateLayoutItems(ByVal item As ASObject, ByVal reportKey As Long)
        Dim ImageData As String = OverrideBlank(item.Item("ImageData"), "")
        ' ImageData is handled like the report watermark: the part after the last comma is Base64
        ' decoded before the Try, so a bad value raises to the caller, which in updateData rolls
        ' the transaction back.
        Dim imageBytes As Byte() = System.Convert.FromBase64String(OverrideBlank(ImageData.Substring(ImageData.LastIndexOf(",") + 1), ""))
        Try
            objData.RemoveParameters()
            objData.AddParameter("@LayoutReportKey", reportKey)
            objData.AddParameter("@ElementID", DBValue(item.Item("ElementID")))
            objData.AddParameter("@ParentID", DBValue(item.Item("ParentID")))
            objData.AddParameter("@ReportTag", DBValue(item.Item("ReportTag")))
            objData.AddParameter("@Type", DBValue(item.Item("Type")))
            objData.AddParameter("@Name", DBValue(item.Item("Name")))
            objData.AddParameter("@BackColor", DBValue(item.Item("BackColor")))
            objData.AddParameter("@BorderColor", DBValue(item.Item("BorderColor")))
            objData.AddParameter("@BorderStyle", DBValue(item.Item("BorderStyle")))
            objData.AddParameter("@BorderLeft", DBBoolValue(item.Item("BorderLeft")))
            objData.AddParameter("@BorderRight", DBBoolValue(item.Item("BorderRight")))
            objData.AddParameter("@BorderTop", DBBoolValue(item.Item("BorderTop")))
            objData.AddParameter("@BorderBottom", DBBoolValue(item.Item("BorderBottom")))
            objData.AddParameter("@BorderThickness", DBValue(item.Item("BorderThickness")))
            objData.AddParameter("@Shadow", DBBoolValue(item.Item("Shadow")))
            objData.AddParameter("@X", DBValue(item.Item("X")))
            objData.AddParameter("@Y", DBValue(item.Item("Y")))
            objData.AddParameter("@Height", DBValue(item.Item("Height")))
            objData.AddParameter("@Width", DBValue(item.Item("Width")))
            objData.AddParameter("@Text", DBValue(item.Item("Text")))
            objData.AddParameter("@ForeColor", DBValue(item.Item("ForeColor")))
            objData.AddParameter("@FontFamily", DBValue(item.Item("FontFamily")))
            objData.AddParameter("@FontSize", DBValue(item.Item("FontSize")))
            objData.AddParameter("@FontItalic", DBBoolValue(item.Item("FontItalic")))
            objData.AddParameter("@FontBold", DBBoolValue(item.Item("FontBold")))
            objData.AddParameter("@FontUnderline", DBBoolValue(item.Item("FontUnderline")))
            objData.AddParameter("@TextAlign", DBValue(item.Item("TextAlign")))
            objData.AddParameter("@LineColor", DBValue(item.Item("LineColor")))
            objData.AddParameter("@LineStyle", DBValue(item.Item("LineStyle")))
            objData.AddParameter("@LineWeight", DBValue(item.Item("LineWeight")))
            objData.AddParameter("@X1", DBValue(item.Item("X1")))
            objData.AddParameter("@Y1", DBValue(item.Item("Y1")))
            objData.AddParameter("@X2", DBValue(item.Item("X2")))
            objData.AddParameter("@Y2", DBValue(item.Item("Y2")))
            objData.AddParameter("@CornerRadius", DBValue(item.Item("CornerRadius")))
            objData.AddParameter("@ShapeType", OverrideBlank(item.Item("ShapeType")))
            objData.AddParameter("@ImageData", SqlDbType.Image, imageBytes)
            objData.AddParameter("@ImageAlignment", DBValue(item.Item("ImageAlignment")))
            objData.AddParameter("@ImageMode", DBValue(item.Item("ImageMode")))
            objData.AddParameter("@DataField", DBValue(item.Item("DataField")))
            objData.AddParameter("@ConfigData", DBValue(item.Item("ConfigData")))
            objData.AddParameter("@WordWrap", DBBoolValue(item.Item("WordWrap")))
            objData.AddParameter("@CanGrow", DBBoolValue(item.Item("CanGrow")))
            objData.AddParameter("@CanShrink", DBBoolValue(item.Item("CanShrink")))

            objData.AddParameter("@DataType", DBValue(item.Item("DataType")))
            objData.AddParameter("@DecimalPlaces", OverrideBlank(item.Item("DecimalPlaces"), 0))
            objData.AddParameter("@ShowCurrencySymbol", DBBoolValue(item.Item("ShowCurrencySymbol")))
            objData.AddParameter("@SuppressZeroRow", DBBoolValue(item.Item("SuppressZeroRow")))
            objData.ExecNonQuery("sptLayoutItemsUpdate")

        Catch ex As Exception
            Me.appendError(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Creates a layout in one of two ways. When either copy key is positive, sptLayoutCopyFrom
    ''' builds it from the given sources and its return value goes back as NewLayoutKey. Otherwise a
    ''' billing layout is created active and seeded with the billing line options returned for
    ''' layout key 0, numbered in row order; NewLayoutKey stays -9999 if the header save raised.
    ''' </summary>
    Public Overridable Function addLayout(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim layoutName As String = OverrideBlank(parms.Item("LayoutName"))
        ' CopyItemOptionsKey is sent only in the copy branch below.
        Dim CopyItemOptionsKey = OverrideBlank(parms.Item("CopyItemOptionsKey"), 0)
        Dim copyEstimateLayoutKey = OverrideBlank(parms.Item("CopyEstimateLayoutKey"), 0)
        Dim copyInvoiceLayoutKey = OverrideBlank(parms.Item("CopyInvoiceLayoutKey"), 0)
        ' Either key alone is enough: estimate key 3 with invoice key 0 still takes the copy
        ' branch.
        If copyEstimateLayoutKey > 0 Or copyInvoiceLayoutKey > 0 Then
            objData.RemoveParameters()
            objData.AddParameter("@LayoutName", layoutName)
            objData.AddParameter("@CopyItemOptionsKey", CopyItemOptionsKey)
            objData.AddParameter("@CopyEstimateLayoutKey", copyEstimateLayoutKey)
            objData.AddParameter("@CopyInvoiceLayoutKey", copyInvoiceLayoutKey)
            objData.ExecNonQuery("sptLayoutCopyFrom")
            data.Add("NewLayoutKey", objData.ReturnValue)
        Else

            Dim layoutKey As Integer = -9999
            Try
                objData.RemoveParameters()
                objData.AddParameter("@LayoutKey", 0)
                objData.AddParameter("@CompanyKey", companyKey)
                objData.AddParameter("@LayoutName", layoutName)
                objData.AddParameter("@Entity", "billing")
                objData.AddParameter("@Active", 1)
                objData.ExecNonQuery("sptLayoutUpdate")
                ' The return value is narrowed to Integer with CInt here, while the other handlers
                ' keep layout keys as Long.
                layoutKey = CInt(objData.ReturnValue)

                objData.RemoveParameters()
                objData.AddParameter("@LayoutKey", 0)
                objData.AddParameter("@CompanyKey", companyKey)
                ' Layout key 0 is requested here, so the options come from the procedure's answer
                ' for no layout rather than from the new layout, and each row is then saved
                ' against the new key.
                dt = objData.ExecuteDataTable("sptLayoutBillingGet")
                Dim index As Integer = 0
                ' LayoutOrder is overwritten with a running index starting at 1, so three rows are
                ' stored with orders 1, 2 and 3 in the order the query returned them.
                For Each row As Data.DataRow In dt.Rows
                    index = index + 1
                    Dim line As ASObject = getASObjectFromDataRow(row)
                    line("LayoutOrder") = index
                    UpdateLayoutBilling(line, layoutKey)
                Next

            Catch ex As Exception
                ' A failure in the header or any line is recorded, and NewLayoutKey is still added
                ' with whatever key was reached.
                Me.appendError(ex.Message)
            End Try
            data.Add("NewLayoutKey", layoutKey)
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Reads its options from the Options object and the current layout from OrigLayout. When
    ''' CopyFromEstimate is true it runs an update on tLayoutReport that sets LayoutReportKey to
    ''' CopyLayoutKey on the estimate row of the current layout; exceptions are recorded with
    ''' appendError.
    ''' </summary>
    Public Overridable Function copyLayout(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim layoutName As String = OverrideBlank(parms.Item("Options")("LayoutNameCopy"))
        Dim copyLayoutKey = OverrideBlank(parms.Item("Options")("CopyLayoutKey"), 0)
        Dim copyItemOptions = OverrideBlank(parms.Item("Options")("CopyItemOptions"), False)
        Dim copyFromEstimate = OverrideBlank(parms.Item("Options")("CopyFromEstimate"), False)
        Dim copyFromInvoice = OverrideBlank(parms.Item("Options")("CopyFromInvoice"), False)
        Dim currentLayout As Long = OverrideBlank(parms.Item("OrigLayout")("LayoutKey"), 0)

        Try
            If copyFromEstimate Then
                objData.RemoveParameters()
                objData.AddParameter("@copyLayoutKey", copyLayoutKey)
                objData.AddParameter("@currentLayout", currentLayout)
                Dim sql As String = "UPDATE tLayoutReport"
                sql &= " SET LayoutReportKey = @copyLayoutKey"
                sql &= " WHERE Entity = 'estimate'"
                sql &= " AND LayoutKey = @currentLayout"
                objData.ExecNonQuery(CommandType.Text, sql, True)
            End If

        Catch ex As Exception
            Me.appendError(ex.Message)
        End Try
        Return setResponse()

    End Function

    ''' <summary>
    ''' Calls sptLayoutDelete and turns negative return values into messages: -1, -2, -3, -5, -6 and
    ''' -7 name the kind of record the layout is linked to, so -3 gives linked to a Campaign, and -4
    ''' has its own message about the default layout. Other negative values add no message.
    ''' </summary>
    Public Function deleteData(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        objData.RemoveParameters()
        objData.AddParameter("@LayoutKey", OverrideBlank(parms.Item("LayoutKey"), 0))
        objData.ExecNonQuery("sptLayoutDelete")
        If objData.ReturnValue < 0 Then
            Dim msg As String = ""
            Select Case objData.ReturnValue
                Case -1
                    msg = "a Project"
                Case -2
                    msg = "a Company"
                Case -3
                    msg = "a Campaign"
                Case -4
                    ' -4 leaves msg empty, so only this message is added and the linked-to text
                    ' below is skipped.
                    Me.appendError("This layout could not be deleted because it is the Default Layout in your company preferences")
                Case -5
                    msg = "an Invoice"
                Case -6
                    msg = "an Opportunity"
                Case -7
                    msg = "an Estimate"
            End Select
            If msg.Length > 0 Then
                Me.appendError("This layout could not be deleted because it is linked to " & msg)
            End If
        End If

        ' errorsExist guards the second delete: billing lines are removed only when no error has
        ' been recorded, so a layout that could not be deleted keeps its lines.
        If Not Me.errorsExist Then
            objData.RemoveParameters()
            objData.AddParameter("@LayoutKey", OverrideBlank(parms.Item("LayoutKey"), 0))
            objData.ExecNonQuery("sptLayoutBillingDelete")
        End If

        Return setResponse()

    End Function

End Class

End Namespace
