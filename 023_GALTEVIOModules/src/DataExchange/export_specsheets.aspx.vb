' Builds an XML document for one field set, made of its name and the rows from
' spCF_tFieldSetGetForExport. It saves the document under report_files in a folder named for the
' user and the current time, then streams the file back as an attachment. The FieldSetKey query
' value drives everything. A key of 0 or a blank key, a field set that isn't found, or an empty
' result renders the page with no export.
Imports System.IO
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.HttpResponse
Imports Microsoft.VisualBasic.FileIO
Namespace DataExchange
Public Class export_specsheets
  Inherits GALTEVIO.Framework.Page

#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  'The following placeholder declaration is required by the Web Form Designer.
  Private designerPlaceholderDeclaration As System.Object

#End Region

  Private mlFieldSetKey As Long
#Region " dim "
  Private mxExportDoc As New System.Xml.XmlDocument
  Private mxExport As System.Xml.XmlElement
#End Region

  Private msFieldSetName As String
  Private msFolder As String
  Private msFileName As String

#Region " Page "
  Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub


  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    InitPage("", "")
    ' A blank key becomes 0, which skips all of the work below.
    mlFieldSetKey = u.OverrideBlank(QS("FieldSetKey", False), 0, "")

    If mlFieldSetKey > 0 Then

      ' d is reused for both stored-procedure calls, so its parameters are cleared before each
      ' one.
      d.RemoveParameters(False)
      d.AddParameter("@FieldSetKey", mlFieldSetKey, 0, 0)
      row = d.ExecuteDataRow("spCF_tFieldSetGet")
      If d.Populated Then

        msFieldSetName = u.OverrideNull(row("FieldSetName"))
        msFieldSetName = u.Replace(msFieldSetName, "&", "and")

        d.RemoveParameters(False)
        d.AddParameter("@FieldSetKey", mlFieldSetKey, 0, 0)
        Dim ds As DataSet = d.ExecuteDataset("spCF_tFieldSetGetForExport")
        If d.Populated Then

          mxExportDoc.LoadXml("<FieldSet FieldSetName=""" & System.Security.SecurityElement.Escape(msFieldSetName) & """></FieldSet>")

          mxExport = mxExportDoc.DocumentElement
          ' These names become the element names in ds.GetXml output: the root is FieldDefs and
          ' there is one FieldDef per row.
          ds.DataSetName = "FieldDefs"
          ds.Tables(0).TableName = "FieldDef"
          u.XMLAppendChildXML(mxExportDoc, mxExport, "Data", ds.GetXml, True)

          'Save the doc
          msFolder = u.EndsWith(Server.MapPath("../report_files"), "\")
          ' The user key is joined to the unpadded month, day, year, hour, minute and second,
          ' which gives a folder for each user and second.
          msFolder += u.EndsWith(CStr(s.UserKey) & "_" & Now.Month & Now.Day & Now.Year & Now.Hour & Now.Minute & Now.Second, "\")
          msFileName = "SpecSheet_" & mlFieldSetKey & ".xml"


          ' Nothing is written or sent unless this folder check succeeds.
          If u.FolderExists(msFolder, True) Then
            Dim force As New System.IO.StreamWriter(u.EndsWith(msFolder, "\") & msFileName)
            force.WriteLine(mxExportDoc.OuterXml)
            force.Close()
            force = Nothing

            'download the file
            Dim fi As New IO.FileInfo(u.EndsWith(msFolder, "\") & msFileName)
            If fi.Exists Then
              Dim bt As IO.FileStream = New IO.FileStream(fi.FullName, IO.FileMode.Open, IO.FileAccess.Read)
              Try
              ' Chunk size comes from the DownloadChunkSize app setting and falls back to 1024000
              ' bytes when that setting is blank.
              Dim lngChunkSize As Long = u.OverrideBlank(u.GetAppSetting("DownloadChunkSize"), 1024000, "")
              Dim lngPosition As Long
              Dim lngSize As Long = bt.Length
              Dim rdr As New BinaryReader(bt)

              Response.ClearContent()
              Response.Buffer = True
              Response.ContentType = "application/octet-stream"
              Response.AddHeader("Content-Length", fi.Length)
              Response.AddHeader("Content-Disposition", "attachment; filename=""" & msFileName & """")

              lngPosition = 0
              Do While lngPosition < lngSize
                ' The last chunk is cut down to the bytes that remain. With 1024000-byte chunks, a
                ' 2500000-byte file is sent as 1024000, 1024000 and then 452000 bytes.
                If lngSize < lngPosition + lngChunkSize Then lngChunkSize = lngSize - lngPosition
                Response.BinaryWrite(rdr.ReadBytes(CInt(lngChunkSize)))
                Response.Flush()
                lngPosition = lngPosition + lngChunkSize
              Loop

              bt.Close()
              ' Clearing bt here means the Finally closes the stream only when an exception
              ' skipped this line.
              bt = Nothing
              Finally
                If bt IsNot Nothing Then bt.Close()
              End Try

              ' Ending the response keeps page markup from being added after the file bytes.
              Response.End()

            Else
              Response.Write("An error occurred while downloading the export file")
              Response.End()
            End If
          End If

        End If
      End If
    End If

  End Sub

#End Region


End Class
End Namespace
