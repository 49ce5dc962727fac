' Saves a company's lab on/off settings from a grid and runs follow-up work for the labs that
' change. updateAllInternal runs the base save, then passes each entry of changedLabs to
' labUpdated, which acts only when lab key 24 is switched on. The read and delete overrides return
' an empty DataTable, an empty DataSet or True without querying anything.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules.Security


Namespace Admin
	
	
	Public Class Lab
		Inherits GridEntryBase
		
		Sub New()
			tableName = "tLab"
			primaryKeyField = "LabKey"
			idField = "LabID"
			dataItemParm = "Lab"
		End Sub

        Public Overrides Function deleteData(ByVal key As Long) As Boolean
            Return True
        End Function

        Public Overrides Function getDataTable(Optional key As Long = 0, Optional id As String = "") As DataTable
            Return New DataTable
        End Function
        Public Overrides Function getDataSet(key As Long, ByRef tables As Array) As DataSet
            Return New DataSet
        End Function
        Protected Overrides Sub updateAllInternal()
			MyBase.updateAllInternal()

			' changedLabs is read after the base save. Each entry goes to labUpdated with -1 for
			' company and user, so the caller's companyKey is used.
			Dim sets As Array = parms("changedLabs")
			
			For Each dataItem As ASObject In sets
                labUpdated(u.OverrideBlank(dataItem("LabKey"), 0), _
                           u.OverrideBlank(dataItem("LabID")), _
                           u.DBBool(u.OverrideBlank(dataItem("HasLab"), 0)), _
                           -1, -1)
            Next

		End Sub

        Public Overrides Function updateData(dataItem As ASObject) As Long
            Try
                d.RemoveParameters()
                d.AddParameter("@LabKey", u.OverrideBlank(dataItem("LabKey"), 0))
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@HasLab", u.OverrideBlank(dataItem("HasLab"), 0))
                d.ExecNonQuery("sptLabUpdate")

                ' Returns the incoming LabKey rather than a value from sptLabUpdate, so a row
                ' without a LabKey reports 0.
                Return u.OverrideBlank(dataItem("LabKey"), 0)

            Catch ex As Exception
                appendError(ex.Message, "row")
                Return -1
            End Try

        End Function

      

        ''' <summary>
        ''' Runs follow-up work for a toggled lab. Exceptions return False and record an error.
        ''' </summary>
        Public Function labUpdated(labKey As Long, _
                           labID As String, _
                           hasLab As Boolean, _
                           Optional labCompanyKey As Long = -1, _
                            Optional labUserKey As Long = -1) As Boolean
            Try
                ' This code needs to handle any changes needing to be made based on lab changes.
                If labCompanyKey = -1 Then labCompanyKey = companyKey

                ' Only lab key 24 has follow-up work: switching it on runs spConvertDBDiaryToDo
                ' for the lab's company, and switching it off does nothing. Every other key falls
                ' through and returns True.
                Select Case labKey

                    Case 24
                        If hasLab Then
                            d.RemoveParameters()
                            d.AddParameter("@CompanyKey", labCompanyKey)
                            d.ExecNonQuery("spConvertDBDiaryToDo")
                        End If

                End Select

                Return True
            Catch ex As Exception
                appendError(ex.Message, "row")
                Return False
            End Try

        End Function


    End Class
End Namespace
