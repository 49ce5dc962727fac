' Turns a JSON markup string into an ASObject envelope holding a version, a coordinate system, the
' accepted shapes, a count of rejected input and a supported flag. Normalize deserializes the text
' and passes each array element to NormalizeShape, which picks a geometry helper from the
' lowercased shape name; every helper reads numbers through NumberValue and Value. A bad element
' is dropped and counted instead of raising. The Strings handler fills a label table from a stored
' procedure and keeps it in a field, so getString only finds labels after getAppStrings has run on
' the same instance.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Framework.Utility

    ''' <summary>
    ''' Holds no state; every member is Shared, so concurrent calls share nothing.
    ''' </summary>
    Public Class DeliverableReviewMarkupNormalizer
        ''' <summary>
        ''' Always returns an envelope, even for Nothing or whitespace input, which gives an empty
        ''' shapes list, a count of 0 and supported True.
        ''' </summary>
        Public Shared Function Normalize(markupData As String) As ASObject
            Dim metadata As New ASObject()
            Dim shapes As New ArrayList()
            Dim unsupportedShapeCount As Integer = 0
            metadata("version") = 1
            metadata("coordinateSystem") = "topLeft"

            If Not String.IsNullOrWhiteSpace(markupData) Then
                Try
                    Dim parsed As Object = New JavaScriptSerializer().DeserializeObject(markupData)
                    Dim rawShapes As Object() = TryCast(parsed, Object())
                    ' A top-level value that is not a JSON array, such as "{}", counts as one
                    ' unsupported item and yields no shapes.
                    If rawShapes Is Nothing Then
                        unsupportedShapeCount += 1
                    Else
                        For Each rawShape As Object In rawShapes
                            Dim shape As ASObject = NormalizeShape(rawShape)
                            If shape Is Nothing Then
                                unsupportedShapeCount += 1
                            Else
                                shapes.Add(shape)
                            End If
                        Next
                    End If
                Catch
                    unsupportedShapeCount += 1
                End Try
            End If

            metadata("shapes") = shapes
            metadata("unsupportedShapeCount") = unsupportedShapeCount
            ' True only when nothing was rejected, e.g. three shapes with one unknown name give a
            ' count of 1 and False.
            metadata("supported") = unsupportedShapeCount = 0
            Return metadata
        End Function

        ''' <summary>
        ''' Returns Nothing for a non-object element, an unknown name or missing geometry, and the
        ''' caller counts each of these as unsupported.
        ''' </summary>
        Private Shared Function NormalizeShape(rawShape As Object) As ASObject
            Dim source As IDictionary(Of String, Object) = TryCast(rawShape, IDictionary(Of String, Object))
            If source Is Nothing Then
                Return Nothing
            End If

            ' A missing name becomes an empty string and falls to Case Else; lowercasing lets
            ' "Rect.Outline" match.
            Dim shapeName As String = TextValue(source, "name").ToLowerInvariant()
            Dim normalizedShape As New ASObject()
            Dim geometry As New ASObject()
            normalizedShape("name") = shapeName
            ' Colour is set before the geometry is checked, but the whole object is dropped if the
            ' geometry check fails.
            normalizedShape("color") = NormalizeColor(TextValue(source, "color"))

            Select Case shapeName
                Case "rect.outline", "rect.highlight"
                    If Not AddRectangle(source, geometry) Then
                        Return Nothing
                    End If
                    normalizedShape("kind") = "rectangle"
                    ' The variant is the text after the prefix, e.g. "rect.highlight" gives
                    ' "highlight".
                    normalizedShape("variant") = shapeName.Substring("rect.".Length)
                Case "text.highlight", "text.strikethrough"
                    Dim rectGeometries As New ArrayList()
                    ' The rects value must be a non-empty JSON array; one bad entry rejects the
                    ' whole text shape, not just that rectangle.
                    Dim rects As Object() = TryCast(Value(source, "rects"), Object())
                    If rects Is Nothing OrElse rects.Length = 0 Then
                        Return Nothing
                    End If

                    For Each rawRect As Object In rects
                        Dim sourceRect As IDictionary(Of String, Object) = TryCast(rawRect, IDictionary(Of String, Object))
                        Dim rectGeometry As New ASObject()
                        If sourceRect Is Nothing OrElse Not AddRectangle(sourceRect, rectGeometry) Then
                            Return Nothing
                        End If
                        rectGeometries.Add(rectGeometry)
                    Next

                    geometry("rects") = rectGeometries
                    normalizedShape("kind") = "textRange"
                    normalizedShape("variant") = shapeName.Substring("text.".Length)
                ' Arrows and rulers share AddLine, so both need x1, y1, x2 and y2.
                Case "arrow"
                    If Not AddLine(source, geometry) Then
                        Return Nothing
                    End If
                    normalizedShape("kind") = "arrow"
                    normalizedShape("variant") = "standard"
                Case "pencil"
                    ' Path data is copied as text without parsing its commands.
                    Dim pathData As String = TextValue(source, "d")
                    If String.IsNullOrWhiteSpace(pathData) Then
                        Return Nothing
                    End If
                    geometry("d") = pathData
                    normalizedShape("kind") = "path"
                    normalizedShape("variant") = "pencil"
                Case "circle.outline", "circle.filled"
                    If Not AddCircle(source, geometry) Then
                        Return Nothing
                    End If
                    normalizedShape("kind") = "circle"
                    normalizedShape("variant") = shapeName.Substring("circle.".Length)
                ' Pins read cx and cy from the source but AddPoint stores them as x and y.
                Case "pin", "pin.proof", "pin.dropper"
                    If Not AddPoint(source, geometry) Then
                        Return Nothing
                    End If
                    normalizedShape("kind") = "pin"
                    ' A plain "pin" gets variant "standard"; "pin.proof" gets "proof".
                    normalizedShape("variant") = If(shapeName = "pin", "standard", shapeName.Substring("pin.".Length))
                    ' Mark is copied as text; when absent it is an empty string.
                    normalizedShape("mark") = TextValue(source, "mark")
                Case "ruler.length", "ruler.area"
                    If Not AddLine(source, geometry) Then
                        Return Nothing
                    End If
                    normalizedShape("kind") = "ruler"
                    normalizedShape("variant") = shapeName.Substring("ruler.".Length)
                Case Else
                    Return Nothing
            End Select

            ' Geometry is attached only after the chosen case has fully validated it.
            normalizedShape("geometry") = geometry
            Return normalizedShape
        End Function

        ''' <summary>
        ''' OrElse stops at the first missing or non-numeric field, so target is only written when
        ''' all four values are valid; signs and sizes are not range-checked.
        ''' </summary>
        Private Shared Function AddRectangle(source As IDictionary(Of String, Object), target As ASObject) As Boolean
            Dim x As Double
            Dim y As Double
            Dim width As Double
            Dim height As Double
            If Not NumberValue(source, "x", x) OrElse
                Not NumberValue(source, "y", y) OrElse
                Not NumberValue(source, "width", width) OrElse
                Not NumberValue(source, "height", height) Then
                Return False
            End If

            target("x") = x
            target("y") = y
            target("width") = width
            target("height") = height
            Return True
        End Function

        ''' <summary>
        ''' Same rule as AddRectangle for the two end points; a zero-length line is accepted.
        ''' </summary>
        Private Shared Function AddLine(source As IDictionary(Of String, Object), target As ASObject) As Boolean
            Dim x1 As Double
            Dim y1 As Double
            Dim x2 As Double
            Dim y2 As Double
            If Not NumberValue(source, "x1", x1) OrElse
                Not NumberValue(source, "y1", y1) OrElse
                Not NumberValue(source, "x2", x2) OrElse
                Not NumberValue(source, "y2", y2) Then
                Return False
            End If

            target("x1") = x1
            target("y1") = y1
            target("x2") = x2
            target("y2") = y2
            Return True
        End Function

        ''' <summary>
        ''' Needs cx, cy and r; a zero or negative radius is not rejected.
        ''' </summary>
        Private Shared Function AddCircle(source As IDictionary(Of String, Object), target As ASObject) As Boolean
            Dim cx As Double
            Dim cy As Double
            Dim r As Double
            If Not NumberValue(source, "cx", cx) OrElse
                Not NumberValue(source, "cy", cy) OrElse
                Not NumberValue(source, "r", r) Then
                Return False
            End If

            target("cx") = cx
            target("cy") = cy
            target("r") = r
            Return True
        End Function

        ''' <summary>
        ''' Renames the source keys cx and cy to x and y in the output geometry.
        ''' </summary>
        Private Shared Function AddPoint(source As IDictionary(Of String, Object), target As ASObject) As Boolean
            Dim x As Double
            Dim y As Double
            If Not NumberValue(source, "cx", x) OrElse
                Not NumberValue(source, "cy", y) Then
                Return False
            End If

            target("x") = x
            target("y") = y
            Return True
        End Function

        ''' <summary>
        ''' Accepts JSON numbers or numeric strings parsed with the invariant culture, e.g. "12.5"
        ''' gives 12.5; a string like "abc" throws and returns False, and NaN or infinity also
        ''' return False.
        ''' </summary>
        Private Shared Function NumberValue(source As IDictionary(Of String, Object), name As String, ByRef result As Double) As Boolean
            Dim rawValue As Object = Value(source, name)
            If rawValue Is Nothing Then
                Return False
            End If

            Try
                ' Result may already hold a value when False is returned, so callers must ignore
                ' it on failure, as the Add helpers do.
                result = Convert.ToDouble(rawValue, CultureInfo.InvariantCulture)
                Return Not Double.IsNaN(result) AndAlso Not Double.IsInfinity(result)
            Catch
                Return False
            End Try
        End Function

        Private Shared Function TextValue(source As IDictionary(Of String, Object), name As String) As String
            Return Convert.ToString(Value(source, name), CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' A missing key and a JSON null both give Nothing, so callers cannot tell them apart.
        ''' </summary>
        Private Shared Function Value(source As IDictionary(Of String, Object), name As String) As Object
            Dim result As Object = Nothing
            If source.TryGetValue(name, result) Then
                Return result
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Only the six-digit "#rrggbb" form is kept, uppercased, e.g. "#a1b2c3" becomes "#A1B2C3";
        ''' "red", "#abc" or Nothing fall back to the default colour.
        ''' </summary>
        Private Shared Function NormalizeColor(value As String) As String
            If value IsNot Nothing AndAlso Regex.IsMatch(value, "^#[0-9a-fA-F]{6}$") Then
                Return value.ToUpperInvariant()
            End If
            Return "#E41A1C"
        End Function
    End Class

    ''' <summary>
    ''' Adds nothing to the inherited class.
    ''' </summary>
    Public Class AppFavorite
        Inherits GALTEVIO.Framework.AppFavorite

    End Class

    Public Class Strings
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        ''' <summary>
        ''' Written only by the string-parameter getAppStrings and read by getString; each load
        ''' replaces the previous table.
        ''' </summary>
        Private loadedStrings As ASObject

        ''' <summary>
        ''' Builds a table mapping each row's StringID to its Label; if two rows share a StringID,
        ''' the later row wins.
        ''' </summary>
        Overloads Function getAppStrings(langID As String, actionID As String) As ASObject
            d.RemoveParameters(False)
            d.AddParameter("@ActionID", actionID, 0, 0)
            d.AddParameter("@LangID", langID, 0, 0)
            Dim dt As DataTable = d.ExecuteDataTable("sptAppStringGet")

            Dim ht As New ASObject
            For Each dr As DataRow In dt.Rows
                ht(dr("StringID")) = dr("Label")
            Next

            loadedStrings = ht

            Return ht
        End Function

        ''' <summary>
        ''' Entry point for remote calls: it takes LangID and ActionID from the request params and
        ''' returns response unchanged when initRequest fails.
        ''' </summary>
        Overloads Function getAppStrings(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then
                Return response
            End If
            response("data") = getAppStrings(CStr(request("params")("LangID")), CStr(request("params")("ActionID")))
            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns override for DBNull, Nothing or an empty ID, and also when the loaded table has
        ''' no key matching the string form of the ID; the default override is "NOT FOUND".
        ''' </summary>
        Function getString(stringID As Object, Optional ByVal override As String = "NOT FOUND") As String

            If IsDBNull(stringID) Then
                Return override
            End If

            If stringID Is Nothing Then
                Return override
            End If

            If CStr(stringID).Length = 0 Then
                Return override
            End If

            If loadedStrings.ContainsKey(CStr(stringID)) Then
                Return CStr(loadedStrings(CStr(stringID)))
            Else
                Return override

            End If
        End Function

    End Class
End Namespace
