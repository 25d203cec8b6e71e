#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports JobApplicationSystem.Business

#End Region

Namespace Controls.Edit_Departments_Mobile

''' <summary>
''' Mobile edit control for a department record. It adds no members of its own, so all its loading,
''' binding and saving comes from BaseDepartmentsRecordControl.
''' </summary>
Public Class DepartmentsRecordControl
    Inherits BaseDepartmentsRecordControl

End Class

End Namespace
