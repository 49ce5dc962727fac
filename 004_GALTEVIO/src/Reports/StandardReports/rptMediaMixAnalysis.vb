' Builds the localized Media Mix Analysis report. The constructor sets up the controls and loads
' their label text. Before each detail row prints, the handler fills the row's percentage as its
' total divided by the group total.
Imports WJFramework

Namespace Reports.StandardReports
Partial Public Class rptMediaMixAnalysis
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		' The JSON maps each control name to its default text, a stringKey, and French, Spanish
		' and German variants. Controls given {} have no fixed text.
		loadLanguage("{'GroupTotal':{},'Field33':{},'lblTopLabel':{'FR':'Analyse de la mixité des médias','stringKey':34422,'text':'Media Mix Analysis','ES':'Análisis de mezcla de medios','DE':'Medienmix-Analyse'},'PeriodAmount2':{},'PeriodAmount1':{},'SalesTaxAmount4':{},'SalesTaxAmount3':{},'TextBox1':{'FR':'2Q','stringKey':34423,'text':'2Q','ES':'2T','DE':'2Q'},'TextBox3':{'FR':'Type média','stringKey':34424,'text':'Media Kind','ES':'Tipo de medios','DE':'Medien-Kind'},'txtConditions':{},'Field52':{},'txtGroupLabel':{},'txtDatePrinted':{},'TextBox18':{'FR':'Totaux','stringKey':34425,'text':'Totals','ES':'Totales','DE':'Summen'},'TextBox19':{'FR':'3Q','stringKey':34426,'text':'3Q','ES':'3T','DE':'3q'},'TextBox14':{},'txtPageNumber':{'FR':'#','stringKey':34427,'text':'#','ES':'#','DE':'#'},'TextBox24':{'FR':'%','stringKey':34428,'text':'%','ES':'%','DE':'%'},'TextBox17':{},'TextBox13':{},'TextBox22':{'FR':'4Q','stringKey':34429,'text':'4Q','ES':'4T','DE':'4Q'},'TextBox23':{'FR':'Total','stringKey':34430,'text':'Total','ES':'Total','DE':'gesamt'},'txtPageCount':{'FR':'M','stringKey':34431,'text':'m','ES':'M','DE':'M'},'Total':{},'txtGroupTotal':{},'Field19':{},'txtCompanyName':{},'SalesTaxAmount1':{},'Percentage':{},'Field20':{},'TaskID':{},'Field38':{'FR':'1Q','stringKey':34432,'text':'1Q','ES':'1T','DE':'1q'},'TextBox16':{}}")
	End Sub

	Private Sub Detail_BeforePrint(sender As Object, e As EventArgs) Handles Detail.BeforePrint
		' Dividing only by a positive group total avoids division by zero. For example, a Total of
		' 25 and a GroupTotal of 200 give 0.125.
		If GroupTotal.Value > 0 Then
			Percentage.Value = Total.Value/GroupTotal.Value
		Else
			' A zero or negative group total shows 0 instead of a ratio.
			Percentage.Value = 0
		End If
	End Sub
End Class
End Namespace
