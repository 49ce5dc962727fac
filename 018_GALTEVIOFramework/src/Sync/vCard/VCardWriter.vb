' Serializes a VCard into vCard 2.1 text, one property per line between BEGIN and END.
' WriteToString writes the properties in a fixed order and leaves out empty optional ones. For
' each text property, NeedQuotedPrintable decides whether the value goes through
' QuotedPrintable.Encode under a UTF-8 charset tag. Two helpers turn the phone flags and the
' home/work kinds into parameter suffixes placed before a property's colon.
Imports System.Text

Namespace Sync.vCard
	Public Class VCardWriter
		Public Shared Function WriteToString(v As VCard) As String
			Dim b As New StringBuilder
			b.AppendLine("BEGIN:VCARD")
			b.AppendLine("VERSION:2.1")
			' The condition reduces to: surname, given or middle name needs encoding. If so, all
			' three are encoded together, while prefix and suffix are still appended raw.
			If Not (Not NeedQuotedPrintable(v.Surname) AndAlso Not NeedQuotedPrintable(v.GivenName)) OrElse NeedQuotedPrintable(v.MiddleName) Then
				b.AppendLine("N;CHARSET=UTF-8;ENCODING=QUOTED-PRINTABLE:" + QuotedPrintable.Encode(v.Surname) + ";" + QuotedPrintable.Encode(v.GivenName) + ";" + QuotedPrintable.Encode(v.MiddleName) + ";" + v.Prefix + ";" + v.Suffix)
			Else
				b.AppendLine("N:" + v.Surname + ";" + v.GivenName + ";" + v.MiddleName + ";" + v.Prefix + ";" + v.Suffix)
			End If
			If NeedQuotedPrintable(v.FormattedName) Then
				b.AppendLine("FN;CHARSET=UTF-8;ENCODING=QUOTED-PRINTABLE:" + QuotedPrintable.Encode(v.FormattedName))
			Else
				b.AppendLine("FN:" + v.FormattedName)
			End If
			If Not String.IsNullOrEmpty(v.Title) Then
				If NeedQuotedPrintable(v.Title) Then
					b.AppendLine("TITLE;CHARSET=UTF-8;ENCODING=QUOTED-PRINTABLE:" + QuotedPrintable.Encode(v.Title))
				Else
					b.AppendLine("TITLE:" + v.Title)
				End If
			End If
			If Not String.IsNullOrEmpty(v.Org) OrElse Not String.IsNullOrEmpty(v.Department) Then
				If NeedQuotedPrintable(v.Org) OrElse NeedQuotedPrintable(v.Department) Then
					b.AppendLine("ORG;CHARSET=UTF-8;ENCODING=QUOTED-PRINTABLE:" + QuotedPrintable.Encode(v.Org) + If(String.IsNullOrEmpty(v.Department), "", ";" + QuotedPrintable.Encode(v.Department)))
				Else
					b.AppendLine("ORG:" + v.Org + If(String.IsNullOrEmpty(v.Department), "", ";" + v.Department))
				End If
			End If
			If Not String.IsNullOrEmpty(v.Role) Then
				b.AppendLine("ROLE:" + v.Role)
			End If
			' DateTime.MinValue stands for an unset birthday, so no BDAY line is written for it.
			If v.Birthday > DateTime.MinValue Then
				b.AppendLine("BDAY:" + v.Birthday.ToString("yyyyMMdd"))
			End If
			For Each email In v.Emails
				b.AppendLine("EMAIL" + If(email.Pref, ";PREF", "") + ":" + email.Address)
			Next
			For Each phone In v.Phones
				b.AppendLine("TEL" + If(phone.Pref, ";PREF", "") + HomeWorkTypeToString(phone.HomeWorkTypes) + PhoneTypesToString(phone.PhoneTypes) + ":" + phone.Number)
			Next
			For Each addr In v.Addresses
				b.AppendLine("ADR" + HomeWorkTypeToString(addr.HomeWorkType) + ":" + addr.POBox + ";" + addr.Ext + ";" + addr.Street + ";" + addr.Locality + ";" + addr.Region + ";" + addr.Postcode + ";" + addr.Country)
			Next
			For Each webUrl In v.URLs
				b.AppendLine("URL" + HomeWorkTypeToString(webUrl.HomeWorkTypes) + ":" + webUrl.Address)
			Next
			If Not String.IsNullOrEmpty(v.Note) Then
				' Unlike the other text properties, a present note is always quoted-printable
				' encoded.
				b.AppendLine("NOTE;CHARSET=UTF-8;ENCODING=QUOTED-PRINTABLE:" + QuotedPrintable.Encode(v.Note))
			End If
			If (v.Rev > DateTime.MinValue) Then
				' T and Z are not format specifiers here and are written as literal characters.
				b.AppendLine("REV:" + v.Rev.ToString("yyyyMMddTHHmmssZ"))
			End If
			' Append rather than AppendLine leaves the output without a trailing line break.
			b.Append("END:VCARD")
			Return b.ToString()
		End Function

		''' <summary>
		''' Checks UTF-8 bytes, so any non-ASCII character, control byte or even a plain space (byte
		''' 32) forces encoding. Only bytes 33 to 126 pass.
		''' </summary>
		Private Shared Function NeedQuotedPrintable(s As String) As Boolean
			Dim u As New UTF8Encoding
			Dim b = u.GetBytes(s)
			For Each v In b
				If v > 126 OrElse v < 33 Then
					Return True
				End If
			Next
			Return False
		End Function

		Private Shared Function PhoneTypesToString(types As PhoneTypes) As String
			If types = PhoneTypes.None Then
				Return ""
			End If
			Dim s As New StringBuilder
			For Each f As PhoneTypes In [Enum].GetValues(GetType(PhoneTypes))
				Dim n = Convert.ToInt64(f)
				' Keeps only members whose value is a single nonzero bit, which skips None and
				' combined members. For example, types holding bits 1 and 4 yield one ";Name" per
				' bit, in GetValues order.
				If n <> 0 AndAlso (n And (n - 1)) = 0 AndAlso (types And f) = f Then
					s.Append(";"c).Append(f.ToString())
				End If
			Next
			Return s.ToString()
		End Function

		Private Shared Function HomeWorkTypeToString(homeWorkType As HomeWorkTypes) As String
			Select Case homeWorkType
				Case HomeWorkTypes.None
					Return ""
				Case HomeWorkTypes.HOME
					Return ";HOME"
				Case HomeWorkTypes.WORK
					Return ";WORK"
				' Only exactly HOME or exactly WORK produce a parameter. Any other value,
				' including a combination of both, yields none.
				Case Else
					Return ""
			End Select
		End Function
	End Class
End Namespace
