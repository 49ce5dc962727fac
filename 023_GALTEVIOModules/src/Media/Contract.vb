' Loads, saves and deletes a media contract for a Fluorine (ASObject) client, along with its
' detail lines and its client companies. The data access object `dba`, the `parms` and `response`
' objects, and the error list all come from the base class. Every error is gathered through
' `appendError` instead of being thrown, and `setResponse` returns the result. `updateData` saves
' in a fixed order: the contract header first, then the client list, then the detail lines. Each
' later stage runs only while no error has been recorded, because both later stages need the key
' the header save returns.
Imports com.TheSilentGroup.Fluorine
Imports WjUtility = GALTEVIO.Framework.Utility
Imports GALTEVIO.Framework

Namespace Media
Public Class Contract : Inherits TransactionEntryBase
    Public Overrides Function getData(request As ASObject) As ASObject
        ' If `initRequest` reports failure, the response the base already holds is returned and no
        ' database call is made.
        If MyBase.initRequest(request, True, False) = False Then Return response

        ' A blank or missing key becomes 0 through `OverrideBlank`, so both parameters are always
        ' numeric.
        Dim companyMediaContractKey As Long = WjUtility.OverrideBlank(parms("CompanyMediaContractKey"), 0, "")
        Dim companyMediaKey As Long = WjUtility.OverrideBlank(parms("CompanyMediaKey"), 0, "")

        Try
            dba.RemoveParameters(False)
            dba.AddParameter("@CompanyMediaContractKey", companyMediaContractKey, 0, 0)
            dba.AddParameter("@CompanyMediaKey", companyMediaKey, 0, 0)
            Dim ds As DataSet = dba.ExecuteDataset("sptCompanyMediaContractGet")

            ' The result sets are read by position, so this order must match the order in which
            ' the procedure returns them; a missing set raises an exception that the `Catch`
            ' reports as an error.
            MyBase.addTable(ds.Tables(0), "contract", "")
            MyBase.addTable(ds.Tables(1), "details", "")
            MyBase.addTable(ds.Tables(2), "spaces", "")
            MyBase.addTable(ds.Tables(3), "positions", "")

            ' Parameters stay on `dba` between calls, so they are cleared here; otherwise
            ' `@CompanyMediaKey` from the previous call would also be sent.
            dba.RemoveParameters(False)
            dba.AddParameter("@CompanyMediaContractKey", companyMediaContractKey, 0, 0)
            Dim dt As DataTable = dba.ExecuteDataTable("sptCompanyMediaContractClientGet")
            MyBase.addTable(dt, "clients", "")

        Catch ex As Exception
            MyBase.appendError(ex.Message, "row", "", "")
        End Try

        Return setResponse()
    End Function

    Public Overrides Function updateData(request As ASObject) As ASObject
        If MyBase.initRequest(request, True, False) = False Then Return response

        Dim contract As ASObject = parms("contract")
        Dim clients As Array = parms("clients")
        'update contract data
        Dim companyMediaContractKey As Long = updateContract(contract)
        Dim details As ASObject = parms("details")
        'update contract clients
        If MyBase.errorsExist = False Then updateClients(companyMediaContractKey, clients)
        If MyBase.errorsExist = False Then

            ' update contract details
            Dim dm As New GALTEVIO.Framework.DataManager(details)
            ' Keeping the connection open lets every per-line call made by `updateDM` run inside
            ' the one transaction; auto-close is switched back on after the commit.
            dba.AutoCloseConnection = False
            dba.BeginTransaction()
            ' Stamping the contract key as the parent key links each detail row to the header
            ' saved above, including a contract created in this same request.
            dm.setParentKey("CompanyMediaContractKey", 0, companyMediaContractKey)
            ' `updateItem` serves as both the insert and the update callback, because it sends the
            ' line's key (0 when blank) to the same procedure; whatever `updateDM` returns goes
            ' back to the client as `keyMap`.
            response("keyMap") = updateDM(dm, "", "CompanyMediaContractDetailKey", AddressOf updateItem, AddressOf updateItem, AddressOf deleteItem, False)
            dba.CommitTransaction()
            dba.AutoCloseConnection = True
        End If

        ' The key is returned even when saving failed, so the client can receive -9999 alongside
        ' the errors.
        response("key") = companyMediaContractKey
        Return setResponse()


    End Function

    Private Function updateContract(contract As ASObject) As Long

        ' -9999 is what the caller receives if an exception occurs before the procedure's return
        ' value is read.
        Dim companyMediaContractKey As Long = -9999

        Try

            dba.RemoveParameters(False)
            dba.AddParameter("@CompanyMediaContractKey", WjUtility.DBValue(contract("CompanyMediaContractKey")), 0, 0)
            dba.AddParameter("@CompanyKey", companyKey, 0, 0)
            dba.AddParameter("@ContractID", WjUtility.DBValue(contract("ContractID")), 0, 0)
            dba.AddParameter("@ContractName", WjUtility.DBValue(contract("ContractName")), 0, 0)
            dba.AddParameter("@CompanyMediaKey", WjUtility.DBValue(contract("CompanyMediaKey")), 0, 0)
            ' `MediaUnitTypeKey` and `CostBase` default to 1 when blank, while the other fields
            ' pass through `DBValue` unchanged.
            dba.AddParameter("@MediaUnitTypeKey", WjUtility.OverrideBlank(contract("MediaUnitTypeKey"), 1, ""), 0, 0)
            dba.AddParameter("@CostBase", WjUtility.OverrideBlank(contract("CostBase"), 1, ""), 0, 0)
            dba.AddParameter("@StartDate", WjUtility.DBValue(contract("StartDate")), 0, 0)
            dba.AddParameter("@EndDate", WjUtility.DBValue(contract("EndDate")), 0, 0)

            dba.ExecNonQuery("sptCompanyMediaContractUpdate")
            ' A positive return value is the contract key; -1 means the contract ID is a
            ' duplicate, and any other negative value gets a general message.
            companyMediaContractKey = dba.ReturnValue
            If companyMediaContractKey < 0 Then
                Select Case dba.ReturnValue
                    Case -1 'duplicate ID
                        MyBase.appendError("This Contract ID is already in use", "row", "", "")
                    Case Else
                        MyBase.appendError("There was a problem saving this contract", "row", "", "")
                End Select
            End If
        Catch ex As Exception
            MyBase.appendError(ex.Message, "row", "", "")
        End Try
        Return companyMediaContractKey
    End Function

    Private Function updateItem(item As ASObject) As Long

        ' A blank detail key becomes 0; that value is also the key recorded with any error on this
        ' line.
        Dim companyMediaContractDetailKey As Long = WjUtility.OverrideBlank(item("CompanyMediaContractDetailKey"), 0, "")
        Try
            dba.RemoveParameters(False)
            dba.AddParameter("@CompanyMediaContractDetailKey", companyMediaContractDetailKey, 0, 0)
            dba.AddParameter("@CompanyMediaContractKey", WjUtility.DBValue(item("CompanyMediaContractKey")), 0, 0)
            dba.AddParameter("@MediaSpaceKey", WjUtility.DBValue(item("MediaSpaceKey")), 0, 0)
            dba.AddParameter("@MediaPositionKey", WjUtility.DBValue(item("MediaPositionKey")), 0, 0)
            dba.AddParameter("@ShortQty", WjUtility.DBValue(item("ShortQty")), 0, 0)
            dba.AddParameter("@TargetQty", WjUtility.DBValue(item("TargetQty")), 0, 0)
            dba.AddParameter("@DiscountQty", WjUtility.DBValue(item("DiscountQty")), 0, 0)
            dba.AddParameter("@ShortRate", WjUtility.DBValue(item("ShortRate")), 0, 0)
            dba.AddParameter("@TargetRate", WjUtility.DBValue(item("TargetRate")), 0, 0)
            dba.AddParameter("@DiscountRate", WjUtility.DBValue(item("DiscountRate")), 0, 0)

            dba.ExecNonQuery("sptCompanyMediaContractDetailUpdate")
            ' Only a positive return value replaces the key; zero or a negative value records a
            ' "detail" error and returns the key the line came in with.
            If dba.ReturnValue > 0 Then
                companyMediaContractDetailKey = dba.ReturnValue
            Else
                Select Case dba.ReturnValue
                End Select
                MyBase.appendError("There was a problem saving this line", "detail", companyMediaContractDetailKey, "")
            End If

        Catch ex As Exception
            MyBase.appendError(ex.Message, "detail", companyMediaContractDetailKey, "")
        End Try
        Return companyMediaContractDetailKey
    End Function

    ''' <summary>
    ''' Replaces the contract's whole client list: it deletes every existing row, then inserts one
    ''' row per client, inside one transaction. Any failure therefore rolls back and leaves the old
    ''' list in place.
    ''' </summary>
    Private Sub updateClients(companyMediaContractKey As Long, clients As Array)

        Try
            dba.AutoCloseConnection = False
            dba.BeginTransaction()

            dba.RemoveParameters(False)
            dba.ExecNonQuery(CommandType.Text, "DELETE FROM tCompanyMediaContractClient WHERE CompanyMediaContractKey = " + companyMediaContractKey.ToString, True)
            'append new clients
            For Each client As ASObject In clients
                ' `CLng` raises an exception on a blank or non-numeric `CompanyKey`, which sends
                ' control to the rollback.
                dba.ExecNonQuery(CommandType.Text, "INSERT INTO tCompanyMediaContractClient (CompanyMediaContractKey, CompanyKey) VALUES (" + companyMediaContractKey.ToString + ", " & CLng(client("CompanyKey")).ToString & ")", True)
            Next
            dba.CommitTransaction()

        Catch ex As Exception
            MyBase.appendError(ex.Message, "row", "", "")
            dba.RollbackTransaction()
        End Try
        ' Auto-close is restored whether the transaction was committed or rolled back.
        dba.AutoCloseConnection = True

    End Sub

    Public Overrides Function deleteData(request As ASObject) As ASObject
        If MyBase.initRequest(request, True, False) = False Then Return response

        ' A blank key becomes 0 before it is passed to the delete procedure.
        Dim companyMediaContractKey As Long = WjUtility.OverrideBlank(parms("CompanyMediaContractKey"), 0, "")

        Try
            dba.RemoveParameters(False)
            dba.AddParameter("@CompanyMediaContractKey", companyMediaContractKey, 0, 0)
            dba.ExecNonQuery("sptCompanyMediaContractDelete")
            ' Only a negative return value counts as failure; zero or any positive value is
            ' treated as success.
            If dba.ReturnValue < 0 Then
                MyBase.appendError("A problem was encountered deleting this contract", "row", "", "")
            End If
        Catch ex As Exception
            MyBase.appendError(ex.Message, "row", "", "")
        End Try
        Return setResponse()

    End Function

    '-----------------------------
    Public Shadows Sub deleteItem(ByVal dataItem As ASObject)

        Try
            dba.RemoveParameters(False)
            ' `Shadows` hides any base member of the same name; this version is the one passed as
            ' the delete callback to `updateDM`. Failures are recorded under "line" with the
            ' detail key.
            dba.AddParameter("@CompanyMediaContractDetailKey", WjUtility.OverrideBlank(dataItem("CompanyMediaContractDetailKey"), 0, ""), 0, 0)
            dba.ExecNonQuery("sptCompanyMediaContractrDetailDelete")
        Catch ex As Exception
            MyBase.appendError("There was a problem deleting this line", "line", WjUtility.OverrideBlank(dataItem("CompanyMediaContractDetailKey"), 0, ""), "")
        End Try

    End Sub

End Class

End Namespace
