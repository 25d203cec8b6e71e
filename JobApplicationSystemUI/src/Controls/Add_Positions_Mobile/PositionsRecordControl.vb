Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Namespace Controls.Add_Positions_Mobile

  ''' <summary>
  ''' Page-specific subclass of the generated BasePositionsRecordControl; it adds no members, so all
  ''' loading, binding and saving comes from the base class.
  ''' </summary>
  Public Class PositionsRecordControl
    Inherits BasePositionsRecordControl


#Region "Event Handler"

#End Region

  End Class

End Namespace
