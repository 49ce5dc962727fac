' Edits one project-review approval item on a form page. The first request loads the item, keyed
' by the ApprovalItemKey query value, through sptApprovalItemGet. A Save postback reads the posted
' form, validates it and writes it through sptApprovalItemUpdate. The protected fields carry the
' item between these steps and feed the page markup, including the two alignment drop-downs. The
' stored Position is a two-digit number, horizontal digit first and vertical digit second: GetItem
' splits it into the two alignment fields and ReadItem rebuilds it from them.
Namespace ProjectReview
Public Class edit_item
    Inherits GALTEVIO.Framework.Page

    Protected mlApprovalItemKey As Long

    Protected msItemName As String

    Protected msItemDescription As String

    Protected msURL As String

    Protected msURLName As String

    ''' <summary>
    ''' File type code 1 to 4, with names given by FileType; 2 is used when neither the item nor the
    ''' form supplies one.
    ''' </summary>
    Protected miFileType As Integer = 2

    Protected miVisible As Integer = 1

    Protected mlFileHeight As Integer

    Protected mlFileWidth As Integer

    Protected mlWindowHeight As Integer
    Protected mlWindowWidth As Integer

    ''' <summary>
    ''' Only this initial value gives white; a loaded row with a null background sets an empty
    ''' string instead.
    ''' </summary>
    Protected msWindowBackground As String = "#FFFFFF"

    ''' <summary>
    ''' Default 12 decodes to alignment 1 (Center) and vertical alignment 2 (Middle), which matches
    ''' the two alignment defaults below.
    ''' </summary>
    Protected mlPosition As Integer = 12

    Protected mlAlignment As Integer = 1

    Protected mlVAlignment As Integer = 2
    Protected msFileName As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim sCommand As String

        DualModeQS = True

        'Key fields
        mlApprovalItemKey = u.OverrideBlank(QS("ApprovalItemKey", False), 0L, "")
        ' ReadItem later takes the key from the posted form under this same field name.
        AddField("ApprovalItemKey", mlApprovalItemKey)

        InitPage("", "")
        ' The database is read only on the first request; on a postback the pressed command button
        ' decides the action, and the values come from the form instead.
        If Not IsPostBack Then
            GetItem()
        Else
            GetButton("Save", "CommandButton")
            sCommand = msCommandButton
            Select Case sCommand
                Case "Save"
                    Update()
                    ' ValidateItem inside Update may record errors, and the button state and the
                    ' refresh of the opening window happen only when none were recorded.
                    If u.ErrorCount = 0 Then
                        ctlFormButtons.Updated()
                        AddScript("RefreshItem", "window.opener.Submit('RefreshItem');")
                    End If
            End Select
        End If
        ' The Save button is added on every request, after any save has run.
        With ctlFormButtons
            .AddButton(" Save ")
        End With
        AddSecondButton()

        'Hidden fields
        AddField("FileType", miFileType)
        AddField("FileName", msFileName)
    End Sub

    ''' <summary>
    ''' When no row comes back, every field keeps its declared default. When a row is found, null
    ''' columns fall back to the defaults given here, and URLName falls back to the URL.
    ''' </summary>
    Private Sub GetItem()

        d.RemoveParameters(False)
        d.AddParameter("@ApprovalItemKey", SqlDbType.Int, mlApprovalItemKey)
        Dim dr As DataRow = d.ExecuteDataRow("sptApprovalItemGet")
        If dr IsNot Nothing Then
            msItemName = u.OverrideNull(dr.Item("ItemName"))
            msItemDescription = u.OverrideNull(dr.Item("Description"))
            msURL = u.OverrideNull(dr.Item("URL"))
            msURLName = u.OverrideNull(dr.Item("URLName"), msURL)
            miFileType = u.OverrideNull(dr.Item("FileType"), 2L)
            miVisible = u.OverrideNull(dr.Item("Visible"), 1L)
            mlFileHeight = u.OverrideNull(dr.Item("FileHeight"), 0L)
            mlFileWidth = u.OverrideNull(dr.Item("FileWidth"), 0L)
            mlWindowHeight = u.OverrideNull(dr.Item("WindowHeight"), 0L)
            mlWindowWidth = u.OverrideNull(dr.Item("WindowWidth"), 0L)
            msWindowBackground = u.OverrideNull(dr.Item("WindowBackground"), "")
            mlPosition = u.OverrideNull(dr.Item("Position"), 0L)
            ' Position splits into its digits: 23 gives alignment 2 and vertical alignment 3, and
            ' a null Position read as 0 gives 1 and 2.
            mlAlignment = PositionToAlign(mlPosition)
            mlVAlignment = PositionToVAlign(mlPosition)
            msFileName = u.OverrideNull(dr.Item("FileName"), "")
        End If

    End Sub

    ''' <summary>
    ''' Fills the same fields as GetItem, but from the posted form, so that ValidateItem and Update
    ''' work on the user's values; a blank display text takes the URL.
    ''' </summary>
    Private Sub ReadItem()

        mlApprovalItemKey = u.OverrideBlank(Request.Form("ApprovalItemKey"), 0L, "")
        msItemName = u.OverrideBlank(Request.Form("ItemName"))
        msItemDescription = u.OverrideBlank(Request.Form("ItemDescription"))
        msURL = u.OverrideBlank(Request.Form("ItemURL"))
        msURLName = u.OverrideBlank(Request.Form("ItemDisplayText"), msURL)
        miFileType = u.OverrideBlank(Request.Form("FileType"), 2L, "")
        miVisible = u.OverrideBlank(Request.Form("Visible"), 1L, "")
        mlFileHeight = u.OverrideBlank(Request.Form("FileHeight"), 0L, "")
        mlFileWidth = u.OverrideBlank(Request.Form("FileWidth"), 0L, "")
        mlWindowHeight = u.OverrideBlank(Request.Form("WindowHeight"), 0L, "")
        mlWindowWidth = u.OverrideBlank(Request.Form("WindowWidth"), 0L, "")

        msWindowBackground = u.OverrideBlank(Request.Form("WindowBackground"), "")
        mlAlignment = u.OverrideBlank(Request.Form("Alignment"), 1L, "")
        mlVAlignment = u.OverrideBlank(Request.Form("VAlignment"), 2L, "")
        ' Position is rebuilt from the two posted alignments; Alignment 3 with VAlignment 1 gives
        ' 31.
        mlPosition = AlignToPosition(mlAlignment, mlVAlignment)
        msFileName = u.OverrideBlank(Request.Form("FileName"))

    End Sub

    ''' <summary>
    ''' Type 1 needs a URL, and type 4 needs the window to be at least as large as the file in each
    ''' dimension. Types 2 and 3 add no checks, because an empty Case does nothing and does not fall
    ''' through. The function returns False whenever ErrorCount is above zero.
    ''' </summary>
    Private Function ValidateItem() As Boolean
        If u.OverrideBlank(msItemName).Length = 0 Then
            u.ErrorAdd("An Item Title is required")
        End If
        Select Case miFileType
            Case 1
                If msURL.Length = 0 Then
                    u.ErrorAdd("A web site address is required")
                End If
            Case 2
            Case 3
            Case 4
                ' Only a smaller window is rejected, so equal sizes pass: a WindowHeight of 400
                ' with a FileHeight of 400 passes, and 399 fails.
                If mlWindowHeight < mlFileHeight Then
                    u.ErrorAdd("Window Height must be greater than Height")
                End If
                If mlWindowWidth < mlFileWidth Then
                    u.ErrorAdd("Window Width must be greater than Width")
                End If
        End Select
        If u.ErrorCount > 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' ReadItem must run first because both validation and the parameters use the posted values,
    ''' and nothing is written when validation fails.
    ''' </summary>
    Private Sub Update()

        ReadItem()
        If ValidateItem() Then

            d.RemoveParameters(False)
            d.AddParameter("@ApprovalItemKey", SqlDbType.Int, 16, u.DBValue(mlApprovalItemKey), 0, 0)
            d.AddParameter("@ItemName", SqlDbType.VarChar, 200, u.DBValue(msItemName), 0, 0)
            d.AddParameter("@Description", SqlDbType.VarChar, 6000, u.DBValue(msItemDescription), 0, 0)
            d.AddParameter("@URL", SqlDbType.VarChar, 1000, u.DBValue(msURL), 0, 0)
            d.AddParameter("@URLName", SqlDbType.VarChar, 300, u.DBValue(msURLName), 0, 0)
            d.AddParameter("@Visible", SqlDbType.TinyInt, 16, u.DBValue(miVisible), 0, 0)
            d.AddParameter("@FileHeight", SqlDbType.Int, 16, u.DBValue(mlFileHeight), 0, 0)
            d.AddParameter("@FileWidth", SqlDbType.Int, 16, u.DBValue(mlFileWidth), 0, 0)
            d.AddParameter("@WindowHeight", SqlDbType.Int, 16, u.DBValue(mlWindowHeight), 0, 0)
            d.AddParameter("@WindowWidth", SqlDbType.Int, 16, u.DBValue(mlWindowWidth), 0, 0)
            d.AddParameter("@WindowBackground", SqlDbType.VarChar, 50, u.DBValue(msWindowBackground), 0, 0)
            ' Only the combined Position is stored; the separate alignments are not sent.
            d.AddParameter("@Position", SqlDbType.Int, 16, u.DBValue(mlPosition), 0, 0)

            d.ExecNonQuery("sptApprovalItemUpdate")
        End If

    End Sub

    ''' <summary>
    ''' Each part outside 1 to 3 falls back to 1 or 2 before the digits are joined, so alignment 5
    ''' with vertical 3 gives 13. The result is therefore always one of the nine values from 11 to
    ''' 33.
    ''' </summary>
    Public Function AlignToPosition(ByVal lAlignment As Integer, ByVal lVAlignment As Integer) As Integer
        Dim sPos As String
        If lAlignment < 1 Or lAlignment > 3 Then
            lAlignment = 1
        End If
        If lVAlignment < 1 Or lVAlignment > 3 Then
            lVAlignment = 2
        End If
        sPos = lAlignment.ToString + lVAlignment.ToString
        Try
            Return CType(sPos, Integer)
        Catch ex As Exception
            Return 12
        End Try
    End Function

    ''' <summary>
    ''' Takes the first character of the number. A non-digit first character, such as the minus sign
    ''' of a negative value, gives 1, and so does a digit outside 1 to 3; for 0, the digit 0 is out
    ''' of range and also gives 1.
    ''' </summary>
    Public Function PositionToAlign(ByVal lPosition As Integer) As Integer
        Dim sAlign As String = lPosition.ToString
        Try
            sAlign = sAlign.Substring(0, 1)
            PositionToAlign = CType(sAlign, Integer)
        Catch ex As Exception
            PositionToAlign = 1
        End Try
        If PositionToAlign < 1 Or PositionToAlign > 3 Then
            PositionToAlign = 1
        End If
    End Function

    ''' <summary>
    ''' Takes the second character. A one-digit value such as 0 or 7 has none, so Substring throws
    ''' and the result is 2, as it is for a second digit outside 1 to 3. Digits after the second are
    ''' ignored, so 123 gives 2.
    ''' </summary>
    Public Function PositionToVAlign(ByVal lPosition As Integer) As Integer
        Dim sVAlign As String = lPosition.ToString
        Try
            sVAlign = sVAlign.Substring(1, 1)
            PositionToVAlign = CType(sVAlign, Integer)
        Catch ex As Exception
            PositionToVAlign = 2
        End Try
        If PositionToVAlign < 1 Or PositionToVAlign > 3 Then
            PositionToVAlign = 2
        End If
    End Function

    ''' <summary>
    ''' Codes other than 1 to 4 give an empty string.
    ''' </summary>
    Protected Function FileType(ByVal iFileType As Integer) As String

        Dim sRetVal As String = ""

        Select Case iFileType
            Case 1 : sRetVal = "URL"
            Case 2 : sRetVal = "Downloadable File"
            Case 3 : sRetVal = "Image"
            Case 4 : sRetVal = "Flash"
        End Select

        Return sRetVal
    End Function

    ''' <summary>
    ''' The option values are the alignment codes, so 1 is Center, 2 Left and 3 Right; mlAlignment
    ''' picks the selected option.
    ''' </summary>
    Protected Function AlignDD() As String
        Dim s As String = "<option value='1'>Center</option>" & _
                          "<option value='2'>Left</option>" & _
                          "<option value='3'>Right</option>"
        Return u.DDSetSelected(s, mlAlignment)
    End Function

    ''' <summary>
    ''' The vertical codes run 1 Bottom, 2 Middle, 3 Top; mlVAlignment picks the selected option.
    ''' </summary>
    Protected Function VAlignDD() As String
        Dim s As String = "<option value='1'>Bottom</option>" & _
                          "<option value='2'>Middle</option>" & _
                          "<option value='3'>Top</option>"
        Return u.DDSetSelected(s, mlVAlignment)
    End Function

End Class
End Namespace
