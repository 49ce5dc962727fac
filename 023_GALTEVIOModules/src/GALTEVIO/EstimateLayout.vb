' Declares an empty EstimateLayout class, with no members, in the GALTEVIO namespace.
Imports GALTEVIO.Modules
Imports System.Math
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.WJFormulaProcessing

Namespace Global.GALTEVIO
Public Class EstimateLayout
End Class

End Namespace
