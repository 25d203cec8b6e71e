Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


Namespace Controls.Edit_User

''' <summary>
''' Parent user record control. Rows find it by the name "UserRecordControl" and take UserId0 from
''' it when saving.
''' </summary>
Public Class UserRecordControl
    Inherits BaseUserRecordControl
    ' The BaseUserRecordControl class implements the LoadData, DataBind and other
    ' methods to load and display the data in a table control.

    ' This is the ideal place to add your code customizations.
    
End Class
   
End Namespace
