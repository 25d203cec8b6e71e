Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

Namespace Controls.Show_Departments_Mobile

  ''' <summary>
  ''' Subclass of BaseDepartmentsRecordControl used by the mobile departments page; it adds no
  ''' members of its own.
  ''' </summary>
  Public Class DepartmentsRecordControl
    Inherits BaseDepartmentsRecordControl

  End Class

End Namespace
