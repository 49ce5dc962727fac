' Builds a Base64 string from an invoice row by encoding five of its columns as tag-length-value
' records. getQRCode clears the shared fields list, calls addField once for each tag from 1 to 5,
' then joins the records in tag order and encodes the result.
Imports System.Data.SqlClient
Imports GALTEVIO.Postgres.Final
Imports WJRpt
Imports System.Text
Imports com.TheSilentGroup.Fluorine
Namespace Reports.Framework

Public Class TagLengthValueReport

#Region "Variables"

  Protected u As New GALTEVIO.Framework.Utilities

  Private fields As New ArrayList()

#End Region

  Function getQRCode(ByVal invoice As DataRow) As String

    Dim bytes As Byte() = {}

    fields.Clear()

    addField(1, u.OverrideBlank(invoice("CompanyName")))
    addField(2, u.OverrideBlank(invoice("EINNumber")))
    addField(3, u.OverrideBlank(invoice("DateCreated")))
    addField(4, u.OverrideBlank(invoice("InvoiceTotalAmount")))
    addField(5, u.OverrideBlank(invoice("SalesTaxAmount")))

    For Each field As Byte() In fields

      bytes = bytes.Concat(field).ToArray()
    Next

    Dim base64 As String = Convert.ToBase64String(bytes)

    Return base64

  End Function

  Protected Sub addField(ByVal tag As Byte, ByVal value As String, Optional ByVal fieldName As String = "", Optional ByVal required As Boolean = False, Optional ByVal tagLength As Short = 1)


    Dim field As ASObject = New ASObject()
    Dim length As Byte() = New Byte(0) {}
    Dim tagBytes As Byte() = {tag}

    Dim valueBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(value)


    ' The length is a single byte, so a value must encode to at most 255 UTF-8 bytes. For example,
    ' "ABC" under tag 1 becomes 01 03 41 42 43.
    length(0) = valueBytes.Length

    field("tag") = tagBytes
    field("length") = length
    field("value") = valueBytes

    fields.Add(tagBytes.Concat(length.Concat(valueBytes).ToArray()).ToArray())


  End Sub

End Class
End Namespace
