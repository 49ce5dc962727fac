' Holds values under fixed keys in the underlying ASObject, and the typed properties read and
' write those entries. Scope tokens, separated by spaces or "+", also build up in a private
' hashtable. AddScope and the Scope setter only ever add tokens, and HasScope checks the requested
' tokens against that set.
Imports com.TheSilentGroup.Fluorine
Imports System.Linq

Public Class State
    Inherits ASObject

    Private _scope As New Hashtable

    Public Sub New()

        ' Seeding every key means the getters return 0 or an empty string before anything is set.
        Me("UserKey") = 0
        Me("CompanyKey") = 0
        Me("Scope") = ""
        Me("Method") = ""
        Me("Data") = ""

    End Sub

	Public Function HasScope(Scope As String) As Boolean

		HasScope = False
		Dim PassCount As Integer = 0

		Scope = Scope.Replace("+", " ")

		Dim iDE As IDictionaryEnumerator = Me._scope.GetEnumerator()
		While (iDE.MoveNext())
			Dim de As DictionaryEntry = iDE.Current
			For Each part As String In Scope.Split(" ")
				If de.Key = part Then
					PassCount += 1
					Exit For
				End If
			Next
		End While

		' Each table key counts at most once, so "read+write" against the keys read and write
		' gives 2 of 2 parts and True, while "read read" gives 1 of 2 and False.
		If PassCount = Scope.Split(" ").Length Then HasScope = True

	End Function

	Public Sub AddScope(Scope As String)

		Scope = Scope.Replace("+", " ")

		For Each part As String In Scope.Split(" ")
            If Not _scope.Contains(part) Then
                _scope.Add(part, part)
            End If
        Next

        Me("Scope") = ""

		' The "+"-joined text follows the hashtable's enumeration order, not the order in which
		' tokens were added.
		Dim iDE As IDictionaryEnumerator = Me._scope.GetEnumerator()
		While (iDE.MoveNext())
			Dim de As DictionaryEntry = iDE.Current
			
			If Me("Scope").ToString.Length > 0 Then
				Me("Scope") = Me("Scope").ToString() & "+"
			End If

            Me("Scope") = Me("Scope").ToString() & de.Value
        End While

	End Sub

	Public Property UserKey As Long
	Get
		Return Me("UserKey")
	End Get
	Set(value As Long)
		Me("UserKey") = value
	End Set
	End Property

	Public Property CompanyKey As Long
		Get
			Return Me("CompanyKey")
		End Get
		Set(value As Long)
			Me("CompanyKey") = value
		End Set
	End Property

	Public Property Scope As String
		Get
			Return Me("Scope")
		End Get
		Set(value As String)

			' Unlike AddScope, this stores the space-separated form, and tokens added earlier stay
			' in the table.
			Me("Scope") = value.Replace("+", " ")

			For Each part As String In value.Replace("+", " ").Split(" ")
				If Not Me._scope.Contains(part) Then
					Me._scope.Add(part, part)
				End If
			Next

		End Set
	End Property

	Public Property Method As String
		Get
			Return Me("Method")
		End Get
		Set(value As String)
			Me("Method") = value
		End Set
	End Property

    Public Property Data As String
        Get
            Return Me("Data")
        End Get
        Set(value As String)
            Me("Data") = value
        End Set
    End Property


End Class
