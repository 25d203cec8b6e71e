Imports System.Web.UI

Namespace Data

    ''' <summary>
    ''' The evaluator the pages and controls create; all evaluation comes from BaseFormulaEvaluator.
    ''' </summary>
    Public Class FormulaEvaluator
        Inherits BaseFormulaEvaluator

        Public Sub New()
            MyBase.New(Nothing)
        End Sub

        Public Sub New(ByVal callingControl As Control)
            MyBase.New(callingControl)
        End Sub

    End Class
End Namespace
