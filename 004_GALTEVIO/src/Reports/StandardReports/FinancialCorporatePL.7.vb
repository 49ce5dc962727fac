' Adds two private enumerations, each with integer codes numbered from 1, to the partial
' FinancialCorporatePL report class.
Namespace Reports.StandardReports

    Partial Public Class FinancialCorporatePL
        Inherits Framework.StandardReportBase

#Region " Enums "

        Private Enum OneColumnPerType
            COMPANY = 1
            OFFICE = 2
            GL_CLASS = 3
            DEPARTMENT = 4
        End Enum

        Private Enum CUSTOM_COLUMN_SOURCE
            ACTUAL = 1
            BUDGET = 2
            CALCULATION = 3
            NONE = 4
        End Enum

#End Region

    End Class

End Namespace
