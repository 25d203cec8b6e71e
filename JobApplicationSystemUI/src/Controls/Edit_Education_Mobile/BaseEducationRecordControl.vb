#Region " Imports "

Option Strict On

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

Namespace Controls.Edit_Education_Mobile

''' <summary>
''' Record control for one EducationRecord. Child controls are looked up by ID under this control.
''' The record's key is kept in view state as an XML key string, so later postbacks can reload the
''' same row.
''' </summary>
Public Class BaseEducationRecordControl
	Inherits BaseApplicationRecordControl

#Region " Event Handlers "

#Region " Control Event Handlers "

	' This sets up the delegate to evaluate any forumulas.
	Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

	Protected Overridable Sub Control_Init(sender As Object, e As EventArgs) Handles Me.Init

	End Sub

	''' <summary>
	''' Dynamic handlers are not kept between requests, so they are attached again on every load,
	''' including postbacks.
	''' </summary>
	Protected Overridable Sub Control_Load(sender As Object, e As EventArgs) Handles Me.Load
	
		AddHandler CancelButton.Click, AddressOf Me.CancelButton_Click
		AddHandler ApplicationID.SelectedIndexChanged, AddressOf Me.ApplicationID_SelectedIndexChanged
		AddHandler AttendedFrom.TextChanged, AddressOf Me.AttendedFrom_TextChanged
		AddHandler AttendedTo.TextChanged, AddressOf Me.AttendedTo_TextChanged
		AddHandler CreditHoursCompleted.TextChanged, AddressOf Me.CreditHoursCompleted_TextChanged
		AddHandler Graduate.TextChanged, AddressOf Me.Graduate_TextChanged
		AddHandler Major.TextChanged, AddressOf Me.Major_TextChanged
		AddHandler Minor.TextChanged, AddressOf Me.Minor_TextChanged
		AddHandler SchoolLocation.TextChanged, AddressOf Me.SchoolLocation_TextChanged
		AddHandler SchoolName.TextChanged, AddressOf Me.SchoolName_TextChanged
	End Sub

#End Region

#End Region

	''' <summary>
	''' Picks the record to edit. A key saved in view state wins over the query string. Only when
	''' there is none is the "Education" URL parameter used. A blank key counts as no key.
	''' </summary>
	Public Overridable Sub LoadData()
		If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
			  Me.DataSource = BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
			  Return
		End If

		Dim wc As WhereClause = CreateWhereClause()
		Dim ctrl As Panel = CType(MiscUtils.FindControlRecursively(Me, "EducationRecordControlPanel"), Panel)

		' The panel is made visible first, so a panel hidden on an earlier request shows again
		' when a record is found. It is hidden again for every path that finds nothing.
		If Not ctrl Is Nothing Then ctrl.Visible = True

		' A missing or disabled query binds an empty new EducationRecord, so the Set methods fill
		' in column defaults, and the panel is hidden.
		If wc Is Nothing OrElse Not wc.RunQuery Then
		    Me.DataSource = New EducationRecord

		    If Not ctrl Is Nothing Then ctrl.Visible = False
		    Return
		End If

		' Only the first match is used. When nothing matches, RunQuery is turned off and the panel
		' hidden. DataSource is left as it was, which may be Nothing, and DataBind then exits
		' early.
		Dim recList As EducationRecord() = BaseEducationTable.GetRecords(wc, Nothing, 0, 2)
		If recList.Length = 0 Then
		    wc.RunQuery = False
		    If Not ctrl Is Nothing Then ctrl.Visible = False
		 Else
		    ' The match is loaded again by its key string, the same way as the RecordUniqueId path
		    ' above.
		    Me.DataSource = BaseEducationTable.GetRecord((recList(0).GetID.ToXmlString()), True)
		 End If
	End Sub

	''' <summary>
	''' Binds DataSource to the field controls. The base bind and the session clear run even when
	''' DataSource is Nothing.
	''' </summary>
	Public Overrides Sub DataBind()
		MyBase.DataBind()

		Me.ClearControlsFromSession()

		' The DataBind method binds the data in the DataSource to the widgets on the page.
		' You can override this function, to make changes such as setting the visibility, to match a particular data value.
	
		' The DataSource may be Nothing, depending on how you initialize the Panel.
		' Check for this condition and quit.
		'
		If Me.DataSource Is Nothing Then
		    Exit Sub
		End If

		Me.SetApplicationID()
		Me.SetApplicationIDLabel()
		Me.SetAttendedFrom()
		Me.SetAttendedFromLabel()
		Me.SetAttendedTo()
		Me.SetAttendedToLabel()
		Me.SetCreditHoursCompleted()
		Me.SetCreditHoursCompletedLabel()
		Me.SetGraduate()
		Me.SetGraduateLabel()
		Me.SetMajor()
		Me.SetMajorLabel()
		Me.SetMinor()
		Me.SetMinorLabel()
		Me.SetSchoolLocation()
		Me.SetSchoolLocationLabel()
		Me.SetSchoolName()
		Me.SetSchoolNameLabel()

		
		Me.SetCancelButton()
	

		' Only a record that already exists in the table clears IsNewRecord. Its XML key is stored
		' in RecordUniqueId, which LoadData, GetRecord and Delete rely on later.
		Me.IsNewRecord = True
		If Me.DataSource.IsCreated Then
			Me.IsNewRecord = False
			If Not DataSource.GetID Is Nothing Then
				Me.RecordUniqueId = DataSource.GetID.ToXmlString()

			End If
		End If

	End Sub

	Public Overridable Sub SetApplicationID()
	
		Dim value As String = Nothing
	
		' There are three cases. A stored value is selected. An existing record with no value gets
		' no selection, and the column default is not applied to it. A record not yet created gets
		' the column default.
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ApplicationIDSpecified Then
			value = DataSource.ApplicationID.ToString
		ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
			value = Nothing
		Else 
			value = BaseEducationTable.ApplicationID.DefaultValue
		End If

		' The list holds at most 100 applications.
		Me.PopulateApplicationIDDropDownList(value, 100)
	End Sub
	
	Public Overridable Sub SetAttendedFrom()
		' The client-side DateFormat call gets the current culture's short date pattern in lower
		' case, with single quotes removed so they cannot end the script's quoted argument.
		' Example: "M/d/yyyy" becomes "m/d/yyyy".
		AttendedFrom.Attributes.Add("onkeyup", String.Format("DateFormat(this, '', event, '{0}')", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower))

		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AttendedFromSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.AttendedFrom)
			AttendedFrom.Text = formattedValue
		Else
			' A field with no stored value shows the column default, formatted the same way as
			' stored values.
			AttendedFrom.Text = BaseEducationTable.AttendedFrom.Format(BaseEducationTable.AttendedFrom.DefaultValue)
		End If

		AddHandler AttendedFrom.TextChanged, AddressOf AttendedFrom_TextChanged
	End Sub
	
	Public Overridable Sub SetAttendedTo()
		AttendedTo.Attributes.Add("onkeyup", String.Format("DateFormat(this, '', event, '{0}')", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower))

		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AttendedToSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.AttendedTo)
			AttendedTo.Text = formattedValue
		Else
			AttendedTo.Text = BaseEducationTable.AttendedTo.Format(BaseEducationTable.AttendedTo.DefaultValue)
		End If

		AddHandler AttendedTo.TextChanged, AddressOf AttendedTo_TextChanged
	End Sub
	
	Public Overridable Sub SetCreditHoursCompleted()

		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CreditHoursCompletedSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.CreditHoursCompleted)
			CreditHoursCompleted.Text = formattedValue
		Else
			CreditHoursCompleted.Text = BaseEducationTable.CreditHoursCompleted.Format(BaseEducationTable.CreditHoursCompleted.DefaultValue)
		End If

		AddHandler CreditHoursCompleted.TextChanged, AddressOf CreditHoursCompleted_TextChanged
	End Sub
	
	Public Overridable Sub SetGraduate()

		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.GraduateSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.Graduate)
			Graduate.Text = formattedValue
		Else
			Graduate.Text = BaseEducationTable.Graduate.Format(BaseEducationTable.Graduate.DefaultValue)
		End If

		AddHandler Graduate.TextChanged, AddressOf Graduate_TextChanged
	End Sub
	
	Public Overridable Sub SetMajor()

		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.MajorSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.Major)
			Major.Text = formattedValue
		Else
			Major.Text = BaseEducationTable.Major.Format(BaseEducationTable.Major.DefaultValue)
		End If

		AddHandler Major.TextChanged, AddressOf Major_TextChanged
	End Sub
	
	Public Overridable Sub SetMinor()

		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.MinorSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.Minor)
			Minor.Text = formattedValue
		Else
			Minor.Text = BaseEducationTable.Minor.Format(BaseEducationTable.Minor.DefaultValue)
		End If

		AddHandler Minor.TextChanged, AddressOf Minor_TextChanged
	End Sub
	
	Public Overridable Sub SetSchoolLocation()

		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SchoolLocationSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.SchoolLocation)
			SchoolLocation.Text = formattedValue
		Else
			SchoolLocation.Text = BaseEducationTable.SchoolLocation.Format(BaseEducationTable.SchoolLocation.DefaultValue)
		End If

		AddHandler SchoolLocation.TextChanged, AddressOf SchoolLocation_TextChanged
	End Sub
	
	Public Overridable Sub SetSchoolName()

		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SchoolNameSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.SchoolName)
			SchoolName.Text = formattedValue
		Else
			SchoolName.Text = BaseEducationTable.SchoolName.Format(BaseEducationTable.SchoolName.DefaultValue)
		End If

		AddHandler SchoolName.TextChanged, AddressOf SchoolName_TextChanged
	End Sub
	
	Public Overridable Sub SetApplicationIDLabel()
	
	End Sub
	
	Public Overridable Sub SetAttendedFromLabel()
	
	End Sub
	
	Public Overridable Sub SetAttendedToLabel()
	
	End Sub
	
	Public Overridable Sub SetCreditHoursCompletedLabel()
	
	End Sub
	
	Public Overridable Sub SetGraduateLabel()
	
	End Sub
	
	Public Overridable Sub SetMajorLabel()
	
	End Sub
	
	Public Overridable Sub SetMinorLabel()
	
	End Sub
	
	Public Overridable Sub SetSchoolLocationLabel()
	
	End Sub
	
	Public Overridable Sub SetSchoolNameLabel()
	
	End Sub
	
	Public Overridable Sub ResetControl()

	End Sub

	''' <summary>
	''' Returns the formatted value of an expression in a given dataSourceOverride and if a format string is defined then returns the formatted value of the evaluated formula.
	''' Formulas are similar to an Excel Formula Example "{LastName}+', '+{FirstName}".
	''' You can use standard column names within curly braces and/or special variables.
	''' The formulas are based on C# formula syntax and supports:
	''' 1) Arithmetic operators: +, -, /, *, ++, --
	''' 2) Boolean/rational operators: &gt;, &lt;, ==, &lt;&gt;, >=, &lt;=, and, or, not.
	''' 3) Standard typecasting: (string), (datetime), (int), (decimal), (double), (bool), can be used to perform typecasting between compatible types.
	''' Note: (string) cast should be used generously in Concatenation situations and will be required in most cases, (double) may be required in Division situations.
	''' 4) inline "if statements": if({LastName}="Smith",'Mr.','Mrs.')+' '+{FirstName}+' '+{LastName}
	''' 5) Exception Handing using the try function. Example: try({URL},"http://www.google.com")
	''' 6) Date time arithmetic can be done using built-in Date Functions. Example: Date_AddDays({SignupDate},20). See this page for all Datafunctions - Common Tasks - Using the Data functions library in user formulas (Add, Format, Month, etc.).
	''' Some useful date formulas are as follows:
	''' 6a) Adding time to dates: Date_AddDays(), Date_AddHours(), Date_AddMinutes(), Date_AddSeconds(), Date_IncDay(), Date_AddMonths(), Date_AddYears(), Date_AddWeeks(), DAte_AddBusinessDays(), Date_IncHour(), Date_IncMinute(), Date_IncSecond(), Date_IncMonth(), Date_IncYear()
	''' 6b) Difference between dates: Date_DiffDay(), Date_DiffHour(), Date_DiffMinute(), Date_DiffSecond(), Date_DiffMonth(), Date_DiffYear(), Date_DiffWeek(), Date_DiffBusinessDays()
	''' 6c) Beginning and End of time ranges: Date_BeginningOfDay(), Date_EndOfDay(), Date_BeginningOfMonth(), Date_EndOfMonth(), Date_BeginningOfYear(), Date_EndOfYear(), Date_BeginningOfWeek(), Date_EndOfWeek(), Date_BeginningOfHour(), Date_EndOfHour()
	''' 6d) Integer part of time difference: Date_DiffDayInt(), Date_DiffHourInt(), Date_DiffMinuteInt(), Date_DiffSecondInt(), Date_DiffMonthInt(), Date_DiffYearInt(), Date_DiffWeekInt()
	'''  6e) See DateTimeDifference.com for a comprehensive article on all date time difference and date time manipulation functions.
	''' 7) Using inline queries to any table in the Solution. Example:
	''' <code lang="cs">selectvalue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' <code lang="vb">SelectValue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' <code lang="js">selectvalue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' In this above example: FirstName is from the Persons table and is currently being accessed from a table which has a CustID field.
	''' It could be a Orders table for instance. The where condition can have multiple columns and every value can be a formula as well.
	''' For instance {Customers.FirstName={FirstName}+'1'}. Notice the curly brace within another curly brace to indicate formula rather than a value.
	''' Also, if the value type is a string, it is enclosed in single quotes (not double quotes) as illustrated above.
	''' Note that {CustID} represents a column in the current row. The second parameter of selectvalue function is required. An example with no where condition is {Countries.{LanguageId}}.
	''' 8) Using variables in formulas: The variables should be passed in as a Dictionary of name-value pair.
	''' 9) Formulas are evaluated by the runtime so some knowledge of Data Types, Widget Types, Functions and Column Names is important to create a valid formula.
	''' Null values can be handled by using the isnull() and ifnull() functions. See this FAQ for more details on how to handle null values: How to handle null and empty values in formulas?
	''' All Formulas are based on this expression evaluator: .PK-Expression-Eval-Library
	''' See this page for all String Functions - common tasks - Using the string library in user formulas (Length, Format, Replace, IndexOf, etc.).
	''' </summary>
	''' <param name="formula">Formula that needs to be evaluated</param>
	''' <param name="dataSourceForEvaluate">Data Record to evaluate from</param>
	''' <param name="format">.Net format string see MSDN</param>
	''' <param name="variables">Variables that are used in formula</param>
	''' <param name="includeDS">True will evaluate the formula outside a list page and False will give error outside a list page. Formulas without column names can be evaluated without datasource		 </param>
	''' <param name="e">Pass in an existing evaluator to optimize performance</param>
	Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean, e As FormulaEvaluator) As String

		' A reused evaluator keeps its state, but its variables are always cleared first.
		' Variables from an earlier call never carry over.
		If e Is Nothing Then
			 e = New FormulaEvaluator(Nothing)
		End If
		e.Variables.Clear()
		If Not variables Is Nothing Then
		Dim vEnum As IEnumerator(Of KeyValuePair(Of String, Object ) ) = variables.GetEnumerator
		While vEnum.MoveNext
			e.Variables.Add(vEnum.Current.Key, vEnum.Current.Value)
		End While
		End If
		' Set the DataSource to use for evaluate.
		If dataSourceForEvaluate Is Nothing Then
			' Without an explicit record, the formula is evaluated against this control's
			' DataSource.
			e.DataSource = Me.DataSource
		Else
			e.DataSource = dataSourceForEvaluate
		End If
		e.CallingControl = Me

		' Evaluate the formula
		Dim result As Object = e.Evaluate(formula)
		' A null result becomes an empty string instead of failing on ToString.
		If result Is Nothing Then
			Return ""
		End If

		If Not String.IsNullOrEmpty(format) Then
			' Check if user has used an object type format instead of string format   
			If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
				' The format string is applied only when the formula does not call Format( itself,
				' so a value is not formatted twice. An empty formula with a format still gets
				' formatted.
				Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
			End If
		End If

		Return result.ToString()
	End Function

	''' <summary>
	''' Returns the formatted value of an expression in a given dataSourceOverride and if a format string is defined then returns the formatted value of the evaluated formula.
	''' Formulas are similar to an Excel Formula Example "{LastName}+', '+{FirstName}".
	''' You can use standard column names within curly braces and/or special variables.
	''' The formulas are based on C# formula syntax and supports:
	''' 1) Arithmetic operators: +, -, /, *, ++, --
	''' 2) Boolean/rational operators: &gt;, &lt;, ==, &lt;&gt;, >=, &lt;=, and, or, not.
	''' 3) Standard typecasting: (string), (datetime), (int), (decimal), (double), (bool), can be used to perform typecasting between compatible types.
	''' Note: (string) cast should be used generously in Concatenation situations and will be required in most cases, (double) may be required in Division situations.
	''' 4) inline "if statements": if({LastName}="Smith",'Mr.','Mrs.')+' '+{FirstName}+' '+{LastName}
	''' 5) Exception Handing using the try function. Example: try({URL},"http://www.google.com")
	''' 6) Date time arithmetic can be done using built-in Date Functions. Example: Date_AddDays({SignupDate},20). See this page for all Datafunctions - Common Tasks - Using the Data functions library in user formulas (Add, Format, Month, etc.).
	''' Some useful date formulas are as follows:
	''' 6a) Adding time to dates: Date_AddDays(), Date_AddHours(), Date_AddMinutes(), Date_AddSeconds(), Date_IncDay(), Date_AddMonths(), Date_AddYears(), Date_AddWeeks(), DAte_AddBusinessDays(), Date_IncHour(), Date_IncMinute(), Date_IncSecond(), Date_IncMonth(), Date_IncYear()
	''' 6b) Difference between dates: Date_DiffDay(), Date_DiffHour(), Date_DiffMinute(), Date_DiffSecond(), Date_DiffMonth(), Date_DiffYear(), Date_DiffWeek(), Date_DiffBusinessDays()
	''' 6c) Beginning and End of time ranges: Date_BeginningOfDay(), Date_EndOfDay(), Date_BeginningOfMonth(), Date_EndOfMonth(), Date_BeginningOfYear(), Date_EndOfYear(), Date_BeginningOfWeek(), Date_EndOfWeek(), Date_BeginningOfHour(), Date_EndOfHour()
	''' 6d) Integer part of time difference: Date_DiffDayInt(), Date_DiffHourInt(), Date_DiffMinuteInt(), Date_DiffSecondInt(), Date_DiffMonthInt(), Date_DiffYearInt(), Date_DiffWeekInt()
	'''  6e) See DateTimeDifference.com for a comprehensive article on all date time difference and date time manipulation functions.
	''' 7) Using inline queries to any table in the Solution. Example:
	''' <code lang="cs">selectvalue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' <code lang="vb">SelectValue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' <code lang="js">selectvalue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' In this above example: FirstName is from the Persons table and is currently being accessed from a table which has a CustID field.
	''' It could be a Orders table for instance. The where condition can have multiple columns and every value can be a formula as well.
	''' For instance {Customers.FirstName={FirstName}+'1'}. Notice the curly brace within another curly brace to indicate formula rather than a value.
	''' Also, if the value type is a string, it is enclosed in single quotes (not double quotes) as illustrated above.
	''' Note that {CustID} represents a column in the current row. The second parameter of selectvalue function is required. An example with no where condition is {Countries.{LanguageId}}.
	''' 8) Using variables in formulas: The variables should be passed in as a Dictionary of name-value pair.
	''' 9) Formulas are evaluated by the runtime so some knowledge of Data Types, Widget Types, Functions and Column Names is important to create a valid formula.
	''' Null values can be handled by using the isnull() and ifnull() functions. See this FAQ for more details on how to handle null values: How to handle null and empty values in formulas?
	''' All Formulas are based on this expression evaluator: .PK-Expression-Eval-Library
	''' See this page for all String Functions - common tasks - Using the string library in user formulas (Length, Format, Replace, IndexOf, etc.).
	''' </summary>
	''' <param name="formula">Formula that needs to be evaluated</param>
	''' <param name="dataSourceForEvaluate">Data Record to evaluate from</param>
	''' <param name="format">.Net format string see MSDN</param>
	''' <param name="variables">Variables that are used in formula</param>
	''' <param name="includeDS">True will evaluate the formula outside a list page and False will give error outside a list page. Formulas without column names can be evaluated without datasource		 </param>
	Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean) As String

		Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
	End Function

	''' <summary>
	''' Returns the formatted value of an expression in a given dataSourceOverride and if a format string is defined then returns the formatted value of the evaluated formula.
	''' Formulas are similar to an Excel Formula Example "{LastName}+', '+{FirstName}".
	''' You can use standard column names within curly braces and/or special variables.
	''' The formulas are based on C# formula syntax and supports:
	''' 1) Arithmetic operators: +, -, /, *, ++, --
	''' 2) Boolean/rational operators: &gt;, &lt;, ==, &lt;&gt;, >=, &lt;=, and, or, not.
	''' 3) Standard typecasting: (string), (datetime), (int), (decimal), (double), (bool), can be used to perform typecasting between compatible types.
	''' Note: (string) cast should be used generously in Concatenation situations and will be required in most cases, (double) may be required in Division situations.
	''' 4) inline "if statements": if({LastName}="Smith",'Mr.','Mrs.')+' '+{FirstName}+' '+{LastName}
	''' 5) Exception Handing using the try function. Example: try({URL},"http://www.google.com")
	''' 6) Date time arithmetic can be done using built-in Date Functions. Example: Date_AddDays({SignupDate},20). See this page for all Datafunctions - Common Tasks - Using the Data functions library in user formulas (Add, Format, Month, etc.).
	''' Some useful date formulas are as follows:
	''' 6a) Adding time to dates: Date_AddDays(), Date_AddHours(), Date_AddMinutes(), Date_AddSeconds(), Date_IncDay(), Date_AddMonths(), Date_AddYears(), Date_AddWeeks(), DAte_AddBusinessDays(), Date_IncHour(), Date_IncMinute(), Date_IncSecond(), Date_IncMonth(), Date_IncYear()
	''' 6b) Difference between dates: Date_DiffDay(), Date_DiffHour(), Date_DiffMinute(), Date_DiffSecond(), Date_DiffMonth(), Date_DiffYear(), Date_DiffWeek(), Date_DiffBusinessDays()
	''' 6c) Beginning and End of time ranges: Date_BeginningOfDay(), Date_EndOfDay(), Date_BeginningOfMonth(), Date_EndOfMonth(), Date_BeginningOfYear(), Date_EndOfYear(), Date_BeginningOfWeek(), Date_EndOfWeek(), Date_BeginningOfHour(), Date_EndOfHour()
	''' 6d) Integer part of time difference: Date_DiffDayInt(), Date_DiffHourInt(), Date_DiffMinuteInt(), Date_DiffSecondInt(), Date_DiffMonthInt(), Date_DiffYearInt(), Date_DiffWeekInt()
	'''  6e) See DateTimeDifference.com for a comprehensive article on all date time difference and date time manipulation functions.
	''' 7) Using inline queries to any table in the Solution. Example:
	''' <code lang="cs">selectvalue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' <code lang="vb">SelectValue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' <code lang="js">selectvalue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' In this above example: FirstName is from the Persons table and is currently being accessed from a table which has a CustID field.
	''' It could be a Orders table for instance. The where condition can have multiple columns and every value can be a formula as well.
	''' For instance {Customers.FirstName={FirstName}+'1'}. Notice the curly brace within another curly brace to indicate formula rather than a value.
	''' Also, if the value type is a string, it is enclosed in single quotes (not double quotes) as illustrated above.
	''' Note that {CustID} represents a column in the current row. The second parameter of selectvalue function is required. An example with no where condition is {Countries.{LanguageId}}.
	''' 8) Using variables in formulas: The variables should be passed in as a Dictionary of name-value pair.
	''' 9) Formulas are evaluated by the runtime so some knowledge of Data Types, Widget Types, Functions and Column Names is important to create a valid formula.
	''' Null values can be handled by using the isnull() and ifnull() functions. See this FAQ for more details on how to handle null values: How to handle null and empty values in formulas?
	''' All Formulas are based on this expression evaluator: .PK-Expression-Eval-Library
	''' See this page for all String Functions - common tasks - Using the string library in user formulas (Length, Format, Replace, IndexOf, etc.).
	''' </summary>
	''' <param name="formula">Formula that needs to be evaluated</param>
	''' <param name="dataSourceForEvaluate">Data Record to evaluate from</param>
	''' <param name="format">.Net format string see MSDN</param>
	''' <param name="variables">Variables that are used in formula</param>
	Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object)) As String

		' These shorter overloads pass includeDS True and a new evaluator.
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
	End Function

	''' <summary>
	''' Returns the formatted value of an expression in a given dataSourceOverride and if a format string is defined then returns the formatted value of the evaluated formula.
	''' Formulas are similar to an Excel Formula Example "{LastName}+', '+{FirstName}".
	''' You can use standard column names within curly braces and/or special variables.
	''' The formulas are based on C# formula syntax and supports:
	''' 1) Arithmetic operators: +, -, /, *, ++, --
	''' 2) Boolean/rational operators: &gt;, &lt;, ==, &lt;&gt;, >=, &lt;=, and, or, not.
	''' 3) Standard typecasting: (string), (datetime), (int), (decimal), (double), (bool), can be used to perform typecasting between compatible types.
	''' Note: (string) cast should be used generously in Concatenation situations and will be required in most cases, (double) may be required in Division situations.
	''' 4) inline "if statements": if({LastName}="Smith",'Mr.','Mrs.')+' '+{FirstName}+' '+{LastName}
	''' 5) Exception Handing using the try function. Example: try({URL},"http://www.google.com")
	''' 6) Date time arithmetic can be done using built-in Date Functions. Example: Date_AddDays({SignupDate},20). See this page for all Datafunctions - Common Tasks - Using the Data functions library in user formulas (Add, Format, Month, etc.).
	''' Some useful date formulas are as follows:
	''' 6a) Adding time to dates: Date_AddDays(), Date_AddHours(), Date_AddMinutes(), Date_AddSeconds(), Date_IncDay(), Date_AddMonths(), Date_AddYears(), Date_AddWeeks(), DAte_AddBusinessDays(), Date_IncHour(), Date_IncMinute(), Date_IncSecond(), Date_IncMonth(), Date_IncYear()
	''' 6b) Difference between dates: Date_DiffDay(), Date_DiffHour(), Date_DiffMinute(), Date_DiffSecond(), Date_DiffMonth(), Date_DiffYear(), Date_DiffWeek(), Date_DiffBusinessDays()
	''' 6c) Beginning and End of time ranges: Date_BeginningOfDay(), Date_EndOfDay(), Date_BeginningOfMonth(), Date_EndOfMonth(), Date_BeginningOfYear(), Date_EndOfYear(), Date_BeginningOfWeek(), Date_EndOfWeek(), Date_BeginningOfHour(), Date_EndOfHour()
	''' 6d) Integer part of time difference: Date_DiffDayInt(), Date_DiffHourInt(), Date_DiffMinuteInt(), Date_DiffSecondInt(), Date_DiffMonthInt(), Date_DiffYearInt(), Date_DiffWeekInt()
	'''  6e) See DateTimeDifference.com for a comprehensive article on all date time difference and date time manipulation functions.
	''' 7) Using inline queries to any table in the Solution. Example:
	''' <code lang="cs">selectvalue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' <code lang="vb">SelectValue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' <code lang="js">selectvalue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' In this above example: FirstName is from the Persons table and is currently being accessed from a table which has a CustID field.
	''' It could be a Orders table for instance. The where condition can have multiple columns and every value can be a formula as well.
	''' For instance {Customers.FirstName={FirstName}+'1'}. Notice the curly brace within another curly brace to indicate formula rather than a value.
	''' Also, if the value type is a string, it is enclosed in single quotes (not double quotes) as illustrated above.
	''' Note that {CustID} represents a column in the current row. The second parameter of selectvalue function is required. An example with no where condition is {Countries.{LanguageId}}.
	''' 8) Using variables in formulas: The variables should be passed in as a Dictionary of name-value pair.
	''' 9) Formulas are evaluated by the runtime so some knowledge of Data Types, Widget Types, Functions and Column Names is important to create a valid formula.
	''' Null values can be handled by using the isnull() and ifnull() functions. See this FAQ for more details on how to handle null values: How to handle null and empty values in formulas?
	''' All Formulas are based on this expression evaluator: .PK-Expression-Eval-Library
	''' See this page for all String Functions - common tasks - Using the string library in user formulas (Length, Format, Replace, IndexOf, etc.).
	''' </summary>
	''' <param name="formula">Formula that needs to be evaluated</param>
	''' <param name="dataSourceForEvaluate">Data Record to evaluate from</param>
	''' <param name="format">.Net format string see MSDN</param>
	Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String) As String

		Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
	End Function

	''' <summary>
	''' Returns the value of an expression evaluated against a given record, using the given variables and evaluator.
	''' </summary>
	''' <param name="formula">Formula that needs to be evaluated</param>
	''' <param name="dataSourceForEvaluate">Data Record to evaluate from</param>
	''' <param name="variables">Variables that are used in formula</param>
	''' <param name="e">Pass in an existing evaluator to optimize performance</param>
	Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String

		' No format string is passed, so the result comes back as its plain ToString text.
		Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
	End Function

	''' <summary>
	''' Returns the formatted value of an expression in a given dataSourceOverride and if a format string is defined then returns the formatted value of the evaluated formula.
	''' Formulas are similar to an Excel Formula Example "{LastName}+', '+{FirstName}".
	''' You can use standard column names within curly braces and/or special variables.
	''' The formulas are based on C# formula syntax and supports:
	''' 1) Arithmetic operators: +, -, /, *, ++, --
	''' 2) Boolean/rational operators: &gt;, &lt;, ==, &lt;&gt;, >=, &lt;=, and, or, not.
	''' 3) Standard typecasting: (string), (datetime), (int), (decimal), (double), (bool), can be used to perform typecasting between compatible types.
	''' Note: (string) cast should be used generously in Concatenation situations and will be required in most cases, (double) may be required in Division situations.
	''' 4) inline "if statements": if({LastName}="Smith",'Mr.','Mrs.')+' '+{FirstName}+' '+{LastName}
	''' 5) Exception Handing using the try function. Example: try({URL},"http://www.google.com")
	''' 6) Date time arithmetic can be done using built-in Date Functions. Example: Date_AddDays({SignupDate},20). See this page for all Datafunctions - Common Tasks - Using the Data functions library in user formulas (Add, Format, Month, etc.).
	''' Some useful date formulas are as follows:
	''' 6a) Adding time to dates: Date_AddDays(), Date_AddHours(), Date_AddMinutes(), Date_AddSeconds(), Date_IncDay(), Date_AddMonths(), Date_AddYears(), Date_AddWeeks(), DAte_AddBusinessDays(), Date_IncHour(), Date_IncMinute(), Date_IncSecond(), Date_IncMonth(), Date_IncYear()
	''' 6b) Difference between dates: Date_DiffDay(), Date_DiffHour(), Date_DiffMinute(), Date_DiffSecond(), Date_DiffMonth(), Date_DiffYear(), Date_DiffWeek(), Date_DiffBusinessDays()
	''' 6c) Beginning and End of time ranges: Date_BeginningOfDay(), Date_EndOfDay(), Date_BeginningOfMonth(), Date_EndOfMonth(), Date_BeginningOfYear(), Date_EndOfYear(), Date_BeginningOfWeek(), Date_EndOfWeek(), Date_BeginningOfHour(), Date_EndOfHour()
	''' 6d) Integer part of time difference: Date_DiffDayInt(), Date_DiffHourInt(), Date_DiffMinuteInt(), Date_DiffSecondInt(), Date_DiffMonthInt(), Date_DiffYearInt(), Date_DiffWeekInt()
	'''  6e) See DateTimeDifference.com for a comprehensive article on all date time difference and date time manipulation functions.
	''' 7) Using inline queries to any table in the Solution. Example:
	''' <code lang="cs">selectvalue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' <code lang="vb">SelectValue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' <code lang="js">selectvalue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' In this above example: FirstName is from the Persons table and is currently being accessed from a table which has a CustID field.
	''' It could be a Orders table for instance. The where condition can have multiple columns and every value can be a formula as well.
	''' For instance {Customers.FirstName={FirstName}+'1'}. Notice the curly brace within another curly brace to indicate formula rather than a value.
	''' Also, if the value type is a string, it is enclosed in single quotes (not double quotes) as illustrated above.
	''' Note that {CustID} represents a column in the current row. The second parameter of selectvalue function is required. An example with no where condition is {Countries.{LanguageId}}.
	''' 8) Using variables in formulas: The variables should be passed in as a Dictionary of name-value pair.
	''' 9) Formulas are evaluated by the runtime so some knowledge of Data Types, Widget Types, Functions and Column Names is important to create a valid formula.
	''' Null values can be handled by using the isnull() and ifnull() functions. See this FAQ for more details on how to handle null values: How to handle null and empty values in formulas?
	''' All Formulas are based on this expression evaluator: .PK-Expression-Eval-Library
	''' See this page for all String Functions - common tasks - Using the string library in user formulas (Length, Format, Replace, IndexOf, etc.).
	''' </summary>
	''' <param name="formula">Formula that needs to be evaluated</param>
	''' <param name="dataSourceForEvaluate">Data Record to evaluate from</param>
	Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord) As String

		Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
	End Function

	''' <summary>
	''' Returns the formatted value of an expression in a given dataSourceOverride and if a format string is defined then returns the formatted value of the evaluated formula.
	''' Formulas are similar to an Excel Formula Example "{LastName}+', '+{FirstName}".
	''' You can use standard column names within curly braces and/or special variables.
	''' The formulas are based on C# formula syntax and supports:
	''' 1) Arithmetic operators: +, -, /, *, ++, --
	''' 2) Boolean/rational operators: &gt;, &lt;, ==, &lt;&gt;, >=, &lt;=, and, or, not.
	''' 3) Standard typecasting: (string), (datetime), (int), (decimal), (double), (bool), can be used to perform typecasting between compatible types.
	''' Note: (string) cast should be used generously in Concatenation situations and will be required in most cases, (double) may be required in Division situations.
	''' 4) inline "if statements": if({LastName}="Smith",'Mr.','Mrs.')+' '+{FirstName}+' '+{LastName}
	''' 5) Exception Handing using the try function. Example: try({URL},"http://www.google.com")
	''' 6) Date time arithmetic can be done using built-in Date Functions. Example: Date_AddDays({SignupDate},20). See this page for all Datafunctions - Common Tasks - Using the Data functions library in user formulas (Add, Format, Month, etc.).
	''' Some useful date formulas are as follows:
	''' 6a) Adding time to dates: Date_AddDays(), Date_AddHours(), Date_AddMinutes(), Date_AddSeconds(), Date_IncDay(), Date_AddMonths(), Date_AddYears(), Date_AddWeeks(), DAte_AddBusinessDays(), Date_IncHour(), Date_IncMinute(), Date_IncSecond(), Date_IncMonth(), Date_IncYear()
	''' 6b) Difference between dates: Date_DiffDay(), Date_DiffHour(), Date_DiffMinute(), Date_DiffSecond(), Date_DiffMonth(), Date_DiffYear(), Date_DiffWeek(), Date_DiffBusinessDays()
	''' 6c) Beginning and End of time ranges: Date_BeginningOfDay(), Date_EndOfDay(), Date_BeginningOfMonth(), Date_EndOfMonth(), Date_BeginningOfYear(), Date_EndOfYear(), Date_BeginningOfWeek(), Date_EndOfWeek(), Date_BeginningOfHour(), Date_EndOfHour()
	''' 6d) Integer part of time difference: Date_DiffDayInt(), Date_DiffHourInt(), Date_DiffMinuteInt(), Date_DiffSecondInt(), Date_DiffMonthInt(), Date_DiffYearInt(), Date_DiffWeekInt()
	'''  6e) See DateTimeDifference.com for a comprehensive article on all date time difference and date time manipulation functions.
	''' 7) Using inline queries to any table in the Solution. Example:
	''' <code lang="cs">selectvalue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' <code lang="vb">SelectValue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' <code lang="js">selectvalue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' In this above example: FirstName is from the Persons table and is currently being accessed from a table which has a CustID field.
	''' It could be a Orders table for instance. The where condition can have multiple columns and every value can be a formula as well.
	''' For instance {Customers.FirstName={FirstName}+'1'}. Notice the curly brace within another curly brace to indicate formula rather than a value.
	''' Also, if the value type is a string, it is enclosed in single quotes (not double quotes) as illustrated above.
	''' Note that {CustID} represents a column in the current row. The second parameter of selectvalue function is required. An example with no where condition is {Countries.{LanguageId}}.
	''' 8) Using variables in formulas: The variables should be passed in as a Dictionary of name-value pair.
	''' 9) Formulas are evaluated by the runtime so some knowledge of Data Types, Widget Types, Functions and Column Names is important to create a valid formula.
	''' Null values can be handled by using the isnull() and ifnull() functions. See this FAQ for more details on how to handle null values: How to handle null and empty values in formulas?
	''' All Formulas are based on this expression evaluator: .PK-Expression-Eval-Library
	''' See this page for all String Functions - common tasks - Using the string library in user formulas (Length, Format, Replace, IndexOf, etc.).
	''' </summary>
	''' <param name="formula">Formula that needs to be evaluated</param>
	''' <param name="includeDS">True will evaluate the formula outside a list page and False will give error outside a list page. Formulas without column names can be evaluated without datasource		 </param>
	Public Overridable Function EvaluateFormula(formula As String, includeDS As Boolean) As String

		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
	End Function

	''' <summary>
	''' Returns the formatted value of an expression in a given dataSourceOverride and if a format string is defined then returns the formatted value of the evaluated formula.
	''' Formulas are similar to an Excel Formula Example "{LastName}+', '+{FirstName}".
	''' You can use standard column names within curly braces and/or special variables.
	''' The formulas are based on C# formula syntax and supports:
	''' 1) Arithmetic operators: +, -, /, *, ++, --
	''' 2) Boolean/rational operators: &gt;, &lt;, ==, &lt;&gt;, >=, &lt;=, and, or, not.
	''' 3) Standard typecasting: (string), (datetime), (int), (decimal), (double), (bool), can be used to perform typecasting between compatible types.
	''' Note: (string) cast should be used generously in Concatenation situations and will be required in most cases, (double) may be required in Division situations.
	''' 4) inline "if statements": if({LastName}="Smith",'Mr.','Mrs.')+' '+{FirstName}+' '+{LastName}
	''' 5) Exception Handing using the try function. Example: try({URL},"http://www.google.com")
	''' 6) Date time arithmetic can be done using built-in Date Functions. Example: Date_AddDays({SignupDate},20). See this page for all Datafunctions - Common Tasks - Using the Data functions library in user formulas (Add, Format, Month, etc.).
	''' Some useful date formulas are as follows:
	''' 6a) Adding time to dates: Date_AddDays(), Date_AddHours(), Date_AddMinutes(), Date_AddSeconds(), Date_IncDay(), Date_AddMonths(), Date_AddYears(), Date_AddWeeks(), DAte_AddBusinessDays(), Date_IncHour(), Date_IncMinute(), Date_IncSecond(), Date_IncMonth(), Date_IncYear()
	''' 6b) Difference between dates: Date_DiffDay(), Date_DiffHour(), Date_DiffMinute(), Date_DiffSecond(), Date_DiffMonth(), Date_DiffYear(), Date_DiffWeek(), Date_DiffBusinessDays()
	''' 6c) Beginning and End of time ranges: Date_BeginningOfDay(), Date_EndOfDay(), Date_BeginningOfMonth(), Date_EndOfMonth(), Date_BeginningOfYear(), Date_EndOfYear(), Date_BeginningOfWeek(), Date_EndOfWeek(), Date_BeginningOfHour(), Date_EndOfHour()
	''' 6d) Integer part of time difference: Date_DiffDayInt(), Date_DiffHourInt(), Date_DiffMinuteInt(), Date_DiffSecondInt(), Date_DiffMonthInt(), Date_DiffYearInt(), Date_DiffWeekInt()
	'''  6e) See DateTimeDifference.com for a comprehensive article on all date time difference and date time manipulation functions.
	''' 7) Using inline queries to any table in the Solution. Example:
	''' <code lang="cs">selectvalue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' <code lang="vb">SelectValue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' <code lang="js">selectvalue({FirstName},{Customers.CustomerId={CustID}},'')</code>
	''' In this above example: FirstName is from the Persons table and is currently being accessed from a table which has a CustID field.
	''' It could be a Orders table for instance. The where condition can have multiple columns and every value can be a formula as well.
	''' For instance {Customers.FirstName={FirstName}+'1'}. Notice the curly brace within another curly brace to indicate formula rather than a value.
	''' Also, if the value type is a string, it is enclosed in single quotes (not double quotes) as illustrated above.
	''' Note that {CustID} represents a column in the current row. The second parameter of selectvalue function is required. An example with no where condition is {Countries.{LanguageId}}.
	''' 8) Using variables in formulas: The variables should be passed in as a Dictionary of name-value pair.
	''' 9) Formulas are evaluated by the runtime so some knowledge of Data Types, Widget Types, Functions and Column Names is important to create a valid formula.
	''' Null values can be handled by using the isnull() and ifnull() functions. See this FAQ for more details on how to handle null values: How to handle null and empty values in formulas?
	''' All Formulas are based on this expression evaluator: .PK-Expression-Eval-Library
	''' See this page for all String Functions - common tasks - Using the string library in user formulas (Length, Format, Replace, IndexOf, etc.).
	''' </summary>
	''' <param name="formula">Formula that needs to be evaluated</param>
	Public Overridable Function EvaluateFormula(formula As String) As String

		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
	End Function

	Public Overridable Sub RegisterPostback()
	
	End Sub

	''' <summary>
	''' LoadData runs first, so the posted values are parsed onto the record as reloaded from its
	''' key, not onto whatever was bound before. A hidden panel means no record matched, so nothing
	''' is saved.
	''' </summary>
	Public Overridable Sub SaveData()
		LoadData()
		Dim ctrl As Panel = CType(MiscUtils.FindControlRecursively(Me, "EducationRecordControlPanel"), Panel)

		If Not IsNothing(ctrl) AndAlso Not ctrl.Visible Then
			Return
		End If

		If IsNothing(Me.DataSource) Then
			 Return
		End If

		' Validate runs before the UI values are parsed into the record. It is empty here and is
		' meant to be overridden.
		Me.Validate()
		Me.GetUIData()

		' Save is skipped when parsing changed no value.
		If Me.DataSource.IsAnyValueChanged Then
			Me.DataSource.Save()
		End If

		' These are set even when nothing was saved, so PreRender reloads and rebinds from the
		' database.
		Me.DataChanged = True
		Me.ResetData = True
	End Sub
	
	Public Overridable Sub GetUIData()
	
		Me.GetApplicationID()
		Me.GetAttendedFrom()
		Me.GetAttendedTo()
		Me.GetCreditHoursCompleted()
		Me.GetGraduate()
		Me.GetMajor()
		Me.GetMinor()
		Me.GetSchoolLocation()
		Me.GetSchoolName()
	End Sub
	
	Public Overridable Sub GetApplicationID()
		' The application key is read through MiscUtils.GetValueSelectedPageRequest, not from a
		' Text property like the other fields.
		Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(ApplicationID), BaseEducationTable.ApplicationID)
	End Sub

	Public Overridable Sub GetAttendedFrom()
	
		Me.DataSource.Parse(Me.AttendedFrom.Text, BaseEducationTable.AttendedFrom)

	End Sub

	Public Overridable Sub GetAttendedTo()
	
		Me.DataSource.Parse(Me.AttendedTo.Text, BaseEducationTable.AttendedTo)

	End Sub

	Public Overridable Sub GetCreditHoursCompleted()
	
		Me.DataSource.Parse(Me.CreditHoursCompleted.Text, BaseEducationTable.CreditHoursCompleted)

	End Sub

	Public Overridable Sub GetGraduate()
	
		Me.DataSource.Parse(Me.Graduate.Text, BaseEducationTable.Graduate)

	End Sub

	Public Overridable Sub GetMajor()
	
		Me.DataSource.Parse(Me.Major.Text, BaseEducationTable.Major)

	End Sub

	Public Overridable Sub GetMinor()
	
		Me.DataSource.Parse(Me.Minor.Text, BaseEducationTable.Minor)

	End Sub

	Public Overridable Sub GetSchoolLocation()
	
		Me.DataSource.Parse(Me.SchoolLocation.Text, BaseEducationTable.SchoolLocation)

	End Sub

	Public Overridable Sub GetSchoolName()
	
		Me.DataSource.Parse(Me.SchoolName.Text, BaseEducationTable.SchoolName)

	End Sub

	''' <summary>
	''' Filters on BaseEducationTable.ID0, the education row's own key, using the decrypted
	''' "Education" URL parameter. A missing or blank parameter throws. The resource message has
	''' {URL} replaced by the parameter name.
	''' </summary>
	Public Overridable Function CreateWhereClause() As WhereClause

		EducationTable.Instance.InnerFilter = Nothing
		Dim wc As WhereClause = New WhereClause()
			
		' Get the foreign key value for each of the parent objects.
		Dim ApplicationIDKey As String = Page.Decrypt(Me.Page.Request.QueryString("Education"))
		If ApplicationIDKey Is Nothing OrElse ApplicationIDKey.Trim = "" Then
	  		Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Education"))
		End If
		' The decrypted key is kept in session under a fixed name, so every instance of this page
		' in one session shares this slot.
		System.Web.HttpContext.Current.Session("QueryString in Edit-Education-Mobile") = ApplicationIDKey

		' Make sure the ID field is decrypted and not corrupted by url corruption.
		If KeyValue.IsXmlKey(ApplicationIDKey) Then
		    ' An XML key gives its ID0 part. Any other text is compared to ID0 as it stands.
		    Dim ApplicationIDKeyValue As KeyValue = KeyValue.XmlToKey(ApplicationIDKey)
			wc.iAND(BaseEducationTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, ApplicationIDKeyValue.GetColumnValueString(BaseEducationTable.ID0))
		Else
			wc.iAND(BaseEducationTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, ApplicationIDKey)
		End If
			
		Return wc

	End Function

	Public Overridable Function CreateWhereClause(searchText As String, fromSearchControl As String, AutoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String) As WhereClause
	
		EducationTable.Instance.InnerFilter = Nothing
		Dim wc As WhereClause = New WhereClause()
		
		Return wc
		
	End Function

	Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Int32, AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As ArrayList) As Boolean
		Return FormatSuggestions(prefixText,resultItem,columnLength,AutoTypeAheadDisplayFoundText,autoTypeAheadSearch,AutoTypeAheadWordSeparators,resultList,false)			
	End Function

	''' <summary>
	''' Builds a display snippet of resultItem around prefixText and adds it to resultList.
	''' autoTypeAheadSearch and AutoTypeAheadDisplayFoundText are compared in lower case, so their
	''' casing does not matter. Unknown display modes leave displayText empty, so nothing is added.
	''' </summary>
	Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Int32, AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As ArrayList, stripHTML As Boolean) As Boolean
					
		If stripHTML = True Then
			prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
			resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
		End If

		'use IndexOf to find position of search text in the search result item
		Dim itemPosition As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
		' The first match is found by a culture-aware upper-case IndexOf. itemPosition is -1 when
		' there is no match.
		Dim displayText As String = ""
		Dim i As Int32
		Dim j As Int32
		Dim startChars As Int32
		Dim found As Boolean = false
		Dim found1 As Boolean = false

		'modify itemPosition to show words that start with searchtext
		If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not itemPosition = 0 Then
			' The separator list is put into the pattern as it stands and is read as
			' regular-expression syntax; prefixText is escaped. The match index becomes
			' the new itemPosition, and found lets the block below run even though the plain
			' IndexOf match was not at position 0.
			Dim reg As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
			If reg.IsMatch(resultItem) Then
				itemPosition = reg.Match(resultItem).Index
				found = true
			End If
			
			If itemPosition >= 0 AndAlso Not resultItem.Chars(itemPosition).ToString = " " Then
				Dim reg1 As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
				If reg1.IsMatch(resultItem) Then
					itemPosition = reg1.Match(resultItem).Index
					found = true
				End If
			End If
		End If

		' A suggestion is only built when the text starts with the search string, when a
		' word-start match was found above, or when the mode is anywhereinstring. Otherwise found1
		' stays False and nothing is added to resultList.
		If itemPosition = 0 Or found = true Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
			If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
				Dim reg As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
				' if it's a matching word beginning with the search string and matching string is present in the middle of the word entirely
				If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
					If reg.IsMatch(resultItem) Then
						itemPosition = reg.Match(resultItem).Index
						found = true
					End If
				End If
				' If the text from the match to the end fits in columnLength, it is shown whole
				' from the match on. Example: "Applied Mathematics" (19 chars), match at 8,
				' columnLength 20: 11 <= 20, so the text is "Mathematics".
				If Len(resultItem) - itemPosition <= columnLength Then
					If itemPosition = 0 Then
						displayText = resultItem
					Else
						displayText = resultItem.Substring(itemPosition)
					End If
				Else
					displayText = StringUtils.GetSubstringWithWholeWords(resultItem, itemPosition, itemPosition + columnLength, StringUtils.Direction.Forward)
				End If
			ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
				' CInt rounds halves to even. So columnLength 25 gives startChars 12, and
				' columnLength 27 gives 14.
				startChars = CInt(columnLength / 2)
				If Len(resultItem) <= columnLength Then
					displayText = resultItem
				Else
					' If the match ends within one character of the end, or fewer than startChars
					' characters are left after it, the window is the last columnLength
					' characters. Example: length 100 and columnLength 20 give the range 79 to 99.
					If itemPosition + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - itemPosition < startChars Then
						displayText = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
					ElseIf itemPosition <= startChars Then
						displayText = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
					Else
						displayText = StringUtils.GetSubstringWithWholeWords(resultItem, itemPosition - startChars, itemPosition - startChars + columnLength, StringUtils.Direction.Both)
					End If
				End If
			ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
				' The cut point moves forward to the first whitespace after the end of the
				' match, so the matched word is shown whole. If there is none, the cut point is
				' the end of the text.
				Dim reg As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
				Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(itemPosition, 0), System.StringComparison.CurrentCultureIgnoreCase)
				If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), itemPosition + 1) Else endOfMatch = itemPosition + 1
				If reg.IsMatch(resultItem, endOfMatch) Then
					itemPosition = reg.Match(resultItem, endOfMatch).Index
				Else
					itemPosition = resultItem.Length
				End If

				If itemPosition > Len(resultItem) Then
				itemPosition = Len(resultItem)
				End If

				' Example: "data science major" with prefix "sci": the match is at 5, the next
				' space at 12, so the text is "data science" when columnLength is 12 or more.
				' Longer texts keep only the columnLength characters that end at the cut point.
				If itemPosition <= columnLength Then
					displayText = resultItem.Substring(0, itemPosition)
				Else
					displayText = StringUtils.GetSubstringWithWholeWords(resultItem, itemPosition - columnLength, itemPosition, StringUtils.Direction.Backward)
				End If
			End If
			
			' The window can cut the search string off. In that case nothing is added and False is
			' returned.
			Dim pos As Int32 = displayText.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
			If pos < 0 Then
				Return False
			End If

			' Remove hard returns
			Dim reg1 As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
			' The snippet is cut at the first line break at or after the match.
			i = -1
			If reg1.IsMatch(displayText, pos) Then
				i = reg1.Match(displayText, pos).Index
			End If
			If i > -1 Then
				displayText = displayText.Substring(0, i)
			End If
			Dim reg2 As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
			' A right-to-left search from the match finds the last line break before it. Text up
			' to and including that break is dropped, so the snippet is only the line that holds
			' the match. The match length removes either the two-character CRLF or the single LF.
			j = -1
			If reg2.IsMatch(displayText, pos) Then
				j = reg2.Match(displayText, pos).Index
			End If
			If j > -1 Then
				displayText = displayText.Substring(j + reg2.Match(displayText, pos).Length)
			End If

			' Empty snippets and snippets already in resultList are not added. The return value is
			' True only when this call added an item.
			If Not String.IsNullOrEmpty(displayText) _
			AndAlso Not resultList.Contains(displayText) Then
				resultList.Add(displayText)
				found1 = True
			End If
		End If
		Return found1
	End Function		

	Public Overridable Sub Validate()

	End Sub

	Public Overridable Sub Delete()
	
		' A record that was never created has no key and is not deleted.
		If Me.IsNewRecord() Then Return

		' RecordUniqueId must hold the XML key form set by DataBind.
		Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
		BaseEducationTable.DeleteRecord(pk)
	
	End Sub

	''' <summary>
	''' A reload happens only for a refresh, after a save, or on reset, and never when the page has
	''' an error. Skipping it on error keeps the user's typed values instead of overwriting them
	''' with stored ones. Exceptions are shown as a script alert, and the transaction is always
	''' ended in Finally.
	''' </summary>
	Protected Overridable Sub Control_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
		Try
			DbUtils.StartTransaction
			Me.RegisterPostback
			If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
				Me.LoadData()
				Me.DataBind()
			End If

	 	Catch ex As Exception
			Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
			
	 	Finally
			DbUtils.EndTransaction
		End Try
	End Sub

	Protected Overrides Sub SaveControlsToSession()
		MyBase.SaveControlsToSession()

		' You can save different controls' info into session object here.
		

	End Sub

	Protected Overrides Sub ClearControlsFromSession()
		MyBase.ClearControlsFromSession()
	
		' You can clear the values of the controls from session here.
		
	End Sub

	''' <summary>
	''' Restores IsNewRecord and CheckSum saved by SaveViewState. Missing or blank entries leave the
	''' current values. Boolean.Parse reads the "True"/"False" text written there.
	''' </summary>
	Protected Overrides Sub LoadViewState(ByVal savedState As Object)	
		MyBase.LoadViewState(savedState)
		
		Dim isNewRecordText As String = CStr(ViewState("IsNewRecord"))
		If Not isNewRecordText Is Nothing AndAlso isNewRecordText.Trim <> "" Then
			Me.IsNewRecord = Boolean.Parse(isNewRecordText) 
		End If
		Dim myCheckSum As String = CStr(ViewState("CheckSum"))
		If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then			
			Me.CheckSum = myCheckSum 
		End If
	End Sub

	Protected Overrides Function SaveViewState() As Object

		' These entries are written before the base call serializes view state. Entries written
		' after it would not be saved.
		ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
		ViewState("CheckSum") = Me.CheckSum
	
		Return MyBase.SaveViewState()
	End Function

	Public Overridable Sub SetCancelButton()

	End Sub

	Public Overridable Function CreateWhereClause_ApplicationIDDropDownList() As WhereClause
		Dim wc As WhereClause = New WhereClause()
		Return wc
	End Function

	Protected Overridable Sub PopulateApplicationIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)

		' The list is rebuilt from scratch on every bind. The "Please Select" item is always
		' first, with the value "--PLEASE_SELECT--".
		Me.ApplicationID.Items.Clear()

		' Add the Please Select item.
		Me.ApplicationID.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))

		' No filter is applied here, so every application is a candidate. Override this
		' where-clause method to narrow the list.
		Dim wc As WhereClause = CreateWhereClause_ApplicationIDDropDownList()

		' Sort the items by last name, then first name.
		Dim itemOrderBy As OrderBy = New OrderBy(False, False)
		itemOrderBy.Add(BaseApplicationsTable.LastName, OrderByItem.OrderDir.Asc)
		itemOrderBy.Add(BaseApplicationsTable.FirstName, OrderByItem.OrderDir.Asc)

		Dim itemValues() As ApplicationsRecord = Nothing

		If wc.RunQuery Then
			Dim counter As Integer = 0
			Dim pageNum As Integer = 0
			Dim listDuplicates As New ArrayList()

			Do
				itemValues = BaseApplicationsTable.GetRecords(wc, itemOrderBy, pageNum, maxItems)
				For Each itemValue As ApplicationsRecord In itemValues
					' Create the item and add to the list.
					Dim cvalue As String = Nothing
					Dim fvalue As String = Nothing
					If itemValue.ID0Specified Then
						cvalue = itemValue.ID0.ToString()
						' Values already in the list are skipped and do not count toward maxItems.
						' The counter limits the list to maxItems entries, not counting "Please
						' Select".
						If counter < maxItems AndAlso Me.ApplicationID.Items.FindByValue(cvalue) Is Nothing Then

							' The label is the display-as text only when ApplicationID is an
							' expandable non-composite foreign key with display-as on. Otherwise,
							' or when that text is empty, the formatted ID0 is used. A blank label
							' falls back to the raw ID value.
							Dim isExpandableNonCompositeForeignKey As Boolean = EducationTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseEducationTable.ApplicationID)
							If isExpandableNonCompositeForeignKey AndAlso BaseEducationTable.ApplicationID.IsApplyDisplayAs Then
								fvalue = BaseEducationTable.GetDFKA(itemValue, BaseEducationTable.ApplicationID)
							End If
							If (Not isExpandableNonCompositeForeignKey) Or (String.IsNullOrEmpty(fvalue)) Then
								fvalue = itemValue.Format(BaseApplicationsTable.ID0)
							End If

							If fvalue Is Nothing OrElse fvalue.Trim() = "" Then fvalue = cvalue

							If IsNothing(fvalue) Then
								fvalue = ""
							End If

							fvalue = fvalue.Trim()

							' Long labels are cut to 50 characters plus "...". Example: a
							' 60-character label becomes 53 characters.
							If fvalue.Length > 50 Then
								fvalue = fvalue.Substring(0, 50) & "..."
							End If

							' When two applications show the same text, both items get an " (ID
							' value)" suffix. The earlier item is relabelled here and the new one
							' below. Example: two items shown as "A" with values 7 and 12 become
							' "A (ID 7)" and "A (ID 12)". At most 38 characters of the value are
							' used.
							Dim dupItem As ListItem = Me.ApplicationID.Items.FindByText(fvalue)

							If Not IsNothing(dupItem) Then
								listDuplicates.Add(fvalue)
								If Not String.IsNullOrEmpty(dupItem.Value) Then
									dupItem.Text = fvalue & " (ID " & dupItem.Value.Substring(0, Math.Min(dupItem.Value.Length, 38)) & ")"
								End If
							End If

							Dim newItem As ListItem = New ListItem(fvalue, cvalue)
							Me.ApplicationID.Items.Add(newItem)

							' The fvalue recorded in listDuplicates stays the text without a
							' suffix. Every later item with the same text is therefore also
							' labelled with its ID.
							If listDuplicates.Contains(fvalue) AndAlso Not String.IsNullOrEmpty(cvalue) Then
								newItem.Text = fvalue & " (ID " & cvalue.Substring(0, Math.Min(cvalue.Length, 38)) & ")"
							End If

							counter += 1
						End If
					End If
				Next
				' Pages of maxItems rows are read until a page comes back short or maxItems items
				' have been added. Example: maxItems 100, a full page but 3 duplicates: counter is
				' 97, so the next page is read.
				pageNum += 1
			Loop While (itemValues.Length = maxItems AndAlso counter < maxItems)
		End If

		' Set the selected value.
		If Not selectedValue Is Nothing AndAlso selectedValue.Trim <> "" AndAlso Not MiscUtils.SetSelectedValue(Me.ApplicationID, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.ApplicationID, selectedValue) Then

			' The selected value is not in the list, so look it up and add it.
			Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
			' Only one Applications record with ID0 equal to selectedValue is looked up. The
			' selection is forced to it even though the list query did not return it. Any error in
			' the lookup leaves the list without that item and does not reach the caller.
			Dim whereClause As WhereClause = New WhereClause()
			filter.AddFilter(New ColumnValueFilter(BaseApplicationsTable.ID0, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
			whereClause.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)

			Try
				Dim rc() As ApplicationsRecord = BaseApplicationsTable.GetRecords(whereClause, New OrderBy(False, False), 0, 1)

				If Not rc Is Nothing AndAlso rc.Length = 1 Then
					Dim itemValue As ApplicationsRecord = rc(0)
					Dim cvalue As String = Nothing
					Dim fvalue As String = Nothing
					If itemValue.ID0Specified Then
						cvalue = itemValue.ID0.ToString()
						Dim isExpandableNonCompositeForeignKey As Boolean = EducationTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseEducationTable.ApplicationID)
						If isExpandableNonCompositeForeignKey AndAlso BaseEducationTable.ApplicationID.IsApplyDisplayAs Then
							fvalue = BaseEducationTable.GetDFKA(itemValue, BaseEducationTable.ApplicationID)
						End If
						If (Not isExpandableNonCompositeForeignKey) Or (String.IsNullOrEmpty(fvalue)) Then
							fvalue = itemValue.Format(BaseApplicationsTable.ID0)
						End If

						If fvalue Is Nothing OrElse fvalue.Trim() = "" Then fvalue = cvalue
						MiscUtils.ResetSelectedItem(Me.ApplicationID, New ListItem(fvalue, cvalue))
					End If
				End If
			Catch ex As Exception

			End Try

		End If

	End Sub

	''' <summary>
	''' Inside a popup, shown by a non-empty "target" request value, the popup is closed by script
	''' instead of redirecting. An exception shows an alert, marks the page as in error and
	''' suppresses the redirect.
	''' </summary>
	Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

		Dim shouldRedirect As Boolean = True

		Try
			' In Visual Basic, Nothing compares equal to "", so a missing "target" value leads to
			' the redirect.
			If Me.Page.Request("target") <> "" Then
				shouldRedirect = False
				ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
			End If

		Catch ex As Exception
			' Report the error message to the end user
			shouldRedirect = False
			Me.Page.ErrorOnPage = True

			MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

		Finally

		End Try

		If shouldRedirect Then
			Me.Page.ShouldSaveControlsToSession = True
			Me.Page.RedirectBack()
		End If

	End Sub

	Protected Overridable Sub ApplicationID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)

		' Add the value picked in a popup to the list and select it.
		Dim selectedItemValue As String = CStr(Me.Page.Session(ApplicationID.ClientID & "_SelectedValue"))
		' Both session values must be non-empty. A missing entry reads as Nothing, which counts as
		' "". The item is appended and selected, and both keys are removed, so a popup pick is
		' applied only once.
		Dim selectedItemDisplayText As String = CStr(Me.Page.Session(ApplicationID.ClientID & "_SelectedDisplayText"))
		If selectedItemDisplayText <> "" AndAlso selectedItemValue <> "" Then
			Me.ApplicationID.Items.Add(New ListItem(selectedItemDisplayText, selectedItemValue))
			Me.ApplicationID.SelectedIndex = Me.ApplicationID.Items.Count - 1
			Me.Page.Session.Remove(ApplicationID.ClientID & "_SelectedValue")
			Me.Page.Session.Remove(ApplicationID.ClientID & "_SelectedDisplayText")
		End If

	End Sub

	Protected Overridable Sub AttendedFrom_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

	End Sub

	Protected Overridable Sub AttendedTo_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

	End Sub

	Protected Overridable Sub CreditHoursCompleted_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

	End Sub

	Protected Overridable Sub Graduate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

	End Sub

	Protected Overridable Sub Major_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

	End Sub

	Protected Overridable Sub Minor_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

	End Sub

	Protected Overridable Sub SchoolLocation_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

	End Sub

	Protected Overridable Sub SchoolName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

	End Sub

