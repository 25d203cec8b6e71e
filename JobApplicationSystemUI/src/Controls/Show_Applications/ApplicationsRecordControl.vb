#Region "Imports statements"

Option Strict On
Option Explicit On


Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

Namespace Controls.Show_Applications 

''' <summary>
''' Education rows find this control by the ID "ApplicationsRecordControl" and copy ID0 from its
''' record into ApplicationID on save. Without it, or without a loaded record, those saves throw.
''' </summary>
Public Class ApplicationsRecordControl
        Inherits BaseApplicationsRecordControl

  
#Region "Section 1: Do not modify this section."

    ' The BaseApplicationsRecordControl implements the LoadData, DataBind and other
    ' methods to load and display the data in a record control.

    ' This class is intended so you can add your own custom code
    ' without it being overwritten when code is regenerated.

#End Region


End Class

End Namespace
