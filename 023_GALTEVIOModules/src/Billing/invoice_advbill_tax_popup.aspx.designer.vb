Option Strict On
Option Explicit On


Namespace Billing
Partial Public Class invoice_advbill_tax_popup

    Private designerPlaceholderDeclaration As Object
End Class
End Namespace
