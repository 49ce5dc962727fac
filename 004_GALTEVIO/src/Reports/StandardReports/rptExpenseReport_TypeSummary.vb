' Builds the report object, calling the base constructor before InitializeComponent.
Namespace Reports.StandardReports
Public Class rptExpenseReport_TypeSummary

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

End Class
End Namespace
