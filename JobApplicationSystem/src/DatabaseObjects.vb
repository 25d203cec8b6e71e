' Maps a table name to a business-layer table object by looking for a matching Table, View or
' Query class in the business assembly and creating an instance of it, returning Nothing when no
' class matches or creation fails.
Option Strict On
Option Explicit On
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Data.SqlProvider


	''' <summary>
	''' This is a factory class used to create table and views objects.
	''' </summary>

Public Class DatabaseObjects


	Private Const ASSEMBLY_NAME As String = "JobApplicationSystem.Business"
	Private Const BUSINESS_NAMESPACE As String = "JobApplicationSystem.Business"

	Public Sub New()
		MyBase.New()
	End Sub
	
	Public Shared Function GetTableObject(ByVal tableName As String) As BaseClasses.Data.BaseTable
		Dim className As String = String.Empty
		' Builds an assembly-qualified type name: namespace, then the name plus a suffix, then a
		' comma and the assembly.
		Dim formatString As String = "{0}.{1}{2},{3}"
		Dim reg As New System.Text.RegularExpressions.Regex("[^a-zA-Z0-9]")
		' For example, "Job Applicants" becomes "Job_Applicants", giving
		' "JobApplicationSystem.Business.Job_ApplicantsTable,JobApplicationSystem.Business".
		tableName = reg.Replace(tableName, "_")

		Try
			className = String.Format(formatString, BUSINESS_NAMESPACE, tableName, "Table", ASSEMBLY_NAME)
			' Because throwOnError is True, a missing type raises an exception and the Catch
			' blanks className. Because ignoreCase is True, the letter case of the name does not
			' matter.
			Dim t As Type = Type.GetType(className, True, True)
		Catch
			className = String.Empty
		End Try


		' Runs only when no Table class was found, so the Table, View, Query order decides which
		' class wins.
		If (className = String.Empty) Then
			Try
				className = String.Format(formatString, BUSINESS_NAMESPACE, tableName, "View", ASSEMBLY_NAME)
				Dim t As Type = Type.GetType(className, True, True)
			Catch
				className = String.Empty
			End Try
		End If

		If (className = String.Empty) Then
			Try
				className = String.Format(formatString, BUSINESS_NAMESPACE, tableName, "Query", ASSEMBLY_NAME)
				Dim t As Type = Type.GetType(className, True, True)
			Catch
				className = String.Empty
			End Try
		End If

		If (className <> String.Empty) Then
			Try
				' Any failure during creation is swallowed, and the function falls through to
				' Nothing.
				Return BaseTable.CreateInstance(className)
			Catch
			End Try
		End If

		Return Nothing

	End Function

 End Class
