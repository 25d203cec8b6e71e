Namespace Controls.Add_JobOpenings

  ''' <summary>
  ''' Declares no members, so the opening's record form runs wholly on BaseJobOpeningsRecordControl
  ''' behaviour.
  ''' </summary>
  Public Class JobOpeningsRecordControl
    Inherits BaseJobOpeningsRecordControl

    ' The BaseJobOpeningsRecordControl implements the LoadData, DataBind and other
    ' methods to load and display the data in a table control.

    ' This is the ideal place to add your code customizations. For example, you can override the LoadData, 
    ' CreateWhereClause, DataBind, SaveData, GetUIData, and Validate methods.

  End Class

End Namespace