#Region "Helper Properties"

	Public Overridable Property PreviousUIData As System.Collections.Hashtable = New System.Collections.Hashtable
	
	''' <summary>
	''' Kept in view state so the key survives postbacks. It holds the record's XML key string.
	''' </summary>
	Public Property RecordUniqueId() As String
		Get
			Return CType(Me.ViewState("BaseEducationRecordControl_Rec"), String)
		End Get
		Set(value As String)
			Me.ViewState("BaseEducationRecordControl_Rec") = value
		End Set
	End Property

	Public Property DataSource() As EducationRecord
		Get
			' The shared _DataSource field is cast to EducationRecord on every read.
			Return CType(Me._DataSource, EducationRecord)
		End Get
		Set(value As EducationRecord)
			Me._DataSource = value
		End Set
	End Property

	Private _checkSum As String

	Public Overridable Property CheckSum() As String
		Get
			Return _checkSum
		End Get
		Set(value As String)
			_checkSum = value
		End Set
	End Property


	Public Property TotalPages As Int32
		Get
			Return _TotalPages
		End Get
		Set(value As Int32)
			_TotalPages = value
		End Set
	End Property
	Public Property PageIndex As Int32
		Get
			Return _PageIndex
		End Get
		Set(value As Int32)
			_PageIndex = value
		End Set
	End Property
	Public Property PageSize As Int32
		Get
			Return _PageSize
		End Get
		Set(value As Int32)
			_PageSize = value
		End Set
	End Property

	''' <summary>
	''' Setting TotalRecords also recomputes TotalPages, rounding up. Example: 45 records with
	''' PageSize 10 gives 5 pages. With PageSize 0 or less, TotalPages is left unchanged, so set
	''' PageSize first.
	''' </summary>
	Public Property TotalRecords As Int32
		Get
			Return _TotalRecords
		End Get
		Set(value As Int32)
			If Me.PageSize > 0 Then
				Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
			End If
			_TotalRecords = value
		End Set
	End Property

	Private _TotalPages As Int32
	Private _PageIndex As Int32
	Private _PageSize As Int32
	Private _TotalRecords As Int32

	Public Property DisplayLastPage() As Boolean
		Get
			Return Me._DisplayLastPage
		End Get
		Set(value As Boolean)
			Me._DisplayLastPage = value
		End Set
	End Property

	Private _DisplayLastPage As Boolean	
	
