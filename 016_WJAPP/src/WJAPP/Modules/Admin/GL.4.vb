' Serves the admin general-ledger settings screen: it stores and removes the signature image for a
' check format, and loads, saves and deletes positive pay flat-file layouts and their fields. Each
' public method follows the same order: initRequest reads the incoming request, a right check
' runs, and an ownership check ties the key to the current companyKey before any change is made.
' All database work goes through the shared db object, so parameters are cleared before each
' statement. Results build up in data, tables go through addTable, and failures go through
' appendError before setResponse sends the reply.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Web
Imports System.Web.UI
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO
Imports WJAPP.Framework
Imports WJAPP
Imports com.TheSilentGroup.Fluorine
Imports Org.InEbank
Imports System.IO

Namespace WJAPP.Modules.Admin
Partial Public Class GL
    Inherits RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation


#Region " Check Format "

    ''' <summary>
    ''' Redraws an image that has been uploaded under report_files into a new bitmap. It saves that
    ''' bitmap in the logo folder as "checkformat" plus the key plus the upload's extension. It then
    ''' records the file name and the image's physical size on the company's tCheckFormat row.
    ''' </summary>
    Public Function makeCheckFormatSignature(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        If Not hasRight("adminsetup_GLSettings") Then Return setResponseAccessDenied()

        Dim filePath As String = parms("path")
        Dim fileName As String = u.OverrideBlank(parms("fileName"))


        Dim pdfFullPath As String
        Dim pdfConvertPath As String

        pdfFullPath = HttpContext.Current.Server.MapPath("~/report_files")

        Dim tempLogoPath As String = u.LogoPath("")

        Dim tempCompanyKey As Long = u.OverrideBlank(parms("checkFormatKey"), 0, "")

        If Not checkFormatIsOwned(tempCompanyKey) Then Return setResponseAccessDenied()

        pdfConvertPath = u.ResolveUnderRoot(pdfFullPath, u.OverrideBlank(filePath))

        ' The resolved folder must be strictly longer than the report_files root once trailing
        ' backslashes are trimmed, so a path that resolves to the root itself is refused. A blank
        ' fileName is also refused with -3 before the disk is touched.
        If pdfConvertPath.TrimEnd("\").Length <= Path.GetFullPath(pdfFullPath).TrimEnd("\").Length OrElse fileName.Length = 0 Then
            appendError("-3", "row")

            Return setResponse()
        End If

        Dim filename_update As String

        ' Only the name part of fileName is kept, so "a\sig.png" becomes "sig.png". The folder
        ' always comes from pdfConvertPath.
        filename_update = u.EndsWith(pdfConvertPath, "\") + New System.IO.FileInfo(fileName).Name

        Try

            If File.Exists(filename_update) Then

                ' A file that is not a readable image makes the Bitmap constructor throw, and the
                ' Catch below reports -2.
                Using img As New Bitmap(filename_update)


                Dim width As Int32 = img.Width
                Dim height As Int32 = img.Height

                'physical dimensions at 96 dpi
                Using bmp As New Bitmap(width, height)

                Dim g As Graphics = Graphics.FromImage(bmp)

                Dim extension As String = New FileInfo(fileName).Extension
                Dim imageFormat As ImageFormat
                ' Width in pixels is divided by the new bitmap's resolution, which gives the
                ' physical size in inches rounded to three places. For example, 600 px at 96 dpi
                ' gives 6.25.
                Dim dpiX As Single = CSng(Math.Round(width / bmp.HorizontalResolution, 3))
                Dim dpiY As Single = CSng(Math.Round(height / bmp.VerticalResolution, 3))

                ' The saved name depends only on the key and the extension. An upload with a
                ' different extension therefore leaves the older file in place, while
                ' removeCheckFormatSignature deletes every extension.
                fileName = "checkformat" + tempCompanyKey.ToString + extension

                ' The extension is matched in lower case. On the -4 early return the Using blocks
                ' still dispose img and bmp.
                Select Case extension.ToLower
                    Case ".jpg", ".jpeg"
                        imageFormat = ImageFormat.Jpeg
                    Case ".bmp"
                        imageFormat = ImageFormat.Bmp
                    Case ".gif"
                        imageFormat = ImageFormat.Gif
                    Case ".tif", ".tiff"
                        imageFormat = ImageFormat.Tiff
                    Case ".png"
                        imageFormat = ImageFormat.Png
                    Case Else
                        appendError("-4", "row")
                        g.Dispose()

                        Return setResponse()
                End Select

                ' Any earlier file with the same name and extension is deleted so that Save writes
                ' a fresh file.
                If File.Exists(u.EndsWith(tempLogoPath, "\") + fileName) Then
                    File.Delete(u.EndsWith(tempLogoPath, "\") + fileName)
                End If

                g.DrawImage(img, 0, 0, bmp.Width + 1, bmp.Height + 1)      'when resizing back to the original dimensions, width would
                ' The format comes from the file's extension, not from how the source file was
                ' really encoded.
                bmp.Save(u.EndsWith(tempLogoPath, "\") + fileName, imageFormat)                               'render as exactly the same width, but some settings would alter something in the pixelated
                'dimension.  adding one to width and height would ensure no alteration and show only white as added space.

                'clean up everything
                g.Dispose()
                img.Dispose()
                bmp.Dispose()

                'load return data
                data.Add("width", dpiX)
                data.Add("height", dpiY)

                ' db carries over the parameters that checkFormatIsOwned added, so they must be
                ' cleared before this update.
                db.RemoveParameters()
                db.AddParameter("@SignatureFile", fileName)
                db.AddParameter("@SignatureWidth", dpiX)
                db.AddParameter("@SignatureHeight", dpiY)
                db.AddParameter("@CheckFormatKey", tempCompanyKey)
                db.AddParameter("@CompanyKey", companyKey)
                ' A signature position that was already set is kept, and a null position becomes
                ' 0. The CompanyKey condition limits the update to the caller's own company.
                db.ExecNonQuery(CommandType.Text, "UPDATE tCheckFormat SET SignatureFile = @SignatureFile, SignatureWidth = @SignatureWidth, " & _
                                                                                    "SignatureHeight = @SignatureHeight, " & _
                                                                                    "SignatureX = ISNULL(SignatureX, 0.0000), SignatureY = ISNULL(SignatureY, 0.0000) " & _
                                                                                    "WHERE CheckFormatKey = @CheckFormatKey AND CompanyKey = @CompanyKey")

                End Using
                End Using
            Else
                'Return error that file is not found
                appendError("-3", "row")

            End If

        Catch ex As Exception
            ' Any failure in loading, saving or the update is reported as -2. The width and height
            ' may already have been added to data at that point.
            appendError("-2", "row")
        End Try

        Return setResponse()

    End Function

    ''' <summary>
    ''' Deletes every file in the logo folder named for this check format, whatever its extension,
    ''' then clears SignatureFile. The stored width, height and position are left unchanged.
    ''' </summary>
    Public Function removeCheckFormatSignature(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response
        If Not hasRight("adminsetup_GLSettings") Then Return setResponseAccessDenied()

        Dim tempLogoPath As String = u.LogoPath("")
        Dim tempCompanyKey As Long = u.OverrideBlank(parms("checkFormatKey"), 0, "")
        Dim directory As New DirectoryInfo(tempLogoPath)
        If Not checkFormatIsOwned(tempCompanyKey) Then Return setResponseAccessDenied()

        'clear the files if the company key has files

        Try

            Dim nameCheck As String = "checkformat" + tempCompanyKey.ToString

            For Each fileToDelete As FileInfo In directory.GetFiles
                ' The test compares the exact name with the prefix plus the file's own extension.
                ' For key 12, "checkformat12.png" matches, but "checkformat123.png" does not,
                ' because it would need to equal "checkformat12.png".
                If fileToDelete.Name = nameCheck + fileToDelete.Extension Then
                    File.Delete(u.EndsWith(tempLogoPath, "\") + nameCheck + fileToDelete.Extension)
                End If
            Next

            db.RemoveParameters()
            db.AddParameter("@CheckFormatKey", tempCompanyKey)
            db.AddParameter("@CompanyKey", companyKey)
            db.ExecNonQuery(CommandType.Text, "UPDATE tCheckFormat SET SignatureFile = NULL WHERE CheckFormatKey = @CheckFormatKey AND CompanyKey = @CompanyKey")

        Catch ex As Exception
            ' If a delete throws, the loop stops and the database update is skipped. Both cases
            ' are reported as -5.
            appendError("-5", "row")
        End Try

        Return setResponse()

    End Function

    ''' <summary>
    ''' Keys of zero or less are refused without a query. Otherwise exactly one tCheckFormat row
    ''' must match the key together with the current companyKey, and a null count is read as 0.
    ''' </summary>
    Private Function checkFormatIsOwned(ByVal checkFormatKey As Long) As Boolean

        If checkFormatKey <= 0 Then Return False

        db.RemoveParameters()
        db.AddParameter("@CheckFormatKey", checkFormatKey)
        db.AddParameter("@CompanyKey", companyKey)

        Return u.OverrideNull(db.ExecScalar(CommandType.Text, "SELECT COUNT(*) FROM tCheckFormat (nolock) WHERE CheckFormatKey = @CheckFormatKey AND CompanyKey = @CompanyKey"), 0) = 1

    End Function


#End Region
#Region " Positive Pay "

    ''' <summary>
    ''' Type 1 is the flat-file type used for every layout call in this region. packageSetup runs
    ''' only when the client has not yet marked itself as loaded.
    ''' </summary>
    Public Function loadPositivePayLayoutList(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_GLSettings", True, False, False, "") Then Return setResponseAccessDenied()

        If Not loaded("loaded") Then packageSetup(data, "", "adminsetup_GLSettings", "", "", "")

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@Type", 1)

        addTable(db.ExecuteDataTable("sptFlatFileGetList"), "list")

        Return setResponse()

    End Function
    ''' <summary>
    ''' A key of 0 skips the ownership check and is passed to sptFlatFileGet unchanged. The
    ''' procedure's first table holds the layout and its second holds the fields.
    ''' </summary>
    Public Function loadPositivePayLayoutEdit(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_GLSettings", True, False, False, "") Then Return setResponseAccessDenied()

        If Not loaded("loaded") Then packageSetup(data, "", "adminsetup_GLSettings", "", "", "")

        Dim flatFileKey As Long = u.OverrideBlank(parms("FlatFileKey"), 0, "")

        If flatFileKey <> 0 AndAlso Not flatFileIsOwned(flatFileKey) Then Return setResponseAccessDenied()

        db.RemoveParameters()
        db.AddParameter("@FlatFileKey", flatFileKey)
        Dim ds As DataSet = db.ExecuteDataSet("sptFlatFileGet")

        addTable(ds.Tables(0), "positivePayLayout")

        ' The same view is filtered three times. ToTable copies the rows that match each filter,
        ' so the detail, header and footer tables are separate copies of record types 1, 2 and 3.
        Dim dv As DataView = ds.Tables(1).DefaultView

        dv.RowFilter = "RecordType = 1"
        addTable(dv.ToTable, "detailFields")

        dv.RowFilter = "RecordType = 2"
        addTable(dv.ToTable, "headerFields")

        dv.RowFilter = "RecordType = 3"
        addTable(dv.ToTable, "footerFields")

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@Type", 1)

        ' dt is a class-level field, not a local. It holds the company's layout list for the
        ' dropdown.
        dt = db.ExecuteDataTable("sptFlatFileGetList")

        Dim positivePayLayouts As New ArrayList(LookupUtils.packageLookupList(dt, "LayoutName", "FlatFileKey"))

        ' Standard layouts are appended after the company's own layouts in the same list.
        For Each objASObject As ASObject In getStandardLayoutList()
            positivePayLayouts.Add(objASObject)
        Next

        data.Add("positivePayLayouts", positivePayLayouts.ToArray())

        Return setResponse()

    End Function

    ''' <summary>
    ''' A key of 0 passes without an ownership check. The procedure's return value is sent back as
    ''' FlatFileKey, and a negative value is also reported as a save error.
    ''' </summary>
    Public Function updatePositivePayLayout(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        If Not hasRight("adminsetup_GLSettings") Then Return setResponseAccessDenied()

        Dim layoutKey As Long = u.OverrideBlank(parms("FlatFileKey"), 0, "")
        If layoutKey <> 0 AndAlso Not flatFileIsOwned(layoutKey) Then Return setResponseAccessDenied()

        db.RemoveParameters()

        db.AddParameter("@FlatFileKey", u.OverrideBlank(parms("FlatFileKey"), 0, ""))
        db.AddParameter("@Type", 1)
        db.AddParameter("@LayoutName", parms("LayoutName"))
        db.AddParameter("@CompanyKey", companyKey)

        db.ExecNonQuery("sptFlatFileUpdate")

        data.Add("FlatFileKey", db.ReturnValue)

        If db.ReturnValue < 0 Then
            Dim retVal As Long = db.ReturnValue
            appendError("There was a problem saving the Layout", "row")
        End If

        Return setResponse()

    End Function

    Public Function updatePositivePayField(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        If Not hasRight("adminsetup_GLSettings") Then Return setResponseAccessDenied()

        ' The same method is passed for both the add and update callbacks. The key map built by
        ' updateDM is returned to the client.
        response("keyMap") = updateDM(parms("lines"), "lines", "FlatFileDetailKey", New DataManager.UpdateMethodCall(AddressOf updatePositivePayDetail), New DataManager.UpdateMethodCall(AddressOf updatePositivePayDetail), New DataManager.DeleteMethodCall(AddressOf deletePositivePayDetail))

        Return setResponse()
    End Function

    ''' <summary>
    ''' The parent layout must belong to the company. If it does not, -1 is returned and the error
    ''' is tied to the detail key so the client can mark the row.
    ''' </summary>
    Private Function updatePositivePayDetail(ByVal item As ASObject) As Long

        If Not flatFileIsOwned(u.OverrideBlank(item("FlatFileKey"), 0, "")) Then
            appendError("There was a problem saving the record", "lines", u.OverrideBlank(item("FlatFileDetailKey"), 0, ""))
            Return -1
        End If

        db.RemoveParameters()

        db.AddParameter("@FlatFileDetailKey", u.OverrideBlank(item("FlatFileDetailKey"), 0, ""))
        db.AddParameter("@FlatFileKey", item("FlatFileKey"))
        db.AddParameter("@StartIndex", u.OverrideBlank(item("StartIndex"), 0, ""))
        db.AddParameter("@EndIndex", u.OverrideBlank(item("EndIndex"), 0, ""))
        db.AddParameter("@FieldCaption", u.OverrideBlank(item("FieldCaption")))
        db.AddParameter("@FieldValue", u.OverrideBlank(item("FieldValue")))
        db.AddParameter("@ValueIsFieldName", u.OverrideBlank(item("ValueIsFieldName"), 0, ""))
        ' A value is stored only when VoidOverride is 1; otherwise null is written and any earlier
        ' value is cleared. IIf evaluates both branches, so DBValue is called either way.
        db.AddParameter("@VoidOverrideValue", IIf(u.OverrideBlank(item("VoidOverride"), 0, "") = 1, u.DBValue(item("VoidOverrideValue")), DBNull.Value))
        ' Alignment and RecordType default to 1, which is the detail record type filtered in
        ' loadPositivePayLayoutEdit. The numeric flags default to 0.
        db.AddParameter("@Alignment", u.OverrideBlank(item("Alignment"), 1, ""))
        db.AddParameter("@Placeholder", u.OverrideBlank(item("Placeholder")))
        db.AddParameter("@RecordType", u.OverrideBlank(item("RecordType"), 1, ""))
        db.AddParameter("@Required", u.OverrideBlank(item("Required"), 0, ""))
        db.AddParameter("@Format", u.OverrideBlank(item("Format"), 0, ""))
        db.AddParameter("@GroupingFunction", u.OverrideBlank(item("GroupingFunction"), 0, ""))

        db.ExecNonQuery("sptFlatFileDetailUpdate")

        Dim retVal As Long = db.ReturnValue
        If retVal < 0 Then
            Dim save As Long = db.ReturnValue
            appendError("There was a problem saving the record", "lines", u.OverrideBlank(item("FlatFileDetailKey"), 0, ""))

        End If

        ' The procedure's return value, either a key or a negative error, goes back to updateDM.
        Return retVal

    End Function

    ''' <summary>
    ''' Ownership is checked through the detail key alone, by searching every field of the company's
    ''' layouts.
    ''' </summary>
    Private Sub deletePositivePayDetail(ByVal item As ASObject)

        If Not flatFileDetailIsOwned(u.OverrideBlank(item("FlatFileDetailKey"), 0, "")) Then
            appendError("-1", "row", item("FlatFileDetailKey"), "adminPositivePayLayout")
            Exit Sub
        End If

        db.RemoveParameters()

        db.AddParameter("@FlatFileDetailKey", item("FlatFileDetailKey"))
        db.ExecNonQuery("sptFlatFileDetailDelete")

        If db.ReturnValue < 0 Then
            appendError(db.ReturnValue.ToString, "row", item("FlatFileDetailKey"), "adminPositivePayLayout")
        End If

    End Sub

    Public Function deletePositivePayLayout(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        If Not hasRight("adminsetup_GLSettings") Then Return setResponseAccessDenied()

        ' A missing or blank key becomes 0, which fails the ownership check and returns access
        ' denied.
        If Not flatFileIsOwned(u.OverrideBlank(parms("FlatFileKey"), 0, "")) Then Return setResponseAccessDenied()

        Try
            db.RemoveParameters()
            db.AddParameter("@FlatFileKey", u.OverrideBlank(parms("FlatFileKey"), 0, ""))
            db.ExecNonQuery("sptFlatFileDelete")

        Catch ex As Exception
            ' The exception message itself is sent to the client as the error text.
            appendError(ex.Message, "row")
        End Try

        Return setResponse()

    End Function

    ''' <summary>
    ''' Ownership is decided by scanning the company's layout list for the key, which takes one list
    ''' query per call.
    ''' </summary>
    Private Function flatFileIsOwned(ByVal flatFileKey As Long) As Boolean

        If flatFileKey <= 0 Then Return False

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@Type", 1)

        For Each row As DataRow In db.ExecuteDataTable("sptFlatFileGetList").Rows
            If u.OverrideNull(row("FlatFileKey"), 0) = flatFileKey Then Return True
        Next

        Return False

    End Function

    ''' <summary>
    ''' Runs the layout list and then sptFlatFileGet for each layout until a field matches. With
    ''' five layouts and no match, that is six queries.
    ''' </summary>
    Private Function flatFileDetailIsOwned(ByVal flatFileDetailKey As Long) As Boolean

        If flatFileDetailKey <= 0 Then Return False

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@Type", 1)

        Dim layouts As DataTable = db.ExecuteDataTable("sptFlatFileGetList")

        For Each layout As DataRow In layouts.Rows
            ' The list parameters are cleared so that each get call receives only the layout key.
            db.RemoveParameters()
            db.AddParameter("@FlatFileKey", layout("FlatFileKey"))
            For Each row As DataRow In db.ExecuteDataSet("sptFlatFileGet").Tables(1).Rows
                If u.OverrideNull(row("FlatFileDetailKey"), 0) = flatFileDetailKey Then Return True
            Next
        Next

        Return False

    End Function

#End Region

End Class
End Namespace
