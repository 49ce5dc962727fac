' Abstract base that gives subclasses five protected StringBuilder fields and an Object field, and
' requires a run method that takes a Services object and a DAL by reference.
Option Explicit On

Imports System.Text

Namespace Reports.Framework

    Public MustInherit Class DynamicReportBase
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        Protected sql As StringBuilder
        Protected sqlSelect As StringBuilder
        Protected sqlFrom As StringBuilder
        Protected sqlWhere As StringBuilder
        Protected sqlGroupBy As StringBuilder
        Protected val As Object

        Public MustOverride Sub run(ByRef rptSvc As Services,
                                    ByRef d As GALTEVIO.Framework.DAL)

    End Class

End Namespace
