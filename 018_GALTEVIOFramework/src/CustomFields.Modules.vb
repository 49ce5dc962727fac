' CustomFields members the GALTEVIO site (023) calls.
Partial Public Class CustomFields

    ''' <summary>
    ''' The fields loaded by getData with their values, as a view of a copy (edits through it never reach the
    ''' loaded fields), as the page control's DV gives it.
    ''' </summary>
    Public ReadOnly Property DV() As DataView
        Get
            Return mdvFields.Table.Copy.DefaultView
        End Get
    End Property

End Class
