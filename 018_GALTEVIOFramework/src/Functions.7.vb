' Converts text typed or imported by users into the numeric codes and database keys the framework
' stores. The phrase lookups are plain Select Case tables that map fixed captions to enum or
' integer codes. Each database lookup reuses the shared helper d in the same way: it clears its
' parameters, adds the company or project scope and the trimmed value, runs a stored procedure,
' and then reads either the procedure's return value or one column of the returned row. Most of
' these lookups return the caller's OverrideIfBlank (default -1) for blank input without touching
' the database, and return 0 when nothing matches, so callers can tell "not supplied" from "not
' found".
Option Explicit On

Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports System.Net.Mail
Imports Microsoft.VisualBasic

Partial Public Class Functions

#Region "Global Valid Database Functions"

  ''' <summary>
  ''' Matching ignores case because the input is lowered first, and compact, spaced and abbreviated
  ''' spellings are all accepted; for example "Accounts Payable" becomes "accounts payable" and
  ''' yields AP.
  ''' </summary>
  Public Function ValidGLAccountType(ByVal AccountType As String) As Framework.GLAccountType
    Select Case AccountType.ToLower
      ' A blank value gives -1 cast to the enum, which keeps it apart from unrecognised text,
      ' since that falls through to All.
      Case "" : Return CType(-1, GLAccountType)
      Case "bank" : Return GLAccountType.Bank
      Case "accountsreceivable", "accounts receivable", "ar" : Return GLAccountType.AR
      Case "currentasset", "current asset" : Return GLAccountType.CurrentAsset
      Case "fixedasset", "fixed asset" : Return GLAccountType.FixedAsset
      Case "otherasset", "other asset" : Return GLAccountType.OtherAsset
      Case "accountspayable", "accounts payable", "ap" : Return GLAccountType.AP
      Case "currentliability", "current liability" : Return GLAccountType.CurrentLiability
      Case "longtermliability", "long term liability" : Return GLAccountType.LongTermLiability
      Case "creditcard", "credit card" : Return GLAccountType.CreditCard
      Case "equitydoesnotclose", "equity - does not close", "equitynoclose", "equity does not close", "equity no close" : Return GLAccountType.EquityNoClose
      Case "equitycloses", "equity - closes", "equityclose", "equity close", "equity closes" : Return GLAccountType.EquityClose
      Case "retainedearnings", "retained earnings" : Return GLAccountType.RetainedEarnings
      Case "income" : Return GLAccountType.Income
      Case "otherincome", "other income", "incomeother", "income other" : Return GLAccountType.IncomeOther
      Case "costofgoodssold", "cost of goods sold", "cogs" : Return GLAccountType.COGS
      Case "expense", "expenses" : Return GLAccountType.Expenses
      Case "otherexpense", "other expense", "expensesother" : Return GLAccountType.ExpensesOther
      Case Else : Return GLAccountType.All
    End Select
  End Function

  ''' <summary>
  ''' Blank names return 0 here because there is no OverrideIfBlank parameter. The key comes from
  ''' the procedure's return value, not from a row, so a zero or negative return is reported as 0.
  ''' </summary>
  Public Function ValidGLBudget(ByVal CompanyKey As Long, ByVal BudgetName As String) As Long
    If Len(BudgetName) = 0 Then
      Return 0
    Else
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", CompanyKey)
      ' Trimming happens before truncation, so surrounding spaces do not use up the 75-character
      ' limit; "  Annual  " is sent as "Annual".
      d.AddParameter("@GLBudgetName", Left(BudgetName.Trim, 75))
      d.ExecNonQuery("sptGLBudgetGetByName")
      If d.ReturnValue > 0 Then
        Return d.ReturnValue
      Else
        Return 0
      End If
    End If
  End Function
  ''' <summary>
  ''' Matching ignores case. The code 2 is never produced, and unrecognised text gives -1.
  ''' </summary>
  Public Function validBillByFF(ByVal value As String) As Int32
    ' Returns BillCustomOptionValue
    Select Case value.ToLower
      Case "estimate" : Return 1
      Case "service / item" : Return 3
      Case "billing item and item" : Return 4
      Case "project" : Return 5
      Case Else
        Return -1
    End Select
  End Function
  ''' <summary>
  ''' Both the template-default caption and unrecognised text return -1, so a caller cannot tell
  ''' them apart from the result.
  ''' </summary>
  Public Function ValidEstimateLaborTaxable(ByVal value As String) As Int32
    ' Returns EstimateLaborTaxableCodeOption value
    Select Case value.ToLower
      Case "default from template's estimate" : Return -1
      Case "not taxable" : Return 0
      Case "taxable by task" : Return 1
      Case "taxable by project" : Return 2
      Case "taxable by service" : Return 3
      Case "taxable by title"
        Return 4
      Case Else
        Return -1
    End Select
  End Function

  ''' <summary>
  ''' Matching is exact and case-sensitive because there is no ToLower. The result is a count of
  ''' minutes: "1 Day Before" is 24 × 60 = 1440 and "0.5 Days Before" is 720. Blank gives 0 and
  ''' anything else gives -1, so the captions, including the singular "2 Hour Before", must match
  ''' character for character.
  ''' </summary>
  Public Function validReminder(ByVal value As String) As Int32
    ' Returns ReminderTypeCode value
    Select Case value
      Case "" : Return 0
      Case "5 Minutes Before" : Return 5
      Case "10 Minutes Before" : Return 10
      Case "15 Minutes Before" : Return 15
      Case "30 Minutes Before" : Return 30
      Case "1 Hour Before" : Return 60
      Case "2 Hour Before" : Return 120
      Case "3 Hour Before" : Return 180
      Case "4 Hour Before" : Return 240
      Case "5 Hour Before" : Return 300
      Case "6 Hour Before" : Return 360
      Case "7 Hour Before" : Return 420
      Case "8 Hour Before" : Return 480
      Case "9 Hour Before" : Return 540
      Case "10 Hour Before" : Return 600
      Case "11 Hour Before" : Return 660
      Case "0.5 Days Before" : Return 720
      Case "18 Hours Before" : Return 1080
      Case "1 Day Before" : Return 1440
      Case "2 Days Before" : Return 2880
      Case "3 Days Before" : Return 4320
      Case "4 Days Before" : Return 5760
      Case "5 Days Before" : Return 7200
      Case "6 Days Before" : Return 8640
      Case "1 Week Before" : Return 10080
      Case "2 Weeks Before" : Return 20160
      Case Else
        Return -1
    End Select
  End Function

  ''' <summary>
  ''' ForSlack is widened to Long before being sent. The project number is trimmed and cut to 100
  ''' characters. With no row the result is 0; otherwise it is the ProjectKey column passed through
  ''' u.OverrideNull.
  ''' </summary>
  Public Function ValidProjectNumber(ByVal CompanyKey As Long, ByVal ProjectNumber As String, Optional ByVal OverrideIfBlank As Long = -1, Optional ForSlack As Int16 = 0) As Long
    If Len(ProjectNumber) = 0 Then
      Return OverrideIfBlank
    Else
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", CompanyKey)
      d.AddParameter("@ProjectNumber", Left(ProjectNumber.Trim, 100))
      d.AddParameter("@ForSlack", CLng(ForSlack))
      ' ExecuteDataRow returns Nothing when the procedure finds no project, which is how "not
      ' found" is detected here instead of through a return value.
      Dim dr As DataRow = d.ExecuteDataRow("sptProjectGetbyProjectNumber")
      If dr Is Nothing Then
        Return 0
      Else
        Return CLng(u.OverrideNull(dr("ProjectKey")))
      End If
    End If
  End Function

  ''' <summary>
  ''' The task is looked up within one project, so the same TaskID under another ProjectKey gives a
  ''' different key or 0. The ID is trimmed and cut to 50 characters.
  ''' </summary>
  Public Function ValidTaskID(ByVal ProjectKey As Long, ByVal TaskID As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
    If Len(TaskID) = 0 Or Len(ProjectKey) = 0 Then
      Return OverrideIfBlank
    Else
      d.RemoveParameters()
      d.AddParameter("@ProjectKey", ProjectKey)
      d.AddParameter("@TaskID", Left(TaskID.Trim, 50))
      Dim dr As DataRow = d.ExecuteDataRow("sptTaskGetbyTaskID")
      If dr Is Nothing Then
        Return 0
      Else
        Return CLng(u.OverrideNull(dr("TaskKey")))
      End If
    End If
  End Function

  ''' <summary>
  ''' The status name is trimmed but not truncated, and Entity is sent unchanged so that the
  ''' procedure can scope the name to that entity.
  ''' </summary>
  Public Function ValidActivityStatusName(ByVal CompanyKey As Long, ByVal Entity As String, ByVal ActivityStatusName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
    If Len(ActivityStatusName) = 0 Then
      Return OverrideIfBlank
    Else
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", CompanyKey)
      d.AddParameter("@Entity", Entity)
      d.AddParameter("@StatusName", Trim(ActivityStatusName))
      Dim dr As DataRow = d.ExecuteDataRow("[sptActivityStatusGetByNameByEntity]")
      If dr Is Nothing Then
        Return 0
      Else
        Return CLng(u.OverrideNull(dr("ActivityStatusKey")))
      End If
    End If
  End Function

  ''' <summary>
  ''' Same row-based pattern as the task lookup, but the type name is trimmed and cut to 200
  ''' characters.
  ''' </summary>
  Public Function ValidActivityTypeName(ByVal CompanyKey As Long, ByVal ActivityName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
    If Len(ActivityName) = 0 Then
      Return OverrideIfBlank
    Else
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", CompanyKey)
      d.AddParameter("@TypeName", Left(ActivityName.Trim, 200))
      Dim dr As DataRow = d.ExecuteDataRow("sptActivityTypeGetByName")
      If dr Is Nothing Then
        Return 0
      Else
        Return CLng(u.OverrideNull(dr("ActivityTypeKey")))
      End If
    End If
  End Function

  ''' <summary>
  ''' The name is sent untrimmed and unshortened, and the key column goes through u.OverrideBlank
  ''' rather than u.OverrideNull.
  ''' </summary>
  Public Function ValidDepartment(ByVal CompanyKey As Long, ByVal DepartmentName As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
    If DepartmentName.Length = 0 Then
      Return OverrideIfBlank
    Else
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", CompanyKey)
      d.AddParameter("@DepartmentName", DepartmentName)
      Dim dr As DataRow = d.ExecuteDataRow("sptDepartmentGetByName")
      If dr Is Nothing Then
        Return 0
      Else
        Return CLng(u.OverrideBlank(dr("DepartmentKey")))
      End If
    End If
  End Function

  ''' <summary>
  ''' A single parameter carries either an office name or an office ID, and the procedure decides
  ''' which one matched.
  ''' </summary>
  Public Function ValidOffice(ByVal CompanyKey As Long, ByVal OfficeNameOrID As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
    If OfficeNameOrID.Length = 0 Then
      Return OverrideIfBlank
    Else
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", CompanyKey)
      d.AddParameter("@OfficeNameOrID", OfficeNameOrID)
      Dim dr As DataRow = d.ExecuteDataRow("sptOfficeValid")
      If dr Is Nothing Then
        Return 0
      Else
        Return CLng(u.OverrideBlank(dr("OfficeKey")))
      End If
    End If
  End Function

  ''' <summary>
  ''' Unlike ValidOffice, only the office ID is sent, through a different procedure.
  ''' </summary>
  Public Function ValidOfficeID(ByVal CompanyKey As Long, ByVal OfficeID As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
    ' Returns 0 if office id not found
    If OfficeID.Length = 0 Then
      Return OverrideIfBlank
    Else
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", CompanyKey)
      d.AddParameter("@OfficeID", OfficeID)
      Dim dr As DataRow = d.ExecuteDataRow("sptOfficeGetByID")
      If dr Is Nothing Then
        Return 0
      Else
        Return CLng(u.OverrideBlank(dr("OfficeKey")))
      End If
    End If
  End Function

  ''' <summary>
  ''' Extends the ID lookup with SearchMode (default "transactions"), GLCompanyKey and UserKey, all
  ''' passed to the procedure, which can then withhold offices the restriction excludes. When those
  ''' keys are left at 0, the procedure receives 0.
  ''' </summary>
  Public Function ValidOfficeRestrict(ByVal CompanyKey As Long, ByVal OfficeID As String, Optional ByVal OverrideIfBlank As Long = -1, Optional ByVal GLCompanyKey As Long = 0, Optional ByVal UserKey As Long = 0, Optional ByVal SearchMode As String = "transactions") As Long
    ' Returns 0 if office id not found
    If OfficeID.Length = 0 Then
      Return OverrideIfBlank
    Else
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", CompanyKey)
      d.AddParameter("@OfficeID", OfficeID)
      d.AddParameter("@SearchMode", SearchMode)
      d.AddParameter("@GLCompanyKey", GLCompanyKey)
      d.AddParameter("@UserKey", UserKey)
      Dim dr As DataRow = d.ExecuteDataRow("sptOfficeRestrictValid")
      If dr Is Nothing Then
        Return 0
      Else
        Return CLng(u.OverrideBlank(dr("OfficeKey")))
      End If
    End If
  End Function

  ''' <summary>
  ''' Like ValidGLBudget, the key comes from the procedure's return value. The value is trimmed and
  ''' cut to 50 characters, and any non-positive return is reported as 0.
  ''' </summary>
  Public Function ValidClassID(ByVal CompanyKey As Long, ByVal ClassNameOrID As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
    ' Handles the classid and classname
    If Len(ClassNameOrID) = 0 Then
      Return OverrideIfBlank
    Else
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", CompanyKey)
      d.AddParameter("@ClassNameOrID", Left(ClassNameOrID.Trim, 50))
      ' ExecNonQuery is used because only d.ReturnValue is read afterwards; no rows are consumed.
      d.ExecNonQuery("sptClassValidID")
      If d.ReturnValue > 0 Then
        Return d.ReturnValue
      Else
        Return 0
      End If
    End If
  End Function
  ''' <summary>
  ''' There is no blank check, so every call queries the database. The result is an Object: either
  ''' the Integer 0 on a miss or whatever u.OverrideBlank returns, unconverted, so callers convert
  ''' it themselves.
  ''' </summary>
  Public Function ValidRequestPrefix(ByVal CompanyKey As Long, ByVal RequestPrefix As String) As Object
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", CompanyKey)
    d.AddParameter("@RequestPrefix", RequestPrefix)
    Dim dr As DataRow = d.ExecuteDataRow("sptRequestDefGetByPrefix")
    If dr Is Nothing Then
      Return 0
    Else
      Return u.OverrideBlank(dr("RequestDefKey"))
    End If
  End Function
  ''' <summary>
  ''' Same pattern as ValidDepartment. The code is sent as given, and the AvalaraTaxCodeKey column
  ''' is converted to Long after u.OverrideBlank.
  ''' </summary>
  Public Function ValidAvalaraTaxCode(ByVal CompanyKey As Long, ByVal AvalaraTaxCode As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
    If AvalaraTaxCode.Length = 0 Then
      Return OverrideIfBlank
    Else
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", CompanyKey)
      d.AddParameter("@AvalaraTaxCode", AvalaraTaxCode)
      Dim dr As DataRow = d.ExecuteDataRow("sptAvalaraTaxCodeGetByCode")
      If dr Is Nothing Then
        Return 0
      Else
        Return CLng(u.OverrideBlank(dr("AvalaraTaxCodeKey")))
      End If
    End If
  End Function


#End Region

End Class
