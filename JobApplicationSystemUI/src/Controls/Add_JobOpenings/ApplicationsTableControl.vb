Namespace Controls.Add_JobOpenings

  ''' <summary>
  ''' Declares no members, so the applications table behaves exactly as BaseApplicationsTableControl
  ''' until a base method is overridden here.
  ''' </summary>
  Public Class ApplicationsTableControl
    Inherits BaseApplicationsTableControl

    ' The BaseApplicationsTableControl class implements the LoadData, DataBind, CreateWhereClause
    ' and other methods to load and display the data in a table control.

    ' This is the ideal place to add your code customizations. You can override the LoadData and CreateWhereClause,
    ' The ApplicationsTableControlRow class offers another place where you can customize
    ' the DataBind, GetUIData, SaveData and Validate methods specific to each row displayed on the table.

  End Class

End Namespace
