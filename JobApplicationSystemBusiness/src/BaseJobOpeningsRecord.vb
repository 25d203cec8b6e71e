Imports Microsoft.VisualBasic
Imports System
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Data


''' <summary>
''' The generated superclass for the <see cref="JobOpeningsRecord"></see> class.
'''	</summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class,
''' use the methods of the <see cref="JobOpeningsTable"></see> class.
''' </remarks>
''' <seealso cref="JobOpeningsTable"></seealso>
''' <seealso cref="JobOpeningsRecord"></seealso>

<Serializable()> _
Public Class BaseJobOpeningsRecord
        Inherits PrimaryKeyRecord


#Region "Convenience methods to get/set values of fields"
		''' <summary>
    ''' Evaluates a formula against the given data source and returns the result as a string.
    ''' </summary>
		Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
		Dim formulaEvaluator As BaseFormulaEvaluator = New BaseFormulaEvaluator(Nothing)
		' The caller's record is the evaluation source, or this record when the argument is
		' omitted.
		formulaEvaluator.DataSource = If(dataSourceForEvaluate, Me)
		Dim value As Object = formulaEvaluator.Evaluate(formula)
		' A Nothing result becomes an empty string, so callers always get a String back. Any other
		' result is rendered with the given format when one is supplied, else with its own ToString.
		If value Is Nothing Then
		Return ""
		End If
		return BaseFormulaUtilsGEN.Format(value, format)
		End Function

''' <summary>
''' This returns the raw ColumnValue, which keeps the null state that GetID0FieldValue cannot
''' express as an Integer.
''' </summary>
Public Function GetID0Value() As ColumnValue
    Return Me.GetValue(TableUtils.ID0Column)
    
End Function

''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Function GetID0FieldValue() As Integer
    
    ' There is no null check here. Test ID0Specified first when the column may hold no value.
    Return Me.GetValue(TableUtils.ID0Column).ToInt32()
  End Function

Public Function GetJobPositionValue() As ColumnValue
    Return Me.GetValue(TableUtils.JobPositionColumn)
    
End Function

''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Function GetJobPositionFieldValue() As Integer
    
    Return Me.GetValue(TableUtils.JobPositionColumn).ToInt32()
  End Function

  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetJobPositionFieldValue(val As ColumnValue)
    Me.SetValue(val, TableUtils.JobPositionColumn)
  End Sub

  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetJobPositionFieldValue(val As String)
    ' The text goes to SetString unparsed, so converting it for the integer column happens in the
    ' base record, not here.
    Me.SetString(val, TableUtils.JobPositionColumn)
  End Sub
  
  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetJobPositionFieldValue(val As Double)
    ' The Double, Decimal and Long overloads store the value through a ColumnValue without
    ' narrowing it here. Fitting the value into the integer column is left to the base record.
    Dim column As ColumnValue = New ColumnValue(val)
    Me.SetValue(column, TableUtils.JobPositionColumn)
  End Sub

  
  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetJobPositionFieldValue(val As Decimal)
    Dim column As ColumnValue = New ColumnValue(val)
    Me.SetValue(column, TableUtils.JobPositionColumn)
  End Sub

  
  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetJobPositionFieldValue(val As Long)
    Dim column As ColumnValue = New ColumnValue(val)
    Me.SetValue(column, TableUtils.JobPositionColumn)
  End Sub

  
Public Function GetOpenDateValue() As ColumnValue
    Return Me.GetValue(TableUtils.OpenDateColumn)
    
End Function

''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Function GetOpenDateFieldValue() As DateTime
    
    ' A DateTime result cannot express a null. Check OpenDateSpecified before relying on this
    ' value.
    Return Me.GetValue(TableUtils.OpenDateColumn).ToDateTime()
  End Function

  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetOpenDateFieldValue(val As ColumnValue)
    Me.SetValue(val, TableUtils.OpenDateColumn)
  End Sub

  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetOpenDateFieldValue(val As String)
    Me.SetString(val, TableUtils.OpenDateColumn)
  End Sub
  
  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetOpenDateFieldValue(val As DateTime)
    Dim column As ColumnValue = New ColumnValue(val)
    Me.SetValue(column, TableUtils.OpenDateColumn)
  End Sub

  
Public Function GetExpirationDateValue() As ColumnValue
    Return Me.GetValue(TableUtils.ExpirationDateColumn)
    
End Function

