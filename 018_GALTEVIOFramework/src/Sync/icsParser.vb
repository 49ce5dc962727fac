' Wraps two iCalendar parsers, DDay.iCal and the EWSoftware PDI library, behind one class. The
' constructor picks the library, load parses the text into that library's calendar field, and
' events copies that calendar's events into an untyped array. load must succeed before events is
' read, because events uses only the calendar field that matches component. Exceptions thrown
' while parsing are caught in load and their message kept in lastError.
Imports EWSoftware.PDI
Imports EWSoftware.PDI.Objects
Imports EWSoftware.PDI.Parser
Imports DDay.iCal
Imports DDay.iCal.DataTypes
Imports DDay.iCal.Components
Imports DDay.iCal.Serialization

Namespace Sync
Public Class icsParser

	Private iCal As iCalendar
	Private vCal As VCalendar
	''' <summary>
	''' This initial value never survives, because the constructor always assigns component, and its
	''' own default is DDAY.
	''' </summary>
	Private component As PARSER_COMPONENT = PARSER_COMPONENT.EW
	Private _lastError As String = ""

	' **********************************************************************************
	'   Property:	lastError
	'   Purpose:	Read parsing error
	' **********************************************************************************
	Public ReadOnly Property lastError As String
		Get
			Return _lastError
		End Get
	End Property

	' **********************************************************************************
	'   Procedure:	Class_Initialize
	'   Purpose:	What should this Class Do when it get created
	' **********************************************************************************
	Sub New(Optional ByVal component As PARSER_COMPONENT = PARSER_COMPONENT.DDAY)
		Me.component = component
	End Sub


	' **********************************************************************************
	'   Function:	load
	'   Purpose:	Loads text of an .ics file into a parser object
	' **********************************************************************************
	Public Function load(ByVal icsText As String) As Boolean
		Try
			Select Case component
				Case PARSER_COMPONENT.DDAY
					Dim tr As IO.TextReader = New IO.StringReader(icsText)
					iCal = iCalendar.LoadFromStream(tr)
					' A calendar that parses but holds no events also returns False, yet lastError
					' is left untouched, so it may still hold a message from an earlier failed
					' call.
					If iCal.Events.Count = 0 Then Return False
				Case PARSER_COMPONENT.EW
					vCal = VCalendarParser.ParseFromString(icsText)
					If vCal.Events.Count = 0 Then Return False
			End Select
		Catch ex As Exception
			_lastError = ex.Message
			Return False
		End Try
		Return True
	End Function

	' **********************************************************************************
	'   Property:	events
	'   Purpose:	Returns an array of components in the ics
	' **********************************************************************************
	Public ReadOnly Property events As Array
		Get
			Dim temp As New ArrayList

			Select Case component
				Case PARSER_COMPONENT.DDAY
					For i = 0 To iCal.Events.Count - 1
						temp.Add(iCal.Events(i))
					Next
				Case PARSER_COMPONENT.EW
					For i = 0 To vCal.Events.Count - 1
						temp.Add(vCal.Events(i))
					Next
			End Select
			' The elements are DDay Event or PDI VEvent objects, depending on component, so
			' callers must pass the same component to icsParserEventProperties for its cast to
			' succeed.
			Return temp.ToArray
		End Get
	End Property

	Public Enum PARSER_COMPONENT
		DDAY = 1
		EW = 2
		''' <summary>
		''' NDO and Root share values with DDAY and EW, so the Select Case blocks treat them exactly
		''' like those two.
		''' </summary>
		NDO = DDAY
		Root = EW
	End Enum

End Class
End Namespace
