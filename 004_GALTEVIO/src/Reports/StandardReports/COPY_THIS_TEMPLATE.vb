' Declares an empty report class with no members or behaviour.
Namespace Reports.StandardReports
Public Class COPY_THIS_TEMPLATE

End Class
End Namespace
