' Declares, as instance fields of a partial class that inherits the framework's ActiveReportBase,
' the GrapeCity SectionReportModel text box controls used by this report. Every field is declared
' WithEvents, so a method of the class can handle a control's events through a Handles clause, and
' assigning a new object to a field moves those handlers to it. No field is given a value here, so
' each one stays Nothing until it is assigned. Public fields can be reached by any code that holds
' the report, while Private ones can be reached only from inside the class.
Namespace Reports.StandardReports
Partial Public Class meldeVioChargeability
  Inherits GALTEVIO.Reports.Framework.ActiveReportBase

  ''' <summary>
  ''' Public, like the other month and customer-ID boxes, so code outside the class can read or set
  ''' this control directly, which the Private boxes do not allow.
  ''' </summary>
  Public WithEvents txtCurMonth As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' The numbered TextBox names carry no meaning in the code shown and skip numbers. The order of
  ''' the field declarations does not place the controls on the page, because each control's own
  ''' properties set its position.
  ''' </summary>
  Private WithEvents TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Public WithEvents txtNonbillableCustomerID1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Public WithEvents txtNonbillableCustomerID2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' This name is spelled with a capital B, unlike the names around it. Visual Basic identifiers
  ''' are case-insensitive, so any casing of this name refers to this one field, and a second
  ''' declaration that differs only in case would be a duplicate-name error.
  ''' </summary>
  Public WithEvents txtNonBillableCustomerID3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Public WithEvents txtNonbillableCustomerID4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Public WithEvents txtNonbillableCustomerID5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox21 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox22 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox23 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox24 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox25 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox30 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox31 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox32 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox33 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox34 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox35 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' A separate control from txtCurMonth, so a value set on one never appears on the other.
  ''' </summary>
  Public WithEvents txtPrevMonth As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox38 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox39 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox40 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox41 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox42 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox43 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox44 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox45 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox46 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox47 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox48 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox49 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox50 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox51 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox52 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox53 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' A second set of five Public customer-ID boxes, each a distinct object from its counterpart
  ''' without the _2 suffix. Filling the first set leaves these unchanged, so each set must be
  ''' assigned on its own.
  ''' </summary>
  Public WithEvents txtNonbillableCustomerID1_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Public WithEvents txtNonbillableCustomerID2_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Public WithEvents txtNonbillableCustomerID3_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Public WithEvents txtNonbillableCustomerID4_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Public WithEvents txtNonbillableCustomerID5_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox59 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' This box and the descriptively named boxes ending in 2 that follow it are Private, so only
  ''' code inside the class can give them values.
  ''' </summary>
  Private WithEvents txtHoursBillable2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtPlanChargeable2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtCHPercOfPlan2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtCHPercTotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox56 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtNCHActual2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtPlanNonChargeable2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtNCHPercPlan2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtNCHPercTotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtHoursTotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtPlanTotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtPercTot2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox65 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox66 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox67 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox68 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox69 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox70 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' Like every field here, this is only a reference to a TextBox. The declaration itself computes
  ''' or totals nothing.
  ''' </summary>
  Private WithEvents GT_CHActual2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents GT_CHPlan2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtCHPercOfPlan_GT2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtCHPercTotal_GT2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox82 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents GT_NCHActual2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents GT_NCPlan2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' To add a control, declare another field like these. Any field named in a Handles clause must
  ''' stay declared WithEvents, or that clause will not compile.
  ''' </summary>
  Private WithEvents txtNCHPercPlan_GT2 As GrapeCity.ActiveReports.SectionReportModel.TextBox

End Class
End Namespace
