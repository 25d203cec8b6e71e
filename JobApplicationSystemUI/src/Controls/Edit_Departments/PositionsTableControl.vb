#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Business

Imports BaseClasses.Web.UI.WebControls

#End Region

' Do not modify the following Namespace statement
Namespace Controls.Edit_Departments

#Region "Section 1: This can be customized in PositionsTableControl.vb"

''' <summary>
''' The PositionsTableControl control displays a list of records from the table.
''' </summary>
Partial Public Class PositionsTableControl
	Inherits BasePositionsTableControl
		
  ' The BaseTableControl implements the LoadData, and other
  ' methods to load and display the data in a table control.

End Class

#End Region

  
' Do not add any code to this Namespace!!!! 
' Do not modify the previous Namespace statement
End Namespace
