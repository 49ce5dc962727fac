' Holds the outcome of an entity detail lookup: a status, the resource name, the entity key and,
' for an allowed lookup, the record. Each shared factory fixes one status and passes its arguments
' to createResult, so every outcome is built the same way.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
	Public Class APIEntityDetailResult
		Public Property Status As APIEntityDetailStatus
		Public Property Resource As String
		Public Property EntityKey As Long
		''' <summary>
		''' Only AllowedResult supplies a record; every other factory leaves it Nothing.
		''' </summary>
		Public Property Record As ASObject

		Public Shared Function AllowedResult(resource As String, entityKey As Long, record As ASObject) As APIEntityDetailResult
			Return createResult(APIEntityDetailStatus.Allowed, resource, entityKey, record)
		End Function

		Public Shared Function DeniedResult(resource As String, entityKey As Long) As APIEntityDetailResult
			Return createResult(APIEntityDetailStatus.AccessDenied, resource, entityKey, Nothing)
		End Function

		Public Shared Function NotFoundResult(resource As String, entityKey As Long) As APIEntityDetailResult
			Return createResult(APIEntityDetailStatus.NotFound, resource, entityKey, Nothing)
		End Function

		''' <summary>
		''' No resource name is taken here, so Resource becomes the empty string rather than
		''' Nothing.
		''' </summary>
		Public Shared Function UnsupportedResult(entityKey As Long) As APIEntityDetailResult
			Return createResult(APIEntityDetailStatus.Unsupported, String.Empty, entityKey, Nothing)
		End Function

		Public Shared Function FailedResult(resource As String, entityKey As Long) As APIEntityDetailResult
			Return createResult(APIEntityDetailStatus.Failed, resource, entityKey, Nothing)
		End Function

		Private Shared Function createResult(status As APIEntityDetailStatus, resource As String, entityKey As Long, record As ASObject) As APIEntityDetailResult
			Return New APIEntityDetailResult With {.Status = status, .Resource = resource, .EntityKey = entityKey, .Record = record}
		End Function
	End Class
End Namespace
