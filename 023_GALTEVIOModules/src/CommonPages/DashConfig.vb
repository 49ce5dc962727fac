' Wraps the dashboard stored procedures: it reads a dashboard's module layout, and it saves one
' user's display status or settings string for a module. Each call clears and refills the
' parameters of the single DAL held by the object, then executes. Calls on one instance must
' therefore run one at a time. CleanUp disposes both helpers and leaves the object unusable.
Option Strict Off
Option Explicit On

Imports System.Data
Imports GALTEVIO.Framework

Namespace CommonPages
			Public Class DashConfig
				#Region " Class Member Declarations "
        Private d As New GALTEVIO.Framework.DAL
				Private u As New GALTEVIO.Framework.Functions
				#End Region


				Public Function GetLayout(ByVal DashboardKey As Long) As DataView


					' Clearing first stops parameters left over from an earlier call on the same
					' DAL from being sent with this procedure.
					d.RemoveParameters()
					d.AddParameter("@DashboardKey", DashboardKey)
					GetLayout = d.ExecuteDataView("sptDashboardGetLayout")

				End Function
        Public Sub UpdateDisplaySetting(ByVal DashboardModuleKey As Long, ByVal UserKey As Long, ByVal Setting As GALTEVIO.Framework.DisplayStatus)

					d.RemoveParameters()
					d.AddParameter("@UserKey", UserKey)
					d.AddParameter("@DashboardModuleKey", DashboardModuleKey)
					d.AddParameter("@DisplayStatus", Setting)
					d.ExecNonQuery("sptDashboardModuleUserUpdate")

				End Sub
				Public Sub UpdateSetting(ByVal DashboardModuleKey As Long, ByVal UserKey As Long, ByVal Settings As String)

					d.RemoveParameters()
					d.AddParameter("@UserKey", UserKey)
					d.AddParameter("@DashboardModuleKey", DashboardModuleKey)
					d.AddParameter("@Settings", Settings)
					d.ExecNonQuery("sptDashboardModuleUserUpdateSettings")
				End Sub
				Public Sub CleanUp()
					d.Dispose()
					d = Nothing
					u.Dispose()
					u = Nothing
				End Sub
			End Class
		End Namespace