''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Function GetExpirationDateFieldValue() As DateTime
    
    Return Me.GetValue(TableUtils.ExpirationDateColumn).ToDateTime()
  End Function

  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetExpirationDateFieldValue(val As ColumnValue)
    Me.SetValue(val, TableUtils.ExpirationDateColumn)
  End Sub

  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetExpirationDateFieldValue(val As String)
    Me.SetString(val, TableUtils.ExpirationDateColumn)
  End Sub
  
  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetExpirationDateFieldValue(val As DateTime)
    Dim column As ColumnValue = New ColumnValue(val)
    Me.SetValue(column, TableUtils.ExpirationDateColumn)
  End Sub

  
Public Function GetDescriptionValue() As ColumnValue
    Return Me.GetValue(TableUtils.DescriptionColumn)
    
End Function

''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Function GetDescriptionFieldValue() As String
    
    Return Me.GetValue(TableUtils.DescriptionColumn).ToString()
  End Function

  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetDescriptionFieldValue(val As ColumnValue)
    Me.SetValue(val, TableUtils.DescriptionColumn)
  End Sub



  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetDescriptionFieldValue(val As String)
    ' This overload wraps the string in a ColumnValue directly. The Description property setter
    ' and the String overloads of the other fields go through SetString instead.
    Dim column As ColumnValue = New ColumnValue(val)
    Me.SetValue(column, TableUtils.DescriptionColumn)
  End Sub

  
Public Function GetDepartmentIDValue() As ColumnValue
    Return Me.GetValue(TableUtils.DepartmentIDColumn)
    
End Function

''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Function GetDepartmentIDFieldValue() As Integer
    
    Return Me.GetValue(TableUtils.DepartmentIDColumn).ToInt32()
  End Function

  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetDepartmentIDFieldValue(val As ColumnValue)
    Me.SetValue(val, TableUtils.DepartmentIDColumn)
  End Sub

  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetDepartmentIDFieldValue(val As String)
    Me.SetString(val, TableUtils.DepartmentIDColumn)
  End Sub
  
  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetDepartmentIDFieldValue(val As Double)
    Dim column As ColumnValue = New ColumnValue(val)
    Me.SetValue(column, TableUtils.DepartmentIDColumn)
  End Sub

  
  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetDepartmentIDFieldValue(val As Decimal)
    Dim column As ColumnValue = New ColumnValue(val)
    Me.SetValue(column, TableUtils.DepartmentIDColumn)
  End Sub

  
  ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>
    Public Sub SetDepartmentIDFieldValue(val As Long)
    Dim column As ColumnValue = New ColumnValue(val)
    Me.SetValue(column, TableUtils.DepartmentIDColumn)
  End Sub

  
#End Region