#End Region
	
#Region "Visible Properties"

	'Objects from JobApplicationSystem.UI.Controls.Edit_Education_Mobile.EducationRecordControl 
	Public ReadOnly Property ApplicationID() As DropDownList
		Get
			' Each access calls MiscUtils.FindControlRecursively again. The result is not cached
			' here.
			Return CType(MiscUtils.FindControlRecursively(Me, "ApplicationID"), DropDownList)
		End Get
	End Property
	Public ReadOnly Property ApplicationIDLabel() As Literal
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "ApplicationIDLabel"), Literal)
		End Get
	End Property
	Public ReadOnly Property AttendedFrom() As TextBox
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "AttendedFrom"), TextBox)
		End Get
	End Property
	Public ReadOnly Property AttendedFromLabel() As Literal
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "AttendedFromLabel"), Literal)
		End Get
	End Property
	Public ReadOnly Property AttendedTo() As TextBox
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "AttendedTo"), TextBox)
		End Get
	End Property
	Public ReadOnly Property AttendedToLabel() As Literal
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "AttendedToLabel"), Literal)
		End Get
	End Property
	Public ReadOnly Property CancelButton() As ImageButton
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "CancelButton"), ImageButton)
		End Get
	End Property
	Public ReadOnly Property CreditHoursCompleted() As TextBox
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "CreditHoursCompleted"), TextBox)
		End Get
	End Property
	Public ReadOnly Property CreditHoursCompletedLabel() As Literal
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "CreditHoursCompletedLabel"), Literal)
		End Get
	End Property
	Public ReadOnly Property Graduate() As TextBox
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "Graduate"), TextBox)
		End Get
	End Property
	Public ReadOnly Property GraduateLabel() As Literal
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "GraduateLabel"), Literal)
		End Get
	End Property
	Public ReadOnly Property Major() As TextBox
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "Major"), TextBox)
		End Get
	End Property
	Public ReadOnly Property MajorLabel() As Literal
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "MajorLabel"), Literal)
		End Get
	End Property
	Public ReadOnly Property Minor() As TextBox
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "Minor"), TextBox)
		End Get
	End Property
	Public ReadOnly Property MinorLabel() As Literal
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "MinorLabel"), Literal)
		End Get
	End Property
	Public ReadOnly Property SchoolLocation() As TextBox
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "SchoolLocation"), TextBox)
		End Get
	End Property
	Public ReadOnly Property SchoolLocationLabel() As Literal
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "SchoolLocationLabel"), Literal)
		End Get
	End Property
	Public ReadOnly Property SchoolName() As TextBox
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "SchoolName"), TextBox)
		End Get
	End Property
	Public ReadOnly Property SchoolNameLabel() As Literal
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "SchoolNameLabel"), Literal)
		End Get
	End Property
	Public ReadOnly Property Title() As Literal
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "Title"), Literal)
		End Get
	End Property

