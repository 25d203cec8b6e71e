Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Data
Imports JobApplicationSystem.Business

Namespace Controls.Add_Applications

''' <summary>
''' The class definition for the EmploymentHistoryTableControlRow user control. 
'''	You may put any additional controls, methods, custom formatting and custom code
'''	that you desire in this definition as it is not auto-generated and will only
'''	be initially generated if it does not already exist.
''' </summary>
Partial Public Class EmploymentHistoryTableControlRow
	Inherits BaseEmploymentHistoryTableControlRow

	' The BaseEmploymentHistoryTableControlRow implements some of the functionality in the 
	' EmploymentHistoryTableControlRow. This is a good place to put additional code
	' that you may want to add to the EmploymentHistoryTableControlRow.ascx web user control.

#Region "Section 1:  Do not modify this section."

    ''' <summary>
    ''' Overridden LoadData function. 
    ''' </summary>
    ''' <remarks>
    ''' Calls Base class LoadData function first. This will set the DataSource property of this 
    ''' record to the Record instance. To customize the LoadData functionality,
    ''' write code before the call to the MyBase.LoadData() or after the call.
    ''' </remarks>
    Public Overrides Sub LoadData()
        ' Code placed before this call runs while DataSource still holds the previous record. Code
        ' placed after it sees the reloaded or new record.
        MyBase.LoadData()

    End Sub

#End Region

#Region "Section 2:  Do not modify this section."
   

    ''' <summary>
    ''' Function used to evaluate  formula.
    ''' </summary>
    ''' <param name="formula">Formula to be calculated</param>
    ''' <param name="dataSourceForEvaluate">Record Object to evaluate the formula</param>
    ''' <param name="format">Analogous to string  format.</param>
    ''' <returns>Returns the evaluated objet result converted to string.</returns>
    ''' <remarks>
    ''' If format is specified then it would be applied on the evaluated result.
    ''' </remarks>
    Public Overrides Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, e As FormulaEvaluator) As String

        ' Passes every argument through unchanged, so the base rules for a Nothing record, empty
        ' results and formatting still apply.
        Return MyBase.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, e)

    End Function

#End Region

#Region "Section 3:  Do not modify this section."


    ''' <summary>
    ''' Registers all the client side post backs.
    ''' </summary>
    Public Overrides Sub RegisterPostback()
        ' Child postbacks are registered before the base registration, which is empty here, so
        ' their registration does not depend on any later base override.
        Me.RegisterChildPostbacks()

        MyBase.RegisterPostback()
    End Sub
    
#End Region

#Region "Customizable Section"

	
	' You may write code here.


#End Region

End Class

End Namespace
