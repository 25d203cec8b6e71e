Namespace Controls.Add_JobOpenings

  ''' <summary>
  ''' Declares no members, so each row behaves exactly as BaseApplicationsTableControlRow until a
  ''' base method is overridden here.
  ''' </summary>
  Public Class ApplicationsTableControlRow
    Inherits BaseApplicationsTableControlRow
    ' The BaseApplicationsTableControlRow implements code for a ROW within
    ' the ApplicationsTableControl table.  The BaseApplicationsTableControlRow implements the DataBind and SaveData methods.
    ' The loading of data is actually performed by the LoadData method in the base class of ApplicationsTableControl.

    ' This is the ideal place to add your code customizations. For example, you can override the LoadData, 
    ' CreateWhereClause, DataBind, SaveData, GetUIData, and Validate methods.

  End Class

End Namespace