#End Region

#Region "Accessor Methods"

	Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
		Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
	End Function
	
	Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
		Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
	End Function

	''' <summary>
	''' A failure in GetRecord is ignored, so expressions without placeholders still work before a
	''' record exists. A URL with "{" needs the record, so a missing record then throws.
	''' </summary>
	Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
		Dim rec As EducationRecord = Nothing
		Try
			rec = Me.GetRecord
		Catch ex As Exception ' intentionally ignore. The SaveData event uses this feature to evaluate new recs
		End Try

		If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
		   ' this means that the rec var will be critical to the evaluation...
		   Throw new Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
		End If

		Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
	End Function
	
	Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String 
		Dim rec As EducationRecord = Nothing
		Try
			rec = Me.GetRecord
		Catch ex As Exception ' intentionally ignore. The SaveData event uses this feature to evaluate new recs
		End Try

		If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
		   ' this means that the rec var will be critical to the evaluation...
		   Throw new Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
		End If
		
		If includeSession Then
		   Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
		Else
		   ' With includeSession False, the overload that takes a trailing False is used.
		   Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)
		End If
	End Function

	''' <summary>
	''' Returns the bound DataSource first, then the record for the view-state key, and otherwise
	''' throws.
	''' </summary>
	Public Overridable Function GetRecord() As EducationRecord
		If Not Me.DataSource Is Nothing Then
			Return Me.DataSource
		End If

		If Not Me.RecordUniqueId Is Nothing Then 
			  Return BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
		End If
		
		Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))

	End Function

	''' <summary>
	''' CType throws when this control sits on a page that is not a BaseApplicationPage.
	''' </summary>
	Public Shadows ReadOnly Property Page() As BaseApplicationPage
		Get
			Return CType(MyBase.Page, BaseApplicationPage)
		End Get
	End Property

#End Region

End Class

End Namespace
