Imports System.Text
Imports GrapeCity.[ActiveReports]
Imports GrapeCity.[ActiveReports].Export.Pdf.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Document

Imports GALTEVIO.Common
Imports GALTEVIO.Framework

Namespace Reports.Framework
Partial Public Class Services
    Inherits RemoteObjectHandler

    ' Used to store the information for the custom fields used in the report

    ' We use a field in the database to switch the code that generates new style Custom Fields join SQL


#Region " Listing Reports "

    Private Sub buildListingSelect()
        Dim i As Boolean = False
        Dim fld As Xml.XmlNode
        Dim fldName As String
        Dim fldValue As String
        Dim x As Integer
        Dim cfValue As String = ""
        Dim fldType As String
        Dim sDescription As String
        Dim sSep As String
        Dim sFieldName As String
        Dim sIntro As String = ""
        Dim sExtra As String = ""
        Dim groupBy As String

        Dim fGroupBy As Boolean = False

        sqlSelect = New StringBuilder

        ' Add the key fields for any hidden fields to ensure they are available in SQL.
        If OverrideNull(rptAdvancedOptions.Item("groupBy"), 0) = 0 Then
            For x = 0 To rptHideFields.Length - 1
                ' Check if the field is a key field
                If rptHideFields(x) = cfKeyField1 Or rptHideFields(x) = cfKeyField2 Or rptHideFields(x) = cfKeyField3 Then
                    ' It is a key field
                    fldValue = rptViewName & "." & rptHideFields(x) & " as [" & rptHideFields(x) & "]"
                Else
                    ' It is a normal field
                    fldValue = "[" & rptHideFields(x) & "]"
                End If

                If Not i Then
                    sSep = ""
                    i = True
                Else
                    sSep = ", "
                End If

                sqlSelect.Append(sSep & fldValue & vbCrLf)
            Next
        End If

        ' We will check against this to see if we need to add a field
        fldValue = sqlSelect.ToString

        ' Prefix for use with the group by clause
        If OverrideNull(rptAdvancedOptions.Item("groupBy"), 0) = 1 Then fGroupBy = True

        ' Add the rest of the Fields from the Field List
        Dim fldList As Xml.XmlNodeList
        fldList = rptFields.SelectNodes("field")
        For Each fld In fldList
            fldName = XMLGetAttrValue(fld, "name")
            sDescription = XMLGetNodeValue(fld, "description")
            fldType = XMLGetAttrValue(fld, "dataType")

            ' Check if the field is a Truck Log Field
            If fldName.StartsWith("TL ") Then
                If Not arrTLSegment.Contains(fldName) Then
                    arrTLSegment.Add(fldName)
                End If
            End If

            ' See if we need a custom field
            If XMLGetAttrValue(fld, "calculated") = "1" Then
                ' We have a custom field calculation rather than a normal field
                addCalculatedCF(XMLGetNodeValue(fld, "description"))
            Else
                ' We have a normal field
                ' Add the custom fields if needed
                addCF(fldName, fldType)
            End If

            ' No linked tables. Which will cause a double up with some fields if left in .
            If InStr(fldValue, "[" & fldName & "]") = 0 Then
                If Not i Then
                    sSep = ""
                    i = True
                Else
                    sSep = ", "
                End If

                If fGroupBy Then
                    groupBy = OverrideBlank(XMLGetAttrValue(fld, "groupBy"), "3")

                    '1. Average
                    '2. Count
                    '3. Field Value
                    '4. Maximum
                    '5. Minimum
                    '6. Sum


                    Select Case groupBy
                        Case "1"
                            ' Average
                            sIntro = "avg("
                            sExtra = ")"
                        Case "2"
                            ' Count
                            sIntro = "count("
                            sExtra = ")"
                        Case "3"
                            ' No change - Blank Intro
                            sIntro = ""
                            sExtra = ""
                        Case "4"
                            ' Max
                            sIntro = "max("
                            sExtra = ")"
                        Case "5"
                            ' Min
                            sIntro = "min("
                            sExtra = ")"
                        Case "6"
                            ' Sum
                            sIntro = "sum("
                            sExtra = ")"
                    End Select
                End If

                ' We have a normal field or a custom field calculation.
                If XMLGetAttrValue(fld, "calculated") = "1" Then
                    ' We have a custom field calculation rather than a normal field
                    sFieldName = XMLGetNodeValue(fld, "description")

                    ' Fix the custom field calculation for version 2.
                    If useNewCF Then sFieldName = fixCalculatedCF(sFieldName)

                    If sIntro.Length > 0 Then
                        ' Aggregate so use calculation in full
                        sqlSelect.Append(sSep & DBSafe(sIntro & sFieldName & sExtra) + " as [" & DBSafe(XMLGetAttrValue(fld, "name")) & "]")
                    Else
                        ' This is a grouping field.  Dont add the ending
                        sqlSelect.Append(sSep & DBSafe(sFieldName) + " as [" & DBSafe(XMLGetAttrValue(fld, "name")) & "]")
                    End If

                Else
                    If cfFields1.Contains(fldName) Or cfFields2.Contains(fldName) Or cfFields3.Contains(fldName) Then
                        ' Get the field from the temporary table
                        x = getCFNumber(fldName)
                        If useNewCF Then
                            cfValue = getCFTableAlias(fldName, x) & ".FieldValue "
                        Else
                            Select Case x
                                Case 1
                                    cfValue = "#cf1.[" & fldName & "]"
                                Case 2
                                    cfValue = "#cf2.[" & fldName & "]"
                                Case 3
                                    cfValue = "#cf3.[" & fldName & "]"
                            End Select
                        End If

                        ' Have to cast the field as the correct type
                        Select Case fldType
                            Case "date"
                                cfValue = "cast (" & cfValue & " as datetime)"

                                If sIntro.Length > 0 Then
                                    ' Aggregate function so use full calculation
                                    sqlSelect.Append(sSep & sIntro & cfValue & sExtra + " as [" & fldName & "]")
                                Else
                                    ' Grouping Field so dont add the ending
                                    sqlSelect.Append(sSep & cfValue + " as [" & fldName & "]")
                                End If
                            Case "string"
                                If sIntro.Length > 0 Then
                                    ' Aggregate function so use full calculation
                                    sqlSelect.Append(sSep & sIntro & "isnull(" & cfValue & ", '')" & sExtra + " as [" & fldName & "]")
                                Else
                                    ' Grouping Field so dont add the ending
                                    sqlSelect.Append(sSep & "isnull(" & cfValue & ", '') as [" & fldName & "]")
                                End If
                            Case "numeric", "number"
                                If sIntro.Length > 0 Then
                                    ' Aggregate Function so use full calculation
                                    sqlSelect.Append(sSep & sIntro & "isnull(" & cfValue & ", 0)" & sExtra + " as [" & fldName & "]")
                                Else
                                    sqlSelect.Append(sSep & "isnull(" & cfValue & ", 0) as [" & fldName & "]")
                                End If
                        End Select
                    Else
                        If sIntro.Length > 0 Then
                            ' Aggregate Function so use full calculation
                            sqlSelect.Append(sSep & sIntro & "[" & fldName & "]" & sExtra + " as [" & fldName & "]")
                        Else
                            sqlSelect.Append(sSep & "[" & fldName & "]")
                        End If
                    End If
                End If
            End If

            ' Fix the new line for a field selected more than once in the report.
            sqlSelect.Append(vbCrLf)

            addSort(fld, "[" & fldName & "]")
        Next

        ' We will check against this to see if we need to add a field
        fldValue = sqlSelect.ToString

        ' Add a bit of code to ensure the listing sorts properly.
        Dim fldGroupList As Xml.XmlNodeList
        fldGroupList = rptGroups.SelectNodes("group")
        For Each fld In fldGroupList
            fldName = XMLGetAttrValue(fld, "name")
            fldType = XMLGetAttrValue(fld, "dataType")

            ' See if we need a custom field
            If XMLGetAttrValue(fld, "calculated") = "1" Then
                ' We have a custom field calculation rather than a normal field
                addCalculatedCF(XMLGetNodeValue(fld, "description"))
            Else
                ' We have a normal field
                ' Add the custom fields if needed
                addCF(fldName, fldType)
            End If

            ' No linked tables. Which will cause a double up with some fields if left in.
            If InStr(fldValue, "[" & fldName & "]") = 0 Then
                If Not i Then
                    sSep = ""
                    i = True
                Else
                    sSep = ", "
                End If

                If cfFields1.Contains(fldName) Or cfFields2.Contains(fldName) Or cfFields3.Contains(fldName) Then
                    ' Get the field from the temporary table.
                    x = getCFNumber(fldName)
                    If useNewCF Then
                        cfValue = getCFTableAlias(fldName, x) & ".FieldValue "
                    Else
                        Select Case x
                            Case 1
                                cfValue = "#cf1.[" & fldName & "]"
                            Case 2
                                cfValue = "#cf2.[" & fldName & "]"
                            Case 3
                                cfValue = "#cf3.[" & fldName & "]"
                        End Select
                    End If

                    ' Get the field type
                    If cfFields1.Contains(fldName) Then
                        fldType = CStr(cfFields1(fldName))
                    ElseIf cfFields2.Contains(fldName) Then
                        fldType = CStr(cfFields2(fldName))
                    ElseIf cfFields3.Contains(fldName) Then
                        fldType = CStr(cfFields3(fldName))
                    End If

                    ' Have to cast the field as the correct type
                    Select Case fldType
                        Case "date"
                            cfValue = "cast (" & cfValue & " as smalldatetime)"
                            sqlSelect.Append(sSep & cfValue + " as [" & fldName & "]")
                        Case "string"
                            sqlSelect.Append(sSep & "isnull(" & cfValue & ", '') as [" & fldName & "]")
                        Case "numeric", "number"
                            sqlSelect.Append(sSep & "isnull(" & cfValue & ", 0) as [" & fldName & "]")
                    End Select
                Else
                    If XMLGetAttrValue(fld, "calculated") = "1" Then
                        sFieldName = XMLGetNodeValue(fld, "description")

                        ' Fix the custom field calculation for version 2.
                        If useNewCF Then
                            sFieldName = fixCalculatedCF(sFieldName)
                        End If

                        sqlSelect.Append(sSep & DBSafe(sFieldName) + " as [" & DBSafe(XMLGetAttrValue(fld, "name")) & "]")
                    Else
                        sqlSelect.Append(sSep & "[" & fldName & "]")
                    End If
                End If
            End If
        Next

        ' Check to make sure the sql is still valid
        If sqlSelect.Length > 0 Then sqlSelect.Insert(0, "select ")
    End Sub

#End Region


End Class
End Namespace
