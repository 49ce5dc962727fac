' Validates and normalizes opportunity rows for bulk import through the IValidation interface.
' prepImport turns names into keys, checks field lengths, numbers, dates and booleans, caps
' percentages at 100, adjusts SaleAmount and computes VALLELOR, then resolves the GL company,
' client division and client product. validateData enforces the required fields, and requires a
' lead stage only when the company has lead stages defined. Both methods record errors on the
' validation object they are given and return True when that row has no errors.
Imports System.Data.SqlClient
Imports System.Math
Imports GALTEVIO.Framework
Imports WJAPP
Imports WJAPP.Globals
Imports WJAPP.Common

Namespace WJAPP.Modules.CM
  Partial Public Class Opportunity
    Inherits RemoteObjectHandler
    Implements IValidation

    ''' <summary>
    ''' Resolves names to keys, caps percentages, fixes SaleAmount when costs exceed it and derives
    ''' VALLELOR. Returns True when the row has no errors.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
      'This routine is only called for bulk update/insert operations
      With validation
        ' Each amount starts at 0 and is filled only when its field passes validNumber, so an
        ' invalid or blank field adds nothing to the profit calculation below.
        Dim dTotalSales As Double = 0
        Dim dOutsidePerc As Double = 0
        Dim dOutsideCosts As Double = 0
        Dim dMediaPerc As Double = 0
        Dim dMediaCosts As Double = 0
        Dim dLaborCosts As Double = 0
        Dim dNetSales As Double = 0
        Dim lGLCompanyKey As Long
        Dim lClientDivisionKey As Long = 0
        Dim lClientProductKey As Long
        Dim iCompanyKey As Integer = 0

        .validLength("LinkedCompanyName", 200)
        iCompanyKey = CInt(validCompanyName(.s.CompanyKey, .getFieldValue("LinkedCompanyName"), -1, 0))
        .setEntityKey("ContactCompanyKey", iCompanyKey, True)

        ' A nonblank name that resolved to key 0 ends validation at once, so none of the later
        ' fields on that row are checked.
        If .getFieldValue("LinkedCompanyName").Length > 0 Then
          If CDbl(.getFieldValue("ContactCompanyKey")) = 0 Then
            .addRowError("The company name is invalid")
            Return Not .rowErrorsExist
          End If
        End If

        ' iCompanyKey ends up holding the linked company in both branches; the client division and
        ' product lookups below are scoped to it.
        If OverrideBlank(.getFieldValue("LinkedCompanyKey"), 0, "") = 0 Then
          'Set same client as customer if it is not defined.  This might change in the future if
          'we decide to let the user enter the client.
          .setEntityKey("LinkedCompanyKey", CLng(.getFieldValue("ContactCompanyKey")))
          iCompanyKey = CInt(.getFieldValue("LinkedCompanyKey"))
        Else
          .setEntityKey("LinkedCompanyKey", CLng(.getFieldValue("LinkedCompanyKey")))
          iCompanyKey = CInt(.getFieldValue("LinkedCompanyKey"))
        End If

        .setEntityKey("ContactKey", validUser(.companyKey, .getFieldValue("ContactKey"), UserType.Client))
        .validLength("Subject", 200)
        .setEntityKey("AccountManagerKey", validUser(.companyKey, .getFieldValue("AccountManagerKey"), UserType.Admin))
        .setEntityKey("ProjectTypeKey", validProjectType(.companyKey, .getFieldValue("ProjectTypeKey")))

        ' A blank folder skips this block. Otherwise the owner is needed because the folder is
        ' resolved through the AccountManagerKey.
        If .getFieldValue("CMFolderKey").Length > 0 Then
          If OverrideBlank(.getFieldValue("AccountManagerKey"), 0, "") = 0 Then
            .addRowError("Opportunity Owner is required to determine folder access")
          Else
            .setFolderEntityKey("OpportunityCMFolderKey", validFolderAdd(CLng(.getFieldValue("AccountManagerKey")), .getFieldValue("CMFolderKey"), "tLead"), "Opportunity")
          End If
        End If

        .validLength("Competitors", 1000)
        .setEntityKey("LeadStageKey", validLeadStageName(.companyKey, .getFieldValue("LeadStageKey")))
        .setEntityKey("LeadStatusKey", validLeadStatusName(.companyKey, .getFieldValue("LeadStatusKey")))
        .validLength("CurrentStatus", 300)
        .validNumber("Probability", 100, True)

        If .validNumber("Labor", 0, False) Then dLaborCosts = .getFieldValue("Labor", 0R) ' Run Labor Validation First
        If .validNumber("SaleAmount", 0, False) Then dTotalSales = .getFieldValue("SaleAmount", 0R)
        If .validNumber("OutsideCostsGross", 0, False) Then dOutsideCosts = .getFieldValue("OutsideCostsGross", 0R)

        ' A value over 100 is written back as 100 before it is read, so 150 becomes 100 in both
        ' the row and dOutsidePerc.
        If .validNumber("OutsideCostsPerc", 0, False) Then
          If OverrideBlank(.getFieldValue("OutsideCostsPerc"), 0, "") > 100 Then
            .setFieldValue("OutsideCostsPerc", 100)
          End If
          dOutsidePerc = .getFieldValue("OutsideCostsPerc", 0R)
        End If

        If .validNumber("MediaGross", 0, False) Then dMediaCosts = .getFieldValue("MediaGross", 0R)

        If .validNumber("MediaPerc", 0, False) Then
          If OverrideBlank(.getFieldValue("MediaPerc"), 0, "") > 100 Then
            .setFieldValue("MediaPerc", 100)
          End If

          dMediaPerc = .getFieldValue("MediaPerc", 0R)
        End If

        .validDate("BidDate")
        .validDate("EstCloseDate")
        .setEntityKey("LeadOutcomeKey", validLeadOutcome(.companyKey, .getFieldValue("LeadOutcomeKey")))
        .validDate("ActualCloseDate")
        .validDate("DateConverted")
        .validNumber("SubAmount", 0, False)
        .validNumber("Margin", 0, False)
        .validNumber("Months", 0, False)
        .validBoolean("Bid", False)
        .validDate("StartDate")
        .validBoolean("WWPNeedSupply", False)
        .validLength("WWPNeedSupplyComment", 200)
        .validBoolean("WWPTimeline", False)
        .validLength("WWPTimelineComment", 200)
        .validBoolean("WWPBudget", False)
        .validLength("WWPBudgetComment", 200)
        .validBoolean("WWPDecisionMakers", False)
        .validLength("WWPDecisionMakersComment", 200)

        ' Labor is left out of the comparison but added to the replacement total. For example,
        ' SaleAmount 1000 with outside 800, media 400 and labor 100 gives 1200 > 1000, so
        ' SaleAmount becomes 1300. Negative orders use the mirrored test: -1000 against costs of
        ' -1200 is also replaced.
        If dTotalSales >= 0 Then
          'Positive Order
          'Error check
          If (dOutsideCosts + dMediaCosts) > dTotalSales Then
            dTotalSales = (dOutsideCosts + dMediaCosts + dLaborCosts)
            .setFieldValue("SaleAmount", dTotalSales)
          End If
        Else
          ' Negative Order
          If (dOutsideCosts + dMediaCosts) < dTotalSales Then
            dTotalSales = (dOutsideCosts + dMediaCosts + dLaborCosts)
            .setFieldValue("SaleAmount", dTotalSales)
          End If
        End If
        ' Gross profit is sales minus the pass-through costs, plus the kept percentage of each
        ' cost. With sales 1300, media 400 at 15% and outside 800 at 10%, the result is 1300 -
        ' 1200 = 100, then 100 + 60 + 80 = 240.
        dNetSales = dTotalSales - dOutsideCosts - dMediaCosts         'Calculate Gross Profit
        dNetSales = dNetSales + (dMediaCosts * 0.01 * dMediaPerc)         'Add Net to Media Cost
        dNetSales = dNetSales + (dOutsideCosts * 0.01 * dOutsidePerc)   'Add Net to Outside Sales
        .setFieldValue("VALLELOR", dNetSales)           ' Set Gross Profit

        'Global Companies
        If .s.RestrictToGLCompany Then
          lGLCompanyKey = ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey)
        Else
          lGLCompanyKey = ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"))
        End If

        .setEntityKey("GLCompanyKey", lGLCompanyKey)

        'Client Divisions
        lClientDivisionKey = validClientDivision(.companyKey, iCompanyKey, .getFieldValue("ClientDivision"))
        .setEntityKey("ClientDivisionKey", lClientDivisionKey)

        'Client Products
        lClientProductKey = 0

        ' When no division resolves, a nonblank product is still looked up, with -1 passed in
        ' place of a division key.
        If lClientDivisionKey > 0 Then
          lClientProductKey = validClientProduct(.companyKey, iCompanyKey, lClientDivisionKey, .getFieldValue("ClientProduct"))
        ElseIf OverrideBlank(.getFieldValue("ClientProduct"), "") <> "" Then
          'Typically during an import, we just make sure the correct value exists.
          'However, here we will not trust it because the Order Dashboard uses ClientDivision key.
          lClientProductKey = validClientProduct(.companyKey, iCompanyKey, -1, .getFieldValue("ClientProduct"))
        End If

        ' ClientProductKey is stored only for a positive key. A nonblank product that fails to
        ' resolve adds an error that quotes the value, while a blank product leaves the key unset
        ' without an error.
        If lClientProductKey > 0 Then
          .setEntityKey("ClientProductKey", lClientProductKey)
        Else
          If .getFieldValue("ClientProduct").Length > 0 Then
            .addRowError("The value '" & .getFieldValue("ClientProduct") & "' in field Product is not valid for the division")
          End If
        End If

        Return Not .rowErrorsExist
      End With
    End Function

    ''' <summary>
    ''' Runs the required-field checks and returns True when the row has no errors. The lead stage
    ''' is required only if the company has at least one tLeadStage row.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
      Dim oDT As DataTable
      Dim bLeadStageSelection As Boolean

      With DB
        .RemoveParameters(False)
        ' Only whether any row comes back is used, through DB.Populated. The table's contents are
        ' not read.
        oDT = .ExecuteDataTable(CommandType.Text, "Select * from tLeadStage (nolock) Where CompanyKey = " & CStr(validation.companyKey))
        bLeadStageSelection = DB.Populated
      End With

      With validation
        ' LinkedCompanyName is marked required only when both the name and the key are blank, so
        ' either one alone satisfies the check.
        If .getFieldValue("LinkedCompanyName").Length = 0 And .getFieldValue("LinkedCompanyKey").Length = 0 Then
          .required("LinkedCompanyName")
        End If
        .required("Subject")
        If bLeadStageSelection Then .required("LeadStageKey")
        .required("LeadStatusKey")
        If .s.RestrictToGLCompany Then .required("GLCompanyKey")
        Return Not .rowErrorsExist
      End With

    End Function

  End Class
End Namespace
