Namespace CommonPages
			''' <summary>
			''' Page polled for one ABCUpload transfer, identified by the ProgressID query value.
			''' </summary>
			Public Class progressbar : Inherits GALTEVIO.Framework.Page
					Dim moProgress As WebSupergoo.ABCUpload6.Progress
					Protected sID, msMins, msSecs, msPercent, msKbps, msKbdone, msKbtotal, msNote, msFileName As String
					Protected mbUploadComplete As Boolean
#Region " Web Form Designer Generated Code "

					'This call is required by the Web Form Designer.
					<System.Diagnostics.DebuggerStepThrough()>
					Private Sub InitializeComponent()
					End Sub

					Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles MyBase.Init
							'CODEGEN: This method call is required by the Web Form Designer
							'Do not modify it using the code editor.
							InitializeComponent()
					End Sub

#End Region

					Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
							' Put user code to initialize the page here
							moProgress = New WebSupergoo.ABCUpload6.Progress(Request.QueryString("ProgressID"))
							sID = moProgress.ID.ToString
							' Example: 135 seconds left gives "2" minutes and "15" seconds.
							msMins = CInt(Math.Floor(moProgress.SecondsLeft / 60)).ToString
							msSecs = CInt(Math.Floor(moProgress.SecondsLeft Mod 60)).ToString
							msPercent = Math.Round(moProgress.PercentDone, 2)
							' Byte counts are shown in kilobytes of 1024 bytes, rounded to one
							' decimal, e.g. 1536 bytes gives "1.5".
							msKbps = Math.Round(moProgress.BytesPerSecondCurrent / 1024, 1).ToString
							msKbdone = Math.Round(moProgress.BytesDone / 1024, 1).ToString
							msKbtotal = Math.Round(moProgress.BytesTotal / 1024, 1).ToString
							msNote = moProgress.Note
							msFileName = moProgress.FileName
							mbUploadComplete = moProgress.Finished

					End Sub


			End Class
		End Namespace
