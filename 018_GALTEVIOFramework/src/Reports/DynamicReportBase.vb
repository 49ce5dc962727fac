' Abstract base for reports that build SQL in separate StringBuilders for the statement and its
' select, from, where and group-by clauses; subclasses implement run.
Imports System.Text
Imports GALTEVIO.Framework.Reports
Namespace Reports
Public MustInherit Class DynamicReportBase
    Inherits RemoteObjectHandler

    Protected sql As StringBuilder
    Protected sqlSelect As StringBuilder
    Protected sqlFrom As StringBuilder
    Protected sqlWhere As StringBuilder
    Protected sqlGroupBy As StringBuilder
    Protected val As Object
    Protected u As New Utilities

    Public MustOverride Sub run(ByRef rptSvc As Services, ByRef d As DAL)
End Class
End Namespace
