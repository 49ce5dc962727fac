' Serves read-only custom-field definitions for one entity. GET turns each definition row into an
' object with a key, a label, required flags and optional choices, and drops duplicate labels
' through getFieldIndex. POST, PUT and DELETE each answer with responseInvalid.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.API
	Public Class CustomField
		Inherits APIBase

		Public Sub New(ByVal path As String)
			Me.path = path
		End Sub

		Public Overrides Sub getHandler()
			Dim response As New ASObject
			Dim customFields As New GALTEVIO.Framework.CustomFields

			Dim singleValue As ASObject
			Dim recordArray As New ArrayList(300)

			Dim entity As String = ""
			Dim rc As New RemoteObjectRequest(companyKey, userKey)
			Dim _response As New ASObject

			Dim customFieldsDt As New DataTable

			Try
				' Without an entity query value nothing is added to data, so the response carries
				' no customFields entry.
				If request.QueryString.HasKeys Then
					If u.OverrideBlank(request.QueryString("entity")).Length > 0 Then
						entity = request.QueryString("entity")
						customFieldsDt = customFields.getFieldDefinitions(companyKey, entity)

						For Each Row In customFieldsDt.Rows
							' Rows whose DisplayType is 8 are left out of the result.
							If Row("DisplayType") <> 8 Then
								singleValue = New ASObject
								' Example: entity Vendor and FieldName Color give the key
								' CF_Vendor_Color.
								singleValue.Add("key", "CF_" & entity & "_" & Row("FieldName"))
								singleValue.Add("label", Row("Caption"))
								' require always carries the raw Required value, while required=1
								' is added only when that value is true.
								singleValue.Add("require", Row("Required"))
								If Row("Required") Then singleValue.Add("required", 1)

								If Not IsNothing(Row("ValueList")) Then
									If (Row("ValueList").ToString.Length > 0) Then
										Dim al As New List(Of String)

										' A ValueList of A|B|C becomes the choices A, B, C, in
										' that order.
										For Each value In Row("ValueList").split("|")
											al.Add(value)
										Next

										singleValue.Add("choices", al)
									End If
								End If

								' Only the first definition with a given label is kept. Later rows
								' that share the label are skipped.
								If getFieldIndex(recordArray.ToArray(), singleValue) = -1 Then
									recordArray.Add(singleValue)
								End If
							End If
						Next
						data.Add("customFields", recordArray)
					End If
				End If
			Catch ex As Exception
				appendError("Unknown error: " & ex.Message, "", 500, StatusCodes.Empty)
			End Try
		End Sub

		''' <summary>
		''' Scans the array in order, comparing one attribute (label by default). Returns the first
		''' matching index, or -1 when nothing matches or the array is empty.
		''' </summary>
		Private Function getFieldIndex(ByVal fieldArray As Array, ByVal field As ASObject, Optional ByVal attribute As String = "label") As Long
			Dim x As Long = -1
			Dim f As ASObject

			For i As Long = 0 To fieldArray.Length - 1
				f = fieldArray(i)

				If f(attribute) = field(attribute) Then
					x = i
					Exit For
				End If
			Next

			Return x
		End Function
		Public Overrides Sub postHandler()
			responseInvalid()
		End Sub
		Public Overrides Sub putHandler()
			responseInvalid()
		End Sub
		Public Overrides Sub deleteHandler()
			responseInvalid()
		End Sub
	End Class
End Namespace
