' Requires implementers to return an untyped Array from getReportFields.
Imports ITHit.WebDAV.Client
Imports System

Namespace Reports
Public Interface IFixedWidthReport
    Function getReportFields() As Array
End Interface
End Namespace
