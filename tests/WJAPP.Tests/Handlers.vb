''' <summary>What the handler tests share: a user's rights with some denied, and a handler request.</summary>
Friend Module Handlers

    ''' <summary>The rights of user 7 of company 3 with the named rights denied; the rights are given, so no database is asked.</summary>
    Friend Function Without(ParamArray rightIDs As String()) As Rights
        Dim rights As New Rights(7, 3, False)
        Dim cache = CType(GetType(Rights).GetField("right", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(rights), ASObject)
        For Each rightID In rightIDs
            cache(rightID) = False
        Next
        Return rights
    End Function

    Friend Function Request(parameters As ASObject) As ASObject
        Return New ASObject From {{"parameters", parameters}, {"authentication", ""}}
    End Function

End Module
