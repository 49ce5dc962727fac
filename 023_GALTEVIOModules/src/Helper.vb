''' <summary>
''' The value, XML and drop-down helpers the pages and services call by plain name: each hands on to
''' the member of the framework's Utilities with that name (picking its overload from the values
''' passed), one instance per thread. Only helpers that keep no state are here; the error list
''' (ErrorAdd, ErrorCount) belongs to each page's own Utilities.
''' </summary>
Friend Module Helper

    ''' <summary>The path separator the file pages join folder names with (Windows paths; MONO_IOMAP maps them).</summary>
    Public Const gsSlash As String = "\"

    ''' <summary>
    ''' Holds one instance per thread. A ThreadStatic field gets no per-thread initializer, so each
    ''' new thread starts with Nothing, builds its own instance on its first call through Forward or
    ''' parseAuth, and reuses it after that.
    ''' </summary>
    <ThreadStatic> Private _utilities As GALTEVIO.Framework.Utilities

    ''' <summary>
    ''' Binds by name at run time through CallByName. The overload is picked from the runtime types
    ''' of args, so a misspelled name or an argument list that matches no overload fails only when
    ''' it is called, never at compile time.
    ''' </summary>
    Private Function Forward(ByVal name As String, ByVal args() As Object) As Object
        If _utilities Is Nothing Then _utilities = New GALTEVIO.Framework.Utilities
        Return CallByName(_utilities, name, CallType.Method, args)
    End Function

    ''' <summary>
    ''' Each ParamArray wrapper returns Object, and the caller converts the late-bound result
    ''' itself. The string handed to Forward must match the Utilities member name exactly.
    ''' </summary>
    Public Function OverrideNull(ByVal ParamArray args() As Object) As Object
        Return Forward("OverrideNull", args)
    End Function

    Public Function OverrideBlank(ByVal ParamArray args() As Object) As Object
        Return Forward("OverrideBlank", args)
    End Function

    Public Function DBValue(ByVal ParamArray args() As Object) As Object
        Return Forward("DBValue", args)
    End Function

    Public Function DBBool(ByVal ParamArray args() As Object) As Object
        Return Forward("DBBool", args)
    End Function

    Public Function DBSafe(ByVal ParamArray args() As Object) As Object
        Return Forward("DBSafe", args)
    End Function

    Public Function SQLValue(ByVal ParamArray args() As Object) As Object
        Return Forward("SQLValue", args)
    End Function

    Public Function CheckBoxBoolVal(ByVal ParamArray args() As Object) As Object
        Return Forward("CheckBoxBoolVal", args)
    End Function

    Public Function CheckBoxDBVal(ByVal ParamArray args() As Object) As Object
        Return Forward("CheckBoxDBVal", args)
    End Function

    Public Function BuildLink(ByVal ParamArray args() As Object) As Object
        Return Forward("BuildLink", args)
    End Function

    Public Function GetAppSetting(ByVal ParamArray args() As Object) As Object
        Return Forward("GetAppSetting", args)
    End Function

    Public Function EndsWith(ByVal ParamArray args() As Object) As Object
        Return Forward("EndsWith", args)
    End Function

    Public Function FolderExists(ByVal ParamArray args() As Object) As Object
        Return Forward("FolderExists", args)
    End Function

    Public Function FileExtension(ByVal ParamArray args() As Object) As Object
        Return Forward("FileExtension", args)
    End Function

    Public Function FormatDate(ByVal ParamArray args() As Object) As Object
        Return Forward("FormatDate", args)
    End Function

    Public Function ShortDate(ByVal ParamArray args() As Object) As Object
        Return Forward("ShortDate", args)
    End Function

    Public Function ValidateDate(ByVal ParamArray args() As Object) As Object
        Return Forward("ValidateDate", args)
    End Function

    Public Function Encrypt(ByVal ParamArray args() As Object) As Object
        Return Forward("Encrypt", args)
    End Function

    Public Function Decrypt(ByVal ParamArray args() As Object) As Object
        Return Forward("Decrypt", args)
    End Function

    Public Function DDSetSelected(ByVal ParamArray args() As Object) As Object
        Return Forward("DDSetSelected", args)
    End Function

    Public Function DDBuildDropDown(ByVal ParamArray args() As Object) As Object
        Return Forward("DDBuildDropDown", args)
    End Function

    Public Function XMLGetNodeValue(ByVal ParamArray args() As Object) As Object
        Return Forward("XMLGetNodeValue", args)
    End Function

    Public Function XMLGetAttrValue(ByVal ParamArray args() As Object) As Object
        Return Forward("XMLGetAttrValue", args)
    End Function

    Public Function XMLSetNodeValue(ByVal ParamArray args() As Object) As Object
        Return Forward("XMLSetNodeValue", args)
    End Function

    Public Function XMLSetAttrValue(ByVal ParamArray args() As Object) As Object
        Return Forward("XMLSetAttrValue", args)
    End Function

    Public Function XMLAppendChild(ByVal ParamArray args() As Object) As Object
        Return Forward("XMLAppendChild", args)
    End Function

    Public Function XMLAppendChildXML(ByVal ParamArray args() As Object) As Object
        Return Forward("XMLAppendChildXML", args)
    End Function

    Public Function getEncryptedAuthToken(ByVal ParamArray args() As Object) As Object
        Return Forward("getEncryptedAuthToken", args)
    End Function

    ''' <summary>
    ''' Calls Utilities directly rather than through Forward, so userKey and companyKey bind ByRef
    ''' and the caller's variables receive what parseAuth sets. It repeats Forward's lazy creation
    ''' because it may be the first helper a thread calls.
    ''' </summary>
    Public Function parseAuth(ByVal auth As String, ByRef userKey As Long, ByRef companyKey As Long, Optional ByVal legacy As Boolean = False) As Boolean
        If _utilities Is Nothing Then _utilities = New GALTEVIO.Framework.Utilities
        Return _utilities.parseAuth(auth, userKey, companyKey, legacy)
    End Function

    Public Function FileExists(ByVal ParamArray args() As Object) As Object
        Return Forward("FileExists", args)
    End Function

    Public Function ToLocalDate(ByVal ParamArray args() As Object) As Object
        Return Forward("ToLocalDate", args)
    End Function

    ''' <summary>Each non-blank item of a delimited list (e.g. "12,40") as both key and value; repeats count once.</summary>
    Public Function DelimitedListToHashTable(ByVal list As String, ByVal delimiter As String) As Hashtable
        ' Hashtable keys compare case-sensitively here, so "a" and "A" both stay as separate
        ' entries.
        Dim ht As New Hashtable
        ' A Nothing list becomes an empty table. RemoveEmptyEntries drops the empty piece in
        ' "12,,40", but it keeps the single space in "12, ,40", which the Trim and length check
        ' below then discard.
        For Each item As String In If(list, "").Split(New String() {delimiter}, StringSplitOptions.RemoveEmptyEntries)
            item = item.Trim
            ' ContainsKey guards Add, which throws on a repeated key. For example, "12,40,12"
            ' gives two entries, 12 and 40.
            If item.Length > 0 AndAlso Not ht.ContainsKey(item) Then ht.Add(item, item)
        Next
        Return ht
    End Function

    ''' <summary>
    ''' Forwarded like the other wrappers, so if Utilities lacks this member the call fails only at
    ''' run time.
    ''' </summary>
    Public Function MimeType(ByVal ParamArray args() As Object) As Object
        Return Forward("MimeType", args)
    End Function

End Module
