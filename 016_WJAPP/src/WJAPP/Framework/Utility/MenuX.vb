' Handles the client's menu calls: reading and editing menu items, folders, their display order
' and icons, and copying a menu between security groups. Each public handler first calls
' initRequest and returns the base class's response unchanged when it fails. Otherwise it reads
' values from parms, binds them together with userKey or companyKey, runs the named stored
' procedure, and adds any returned rows under the key "table" before calling setResponse.
' updateMenuItem and addItem both save through menuUpdate; addItem first rewrites the incoming
' data so that menuUpdate treats it as a new record copied from an existing one. getMenuItem fills
' a [[...]] placeholder in the item's Url from the current user's row.
Imports com.TheSilentGroup.Fluorine
Imports System.IO.Compression

Namespace WJAPP.Framework.Utility
Public Class MenuX
Inherits GALTEVIO.Framework.RemoteObjectHandler

    Function getMenuItems(ByVal request As ASObject) As ASObject
        If Me.initRequest(request, True, False) = False Then
            Return Me.response
        End If

        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey, 0, 0)
        ' A blank allItems is sent as 0.
        d.AddParameter("@AllItems", u.OverrideBlank(parms.Item("allItems"), 0, ""), 0, 0)
        ' includeFolders falls back to 1 when blank, so @IncludeFolders is bound only when the
        ' client explicitly sends 0; any other value leaves that parameter unbound.
        If u.OverrideBlank(parms.Item("includeFolders"), 1, "") = 0 Then
            d.AddParameter("@IncludeFolders", u.OverrideBlank(parms.Item("includeFolders"), 0, ""), 0, 0)
        End If
        MyBase.addTable(d.ExecuteDataTable("sptAppMenuGet"), "table", "")

        Return Me.setResponse()
    End Function

    Function getTopLevelItems(ByVal request As ASObject) As ASObject
        If Me.initRequest(request, True, False) = False Then
            Return Me.response
        End If

        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey, 0, 0)
        ' A blank SecurityGroupKey is sent as 0.
        d.AddParameter("@SecurityGroupKey", u.OverrideBlank(parms.Item("SecurityGroupKey"), 0, ""), 0, 0)

        MyBase.addTable(d.ExecuteDataTable("sptAppMenuGetTopLevelItems"), "table", "")

        Return Me.setResponse()
    End Function

    Function getItems(ByVal request As ASObject) As ASObject
        If Me.initRequest(request, True, False) = False Then
            Return Me.response
        End If

        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey, 0, 0)
        ' The client names the folder appMenuKey, and it is bound as @FolderKey.
        d.AddParameter("@FolderKey", u.OverrideBlank(parms.Item("appMenuKey"), 0, ""), 0, 0)

        MyBase.addTable(d.ExecuteDataTable("sptAppMenuGetItems"), "table", "")

        Return Me.setResponse()
    End Function

    Function addToMyMenu(ByVal item As ASObject) As ASObject


        Return Nothing
    End Function

    Function removeFromMyMenu(ByVal item As ASObject) As ASObject

        Return Nothing
    End Function

    Function newFolder(ByVal item As ASObject) As ASObject


        Return Nothing
    End Function

    Function moveItem(ByVal item As ASObject) As ASObject

        Return Nothing
    End Function

    Function updateMenuItem(ByVal request As ASObject) As ASObject
        If Me.initRequest(request, True, False) = False Then
            Return Me.response
        End If

        ' Whatever menuUpdate returns is added, including Nothing when its access test fails.
        MyBase.addTable(Me.menuUpdate(parms.Item("data")), "table", "")

        Return Me.setResponse()
    End Function

    Private Function menuUpdate(ByVal data As ASObject) As DataTable

        ' Precedence makes the left side equal the checkAccess result, so the save runs when
        ' access on this tAppMenu key passes or when the key is blank or 0; addItem relies on the
        ' 0 case.
        If Not MyBase.checkAccess("tAppMenu", data.Item("AppMenuKey"), "", True, False, False, "") = False Or u.OverrideBlank(data.Item("AppMenuKey"), 0, "") = 0 Then

            d.RemoveParameters(False)
            d.AddParameter("@AppMenuKey", u.OverrideBlank(data.Item("AppMenuKey"), 0, ""), 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@Label", CObj(u.OverrideBlank(data.Item("AltLabel"))), 0, 0)
            ' Blank values get defaults: DisplayOrder 1, Entity "SecurityGroup", Icon
            ' "i-projects", CopyAppMenuKey 0.
            d.AddParameter("@DisplayOrder", u.OverrideBlank(data.Item("DisplayOrder"), 1, ""), 0, 0)
            d.AddParameter("@FolderKey", CObj(u.OverrideBlank(data.Item("FolderKey"))), 0, 0)
            d.AddParameter("@Entity", CObj(u.OverrideBlank(data.Item("Entity"), "SecurityGroup")), 0, 0)
            ' @EntityKey always comes from SecurityGroupKey, whatever Entity holds.
            d.AddParameter("@EntityKey", CObj(u.OverrideBlank(data.Item("SecurityGroupKey"))), 0, 0)
            d.AddParameter("@CopyAppMenuKey", u.OverrideBlank(data.Item("CopyAppMenuKey"), 0, ""), 0, 0)
            d.AddParameter("@Icon", CObj(u.OverrideBlank(data.Item("Icon"), "i-projects")), 0, 0)
            d.AddParameter("@ActionOptions", u.DBValue(data.Item("ActionOptions")), 0, 0)
            d.AddParameter("@ActionID", u.DBValue(data.Item("ActionID")), 0, 0)
            d.AddParameter("@Url", u.DBValue(data.Item("Url")), 0, 0)
            d.AddParameter("@IconBGColor", u.DBValue(data.Item("IconBGColor")), 0, 0)
            d.AddParameter("@IconColor", u.DBValue(data.Item("IconColor")), 0, 0)

            Return d.ExecuteDataTable("sptAppMenuUpdate")
        End If

        ' Reached only for a nonzero key that failed checkAccess.
        Return Nothing
    End Function

    Function addItem(ByVal request As ASObject) As ASObject
        If Me.initRequest(request, True, False) = False Then
            Return Me.response
        End If

        Dim data As New ASObject
        data = parms.Item("data")

        ' Both tests are always evaluated because And does not short-circuit. An item with
        ' FolderKey 0 and no ActionID is created fresh; any other item must pass access on its
        ' current AppMenuKey, which then becomes the copy source. For example, AppMenuKey 12 with
        ' FolderKey 5 is checked against 12, CopyAppMenuKey becomes 12, and AppMenuKey becomes 0.
        If data.Item("FolderKey") = 0 And data.Item("ActionID") Is Nothing Then
            data.Item("CopyAppMenuKey") = 0
        Else
            If Not MyBase.checkAccess("tAppMenu", data.Item("AppMenuKey"), "", True, False, False, "") Then
                ' On denial the response goes back with no table.
                Return Me.setResponse()
            End If
            data.Item("CopyAppMenuKey") = data.Item("AppMenuKey")
        End If
        ' Zeroing the key after copying it makes menuUpdate take its key-0 branch and skip a
        ' second access check.
        data.Item("AppMenuKey") = 0
        MyBase.addTable(Me.menuUpdate(data), "table", "")

        Return Me.setResponse()
    End Function

    Function copyItem(ByVal request As ASObject) As ASObject
        If Me.initRequest(request, True, False) = False Then
            Return Me.response
        End If

        ' Access is checked only on the target group copyTo; copyFrom is passed as received, and
        ' no table is returned.
        If MyBase.checkAccess("tSecurityGroup", parms.Item("copyTo"), "", True, False, False, "") Then
            d.RemoveParameters(False)
            d.AddParameter("@CopyTo", parms.Item("copyTo"), 0, 0)
            d.AddParameter("@CopyFrom", parms.Item("copyFrom"), 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.ExecNonQuery("sptAppMenuCopy")
        End If

        Return Me.setResponse()
    End Function

    Function deleteFolder(ByVal request As ASObject) As ASObject
        If Me.initRequest(request, True, False) = False Then
            Return Me.response
        End If

        If MyBase.checkAccess("tAppMenu", parms.Item("AppMenuKey"), "", True, False, False, "") Then
            d.RemoveParameters(False)
            ' A blank key is sent as -1.
            d.AddParameter("@AppMenuKey", u.OverrideBlank(parms.Item("AppMenuKey"), -1, ""), 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            MyBase.addTable(d.ExecuteDataTable("sptAppMenuDelete"), "table", "")
        End If

        Return Me.setResponse()
    End Function

    Function updateDisplayOrder(ByVal request As ASObject) As ASObject
        If Me.initRequest(request, True, False) = False Then
            Return Me.response
        End If

        Dim data = New Object
        ' data is typed Object, so Length and Item are resolved late, at run time.
        data = parms.Item("data")

        ' The array's order becomes DisplayOrder from 1 upward, one call per element: three items
        ' get 1, 2 and 3. Parameters are cleared on each pass so that the previous item's values
        ' are not sent again.
        For i As Integer = 0 To data.Length - 1

            d.RemoveParameters(False)
            d.AddParameter("@AppMenuKey", data(i).Item("AppMenuKey"), 0, 0)
            d.AddParameter("@DisplayOrder", i + 1, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)

            d.ExecNonQuery("sptAppMenuDisplayOrderUpdate")
        Next

        Return Me.setResponse()
    End Function

    Function getIcons(ByVal request As ASObject) As ASObject
        If Me.initRequest(request, True, False) = False Then
            Return Me.response
        End If

        d.RemoveParameters(False)

        d.ExecNonQuery("sptAppMenuGetIcons")

        MyBase.addTable(d.ExecuteDataTable("sptAppMenuGetIcons"), "table", "")

        Return Me.setResponse()
    End Function

    Function getMenuItem(ByVal request As ASObject) As ASObject
        If Me.initRequest(request, True, False) = False Then
            Return Me.response
        End If

        d.RemoveParameters(False)
        ' A blank menuKey is sent as 0.
        d.AddParameter("AppMenuKey", u.OverrideBlank(parms.Item("menuKey"), 0, ""), 0, 0)

        Dim table As DataTable = d.ExecuteDataTable("sptAppMenuGetItem")

        'Replace variable URL items
        If table.Rows.Count > 0 AndAlso u.OverrideBlank(table.Rows(0).Item("Url")).Contains("[[") Then
            ' Only the first row is rewritten. The text between the first "[[" and the last "]]"
            ' is split on commas, and each part is used as a column name in the user's row. For
            ' example, "view?[[UserKey,CompanyKey]]" with values 7 and 3 becomes
            ' "view?UserKey=7&CompanyKey=3".
            Dim uRow As DataRow = f.GetUserRow(userKey)
            Dim uStart As Integer = table.Rows(0).Item("Url").indexOf("[[")
            Dim uStop As Integer = table.Rows(0).Item("Url").lastIndexOf("]]")
            Dim uString As String = u.OverrideBlank(table.Rows(0).Item("Url")).Substring(uStart + 2, uStop - (uStart + 2))
            Dim uArray As Array = uString.Split(",")
            Dim url As String = ""

            For i = 0 To uArray.Length - 1
                If i = 0 Then
                    url &= uArray(i) & "=" & u.OverrideBlank(uRow.Item(uArray(i)))
                Else
                    url &= "&" & uArray(i) & "=" & u.OverrideBlank(uRow.Item(uArray(i)))
                End If
            Next
            ' The whole bracketed token, brackets included, is replaced by the built query text.
            table.Rows(0).Item("Url") = table.Rows(0).Item("Url").replace("[[" & uString & "]]", url)
        End If

        MyBase.addTable(table, "table", "")

        Return Me.setResponse()
    End Function

End Class
End Namespace
