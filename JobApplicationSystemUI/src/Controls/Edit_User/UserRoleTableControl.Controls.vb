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
''' Row class used by UserRoleTableControl. DeleteRowButton_Click casts rows to this type, so every
''' row in the table must be of this type.
''' </summary>
Public Class UserRoleTableControlRow
        Inherits BaseUserRoleTableControlRow
        ' The BaseUserRoleTableControlRow implements code for a ROW within
        ' the UserRoleTableControl table.  The BaseUserRoleTableControlRow implements the DataBind and SaveData methods.
        ' The loading of data is actually performed by the LoadData method in the base class of UserRoleTableControl.

        ' This is the ideal place to add your code customizations.

 End Class



''' <summary>
''' The table holding the user's role rows. Rows look it up by the name "UserRoleTableControl" to
''' set DataChanged and ResetData and to queue deletions.
''' </summary>
Public Class UserRoleTableControl
    Inherits BaseUserRoleTableControl
    ' The BaseUserRoleTableControl class implements the LoadData, DataBind, CreateWhereClause
    ' and other methods to load and display the data in a table control.

    ' This is the ideal place to add your code customizations. You can override the LoadData and CreateWhereClause,
    ' The BaseUserRoleTableControlRow class offers another place where you can customize
    ' the loading or set/modify data for each row in a table control.
   
End Class

End Namespace
