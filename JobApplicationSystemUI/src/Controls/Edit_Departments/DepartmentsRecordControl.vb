Imports Microsoft.VisualBasic
Imports BaseClasses.Data
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls


Namespace Controls.Edit_Departments

  ''' <summary>
  ''' Position rows look this control up by ID to read the department key.
  ''' </summary>
  Public Class DepartmentsRecordControl
    Inherits BaseDepartmentsRecordControl
    
    ' There are no additional methods for the DepartmentsRecordControl class. 
    
  End Class
  
End Namespace
