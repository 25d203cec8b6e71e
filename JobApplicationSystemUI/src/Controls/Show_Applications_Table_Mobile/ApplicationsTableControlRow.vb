Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System.Web.UI.WebControls

Namespace Controls.Show_Applications_Table_Mobile

  Public Class ApplicationsTableControlRow
    Inherits BaseApplicationsTableControlRow

    ' Please add your customization for ApplicationsTableControlRow Here.
    ' If the contents of this file is regenerated, your customized code
    ' will still persist in this file.  However, the code that is already present
    ' in the BaseApplicationsTableControlRow class can continue to add more functionality.
    ' The BaseApplicationsTableControlRow.vb file is located in generated_vb folder which can
    ' be obtained by selecting Show All Files menu from Project Menu.
    ' You can override any function by writing the code here in the derived class.
    ' For example, you can override the DataBind() method of BaseApplicationsTableControlRow
    ' and write your customized DataBind method with additional functionality.

  End Class
  
End Namespace
