''' <summary>
''' Holds an in-memory table of document type definitions in which each row ties a public
''' identifier, a WBXML token value, an enum_XML_Type, a DTD location, a root element name and
''' binary and clear-text MIME types, and answers lookups on any of those keys. The constructor
''' fills the table once through Populate_DTD_Table, which calls Add for each row. Every lookup
''' scans from index 1 and stops at the first match, so the order of the Add calls decides the
''' result wherever keys repeat. The DtdInfo lookups return a default structure on a miss, while the
''' string lookups format the found row as a DOCTYPE declaration followed by a blank line.
''' </summary>
Friend Class DTD_Class

    ''' <summary>
    ''' Members take the values 0 upward in declaration order, so Inline_DTD is 0. That is also what
    ''' an unset XML_Type field holds, which means a DtdInfo returned by a lookup that found nothing
    ''' reports Inline_DTD.
    ''' </summary>
    Public Enum enum_XML_Type As Integer
        Inline_DTD
        Unknown_DTD
        WML_1_0
        WTA_1_0
        WML_1_1
        SI_1_0
        SL_1_0
        CO_1_0
        CHANNEL_1_0
        CHANNEL_1_1
        CHANNEL_1_2
        WML_1_2
        WML_1_3
        PROV_1_0
        WTA_WML_1_2
        EMN_1_0
        DRMREL_1_0
        WV_CSP_1_0
        WV_CSP_1_1
        WV_CSP_1_2
        WV_CSP_1_3
        PROV_Nokia_SE
        WV_SE
        SyncML_Nokia_SE
        Nokia_Landmarks
        Three_GPP_IOTA_MMC
        Loc_1_0
        UAProf
        Other
        SyncML_1_0
        MetInf_1_0
        DevInf_1_0
        SyncML_1_1
        MetInf_1_1
        DevInf_1_1
        SyncML_1_2
        MetInf_1_2
        DevInf_1_2
    End Enum

    ''' <summary>
    ''' One table row. Lookups return it by value as a structure, so changing a returned copy leaves
    ''' the stored row untouched.
    ''' </summary>
    Public Structure DtdInfo
        Public Public_Identifier As String
        ''' <summary>
        ''' This is the key that Get(Hex_Value) matches on. Several rows share a value (0, 1,
        ''' &amp;HD, &amp;H10, &amp;HFD1, &amp;HFD3, &amp;HFD4, &amp;H1200), and through that lookup
        ''' only the first-added row with a given value is reachable.
        ''' </summary>
        Public Hex_Value As Integer
        Public XML_Type As enum_XML_Type
        Public DTD_URL As String
        Public Short_Name As String
        Public Description As String
        Public Mime_Type_WBXML As String
        Public Mime_Type_Clear_Text As String
    End Structure

    ''' <summary>
    ''' Number of rows added, which is also the highest used index of m_DTDs. After construction it
    ''' equals the number of Add calls in Populate_DTD_Table, 76, duplicates included.
    ''' </summary>
    Private m_Count As Integer
    ''' <summary>
    ''' Rows live at indices 1 to m_Count. Slot 0 is allocated by ReDim but never written or
    ''' scanned.
    ''' </summary>
    Private m_DTDs() As DtdInfo

    ''' <summary>
    ''' This is the upper bound of the 1-based scans, not a count of distinct document types, since
    ''' identifiers, tokens and types repeat across rows.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return m_Count
        End Get
    End Property

    ''' <summary>
    ''' Appends one row. The three optional text fields default to empty strings, so rows that omit
    ''' them store empty text rather than Nothing.
    ''' </summary>
    Private Sub Add(Public_Identifier As String, Hex_Value As Integer, DTD_URL As String, XML_Type As enum_XML_Type, Short_Name As String, Optional Description As String = "", Optional Mime_Type_WBXML As String = "", Optional Mime_Type_Clear_Text As String = "")
        ' The count is incremented before resizing, so the new row lands at the new last index.
        ' Preserve keeps earlier rows while the array grows by exactly one slot per call.
        m_Count += 1
        ReDim Preserve m_DTDs(m_Count)
        m_DTDs(m_Count).DTD_URL = DTD_URL
        m_DTDs(m_Count).Hex_Value = Hex_Value
        m_DTDs(m_Count).Public_Identifier = Public_Identifier
        m_DTDs(m_Count).Short_Name = Short_Name
        m_DTDs(m_Count).XML_Type = XML_Type
        m_DTDs(m_Count).Description = Description
        m_DTDs(m_Count).Mime_Type_WBXML = Mime_Type_WBXML
        m_DTDs(m_Count).Mime_Type_Clear_Text = Mime_Type_Clear_Text
    End Sub

    ''' <summary>
    ''' Returns the first row whose token equals Hex_Value. Get(&amp;H0) yields the Inline_DTD row
    ''' and Get(&amp;H1) the Unknown_DTD row, never the CHANNEL, CHARACTERISTIC-LIST or location
    ''' rows added later with those values. Get(&amp;HD) yields the WAPFORUM EMN row rather than the
    ''' OMA one.
    ''' </summary>
    Public Function [Get](Hex_Value As Integer) As DtdInfo
        Dim index As Integer
        Dim DTDi As New DtdInfo

        For index = 1 To m_Count
            ' Exit For stops at the first hit, which is what lets earlier rows shadow later ones
            ' with the same token.
            If m_DTDs(index).Hex_Value = Hex_Value Then
                DTDi = m_DTDs(index)
                Exit For
            End If
        Next

        ' On a miss the result is a fresh DtdInfo with Nothing strings, Hex_Value 0 and XML_Type
        ' Inline_DTD. A caller can detect the miss by Public_Identifier being Nothing, since every
        ' stored row has one.
        Return (DTDi)

    End Function

    ''' <summary>
    ''' Matches by substring: a row wins when its identifier occurs anywhere inside the argument, so
    ''' a string carrying extra text around an identifier still resolves. The argument must not be
    ''' Nothing, because Contains is called on it.
    ''' </summary>
    Public Function [Get](Public_Identifier As String) As DtdInfo
        Dim index As Integer
        Dim DTDi As New DtdInfo

        For index = 1 To m_Count
            ' Order matters for overlapping identifiers. For the argument
            ' CHARACTERISTIC-LIST-BOOKMARK, the BOOKMARK row, added first, matches. For
            ' CHARACTERISTIC-LIST, the BOOKMARK identifier is not contained in it, so the scan
            ' moves on to the plain CHARACTERISTIC-LIST row.
            If Public_Identifier.Contains(m_DTDs(index).Public_Identifier) Then
                DTDi = m_DTDs(index)
                Exit For
            End If
        Next

        Return (DTDi)

    End Function

    '************************************************************************************************
    '* Purpose: in clear text
    '************************************************************************************************
    Public Function [Get](XML_Type As enum_XML_Type) As String
        'FMI: enum_XML_Type.Inline_DTD isn't allowed here
        Dim index As Integer
        Dim DTDi As New DtdInfo
        Dim tmp As String = Nothing

        ' Picks the first row added for the type, so types with several rows resolve to the
        ' earliest. Loc_1_0 yields the LOC INV row with root invocation, and SyncML_1_1 yields the
        ' SYNCML 1.1 row rather than the OMA one.
        For index = 1 To m_Count
            If m_DTDs(index).XML_Type = XML_Type Then
                DTDi = m_DTDs(index)
                Exit For
            End If
        Next

        ' Every enum member has at least one row. A value outside the enum matches none, leaving
        ' DTDi's strings Nothing; VB concatenation treats Nothing as empty text, so a declaration
        ' is still built, with blank name, identifier and location.
        Select Case XML_Type
            Case enum_XML_Type.PROV_Nokia_SE
                ' The provisioning type gets a SYSTEM declaration with the fixed root
                ' CHARACTERISTIC-LIST and no public identifier, using the DTD_URL of the first
                ' PROV_Nokia_SE row, the BOOKMARK row.
                tmp = "<!DOCTYPE CHARACTERISTIC-LIST SYSTEM """ & DTDi.DTD_URL & """>" & vbNewLine & vbNewLine
            Case Else
                ' All other types produce the PUBLIC form from root name, identifier and location.
                ' For example, WML_1_1 gives <!DOCTYPE wml PUBLIC "-//WAPFORUM//DTD WML 1.1//EN"
                ' followed by its DTD_URL in quotes and a closing >, then two line breaks.
                tmp = "<!DOCTYPE " & DTDi.Short_Name & " PUBLIC """ & DTDi.Public_Identifier & """ """ & DTDi.DTD_URL & """>" & vbNewLine & vbNewLine
        End Select

        Return tmp

    End Function

    ''' <summary>
    ''' Unlike Get(Public_Identifier), this matches the identifier exactly and case-sensitively.
    ''' When nothing matches, it falls back to an inline declaration instead of producing a blank
    ''' one.
    ''' </summary>
    Public Function Get2(Public_Identifier As String) As String
        'This function does handling for Inline DTDs
        Dim index As Integer
        Dim DTDi As New DtdInfo
        Dim tmp As String = Nothing

        For index = 1 To m_Count
            If m_DTDs(index).Public_Identifier = Public_Identifier Then
                DTDi = m_DTDs(index)
                Exit For
            End If
        Next

        'Inline DTD
        If DTDi.Short_Name Is Nothing Then
            ' Short_Name stays Nothing only when the scan found no row, since every Add call
            ' passes a literal for it. The unmatched identifier is then echoed: Get2("X") gives
            ' <!DOCTYPE Inline DTD "X"> and a blank line.
            tmp = "<!DOCTYPE Inline DTD """ & Public_Identifier & """>" & vbNewLine & vbNewLine
        Else
            ' A matched row goes through the same SYSTEM or PUBLIC choice as Get(XML_Type), but
            ' here the row is the exact one named rather than the first of its type.
            Select Case DTDi.XML_Type
                Case enum_XML_Type.PROV_Nokia_SE
                    tmp = "<!DOCTYPE CHARACTERISTIC-LIST SYSTEM """ & DTDi.DTD_URL & """>" & vbNewLine & vbNewLine
                Case Else
                    tmp = "<!DOCTYPE " & DTDi.Short_Name & " PUBLIC """ & DTDi.Public_Identifier & """ """ & DTDi.DTD_URL & """>" & vbNewLine & vbNewLine
            End Select
        End If

        Return tmp

    End Function

    ''' <summary>
    ''' Returns the full first row for the type under the same first-added rule as the string
    ''' overload. For example, EMN_1_0 gives the WAPFORUM row with token &amp;HD.
    ''' </summary>
    Public Function Get2(XML_Type As enum_XML_Type) As DtdInfo
        Dim index As Integer
        Dim DTDi As New DtdInfo

        For index = 1 To m_Count
            If m_DTDs(index).XML_Type = XML_Type Then
                DTDi = m_DTDs(index)
                Exit For
            End If
        Next

        Return (DTDi)

    End Function

    ''' <summary>
    ''' Exact match on the clear-text MIME type. Many rows share one, so the earliest wins:
    ''' text/vnd.wap.wml returns WML 1.0, application/vnd.syncml+xml returns SyncML 1.0, and
    ''' application/vnd.wap.loc+xml returns the LOC INV row.
    ''' </summary>
    Public Function Get3(Clear_Text_Content_Type As String) As DtdInfo
        Dim index As Integer
        Dim DTDi As New DtdInfo

        For index = 1 To m_Count
            If m_DTDs(index).Mime_Type_Clear_Text = Clear_Text_Content_Type Then
                DTDi = m_DTDs(index)
                Exit For
            End If
        Next

        Return (DTDi)

    End Function

    ''' <summary>
    ''' Exact match on the binary MIME type, with the same first-row rule. application/vnd.wap.wmlc
    ''' returns WML 1.0, and application/vnd.wv.csp+wbxml returns CSP 1.0, while
    ''' application/vnd.syncml.dm+wbxml belongs to DevInf 1.2 alone.
    ''' </summary>
    Public Function Get4(WBXML_Content_Type As String) As DtdInfo
        Dim index As Integer
        Dim DTDi As New DtdInfo

        For index = 1 To m_Count
            If m_DTDs(index).Mime_Type_WBXML = WBXML_Content_Type Then
                DTDi = m_DTDs(index)
                Exit For
            End If
        Next

        Return (DTDi)

    End Function

    ''' <summary>
    ''' Row order here is part of the behaviour, because every lookup returns the first match.
    ''' Inserting a row ahead of another with the same token, type, MIME type or an enclosing
    ''' identifier changes what callers get. Calling this again would append a second copy of every
    ''' row behind the first.
    ''' </summary>
    Private Sub Populate_DTD_Table()
        'Hex_Value = TokenText + WBXML_Token

        Add("Public identifier is encoded as a literal in the string table.", &H0, "Unknown", enum_XML_Type.Inline_DTD, "", "String table index follows; public identifier is encoded as a literal in the string table.")
        ' Token 1 reappears on the two CHARACTERISTIC-LIST rows near the end, but this row comes
        ' first, so Get(&H1) returns it.
        Add("Unknown or missing public identifier.", &H1, "Unknown", enum_XML_Type.Unknown_DTD, "Unknown", "Unknown or missing public identifier.")
        Add("-//WAPFORUM//DTD WML 1.0//EN", &H2, "http://www.openmobilealliance.org/tech/DTD/wml_1.0.xml", enum_XML_Type.WML_1_0, "wml", "WML 1.0", "application/vnd.wap.wmlc", "text/vnd.wap.wml")
        Add("-//WAPFORUM//DTD WTA 1.0//EN", &H3, "http://www.openmobilealliance.org/tech/DTD/wta_1.0.xml", enum_XML_Type.WTA_1_0, "wta", "DEPRECATED - WTA Event 1.0", "application/vnd.wap.wta-eventc", "text/vnd.wap.wta-event")
        Add("-//WAPFORUM//DTD WML 1.1//EN", &H4, "http://www.openmobilealliance.org/tech/DTD/wml_1_1.dtd", enum_XML_Type.WML_1_1, "wml", "WML 1.1", "application/vnd.wap.wmlc", "text/vnd.wap.wml")
        Add("-//WAPFORUM//DTD SI 1.0//EN", &H5, "http://www.openmobilealliance.org/tech/DTD/si.dtd", enum_XML_Type.SI_1_0, "si", "Service Indication 1.0", "application/vnd.wap.sic", "text/vnd.wap.si")
        Add("-//WAPFORUM//DTD SL 1.0//EN", &H6, "http://www.openmobilealliance.org/tech/DTD/sl.dtd", enum_XML_Type.SL_1_0, "sl", "Service Loading 1.0", "application/vnd.wap.slc", "text/vnd.wap.sl")
        Add("-//WAPFORUM//DTD CO 1.0//EN", &H7, "http://www.openmobilealliance.org/tech/DTD/co_1.0.dtd", enum_XML_Type.CO_1_0, "co", "Cache Operation 1.0", "application/vnd.wap.coc", "text/vnd.wap.co")
        ' CHANNEL 1.0 and 1.2 carry token 0 and so are unreachable through Get(Hex_Value). All
        ' three CHANNEL rows share MIME types, so Get3 and Get4 return only CHANNEL 1.0.
        Add("-//WAPFORUM//DTD CHANNEL 1.0//EN", &H0, "http://www.openmobilealliance.org/tech/DTD/channel.dtd", enum_XML_Type.CHANNEL_1_0, "channel", "Channel 1.0", "application/vnd.wap.channelc", "text/vnd.wap.channel")
        Add("-//WAPFORUM//DTD CHANNEL 1.1//EN", &H8, "http://www.openmobilealliance.org/tech/DTD/channel.dtd", enum_XML_Type.CHANNEL_1_1, "channel", "Channel 1.1", "application/vnd.wap.channelc", "text/vnd.wap.channel")
        Add("-//WAPFORUM//DTD CHANNEL 1.2//EN", &H0, "http://www.wapforum.org/DTD/channel12.dtd", enum_XML_Type.CHANNEL_1_2, "channel", "Channel 1.2", "application/vnd.wap.channelc", "text/vnd.wap.channel")
        Add("-//WAPFORUM//DTD WML 1.2//EN", &H9, "http://www.openmobilealliance.org/tech/DTD/wml12.dtd", enum_XML_Type.WML_1_2, "wml", "WML 1.2", "application/vnd.wap.wmlc", "text/vnd.wap.wml")
        Add("-//WAPFORUM//DTD WML 1.3//EN", &HA, "http://www.openmobilealliance.org/tech/DTD/wml13.dtd", enum_XML_Type.WML_1_3, "wml", "WML 1.3", "application/vnd.wap.wmlc", "text/vnd.wap.wml")
        Add("-//WAPFORUM//DTD PROV 1.0//EN", &HB, "http://www.openmobilealliance.org/tech/DTD/prov.dtd", enum_XML_Type.PROV_1_0, "wap-provisioningdoc", "Provisioning 1.0", "application/vnd.wap.connectivity-wbxml", "text/vnd.wap.connectivity-xml")
        Add("-//WAPFORUM//DTD WTA-WML 1.2//EN", &HC, "http://www.openmobilealliance.org/tech/DTD/wta-wml12.dtd", enum_XML_Type.WTA_WML_1_2, "wta-wml", "WTA-WML 1.2", "application/x-wap-wta-wmlc", "text/x-wap-wta-wml")
        Add("-//WAPFORUM//DTD EMN 1.0//EN", &HD, "http://www.openmobilealliance.com/tech/DTD/emd.dtd", enum_XML_Type.EMN_1_0, "emn", "Email Notification 1.0 WAP-297", "application/vnd.wap.emn+wbxml", "text/vnd.wap.emn+xml")
        ' This row has the same token, type and MIME types as the row above, so it is found only
        ' through the identifier lookups.
        Add("-//OMA/DTD EMN 1.0//EN", &HD, "http://www.openmobilealliance.com/tech/DTD/emd.dtd", enum_XML_Type.EMN_1_0, "emn", "Email Notification 1.0 WAP-297", "application/vnd.wap.emn+wbxml", "text/vnd.wap.emn+xml")
        Add("-//OMA//DTD DRMREL 1.0//EN", &HE, "http://www.openmobilealliance.org/tech/DTD/DRMREL10.dtd", enum_XML_Type.DRMREL_1_0, "o-ex:rights", "DRM REL 1.0", "application/vnd.oma.drm.rights+wbxml", "application/vnd.oma.drm.rights+xml")
        Add("-//WIRELESSVILLAGE//DTD CSP 1.0//EN", &HF, "http://www.openmobilealliance.com/tech/DTD/wv.dtd", enum_XML_Type.WV_CSP_1_0, "WV-CSP-Message", "Wireless Village CSP DTD v1.0", "application/vnd.wv.csp+wbxml", "application/vnd.wv.csp+xml")
        Add("-//WIRELESSVILLAGE//DTD CSP 1.1//EN", &H10, "http://www.openmobilealliance.org/DTD/WV-CSP.XML", enum_XML_Type.WV_CSP_1_1, "WV-CSP-Message", "Wireless Village CSP DTD v1.1", "application/vnd.wv.csp+wbxml", "application/vnd.wv.csp+xml")
        Add("-//OMA//DTD WV-CSP 1.1//EN", &H10, "http://www.openmobilealliance.org/DTD/WV-CSP.XML", enum_XML_Type.WV_CSP_1_1, "WV-CSP-Message", "Wireless Village CSP DTD v1.1", "application/vnd.wv.csp+wbxml", "application/vnd.wv.csp+xml")
        Add("-//OMA//DTD WV-CSP 1.2//EN", &H11, "http://www.openmobilealliance.org/DTD/WV-CSP.DTD", enum_XML_Type.WV_CSP_1_2, "WV-CSP-Message", "OMA IMPS - CSP protocol DTD v1.2", "application/vnd.wv.csp+wbxml", "application/vnd.wv.csp+xml")
        Add("-//OMA//DTD IMPS-CSP 1.3//EN", &H12, "http://www.openmobilealliance.org/DTD/IMPS-CSP1.3", enum_XML_Type.WV_CSP_1_3, "WV-CSP-Message", "This document type is used to carry OMA IMPS 1.3 primitives and the information elements within.", "application/vnd.wv.csp+wbxml", "application/vnd.wv.csp+xml")
        '--------------------------------------------------------------------------------------------------------------
        Add("-//PHONE.COM//DTD ALERT 1.0//EN", &H1100, "", enum_XML_Type.Other, "", "Intended to inform users of events that may be of relevance to them.", "application/vnd.uplanet.alert-wbxml", "")
        ' These rows have type Other, no DTD location and no root name. Type lookups for Other
        ' return only the first of them, ALERT, so the others are reached by token, identifier or
        ' their own MIME type.
        Add("-//PHONE.COM//DTD CACHE-OPERATION 1.0//EN", &H1101, "", enum_XML_Type.Other, "", "To perform user-agent cache invalidation operation.", "application/vnd.uplanet.cacheop-wbxml", "")
        Add("-//PHONE.COM//DTD SIGNAL 1.0//EN", &H1102, "", enum_XML_Type.Other, "", "To indicate the presence of a pending notifications to be retrieved.", "application/vnd.uplanet.signal", "")
        Add("-//PHONE.COM//DTD LIST 1.0//EN", &H1103, "", enum_XML_Type.Other, "", "Specifies a List Resource.", "application/vnd.uplanet.list-wbxml", "")
        Add("-//PHONE.COM//DTD LISTCMD 1.0//EN", &H1104, "", enum_XML_Type.Other, "", "Command to manipulate the content of a list.", "application/vnd.uplanet.listcmd-wbxml", "")
        Add("-//PHONE.COM//DTD CHANNEL 1.0//EN", &H1105, "", enum_XML_Type.Other, "", "Specifies a collection of resources that are to be pre-loaded into and made persistent in the user agent cache.", "application/vnd.uplanet.channel-wbxml", "")
        Add("-//PHONE.COM//DTD MMC 1.0//EN", &H1106, "", enum_XML_Type.Other, "", "To read/write arbitrary parameter from/to a device.", "application/vnd.phonecom.mmc-wbxml", "")
        Add("-//PHONE.COM//DTD BEARER-CHOICE 1.0//EN", &H1107, "", enum_XML_Type.Other, "", "Specifies the bearer selection preference.", "application/vnd.uplanet.bearer-choice-wbxml", "")
        Add("-//PHONE.COM//DTD WML 1.1//EN", &H1108, "", enum_XML_Type.Other, "", "Defines the Phone.com WML extensions.", "", "")
        Add("-//PHONE.COM//DTD CHANNEL 1.1//EN", &H1109, "", enum_XML_Type.Other, "", "Collection of resources that are to be pre-loaded into and made persistent in the user agent cache.", "application/vnd.uplanet.channel-wbxml", "")
        Add("-//PHONE.COM//DTD LIST 1.1//EN", &H110A, "", enum_XML_Type.Other, "", "Specifies a List Resource.", "application/vnd.uplanet.list-wbxml", "")
        Add("-//PHONE.COM//DTD LISTCMD 1.1//EN", &H110B, "", enum_XML_Type.Other, "", "Specifies a command to manipulate the content of a list. ", "application/vnd.uplanet.listcmd-wbxml", "")
        Add("-//PHONE.COM//DTD MMC 1.1//EN", &H110C, "", enum_XML_Type.Other, "", "", "application/vnd.phonecom.mmc-wbxml", "")
        Add("-//PHONE.COM//DTD WML 1.3//EN", &H110D, "", enum_XML_Type.Other, "", "", "", "")
        Add("-//PHONE.COM//DTD MMC 2.0//EN", &H110E, "", enum_XML_Type.Other, "", "Openwave IP-based Over-the-Air-Activation (IOTA) v2.0 protocol document that is exchanged with the mobile device to read/write arbitrary parameters.", "application/vnd.phonecom.mmc-wbxml", "")
        '--------------------------------------------------------------------------------------------------------------
        Add("-//3GPP2.COM//DTD IOTA 1.0//EN", &H1200, "http://www.3gpp2.org/dtd/iota10.dtd", enum_XML_Type.Three_GPP_IOTA_MMC, "mmc", "3GPP2 IP-based Over-the-Air Activation (IOTA) v1.0 protocol document that is exchanged with the mobile device to read/write arbitrary parameters.", "application/iota.mmc-wbxml", "application/iota.mmc-xml")
        ' This row has the same token, location and type as the 3GPP2.COM row above, so only the
        ' identifier lookups tell the two apart.
        Add("-//3GPP2.ORG//DTD IOTA 1.0//EN", &H1200, "http://www.3gpp2.org/dtd/iota10.dtd", enum_XML_Type.Three_GPP_IOTA_MMC, "mmc", "3GPP2 IP-based Over-the-Air Activation (IOTA) v1.0 protocol document that is exchanged with the mobile device to read/write arbitrary parameters.", "application/iota.mmc-wbxml", "application/iota.mmc-xml")
        '--------------------------------------------------------------------------------------------------------------
        Add("-//SYNCML//DTD SyncML 1.0//EN", &HFD1, "http://www.syncml.org/docs/syncml_represent_v10_20001207.dtd", enum_XML_Type.SyncML_1_0, "SyncML", "", "application/vnd.syncml+wbxml", "application/vnd.syncml+xml")
        ' MetInf 1.0 shares token &HFD1 and both MIME types with SyncML 1.0, so Get(&HFD1), Get3
        ' and Get4 return SyncML 1.0 instead. MetInf 1.0 is reached by identifier or by type.
        Add("-//SYNCML//DTD MetInf 1.0//EN", &HFD1, "http://www.syncml.org/docs/syncml_metinf_v10_20001207.dtd", enum_XML_Type.MetInf_1_0, "MetInf", "", "application/vnd.syncml+wbxml", "application/vnd.syncml+xml")
        Add("-//SYNCML//DTD DevInf 1.0//EN", &HFD2, "http://www.syncml.org/docs/syncml_devinf_v10_20001207.dtd", enum_XML_Type.DevInf_1_0, "DevInf", "", "application/vnd.syncml-devinf+wbxml", "application/vnd.syncml-devinf+xml")
        Add("-//SYNCML//DTD SyncML 1.1//EN", &HFD3, "http://www.syncml.org/docs/syncml_represent_v11_20020213.dtd", enum_XML_Type.SyncML_1_1, "SyncML", "", "application/vnd.syncml+wbxml", "application/vnd.syncml+xml")
        Add("-//OMA//DTD SYNCML 1.1//EN", &HFD3, "http://www.openmobilealliance.org/tech/DTD/OMA-SyncML-RepPro-DTD-V1_1_2-20030505-D.dtd", enum_XML_Type.SyncML_1_1, "SyncML", "SyncML Representation Protocol (SYNCML) V1.1 Document Type Definition", "application/vnd.syncml+wbxml", "application/vnd.syncml+xml")
        Add("-//SYNCML//DTD MetInf 1.1//EN", &HFD3, "http://www.syncml.org/docs/syncml_metinf_v11_20020215.dtd", enum_XML_Type.MetInf_1_1, "MetInf", "", "application/vnd.syncml+wbxml", "application/vnd.syncml+xml")
        Add("-//OMA//DTD SYNCML-METINF 1.1//EN", &HFD3, "http://www.openmobilealliance.org/DTD/OMA-SyncML-Meta_Information-DTD-1.1.2-20030221-D.dtd", enum_XML_Type.MetInf_1_1, "MetInf", "", "application/vnd.syncml+wbxml", "application/vnd.syncml+xml")
        Add("-//SYNCML//DTD DevInf 1.1//EN", &HFD4, "http://www.openmobilealliance.org/tech/DTD/OMA-SyncMLDevice_Information-DTD-1.1.dtd", enum_XML_Type.DevInf_1_1, "DevInf", "", "application/vnd.syncml-devinf+wbxml", "application/vnd.syncml-devinf+xml")
        Add("-//OMA//DTD SYNCML-DEVINF 1.1//EN", &HFD4, "http://www.syncml.org/docs/devinf_v11_20020215.dtd", enum_XML_Type.DevInf_1_1, "DevInf", "", "application/vnd.syncml-devinf+wbxml", "application/vnd.syncml-devinf+xml")
        Add("-//SYNCML//DTD SyncML 1.2//EN", &H1201, "http://www.openmobilealliance.org/tech/DTD/OMA-SyncML-RepPro-DTD-V1_1_2-20030505-D.dtd", enum_XML_Type.SyncML_1_2, "SyncML", "OMA Data Synchronization (SyncML) Representation Protocol DTD v1.2", "application/vnd.syncml+wbxml", "application/vnd.syncml+xml")
        Add("-//SYNCML//DTD MetaInf 1.2//EN", &H1202, "http://www.openmobilealliance.org/tech/DTD/OMA-TS-SyncML_MetaInfo_DTD-V1_2.dtd", enum_XML_Type.MetInf_1_2, "MetInf", "OMA Data Synchronization (SyncML) Meta Information DTD v1.2", "application/vnd.syncml+wbxml", "application/vnd.syncml+xml")
        ' DevInf 1.2 is the only row with the syncml.dm MIME types, so Get3 and Get4 map those
        ' strings to it alone.
        Add("-//SYNCML//DTD DevInf 1.2//EN", &H1203, "http://www.openmobilealliance.org/DTD/OMA-SyncML-DevInfo-DTD-V1_1_2-20030505-D.dtd", enum_XML_Type.DevInf_1_2, "DevInf", "OMA Data Synchronization (SyncML) Device Information DTD v1.2", "application/vnd.syncml.dm+wbxml", "application/vnd.syncml.dm+xml")
        '--------------------------------------------------------------------------------------------------------------
        Add("-//NOKIA//DTD LANDMARKS 1.0//EN", &H1204, "http://www.nokia.com/schemas/location/landmarks/1/0 lmx.xsd", enum_XML_Type.Nokia_Landmarks, "NL", _
         "The document is used for delivering location information between mobile devices or network servers. A landmark object is a waypoint or a point-of-interest. The use of binary format allows for compact transmission through narrow-band bearers (e.g. GSM SMS). A landmark object may contain the following information: the name of landmark, textual description of the landmark, the geographical coordinates of the location, like latitude and longitude.", "application/vnd.nokia.landmark+wbxml", "application/vnd.nokia.landmarkcollection+xml")

        'Other non-token
        Add("CHARACTERISTIC-LIST-BOOKMARK", &H1, "/DTD/characteristic_list.xml", enum_XML_Type.PROV_Nokia_SE, "", "", "application/x-wap-prov.browser-bookmarks", "application/x-wap-prov.browser-bookmarks")
        ' This row must stay after the BOOKMARK row. Get(Public_Identifier) matches by substring,
        ' and CHARACTERISTIC-LIST is contained in CHARACTERISTIC-LIST-BOOKMARK, so placing this
        ' row first would make the BOOKMARK identifier resolve here.
        Add("CHARACTERISTIC-LIST", &H1, "/DTD/characteristic_list.xml", enum_XML_Type.PROV_Nokia_SE, "", "", "application/x-wap-prov.browser-settings", "application/x-wap-prov.browser-settings")
        ' The two SyncML_Nokia_SE rows share type and MIME types, so Get2(type), Get3 and Get4
        ' return this row, and the next one is reached only by identifier.
        Add("-//SYNCML//DTD SyncML Nokia Sony Ericsson//EN", &H0, "sony ericsson dg_ota_specs OTA_settings_71.pdf", enum_XML_Type.SyncML_Nokia_SE, "SyncML", "", "application/x-prov.syncset+wbxml", "application/x-prov.syncset+xml")
        'Sony Ericsson Push Proxy DTD
        Add("-//SYNCML//DTD SyncML SE//EN", &H0, "http://www.syncml.org/docs/syncml_represent_v11_20020213.dtd", enum_XML_Type.SyncML_Nokia_SE, "SyncML", "", "application/x-prov.syncset+wbxml", "application/x-prov.syncset+xml")
        Add("-//WIRELESSVILLAGE//DTD SE 1.0//EN", &H0, "sony ericsson dg_ota_specs OTA_settings_71.pdf", enum_XML_Type.WV_SE, "WV-CSP-Message", "", "application/x-vnd.wv.cspprov.ota+wbxml", "application/x-vnd.wv.csp-prov.ota+xml")
        ' All location rows share type Loc_1_0, token 0 and MIME types, so the type and MIME
        ' lookups return this LOC INV row. The rest differ only by identifier and root name.
        Add("-//WAPFORUM//DTD LOC INV 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/invocation-1.0.dtd", enum_XML_Type.Loc_1_0, "invocation", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        Add("-//WAPFORUM//DTD LOC DEL 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/delivery-1.0.dtd", enum_XML_Type.Loc_1_0, "delivery", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        Add("-//WAPFORUM//DTD LOC IMM REQ 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/invocation-1.0.dtd", enum_XML_Type.Loc_1_0, "immediate-query-request", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        Add("-//WAPFORUM//DTD LOC IMM ANS 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/delivery-1.0.dtd", enum_XML_Type.Loc_1_0, "immediate-query-answer", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        Add("-//WAPFORUM//DTD LOC DEF REQ 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/invocation-1.0.dtd", enum_XML_Type.Loc_1_0, "deferred-query-request", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        Add("-//WAPFORUM//DTD LOC DEF ANS 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/delivery-1.0.dtd", enum_XML_Type.Loc_1_0, "deferred-query-answer", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        Add("-//WAPFORUM//DTD LOC DEF REP 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/delivery-1.0.dtd", enum_XML_Type.Loc_1_0, "deferred-query-report", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        Add("-//WAPFORUM//DTD LOC DEF STOP REQ 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/invocation-1.0.dtd", enum_XML_Type.Loc_1_0, "deferred-stop-request", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        Add("-//WAPFORUM//DTD LOC DEF STOP ANS 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/delivery-1.0.dtd", enum_XML_Type.Loc_1_0, "deferred-stop-answer", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        Add("-//WAPFORUM//DTD LOC ATT REQ 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/invocation-1.0.dtd", enum_XML_Type.Loc_1_0, "attachment-request", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        Add("-//WAPFORUM//DTD LOC ATT ANS 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/delivery-1.0.dtd", enum_XML_Type.Loc_1_0, "attachment-answer", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        Add("-//WAPFORUM//DTD LOC CLIENT ADDRESS 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/delivery-1.0.dtd", enum_XML_Type.Loc_1_0, "msids", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        Add("-//WAPFORUM//DTD LOC FUNC 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/delivery-1.0.dtd", enum_XML_Type.Loc_1_0, "application", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        Add("-//WAPFORUM//DTD LOC LOC 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/delivery-1.0.dtd", enum_XML_Type.Loc_1_0, "pos", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        Add("-//WAPFORUM//DTD LOC SHAPE 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/delivery-1.0.dtd", enum_XML_Type.Loc_1_0, "shape", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        Add("-//WAPFORUM//DTD LOC QOP 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/delivery-1.0.dtd", enum_XML_Type.Loc_1_0, "qop", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        Add("-//WAPFORUM//DTD LOC TRIGGER 1.0//EN", &H0, "http://www.wapforum.org/DTD/loc/delivery-1.0.dtd", enum_XML_Type.Loc_1_0, "channel", "", "application/vnd.wap.locc+wbxml", "application/vnd.wap.loc+xml")
        ' The binary MIME type here is the generic WBXML one, and Get4 on it returns this row
        ' because no earlier row uses it.
        Add("-//WAPFORUM//DTD UAPROF//EN", &H0, "http://www.wapforum.org/DTD/uaprof.dtd", enum_XML_Type.UAProf, "uaprof", "UAProf", "application/vnd.wap.wbxml", "application/vnd.wap.uaprof")

    End Sub

    ''' <summary>
    ''' Fills the table before any lookup can run, so each instance holds its own complete set of
    ''' rows.
    ''' </summary>
    Sub New()
        Populate_DTD_Table()
    End Sub

End Class
