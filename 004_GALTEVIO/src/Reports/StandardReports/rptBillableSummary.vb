' Declares the controls of a section report built on ActiveReportBase: text boxes and two lines
' from GrapeCity's SectionReportModel, held as fields. The class is Partial, so these fields join
' any other Partial declaration of rptBillableSummary in one compiled type. Nothing here creates
' or assigns a control, so each field holds Nothing until it is assigned. The fields split into
' WithEvents and plain declarations, and that split decides whether a control's events can be
' bound with a Handles clause.
Imports GrapeCity.ActiveReports.Document

Namespace Reports.StandardReports
Partial Public Class rptBillableSummary
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	''' <summary>
	''' Because these fields are WithEvents, a method of the class can subscribe to a control's
	''' events with a Handles clause naming the field. Assigning a new control to such a field moves
	''' those handlers to the new object. Dropping WithEvents makes any Handles clause that names
	''' the field fail to compile.
	''' </summary>
	Private WithEvents txtPlanPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtPlanPerc_GT As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g2_PlanPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' Unlike most controls here, this field is Public, so code outside the class can read or
	''' replace it. Because it is also WithEvents, a replacement carries the Handles-bound handlers
	''' with it.
	''' </summary>
	Public WithEvents txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public WithEvents txtHeader3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g3_CHPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g3_CHActual As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g3_TotPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g3_TotActual As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g3_CHVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public WithEvents txtFooter3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g1_CHPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public WithEvents txtFooter1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g3_CHPercOfPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g3_CHPercTot As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g1_CHActual As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g1_CHPercOfPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g1_CHPercTot As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g3_NCPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g3_NCActual As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g3_NCPercPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g3_NCPercTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents g3_PercTot As GrapeCity.ActiveReports.SectionReportModel.TextBox


    ''' <summary>
    ''' From here on the fields are plain, not WithEvents, so no Handles clause may name them. Their
    ''' events can only be wired at run time with AddHandler, and those handlers stay on the old
    ''' control if the field is reassigned.
    ''' </summary>
    Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Field7 is Public without WithEvents, so outside code can reach it, but its events cannot be
    ''' bound with Handles.
    ''' </summary>
    Public Field7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox26 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox27 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox28 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox29 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox71 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Unlike txtHeader1 and txtHeader3, txtHeader2 is a plain Public field. A Handles clause
    ''' naming it will not compile until it is redeclared WithEvents.
    ''' </summary>
    Public txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPlanChargeable As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtHoursBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCHPercOfPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCHPercTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPlanNonChargeable As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtNCActual As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtNCHPercPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtNCHPercTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPlanTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtHoursTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPercTot As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox72 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Line1 and Line2 are the only fields that are not TextBox controls. Code that treats every
    ''' field as a TextBox must skip these two.
    ''' </summary>
    Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private g2_CHPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private g2_CHActual As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private g2_CHPercOfPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private g2_CHPercTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private g2_NCPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private g2_NCActual As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private g2_NCHPercPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private g2_TotPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private g2_NCHPercTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private g2_TotActual As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private g2_PercTot As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Line2 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private g2_CHVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' txtFooter2 is a plain Public field, unlike the WithEvents txtFooter1 and txtFooter3. Handler
    ''' wiring for the footers therefore cannot be written the same way for all three.
    ''' </summary>
    Public txtFooter2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private GT_CHPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private GT_CHActual As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCHPercOfPlan_GT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCHPercTotal_GT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private GT_NCPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private GT_NCActual As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtNCHPercPlan_GT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtNCHPercTotal_GT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private GT_TotPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private GT_TotActual As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPercTot_GT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox75 As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
