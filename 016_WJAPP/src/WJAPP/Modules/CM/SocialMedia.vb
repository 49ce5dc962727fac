' Serves client requests for a contact's social media accounts: reading, saving and deleting
' account records through stored procedures, and fetching a Twitter timeline for display. getData,
' updateData, deleteData and getFeed each call initRequest first, then read keys from parms and
' check access, and only after that touch the database through d or call out over HTTP. Their
' results are gathered in data or in added tables and returned by setResponse. The feed path runs
' from getFeed to getTwitterFeed to formatTwitterFeed, which parses each tweet's date and rewrites
' its text as HTML links. Token helpers fetch or cache OAuth tokens, and the IValidation members
' check required fields before a save.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.IPWorksSSL
Imports GALTEVIO.Framework.Converters
Imports System.Text
Imports System.Data.SqlClient
Imports nsoftware
Imports Google.Ads.AdWords.Lib

Namespace WJAPP.Modules.CM
Public Class SocialMedia : Inherits RemoteObjectHandler : Implements IValidation
    'Twitter credentials
    Private Const TWITTER_CONSUMER_KEY As String = "YOUR_TWITTER_CONSUMER_KEY"
    Private Const TWITTER_CONSUMER_SECRET As String = "YOUR_TWITTER_CONSUMER_SECRET"
    Private Const TWITTER_BASE_API_URL As String = "https://api.twitter.com/"
    Private Const TWITTER_BASE_URL As String = "https://www.twitter.com/"
    Private Const TWITTER_AUTH_URL As String = "https://api.twitter.com/oauth2/token"
    ''' <summary>
    ''' The URL already carries a query string with count=10, so getTwitterFeed appends the screen
    ''' name with "&amp;" rather than "?".
    ''' </summary>
    Private Const TWITTER_BASE_FEED_URL As String = "https://api.twitter.com/1.1/statuses/user_timeline.json?count=10"
    ''' <summary>
    ''' A hashtag link is built as this prefix, then the tag text, then
    ''' TWITTER_HASHTAG_SEARCH_CLOSE.
    ''' </summary>
    Private Const TWITTER_HASHTAG_SEARCH_OPEN As String = "https://www.twitter.com/hashtag/"
    Private Const TWITTER_HASHTAG_SEARCH_CLOSE As String = "?src=hash"
    Private Const TWITTER_TOKEN As String = "YOUR_TWITTER_BEARER_TOKEN"

    'LinkedIn credentials
    Private Const LINKEDIN_API_KEY As String = "YOUR_LINKEDIN_API_KEY"
    Private Const LINKEDIN_SECRET_KEY As String = "YOUR_LINKEDIN_SECRET_KEY"
    Private Const LINKEDIN_OAUTH_TOKEN As String = "YOUR_LINKEDIN_OAUTH_TOKEN"
    Private Const LINKEDIN_OAUTH_SECRET As String = "YOUR_LINKEDIN_OAUTH_SECRET"
    Private Const LINKEDIN_REDIRECT_URL As String = ""
    Private Const LINKEDIN_OAUTH_BASE_URL As String = "https://www.linkedin.com/uas/oauth2/"
    ''' <summary>
    ''' The URL ends with "&amp;state=" so that getLinkedInToken can append its encrypted return
    ''' path directly.
    ''' </summary>
    Private Const LINKEDIN_OAUTH_URL As String = "https://www.linkedin.com/uas/oauth2/authorization?response_type=code&client_id=" + LINKEDIN_API_KEY + "&redirect_uri=" + LINKEDIN_REDIRECT_URL + "&state="
    ''' <summary>
    ''' The URL ends with "&amp;code=" so that getLinkedInFeed can append the authorization code
    ''' taken from socialMediaAuth.
    ''' </summary>
    Private Const LINKEDIN_TOKEN_URL As String = "https://www.linkedin.com/uas/oauth2/accessToken?grant_type=authorization_code&client_id=" + LINKEDIN_API_KEY + "&client_secret=" + LINKEDIN_SECRET_KEY + "&redirect_uri=" + LINKEDIN_REDIRECT_URL + "&code="
    Private Const LINKEDIN_BASE_PROFILE_URL As String = "https://api.linkedin.com/v1/people/id="
    Private Const LINKEDIN_BASE_CONNECTION_URL As String = "https://api.linkedin.com/v1/people/~/connections&format=json"

    ''' <summary>
    ''' Maps each validated column to the label shown in validation messages, and is passed to
    ''' Validation in updateData; it is filled once per instance by columns().
    ''' </summary>
    Private columnMap As Hashtable = columns()

    Public Function getData(ByVal request As ASObject) As ASObject
        Dim contactKey As Long
        Dim socialMediaKey As Long

        If Not initRequest(request, True) Then
            Return response
        End If

        ' A blank or missing key becomes 0, which checkAccess and the stored procedures then see
        ' as the key value.
        contactKey = OverrideBlank(parms("contactKey"), 0, "")
        socialMediaKey = OverrideBlank(parms("socialMediaKey"), 0, "")

        If Not checkAccess("tUser_Contact", contactKey, "useContacts", True) Then
            Return setResponseAccessDenied()
        End If

        d.RemoveParameters()
        d.AddParameter("@SocialMediaKey", socialMediaKey)
        dt = d.ExecuteDataTable("sptSocialMediaGet")
        ' Rejects the request when the record belongs to a different contact, so a caller cleared
        ' for one contact cannot read another contact's record by guessing its key. When no row
        ' comes back, the check is skipped and an empty table is returned.
        If d.Populated AndAlso OverrideBlank(dt.Rows(0)("EntityKey"), 0, "") <> contactKey Then
            Return setResponseAccessDenied()
        End If
        addTable(dt, "socialMedia")

        'Get authentication token
        If d.Populated Then
            Dim oauth As New Oauth
            Dim dr As DataRow = dt.Rows(0)

            With oauth
                .AccessToken = TWITTER_CONSUMER_KEY
                .ClientSecret = TWITTER_CONSUMER_SECRET
            End With
        End If

        Return setResponse()
    End Function

    Public Function updateData(ByVal request As ASObject) As ASObject
        Dim contactKey As Long
        Dim ownerKey As Long
        Dim socialMediaKey As Long

        If Not initRequest(request, True) Then
            Return response
        End If

        contactKey = OverrideBlank(parms("contactKey"), 0, "")
        ' The ?( ) operator yields Nothing when no user row exists, and OverrideNull then turns
        ' that into owner key 0.
        ownerKey = OverrideNull(f.GetUserRow(contactKey)?("OwnerKey"), 0)
        socialMediaKey = OverrideBlank(parms("socialMediaKey"), 0, "")

        Dim channelName As String = "useContacts"
        ' A caller who is not the contact's owner also needs the editOtherContacts channel. For
        ' example, with userKey 5 and ownerKey 9, the channel string becomes
        ' "useContacts,editOtherContacts".
        If userKey <> ownerKey Then
            channelName += ",editOtherContacts"
        End If

        If Not checkAccess("tUser_Contact", contactKey, channelName, False) Then
            Return setResponseAccessDenied()
        End If

        ' A key of 0 means a new record, so there is no existing row to check for ownership. A
        ' positive key must belong to this contact.
        If socialMediaKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@SocialMediaKey", socialMediaKey)
            dt = d.ExecuteDataTable("sptSocialMediaGet")
            If d.Populated AndAlso OverrideBlank(dt.Rows(0)("EntityKey"), 0, "") <> contactKey Then
                Return setResponseAccessDenied()
            End If
        End If

        Dim validation As New Validation(Me, columnMap, parms, userKey)
        validation.errorColumn = "Errors"

        ' Fields are written only when SocialMediaSiteID and SocialMediaUserID are present;
        ' otherwise the validation messages collected in parms("Errors") are returned as the row
        ' error.
        If validateData(validation) Then
            Try
                d.RemoveParameters()
                d.AddParameter("@SocialMediaKey", SqlDbType.Int, 16, DBValue(socialMediaKey))
                d.AddParameter("@Entity", SqlDbType.VarChar, 50, DBValue(OverrideBlank(parms.Item("Entity"))))
                d.AddParameter("@EntityKey", SqlDbType.Int, 16, parms.Item("EntityKey"), 0)
                d.AddParameter("@SocialMediaSiteID", SqlDbType.VarChar, 200, parms.Item("SocialMediaSiteID"), 0)
                d.AddParameter("@SocialMediaUserID", SqlDbType.VarChar, 1000, parms.Item("SocialMediaUserID"), 0)
                d.ExecNonQuery("sptSocialMediaUpdate")

                ' The update procedure returns the saved record's key, so a value of 0 or below is
                ' reported as error "-1". A positive value replaces socialMediaKey, which gives a
                ' new record its assigned key.
                If d.ReturnValue <= 0 Then
                    appendError("-1", "row", "")
                Else
                    socialMediaKey = d.ReturnValue
                End If
            Catch ex As Exception
                appendError("-1", "row", "")
            End Try
        Else
            appendError(parms("Errors"), "row", "")
        End If

        ' The key goes back to the client even on failure. It stays 0 for a failed insert, or
        ' stays the original key for a failed update.
        data.Add("SocialMediaKey", socialMediaKey)

        Return setResponse()
    End Function

    Public Function deleteData(ByVal request As ASObject) As ASObject
        Dim contactKey As Long
        Dim ownerKey As Long
        Dim socialMediaKey As Long

        If Not initRequest(request, True) Then
            Return response
        End If

        contactKey = OverrideBlank(parms("contactKey"), 0, "")
        ownerKey = OverrideNull(f.GetUserRow(contactKey)?("OwnerKey"), 0)
        socialMediaKey = OverrideBlank(parms("socialMediaKey"), 0, "")

        Dim channelName As String = "useContacts"
        If userKey <> ownerKey Then
            channelName += ",editOtherContacts"
        End If

        If Not checkAccess("tUser_Contact", contactKey, channelName, False) Then
            Return setResponseAccessDenied()
        End If

        d.RemoveParameters()
        d.AddParameter("@SocialMediaKey", socialMediaKey)
        dt = d.ExecuteDataTable("sptSocialMediaGet")
        ' Unlike updateData, a missing row is also treated as access denied, so key 0 or a deleted
        ' key returns a denial instead of a delete error.
        If Not d.Populated OrElse OverrideBlank(dt.Rows(0)("EntityKey"), 0, "") <> contactKey Then
            Return setResponseAccessDenied()
        End If

        Try
            d.RemoveParameters()
            d.AddParameter("@SocialMediaKey", SqlDbType.Int, 16, socialMediaKey)
            d.ExecNonQuery("sptSocialMediaDelete")
        Catch ex As Exception
            ' A failed delete is reported with error code "-2", which sets it apart from the "-1"
            ' used by updateData.
            appendError("-2", "row", "")
        End Try

        Return setResponse()
    End Function

    Public Function getFeed(ByVal request As ASObject) As ASObject
        Dim contactKey As Long
        Dim salesCompanyKey As Long
        Dim twitterID As String
        Dim socialMediaAuth As String

        If Not initRequest(request, True) Then
            Return response
        End If

        contactKey = OverrideBlank(parms("contactKey"), 0, "")
        salesCompanyKey = OverrideBlank(parms("salesCompanyKey"), 0, "")
        twitterID = OverrideBlank(parms("twitterID"))
        socialMediaAuth = OverrideBlank(parms("socialMediaAuth"))

        Dim socialMediaFeed As Array = New Object() {}

        ' A positive salesCompanyKey switches the check to company access, and the contact key is
        ' not checked in that case.
        If salesCompanyKey > 0 Then
            If Not checkAccess("tCompany", salesCompanyKey) Then
                Return setResponseAccessDenied()
            End If
        Else
            If Not checkAccess("tUser_Contact", contactKey, "useContacts") Then
                Return setResponseAccessDenied()
            End If
        End If

        ' An error inside the feed fetch is already recorded by getTwitterFeed, which returns an
        ' empty array, so twitterFeed is still added to data.
        socialMediaFeed = getTwitterFeed(twitterID)

        data.Add("twitterFeed", socialMediaFeed)

        Return setResponse()
    End Function

    Private Function getTwitterFeed(ByVal twitterID As String) As Array
        Dim _
        jsonObj As New ASObject,
        feedData As Array = New Object() {},
        user As New DBSession

        Try
            Dim feedResponse As New ASObject
            Dim jsonResponseString As String
            Dim serializer As New WJsonSerializer
            ' The current user's session supplies the time zone index used to convert tweet times
            ' to local time.
            user.Load("user", userKey)
            jsonResponseString = HTTPService.Send(TWITTER_BASE_FEED_URL & "&screen_name=" & twitterID,,,, "Authorization: Bearer " + TWITTER_TOKEN)
            ' The timeline is a top-level JSON array, and the code reads it back under the "array"
            ' key of the deserialized object.
            jsonObj = serializer.DeserializeObject(jsonResponseString)
            feedData = formatTwitterFeed(jsonObj("array"), user.TimeZoneIndex, user.Culture)
            feedResponse("requestDate") = Now
            feedResponse("feedData") = feedData
        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try

        Return feedData
    End Function

    ''' <summary>
    ''' Rewrites each tweet in place: it adds a relative or absolute postTimestamp, swaps the shown
    ''' user for the original author on retweets, and replaces hashtag, URL and mention spans in the
    ''' text with HTML anchors. The same array is returned.
    ''' </summary>
    Private Function formatTwitterFeed(ByVal feedArray As Array, ByVal timeZoneIndex As Integer, ByVal culture As Integer) As Array
        Dim datePosted As DateTime, postTimestamp As String = "", postText As String = ""

        For Each entry As ASObject In feedArray
            datePosted = dateParse(entry("created_at"), timeZoneIndex)

            'Format date correctly
            If DateDiff(DateInterval.Minute, datePosted, Now) < 60 Then
                postTimestamp = DateDiff(DateInterval.Minute, datePosted, Now).ToString + "m"
            ElseIf DateDiff(DateInterval.Hour, datePosted, Now) < 24 Then
                postTimestamp = DateDiff(DateInterval.Hour, datePosted, Now).ToString + "h"
            ElseIf DateDiff(DateInterval.Month, datePosted, Now) < 12 Then
                postTimestamp = DatePart(DateInterval.Day, datePosted).ToString + " " + toMonthAbv(DatePart(DateInterval.Month, datePosted))
            Else
                postTimestamp = DatePart(DateInterval.Day, datePosted).ToString + " " + toMonthAbv(DatePart(DateInterval.Month, datePosted)) + " " + DatePart(DateInterval.Year, datePosted).ToString
            End If

            postText = entry("text")

            'In case the post was a retweet, correct the user being displayed
            If entry.ContainsKey("retweeted_status") Then
                entry("user") = entry("retweeted_status")("user")
            End If

            'Clean up the text
            Dim entityInfo As ASObject = entry("entities")

            ' Entity positions are character offsets into the original text, so every replacement
            ' must be applied from the end of the string backwards.
            If entityInfo.Count > 0 Then
                ' DescendingComparer orders replaceMap by start index from highest to lowest. For
                ' example, with a hashtag at 10 and a URL at 20, the URL is replaced first, so the
                ' longer anchor inserted at 20 does not shift offset 10. Two entities with the
                ' same start index would make SortedList.Add throw.
                Dim replaceHash As Hashtable,
    replaceMap As New SortedList(New DescendingComparer),
    startCharIndex As Integer

                'hashtags
                For Each hashTag In entityInfo("hashtags")
                    replaceHash = New Hashtable
                    startCharIndex = hashTag("indices")(0)
                    replaceHash.Add("startCharIndex", startCharIndex)
                    ' Each entity's indices hold the start offset and the end offset, so the
                    ' length to remove is end minus start. For example, indices 10 and 15 remove 5
                    ' characters.
                    replaceHash.Add("stringLength", hashTag("indices")(1) - startCharIndex)
                    replaceHash.Add("link", "<a target='_blank' href='" & TWITTER_HASHTAG_SEARCH_OPEN & hashTag("text") & TWITTER_HASHTAG_SEARCH_CLOSE & "'>" & "&#35;" & hashTag("text") & "</a>")
                    replaceMap.Add(startCharIndex, replaceHash)
                Next

                For Each mediaURL In entityInfo("urls")
                    replaceHash = New Hashtable
                    startCharIndex = mediaURL("indices")(0)
                    replaceHash.Add("startCharIndex", startCharIndex)
                    replaceHash.Add("stringLength", mediaURL("indices")(1) - startCharIndex)
                    replaceHash.Add("link", "<a target='_blank' href='" & mediaURL("url") & "'>" & mediaURL("display_url") & "</a>")
                    replaceMap.Add(startCharIndex, replaceHash)
                Next

                For Each mentionedUser In entityInfo("user_mentions")
                    replaceHash = New Hashtable
                    startCharIndex = mentionedUser("indices")(0)
                    replaceHash.Add("startCharIndex", startCharIndex)
                    replaceHash.Add("stringLength", mentionedUser("indices")(1) - startCharIndex)
                    ' The "@" stays outside the anchor, while the removed span includes the "@"
                    ' from the original text.
                    replaceHash.Add("link", "@<a target='_blank' href='" & TWITTER_BASE_URL & mentionedUser("screen_name") & "'>" & mentionedUser("screen_name") & "</a>")
                    replaceMap.Add(startCharIndex, replaceHash)
                Next

                For Each dic As DictionaryEntry In replaceMap
                    ' Removing the span and then inserting the link at the same offset replaces
                    ' the entity text with its anchor.
                    postText = postText.Remove(dic.Value("startCharIndex"), dic.Value("stringLength"))
                    postText = postText.Insert(dic.Value("startCharIndex"), dic.Value("link"))
                Next
            End If

            entry("text") = postText
            entry("postTimestamp") = postTimestamp
        Next

        Return feedArray
    End Function

    ''' <summary>
    ''' Uses the client credentials grant: it sends the consumer key and secret, joined by ":" and
    ''' Base64-encoded, as Basic authorization. It returns the access_token from the JSON reply, or
    ''' an empty string after recording the error.
    ''' </summary>
    Private Function getTwitterToken() As String
        Dim auth, jsonResponseString As String, _
        jsonObj As ASObject, _
        serializer As WJsonSerializer, _
        token As String = ""

        Try
            serializer = New WJsonSerializer
            auth = Convert.ToBase64String(ASCIIEncoding.UTF8.GetBytes(TWITTER_CONSUMER_KEY & ":" & TWITTER_CONSUMER_SECRET))
            jsonResponseString = HTTPService.Send(TWITTER_AUTH_URL, "grant_type=client_credentials", HTTPService.HTTPMethod.HTTP_POST, "application/x-www-form-urlencoded", "Authorization: Basic " & auth)
            jsonObj = serializer.DeserializeObject(jsonResponseString)
            token = jsonObj("access_token")
        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try

        Return token
    End Function

    ''' <summary>
    ''' With socialMediaAuth set, exchanges the decrypted authorization code for a token and stores
    ''' it against the current user. Without it, getSocialMediaToken supplies a cached token or
    ''' starts authorization. The profile is requested only when a token was obtained.
    ''' </summary>
    Private Function getLinkedInFeed(ByVal socialMediaUserID As String, ByVal socialMediaKey As Long, ByVal entity As String, ByVal entityKey As Long, Optional ByVal socialMediaAuth As String = "") As Array
        Dim _
        jsonResponseString As String, _
        jsonObj As New ASObject, _
        feedData As Array = New Object() {}, _
        user As New DBSession, _
        token As String = ""

        Try
            If socialMediaAuth.Length > 0 Then
                Dim serializer As New WJsonSerializer
                Dim tokenResponseString As String
                Dim tokenObj As New ASObject

                'Exchange the authorization code for a token and cache it
                socialMediaAuth = Decrypt(socialMediaAuth, True, False).Split("|"c)(0)
                tokenResponseString = HTTPService.Send(LINKEDIN_TOKEN_URL + socialMediaAuth, "", HTTPService.HTTPMethod.HTTP_POST)
                tokenObj = serializer.DeserializeObject(tokenResponseString)
                token = tokenObj("access_token")
                ' expires_in counts seconds from now, so a reply of 3600 stores an expiration one
                ' hour ahead, which getSocialMediaToken later compares against Now.
                Dim expirationDate As DateTime = DateAdd(DateInterval.Second, tokenObj("expires_in"), Now)
                d.RemoveParameters()
                d.AddParameter("@SocialMediaSiteID", "LinkedIn")
                d.AddParameter("@Entity", "tUser")
                d.AddParameter("@EntityKey", userKey)
                d.AddParameter("@Token", token)
                d.AddParameter("@ExpirationDate", expirationDate)
                d.ExecNonQuery("sptSocialMediaTokenUpdate")
            Else
                'Get Cached token or get a new one
                token = getSocialMediaToken("LinkedIn", "tUser", userKey, socialMediaKey, entity, entityKey)
            End If

            If token.Length > 0 Then
                ' Two headers are passed in a single argument, separated by "^".
                jsonResponseString = HTTPService.Send(LINKEDIN_BASE_PROFILE_URL + socialMediaUserID, , , , "x-li-format: json^Authorization: Bearer " & token, True)
            End If
        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try

        Return feedData
    End Function

    Private Sub getLinkedInToken(ByVal socialMediaTokenKey As Long, ByVal socialMediaKey As Long, ByVal entity As String, ByVal entityKey As Long)
        Dim url As String = "http://localhost/wjapp/"
        ' The state value carries an encrypted return path that holds the entity key and social
        ' media key joined by ";". For example, keys 42 and 7 give "k=42;7". The URL is handed to
        ' the client as getAuthToken rather than fetched here.
        data.Add("getAuthToken", LINKEDIN_OAUTH_URL + Encrypt(url + "?aid=cm.contacts.edit&k=" + entityKey.ToString + ";" + socialMediaKey.ToString))
    End Sub

    ''' <summary>
    ''' Looks up a cached token for the site and owning entity and returns it while it is unexpired.
    ''' Otherwise a Twitter request fetches a fresh token, which is not stored here. A LinkedIn
    ''' request puts an authorization URL in the response and returns an empty string, so callers
    ''' skip the API call.
    ''' </summary>
    Private Function getSocialMediaToken(ByVal socialMediaSiteID As String, ByVal tokenEntity As String, ByVal tokenEntityKey As Long, Optional ByVal socialMediaKey As Long = 0, Optional ByVal socialMediaEntity As String = "Contact", Optional ByVal socialMediaEntityKey As Long = 0) As String
        Dim socialMediaTokenKey As Long = 0, dr As DataRow, token As String = ""

        d.RemoveParameters()
        d.AddParameter("@SocialMediaSiteID", socialMediaSiteID)
        d.AddParameter("@Entity", tokenEntity)
        d.AddParameter("@EntityKey", tokenEntityKey)
        dr = d.ExecuteDataRow("sptSocialMediaTokenGet")

        If d.Populated Then
            socialMediaTokenKey = dr("SocialMediaTokenKey")

            ' A blank expiration date is replaced by 1/1/2079, which makes such a token count as
            ' unexpired.
            If OverrideBlank(dr("ExpirationDate"), #1/1/2079#, "") > Now Then
                token = dr("Token")
            End If
        End If

        If token.Length = 0 Then
            Select Case socialMediaSiteID
                Case "Twitter"
                    token = getTwitterToken()
                Case "LinkedIn"
                    getLinkedInToken(socialMediaTokenKey, socialMediaKey, socialMediaEntity, socialMediaEntityKey)
            End Select
        End If

        Return token
    End Function

    ''' <summary>
    ''' Expects space-separated fields in the order weekday, month abbreviation, day, hh:mm:ss,
    ''' offset and year. It builds the time as UTC, does not read the offset field, and converts the
    ''' result to the user's zone through ToLocalTime.
    ''' </summary>
    Private Function dateParse(ByVal unformattedDate As String, ByVal timeZoneIndex As Integer) As DateTime
        Dim dateParts As Array = unformattedDate.Split(" ")
        Dim timeParts As Array = dateParts(3).ToString.Split(":")
        ' An unrecognized month name yields 0, which makes the DateTime constructor throw. The
        ' caller's catch in getTwitterFeed then records the error.
        Dim convMonth As Integer = toMonthIndex(dateParts(1))
        Dim day As Integer = dateParts(2)
        Dim year As Integer = dateParts(5)
        Dim hour As Integer = timeParts(0)
        Dim minutes As Integer = timeParts(1)
        Dim seconds As Integer = timeParts(2)
        Dim utcTime As DateTime = New DateTime(year, convMonth, day, hour, minutes, seconds, 0, DateTimeKind.Utc)
        Return ToLocalTime(utcTime.ToLongDateString & " " & utcTime.ToLongTimeString, timeZoneIndex)
    End Function

    ''' <summary>
    ''' Returns Nothing for any index outside 1 to 12.
    ''' </summary>
    Private Function toMonthAbv(ByVal monthIndex As Integer) As String
        Dim monthAbv As String = Nothing

        Select Case monthIndex
            Case 1
                monthAbv = "Jan"
            Case 2
                monthAbv = "Feb"
            Case 3
                monthAbv = "Mar"
            Case 4
                monthAbv = "Apr"
            Case 5
                monthAbv = "May"
            Case 6
                monthAbv = "Jun"
            Case 7
                monthAbv = "Jul"
            Case 8
                monthAbv = "Aug"
            Case 9
                monthAbv = "Sep"
            Case 10
                monthAbv = "Oct"
            Case 11
                monthAbv = "Nov"
            Case 12
                monthAbv = "Dec"
        End Select

        Return monthAbv
    End Function

    ''' <summary>
    ''' Matching is case-sensitive, and any other name returns the default value 0.
    ''' </summary>
    Private Function toMonthIndex(ByVal monthName As String) As Integer
        Dim monthIndex As Integer

        Select Case monthName
            Case "Jan"
                monthIndex = 1
            Case "Feb"
                monthIndex = 2
            Case "Mar"
                monthIndex = 3
            Case "Apr"
                monthIndex = 4
            Case "May"
                monthIndex = 5
            Case "Jun"
                monthIndex = 6
            Case "Jul"
                monthIndex = 7
            Case "Aug"
                monthIndex = 8
            Case "Sep"
                monthIndex = 9
            Case "Oct"
                monthIndex = 10
            Case "Nov"
                monthIndex = 11
            Case "Dec"
                monthIndex = 12
        End Select

        Return monthIndex
    End Function

    ''' <summary>
    ''' Orders keys numerically from highest to lowest. If either key cannot be converted to an
    ''' integer, it falls back to an ordinary ascending string comparison.
    ''' </summary>
    Private Class DescendingComparer : Implements IComparer
        Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim intX, intY As Integer

            Try
                intX = Convert.ToInt32(x)
                intY = Convert.ToInt32(y)
                ' Multiplying by -1 reverses the natural order, so for example 20 sorts before 10.
                Return intX.CompareTo(intY) * -1
            Catch ex As Exception
                Return x.ToString.CompareTo(y.ToString)
            End Try
        End Function
    End Class

#Region "IValidation Members"

    ''' <summary>
    ''' Performs no checks and always reports the import as valid.
    ''' </summary>
    Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        Dim isValid As Boolean = True

        Return isValid
    End Function

    ''' <summary>
    ''' Marks both fields as required on the Validation object and returns True only when no row
    ''' errors were recorded. updateData relies on this result before writing.
    ''' </summary>
    Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
        With validation
            .required("SocialMediaSiteID")
            .required("SocialMediaUserID")
            Return Not .rowErrorsExist
        End With
    End Function

    Private Function columns() As Hashtable
        Dim columnMap As New Hashtable

        columnMap.Add("SocialMediaSiteID", "Social Media Site")
        columnMap.Add("SocialMediaUserID", "User ID/Handle")

        Return columnMap
    End Function

#End Region

End Class
End Namespace
