''' <summary>
''' Display types of a custom field row as the form layouts read them: a menu heading is the
''' static-text row (display type 8) that prints as a grey band across the page.
''' </summary>
Friend Class CustomFormats

    Public Enum eFormatTypes
        menuHeading = 8
    End Enum

End Class
