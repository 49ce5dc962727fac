Option Strict On
Option Explicit On


Namespace CustomFields
Partial Public Class fieldset_entity_detail
End Class
End Namespace
