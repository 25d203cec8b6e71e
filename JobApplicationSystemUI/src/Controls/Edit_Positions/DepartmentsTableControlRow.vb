' Departments table row; behavior comes entirely from BaseDepartmentsTableControlRow, which it
' inherits unchanged.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls


#End Region

Namespace Controls.Edit_Positions
  
Public Class DepartmentsTableControlRow
	Inherits BaseDepartmentsTableControlRow

End Class
  
End Namespace