#Region "Convenience methods to get field names"
	''' <summary>
    ''' This is a convenience property that provides direct access to the value of the associated field.
    ''' </summary>
    Public Property ID0() As Integer
    Get
    Return Me.GetValue(TableUtils.ID0Column).ToInt32()
    End Get
    Set
    ' An Integer can never be Nothing, so this setter always stores a value. To clear the field,
    ' work on the ColumnValue directly.
    Me.SetValue(new ColumnValue(value), TableUtils.ID0Column)
    End Set
  End Property

    ''' <summary>
    ''' Returns True if ID0 has a non-null value.
    ''' </summary>    
    Public ReadOnly Property ID0Specified() As Boolean
    Get
      Dim v As ColumnValue = Me.GetValue(TableUtils.ID0Column)
      ' A missing ColumnValue and one holding a database null both count as unset. The typed ID0
      ' getter cannot tell these apart from a stored value, so use this property for that check.
      If (v Is Nothing OrElse v.IsNull) Then
      Return False
      End If
      return True
    End Get    
  End Property
  
  ''' <summary>
    ''' Returns the default value of ID0.
    ''' </summary>    
    Public ReadOnly Property ID0Default() As String
    Get
      ' The default is returned as the column's DefaultValue string without conversion. It is text
      ' even though the field itself is an Integer.
      return TableUtils.ID0Column.DefaultValue
    End Get    
  End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the value of the associated field.
    ''' </summary>
    Public Property JobPosition() As Integer
    Get
    Return Me.GetValue(TableUtils.JobPositionColumn).ToInt32()
    End Get
    Set
    Me.SetValue(new ColumnValue(value), TableUtils.JobPositionColumn)
    End Set
  End Property

    ''' <summary>
    ''' Returns True if JobPosition has a non-null value.
    ''' </summary>    
    Public ReadOnly Property JobPositionSpecified() As Boolean
    Get
      Dim v As ColumnValue = Me.GetValue(TableUtils.JobPositionColumn)
      If (v Is Nothing OrElse v.IsNull) Then
      Return False
      End If
      return True
    End Get    
  End Property
  
  ''' <summary>
    ''' Returns the default value of JobPosition.
    ''' </summary>    
    Public ReadOnly Property JobPositionDefault() As String
    Get
      return TableUtils.JobPositionColumn.DefaultValue
    End Get    
  End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the value of the associated field.
    ''' </summary>
    Public Property OpenDate() As DateTime
    Get
    Return Me.GetValue(TableUtils.OpenDateColumn).ToDateTime()
    End Get
    Set
    Me.SetValue(new ColumnValue(value), TableUtils.OpenDateColumn)
    End Set
  End Property

    ''' <summary>
    ''' Returns True if OpenDate has a non-null value.
    ''' </summary>    
    Public ReadOnly Property OpenDateSpecified() As Boolean
    Get
      Dim v As ColumnValue = Me.GetValue(TableUtils.OpenDateColumn)
      If (v Is Nothing OrElse v.IsNull) Then
      Return False
      End If
      return True
    End Get    
  End Property
  
  ''' <summary>
    ''' Returns the default value of OpenDate.
    ''' </summary>    
    Public ReadOnly Property OpenDateDefault() As String
    Get
      return TableUtils.OpenDateColumn.DefaultValue
    End Get    
  End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the value of the associated field.
    ''' </summary>
    Public Property ExpirationDate() As DateTime
    Get
    Return Me.GetValue(TableUtils.ExpirationDateColumn).ToDateTime()
    End Get
    Set
    Me.SetValue(new ColumnValue(value), TableUtils.ExpirationDateColumn)
    End Set
  End Property

    ''' <summary>
    ''' Returns True if ExpirationDate has a non-null value.
    ''' </summary>    
    Public ReadOnly Property ExpirationDateSpecified() As Boolean
    Get
      Dim v As ColumnValue = Me.GetValue(TableUtils.ExpirationDateColumn)
      If (v Is Nothing OrElse v.IsNull) Then
      Return False
      End If
      return True
    End Get    
  End Property
  
  ''' <summary>
    ''' Returns the default value of ExpirationDate.
    ''' </summary>    
    Public ReadOnly Property ExpirationDateDefault() As String
    Get
      return TableUtils.ExpirationDateColumn.DefaultValue
    End Get    
  End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the value of the associated field.
    ''' </summary>
    Public Property Description() As String
    Get
    Return Me.GetValue(TableUtils.DescriptionColumn).ToString()
    End Get
    Set
    Me.SetString(value, TableUtils.DescriptionColumn)
    End Set
  End Property

    ''' <summary>
    ''' Returns True if Description has a non-null value.
    ''' </summary>    
    Public ReadOnly Property DescriptionSpecified() As Boolean
    Get
      Dim v As ColumnValue = Me.GetValue(TableUtils.DescriptionColumn)
      If (v Is Nothing OrElse v.IsNull) Then
      Return False
      End If
      return True
    End Get    
  End Property
  
  ''' <summary>
    ''' Returns the default value of Description.
    ''' </summary>    
    Public ReadOnly Property DescriptionDefault() As String
    Get
      return TableUtils.DescriptionColumn.DefaultValue
    End Get    
  End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the value of the associated field.
    ''' </summary>
    Public Property DepartmentID() As Integer
    Get
    Return Me.GetValue(TableUtils.DepartmentIDColumn).ToInt32()
    End Get
    Set
    Me.SetValue(new ColumnValue(value), TableUtils.DepartmentIDColumn)
    End Set
  End Property

    ''' <summary>
    ''' Returns True if DepartmentID has a non-null value.
    ''' </summary>    
    Public ReadOnly Property DepartmentIDSpecified() As Boolean
    Get
      Dim v As ColumnValue = Me.GetValue(TableUtils.DepartmentIDColumn)
      If (v Is Nothing OrElse v.IsNull) Then
      Return False
      End If
      return True
    End Get    
  End Property
  
  ''' <summary>
    ''' Returns the default value of DepartmentID.
    ''' </summary>    
    Public ReadOnly Property DepartmentIDDefault() As String
    Get
      return TableUtils.DepartmentIDColumn.DefaultValue
    End Get    
  End Property

  
#End Region

