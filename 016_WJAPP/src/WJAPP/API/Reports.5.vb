' Builds a profit-and-loss report as an ASObject of row objects keyed by display order. The method
' turns comma-separated entity keys and date lists into request parameters, chooses a
' FinancialCorporatePL data method from the display mode, and then fetches the account list
' followed by one or more "Transactions" tables. Each transactions table becomes a Double column
' on the account table. Its label comes from the column list, and amounts are matched to accounts
' by GLAccountKey. Rows can then be dropped when all their amounts are zero, and each surviving
' row is emitted with its columns in display-index order.
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.Dynamics
Imports GALTEVIO.Integration
Imports GALTEVIO.Security
Imports GALTEVIO.Business
Imports System.Math
Imports System.Web.Script.Serialization
Imports System.Data.SqlClient
Imports com.TheSilentGroup

Imports WJAPP.API.ReportsUtil
Imports WJAPP.API.ReportsData
Imports WJAPP.WJAPI.Functions

Namespace WJAPP.API
Partial Public Class Reports
    Inherits APIBase

    ''' <summary>
    ''' GLCompanyKeys is passed ByRef, so the caller's variable receives the pipe-delimited form
    ''' built below. Date strings left blank fall back to today's date as formatted by getSQLDate.
    ''' </summary>
    Public Function GetProfitAndLoss(ByVal StartDate As String, ByVal EndDate As String, ByVal GLCompanyString As String, ByRef GLCompanyKeys As String, ByVal OfficeString As String, ByVal OfficeKeys As String, ByVal ClassString As String, ByVal ClassKeys As String, ByVal DepartmentString As String, ByVal DepartmentKeys As String, ByVal DisplayMode As String, ByVal OneColumnPer As String, ByVal CashBasis As String, ByVal CashBasisLegacy As String, ByVal HideZeroAccts As String, ByVal HideSubAccts As String, ByVal StartDateList As String, ByVal EndDateList As String, ByVal BudgetMonth As String, ByVal BudgetYear As String, ByVal GLBudgetKey As String) As Fluorine.ASObject
        Dim retVal As Fluorine.ASObject
        Dim ReportRequest As RemoteObjectRequest
        Dim oReport As Fluorine.ASObject
        Dim methodToCall As String
        Dim tblGLAccounts As Data.DataTable
        Dim debugString As String
        Dim debugStringLine As String
        Dim OneColumnPerList As Array
        ' Maps 1-based positions to column names. Positions 1 and 2 are the account columns, and
        ' each added amount column takes the next number, which sets the output column order.
        Dim hashDisplayIndex As Hashtable
        Dim CashBasisValue As Integer
        Dim CashBasisLegacyValue As Integer
        Dim HideZeroAccountsValue As Boolean
        Dim HideSubAccountsValue As Boolean
        Dim startDateArray As Array
        Dim endDateArray As Array
        Dim TransactionOrder As ArrayList
        Dim TransactionColumns() As String
        Dim objTemp As Fluorine.ASObject

        Dim objReport As Object
        Dim intCount As Integer

        'init the data
        retVal = New Fluorine.ASObject
        objReport = Nothing
        ReportRequest = New RemoteObjectRequest(companyKey, userKey)
        oReport = Nothing
        methodToCall = "getData"
        OneColumnPerList = Nothing
        hashDisplayIndex = New Hashtable
        debugString = ""
        ' These values go straight into request parameters. For the accrual flag,
        ' Abs(CashBasisValue - 1) turns 1 into 0 and 0 into 1.
        CashBasisValue = ValidBoolean(CashBasis)
        CashBasisLegacyValue = ValidBoolean(CashBasisLegacy)
        HideZeroAccountsValue = ValidBoolean(HideZeroAccts)
        HideSubAccountsValue = ValidBoolean(HideSubAccts)
        startDateArray = Nothing
        endDateArray = Nothing
        TransactionOrder = New ArrayList
        TransactionColumns = {}


        'Format the entity data into Pipe Delimited 
        GLCompanyKeys = GLCompanyKeys.Replace(",", "|")
        SetGLCompanyKeys(GLCompanyString, GLCompanyKeys)
        OfficeKeys = OfficeKeys.Replace(",", "|")
        SetOfficeKeys(OfficeString, OfficeKeys)
        ClassKeys = ClassKeys.Replace(",", "|")
        SetClassKeys(ClassString, ClassKeys)
        DepartmentKeys = DepartmentKeys.Replace(",", "|")
        SetDepartmentKeys(DepartmentString, DepartmentKeys)
        ' When no date list is given, the single start date is repeated, so a StartDate of X
        ' yields the list "X,X". The same rule applies to the end list on the next line.
        StartDateList = OverrideBlank(StartDateList, OverrideBlank(StartDate, getSQLDate(Date.Today, False)) & "," & OverrideBlank(StartDate, getSQLDate(Date.Today, False)))
        EndDateList = OverrideBlank(EndDateList, OverrideBlank(EndDate, getSQLDate(Date.Today, False)) & "," & OverrideBlank(EndDate, getSQLDate(Date.Today, False)))
        startDateArray = StartDateList.Split(","c)
        endDateArray = EndDateList.Split(","c)

        ' All parameters must be on the request before getGLAccounts and the data calls, because
        ' both read this same request object.
        ReportRequest.clearParams()
        ReportRequest.addParam("StartDate", OverrideBlank(StartDate, getSQLDate(Date.Today, False)))
        ReportRequest.addParam("EndDate", OverrideBlank(EndDate, getSQLDate(Date.Today, False)))
        ReportRequest.addParam("GLCompanyKeys", GLCompanyKeys)
        ReportRequest.addParam("OfficeKeys", OfficeKeys)
        ReportRequest.addParam("ClassKeys", ClassKeys)
        ReportRequest.addParam("DepartmentKeys", DepartmentKeys)
        ReportRequest.addParam("UseCashBasisAccountType", CashBasisValue)
        ReportRequest.addParam("AccrualBasis", Abs(CashBasisValue - 1))
        ReportRequest.addParam("CashBasisLegacy", CashBasisLegacyValue)
        ReportRequest.addParam("StartDateList", StartDateList)
        ReportRequest.addParam("EndDateList", EndDateList)
        ReportRequest.addParam("RevalueRates", TransactionColumns)

        'Default Display Order
        hashDisplayIndex.Add(1, "AccountNumber")
        hashDisplayIndex.Add(2, "AccountName")

        'process the report properties based on the display mode
        Select Case DisplayMode.ToLower
            Case "singlerange"
                Select Case OneColumnPer.ToLower
                    Case "company"
                        objReport = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
                        methodToCall = "getOneColumnPerData"
                        OneColumnPerList = GetEntityList("Company")
                        ReportRequest.addParam("OneColumnPerList", OneColumnPerList)
                        ReportRequest.addParam("OneColumnPer", 1) 'Company
                    Case "office"
                        objReport = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
                        OneColumnPerList = GetEntityList("Office")
                        methodToCall = "getOneColumnPerData"
                        ReportRequest.addParam("OneColumnPerList", OneColumnPerList)
                        ReportRequest.addParam("OneColumnPer", 2) 'Office
                    Case "class"
                        objReport = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
                        OneColumnPerList = GetEntityList("Class")
                        methodToCall = "getOneColumnPerData"
                        ReportRequest.addParam("OneColumnPerList", OneColumnPerList)
                        ReportRequest.addParam("OneColumnPer", 3) 'Class
                    Case "department"
                        objReport = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
                        OneColumnPerList = GetEntityList("Department")
                        methodToCall = "getOneColumnPerData"
                        ReportRequest.addParam("OneColumnPerList", OneColumnPerList)
                        ReportRequest.addParam("OneColumnPer", 4) 'Department
                End Select
            Case "comparative", "monthly"
                objReport = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
                methodToCall = "getMultiColumnData"
                ReportRequest.addParam("AccrualBasis", Abs(CashBasisValue - 1))
            Case "budget"
                objReport = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
                ReportRequest.addParam("Month", BudgetMonth)
                ReportRequest.addParam("GLBudgetKey", GLBudgetKey)
                methodToCall = "getBudget"
        End Select


        ' This fallback ensures getGLAccounts below always has a report object, even for modes
        ' that matched no case.
        If objReport Is Nothing Then
            objReport = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
        End If

        oReport = objReport.getGLAccounts(ReportRequest)


        ' The account table found here receives every amount column added later, and its rows
        ' become the returned rows.
        tblGLAccounts = CType(oReport, Hashtable).Item("data")("tGLAccount")

        Select Case methodToCall
            Case "getOneColumnPerData"
                oReport = objReport.getOneColumnPerData(ReportRequest)
            Case "getMultiColumnData"


                'Loop through the Start,end and Create column Names

                Dim arrCol As New ArrayList
                ' One label is built per start date in the form "start to end", using the end date
                ' at the same index. Labels are compared against those already collected and
                ' duplicates are skipped, because a repeated label would later clash as a
                ' DataColumn name.
                For intCount = 0 To startDateArray.Length - 1
                    Dim strX As String = FormatDate(startDateArray(intCount).ToString)
                    Dim objX As New Fluorine.ASObject
                    Dim include As Boolean = True
                    If endDateArray.Length - 1 >= intCount Then
                        strX &= " to " + FormatDate(endDateArray(intCount).ToString)
                        objX.Item("Label") = strX
                    End If
                    For Each objTemp In arrCol
                        If objTemp.Item("Label") = objX.Item("Label") Then
                            include = False
                            Exit For
                        End If
                    Next
                    If include = True Then
                        arrCol.Add(objX)
                    End If

                Next

                'Since we are overriding basic Y/Y logic we Need to create the columns here 
                'We do not depend on overrideBlanks on API to populate columns in complex reports but here we create columns in Simple reports 

                'Generate The Columns 
                OneColumnPerList = arrCol.ToArray
                oReport = objReport.getMultiColumnData(ReportRequest)
            Case "getBudget"
                Dim tempArr As New ArrayList
                'getDataForBudget
                Dim tempActual As Fluorine.ASObject
                ' Budget mode makes two calls. Actuals are stored as Transactions1 and the budget
                ' as Transactions2, which lines them up with column indexes 0 and 1 in tempArr.
                tempActual = objReport.getData(ReportRequest)
                oReport = New Fluorine.ASObject
                CType(oReport, Hashtable).Add("data", New Fluorine.ASObject)
                CType(oReport, Hashtable).Item("data")("Transactions1") = CType(tempActual, Hashtable).Item("data")("Transactions")
                Dim tempObj As New Fluorine.ASObject

                ' The month prefix appears only when BudgetMonth is above zero. For example, month
                ' 3 with a blank year gives "3/" plus the current year plus " Actual".
                CType(tempObj, Hashtable).Item("Label") = IIf(OverrideBlank(BudgetMonth, 0, "") > 0, BudgetMonth.ToString & "/", "") & OverrideBlank(BudgetYear, Now.Year, "").ToString & " Actual"

                tempArr.Add(tempObj)

                'geDataFor Budget
                'convert return to Tempo Format
                tempActual = objReport.getBudget(ReportRequest)
                CType(oReport, Hashtable).Item("data")("Transactions2") = CType(tempActual, Hashtable).Item("data")("Transactions")
                tempObj = New Fluorine.ASObject
                CType(tempObj, Hashtable).Item("Label") = OverrideBlank(GetBudgetName(CLng(GLBudgetKey)), "Budget")
                tempArr.Add(tempObj)
                OneColumnPerList = tempArr.ToArray

            Case Else
                ' A plain report has a single "Amount" column. Its data comes back under the
                ' unnumbered "Transactions" key, which the empty-dataKey test below maps to the
                ' first column.
                Dim tempObj As New Fluorine.ASObject
                CType(tempObj, Hashtable).Add("Label", "Amount")
                OneColumnPerList = {tempObj}
                oReport = objReport.getData(ReportRequest)
        End Select

        'Add Columns To Report
        Dim dataKey As String
        'get rowFieldNames
        For Each obj As DictionaryEntry In CType(oReport, Hashtable).Item("data")
            If TypeOf (obj.Value) Is Data.DataTable Then
                debugStringLine = obj.Key.ToString.Replace("Transactions", "")
                If IsNumeric(obj.Key.ToString.Replace("Transactions", "")) Then
                    TransactionOrder.Add(CDbl(debugStringLine))
                Else
                    TransactionOrder.Add(debugStringLine)
                End If
            End If
        Next
        TransactionOrder.Sort()

        'At this point we have all the Individual Data sets 
        'Now we need to process them individually and add them for each dataset
        'Add Columns to TblGLAccounts
        For Each dataKey In TransactionOrder.ToArray
            ' Suffix n goes to column index n-1, so "2" picks the second label, and an empty
            ' suffix takes the first column. Exit For stops after the first match, so each
            ' transactions table fills at most one column.
            For colIndex As Integer = 0 To OneColumnPerList.Length - 1

                If "Transactions" & dataKey = "Transactions" & (colIndex + 1).ToString Or dataKey.Length = 0 Then

                    tblGLAccounts.Columns.Add(New Data.DataColumn(OneColumnPerList(colIndex)("Label"), System.Type.GetType("System.Double")))
                    hashDisplayIndex.Add(hashDisplayIndex.Count + 1, OneColumnPerList(colIndex)("Label"))
                    'Generate The Data Set 
                    For Each tempRow As Data.DataRow In CType(oReport, Hashtable).Item("data")("Transactions" & dataKey).Rows
                        For Each tempGL In tblGLAccounts.Rows
                            If tempGL("GLAccountKey") = tempRow("GLAccountKey") Then
                                tempGL(OneColumnPerList(colIndex)("Label")) = tempRow("Amount")
                                Exit For
                            End If
                        Next
                    Next
                    Exit For
                End If
            Next
        Next

        'Return The Data
        'Format return Obj
        For Each row As Data.DataRow In tblGLAccounts.Rows
            'Loop Through the Rows
            Dim oTemp As New Fluorine.ASObject
            dataKey = ""
            'HANDLE Active Line COLUMN INCLUSTION
            If HideZeroAccountsValue = True Then
                Dim activeIdx As Integer
                For activeIdx = 3 To hashDisplayIndex.Count
                    If Not IsDBNull(row.Item(hashDisplayIndex.Item(activeIdx))) AndAlso row.Item(hashDisplayIndex.Item(activeIdx)) <> 0 Then
                        activeIdx = -1
                        Exit For
                    End If
                Next
                If activeIdx > 0 Then
                    Continue For
                End If
            End If
            If debugString.Length > 0 Then debugString &= vbNewLine

            ' For each kept row, this builds a quoted, comma-joined text line and also copies
            ' every display column, in index order, into oTemp.
            For idx As Integer = 1 To hashDisplayIndex.Count
                If dataKey.Length > 0 Then dataKey &= ", "
                If idx = 1 Or idx = 2 Then dataKey &= Chr(34)

                dataKey &= "" & row.Item(hashDisplayIndex.Item(idx)) & ""
                If idx = 1 Or idx = 2 Then dataKey &= Chr(34)

                oTemp.Add(hashDisplayIndex.Item(idx), row.Item(hashDisplayIndex.Item(idx)))
            Next
            debugString &= dataKey
            ' Rows are keyed by their DisplayOrder value. Hashtable.Add throws if two account rows
            ' share the same DisplayOrder.
            CType(retVal, Hashtable).Add(row.Item("DisplayOrder"), oTemp)
        Next

        ' This builds a header of column names in display order and puts it in front of the
        ' accumulated row lines in debugString.
        debugStringLine = ""
        For idx As Integer = 1 To hashDisplayIndex.Count
            If debugStringLine.Length > 0 Then debugStringLine &= ", "
            debugStringLine &= hashDisplayIndex.Item(idx)
        Next
        debugString = debugStringLine & vbNewLine & debugString
        Return retVal
    End Function

End Class
End Namespace
