' Base page for lookup pop-ups. InitLookup must run before the page renders msShowAllCheckBox: it
' adds the PagePosition field, stores a posted "Return All" choice, and builds that checkbox and
' mbShowAll from the stored value. SetPaging then binds a grid to the given data and turns paging
' on only for large result sets.
Imports GALTEVIO.Modules
Imports System.Web.UI
Imports GALTEVIO.Framework

Namespace Global.GALTEVIO.Framework
Public Class Lookup
	Inherits Page

    Protected WithEvents PageList As Framework.Controls.DataGrid
	Protected msUsePagingCheckBox As String = String.Empty
	Protected mbShowAll As Boolean = False
	Protected msShowAllCheckBox As String = String.Empty
	Protected Sub InitLookup()
		Dim sOnClick As String

		sOnClick = "Submit();"
		AddField("PagePosition", "")

		If IsPostBack Then
			' On postback the posted checkbox value is stored before it is read back below, so the
			' markup and mbShowAll reflect the latest choice.
			s.SetValue("LookupShowAll", u.CheckBoxDBVal(Request.Form("LookupShowAll")), False)
		End If

		msUsePagingCheckBox = ""
		msShowAllCheckBox = "&nbsp;&nbsp;<input type=""checkbox"" name=""LookupShowAll"" value=""1"" onclick=""" & sOnClick & """ " & u.SetChecked(s.Session("LookupShowAll", 1), "1") & "> Return All&nbsp;<a href=""javascript:void(0);"" onmouseout=""return nd()"" onmouseover=""return overlib('If this option is checked, and you already had a value entered in the field before you click on the lookup, and the search returns either one or no records, the lookup will return all records. If it is unchecked, it will only return the one record that matches. NOTE- This option only applies when the lookup is first opened, not when you click the Search button within the lookup.', RIGHT);""><img border=""0"" align=""absmiddle"" src='images/" & mlTheme & "/icon_info.gif'></a>"
		
		' Read with 1 as the default argument, so Return All stays on until it is unchecked.
		mbShowAll = (s.Session("LookupShowAll", 1) = 1)
    End Sub
    Protected Sub SetPaging(ByRef ListCtrl As Framework.Controls.DataGrid, ByVal data As DataView)
        With ListCtrl
            .DataSource = data
            .CurrentPage = u.OverrideBlank(Request.Form("PagePosition"), 1, "")
            ' The limit is strict: with the fallback of 250, 300 rows are paged, while exactly 250
            ' are shown on one page.
            If data.Count > u.OverrideBlank(u.GetAppSetting("ListingPageLimit"), 250, "") Then
                .UsePaging = True
            Else
                .UsePaging = False
            End If
        End With
    End Sub

End Class
End Namespace