#Region "Class Data Members"
    ''' <summary>
    '''    This static data member is used to store an instance of the companion <see cref="JobOpeningsTable"></see> object.
    '''  	</summary>
    Public Shared ReadOnly TableUtils As JobOpeningsTable = JobOpeningsTable.Instance 

#End Region

#Region "Constructors"
	
    ''' <summary>
    ''' Constructs a new, empty <see cref="JobOpeningsRecord"></see>
    ''' object.
    ''' </summary>
    Protected Sub New()
    ' This binds the new record to the shared JobOpeningsTable instance, so the TableUtils column
    ' references used by every accessor belong to this record's table.
    MyBase.New(TableUtils)
   
   
   End Sub

    ''' <summary>
    ''' Constructs a new <see cref="JobOpeningsRecord"></see>
    ''' by copying the data from <paramref name="record"></paramref>.
    ''' </summary>
    ''' <param name="record">The record to copy from.</param>
    Protected Sub New(ByVal record As PrimaryKeyRecord)
    ' The copied record is bound to the JobOpenings table through TableUtils.
    MyBase.New(record, TableUtils)
   
   
    End Sub


#End Region

#Region "Trigger Methods"

    ''' <summary>
    ''' Called before a new record is saved. Can be overridden to get the event.
    ''' </summary>
    Public Overridable Sub JobOpeningsRecord_InsertingRecord(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.InsertingRecord
    
    ' CType throws InvalidCastException if the sender is some other record type. A Nothing sender
    ' passes through as Nothing, which is why thisRecord is checked for Nothing before use.
    Dim thisRecord As JobOpeningsRecord = CType(sender,JobOpeningsRecord)
    
    ' Validate the record before it is inserted.
    Validate_Inserting()
    If thisRecord IsNot Nothing AndAlso thisRecord.IsReadOnly Then
    End If
    
    
  End Sub
  
  ''' <summary>
    ''' Called before a record is saved. Can be overridden to get the event.
    ''' </summary>
    Public Overridable Sub JobOpeningsRecord_UpdatingRecord(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.UpdatingRecord
    
    Dim thisRecord As JobOpeningsRecord = CType(sender,JobOpeningsRecord)
    
    ' Validate the record before it is updated.
    Validate_Updating()
    If thisRecord IsNot Nothing AndAlso thisRecord.IsReadOnly Then
    End If
    
    
  End Sub
  
  ''' <summary>
    ''' Called when a record is read from the database. Can be overriden to get the event.
    ''' </summary>
    Public Overridable Sub JobOpeningsRecord_ReadRecord(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReadRecord
    
    Dim thisRecord As JobOpeningsRecord = CType(sender,JobOpeningsRecord)
    If thisRecord IsNot Nothing AndAlso thisRecord.IsReadOnly Then
    End If
    
    
  End Sub
    
    ''' <summary>
    ''' Validates the record before it is inserted.
    ''' <para>Throws if the operation should be stopped. </para>
    ''' </summary>
    Public Overridable Sub Validate_Inserting()
    Dim errorMsg As String
    	Dim strAllMessages As String = ""
		Dim ruleResult As String = ""
        errorMsg = ""
        ' A rule result counts as a failure only when it is non-empty and is not "true" in any
        ' letter case. Each failure is appended on its own line, so several broken rules are
        ' reported in one message.
        If ruleResult <> "" AndAlso ruleResult.ToLower() <> "true" Then
            strAllMessages = strAllMessages & ruleResult & vbCrLf
        End If
    ' A save is stopped only by throwing, with one exception that carries every collected message.
    ' The CancelEventArgs given to the handler is never set.
    If (strAllMessages <> "") Then
    Throw New System.Exception(strAllMessages)
    End If
  
  End Sub

    ''' <summary>
    ''' Validates the record before it is updated.
    ''' <para>Throws if the operation should be stopped. </para>
    ''' </summary>
    Public Overridable Sub Validate_Updating()
    Dim errorMsg As String
    	Dim strAllMessages As String = ""
		Dim ruleResult As String = ""
        errorMsg = ""
        If ruleResult <> "" AndAlso ruleResult.ToLower() <> "true" Then
            strAllMessages = strAllMessages & ruleResult & vbCrLf
        End If
    ' This uses the same rule as Validate_Inserting: messages are collected and then thrown
    ' together.
    If (strAllMessages <> "") Then
    Throw New System.Exception(strAllMessages)
    End If
  
  End Sub
#End Region
End Class
