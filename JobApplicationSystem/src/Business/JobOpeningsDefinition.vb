' Supplies, through one shared function, an XML document that describes the JobOpenings table. The
' document has one Column element per field, giving its storage type, key, identity, nullability
' and required flags and any foreign-key link, followed by table-level settings such as alias,
' connection name and permitted record operations. The text is built once by appending literal
' fragments to a StringBuilder and stored in a shared field, and later calls return that stored
' string without rebuilding it. Nothing here parses or checks the XML, so every fragment must be
' kept well formed by hand.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Text
Imports JobApplicationSystem.Business

Namespace Business

''' <summary>
''' Has no instance state: all behavior is the shared GetXMLString function and its cached field, so
''' callers use the class name directly rather than creating an instance.
''' </summary>
Public Class JobOpeningsDefinition
	
	' used to retain XML Definition during code generation.
	Private Shared _DefinitionString As String = ""
	
    ''' <summary>
    ''' Returns the JobOpenings definition as one XML string. On the first call the cache field
    ''' still holds its initial empty string, so the whole document is built and stored. Later calls
    ''' skip the build and return the same string.
    ''' </summary>
    Public Shared Function GetXMLString() As String
        ' The empty string marks "not built yet". The finished document is never empty, so once a
        ' build completes this branch is skipped.
        If _DefinitionString = "" Then
            ' Fragments are appended in document order with no separators and no escaping, so the
            ' output is one continuous line of XML. Any value added here containing &, < or a
            ' quote must already be escaped. Doubled quotes inside these VB literals become single
            ' quote characters in the output.
            Dim definition As StringBuilder = New StringBuilder()
            ' The root element opened here is closed only by the final append, so every fragment
            ' in between must keep its elements nested and balanced.
            definition.Append("<XMLDefinition Generator=""Iron Speed Designer"" Version=""12.0"" Type=""GENERIC"">")
            ' InternalName and ColumnNum count from 0, while Priority counts from 1. For example,
            ' the third column, OpenDate, has InternalName 2, ColumnNum 2 and Priority 3. A new
            ' column must continue this sequence.
            definition.Append("<ColumnDefinition>")
            ' ID is the key. It is flagged primary key, unique, indexed, identity, computed,
            ' read-only and not null, yet Required is N, which fits an identity value that no user
            ' input supplies.
            definition.Append("<Column InternalName=""0"" Priority=""1"" ColumnNum=""0"">")
            definition.Append("<columnName>ID</columnName>")
            definition.Append("<columnUIName>ID</columnUIName>")
            definition.Append("<columnType>Number</columnType>")
            definition.Append("<columnDBType>int</columnDBType>")
            definition.Append("<columnLengthSet>10.0</columnLengthSet>")
            definition.Append("<columnDefault></columnDefault>")
            definition.Append("<columnDBDefault></columnDBDefault>")
            definition.Append("<columnIndex>Y</columnIndex>")
            definition.Append("<columnUnique>Y</columnUnique>")
            definition.Append("<columnFunction></columnFunction>")
            definition.Append("<columnDBFormat></columnDBFormat>")
            definition.Append("<columnPK>Y</columnPK>")
            definition.Append("<columnPermanent>N</columnPermanent>")
            definition.Append("<columnComputed>Y</columnComputed>")
            definition.Append("<columnIdentity>Y</columnIdentity>")
            definition.Append("<columnReadOnly>Y</columnReadOnly>")
            definition.Append("<columnRequired>N</columnRequired>")
            definition.Append("<columnNotNull>Y</columnNotNull>")
            definition.Append("<columnCaseSensitive>N</columnCaseSensitive>")
            definition.Append("<columnCollation></columnCollation>")
            definition.Append("<columnFullText>N</columnFullText>")
            ' Every column carries this same literal token instead of a numeric width. Nothing in
            ' this class substitutes it, so it must be kept verbatim.
            definition.Append("<columnVisibleWidth>%ISD_DEFAULT%</columnVisibleWidth>")
            definition.Append("<columnTableAliasName></columnTableAliasName>")
            definition.Append("<applyLabelText>Y</applyLabelText>")
            ' The apply and formula block below is the same pattern in every column. Every
            ' initialize, validate and default-value switch is N and every formula element is
            ' empty, so no column defines a formula or initializer here.
            definition.Append("<applyDFKA>N</applyDFKA>")
            definition.Append("<applyInitializeInsertingRecord>N</applyInitializeInsertingRecord>")
            definition.Append("<applyInitializeReadingRecord>N</applyInitializeReadingRecord>")
            definition.Append("<applyInitializeUpdatingRecord>N</applyInitializeUpdatingRecord>")
            definition.Append("<applyValidateInsertingRecord>N</applyValidateInsertingRecord>")
            definition.Append("<applyValidateUpdatingRecord>N</applyValidateUpdatingRecord>")
            definition.Append("<applyDefaultValue>N</applyDefaultValue>")
            definition.Append("<insertingRecordFormula></insertingRecordFormula>")
            definition.Append("<readingRecordFormula></readingRecordFormula>")
            definition.Append("<updatingRecordFormula></updatingRecordFormula>")
            definition.Append("<insertingFormula></insertingFormula>")
            definition.Append("<updatingFormula></updatingFormula>")
            definition.Append("</Column>")
            ' JobPosition is the only column here that is both Required and NotNull, so an opening
            ' cannot be stored without it. Its int value refers to another table through the
            ' foreignKey element below.
            definition.Append("<Column InternalName=""1"" Priority=""2"" ColumnNum=""1"">")
            definition.Append("<columnName>JobPosition</columnName>")
            definition.Append("<columnUIName>Job Position</columnUIName>")
            definition.Append("<columnType>Number</columnType>")
            definition.Append("<columnDBType>int</columnDBType>")
            definition.Append("<columnLengthSet>10.0</columnLengthSet>")
            definition.Append("<columnDefault></columnDefault>")
            definition.Append("<columnDBDefault></columnDBDefault>")
            definition.Append("<columnIndex>Y</columnIndex>")
            definition.Append("<columnUnique>N</columnUnique>")
            definition.Append("<columnFunction></columnFunction>")
            definition.Append("<columnDBFormat></columnDBFormat>")
            definition.Append("<columnPK>N</columnPK>")
            definition.Append("<columnPermanent>N</columnPermanent>")
            definition.Append("<columnComputed>N</columnComputed>")
            definition.Append("<columnIdentity>N</columnIdentity>")
            definition.Append("<columnReadOnly>N</columnReadOnly>")
            definition.Append("<columnRequired>Y</columnRequired>")
            definition.Append("<columnNotNull>Y</columnNotNull>")
            definition.Append("<columnCaseSensitive>N</columnCaseSensitive>")
            definition.Append("<columnCollation></columnCollation>")
            definition.Append("<columnFullText>N</columnFullText>")
            definition.Append("<columnVisibleWidth>%ISD_DEFAULT%</columnVisibleWidth>")
            definition.Append("<columnTableAliasName></columnTableAliasName>")
            definition.Append("<applyLabelText>Y</applyLabelText>")
            ' Links JobPosition to the ID column of the table class named in columnFKTable, which
            ' is written as a type name followed by its assembly name. columnFKColumnDisplay
            ' selects Title as the text shown in place of the number. ID and Title are both
            ' defined in the Positions definition, so renaming either there requires changing this
            ' block too.
            definition.Append("<foreignKey>")
            definition.Append("<columnFKName>PositionsJobOpenings</columnFKName>")
            definition.Append("<columnFKTable>JobApplicationSystem.Business.PositionsTable, JobApplicationSystem.Business</columnFKTable>")
            definition.Append("<columnFKOwner></columnFKOwner>")
            definition.Append("<columnFKColumn>ID</columnFKColumn>")
            definition.Append("<columnFKColumnDisplay>Title</columnFKColumnDisplay>")
            definition.Append("<foreignKeyType>Explicit</foreignKeyType>")
            definition.Append("</foreignKey>")
            ' applyDFKA is Y only in the two columns that have a foreignKey element, JobPosition
            ' and DepartmentID, and N in the other four.
            definition.Append("<applyDFKA>Y</applyDFKA>")
            definition.Append("<applyInitializeInsertingRecord>N</applyInitializeInsertingRecord>")
            definition.Append("<applyInitializeReadingRecord>N</applyInitializeReadingRecord>")
            definition.Append("<applyInitializeUpdatingRecord>N</applyInitializeUpdatingRecord>")
            definition.Append("<applyValidateInsertingRecord>N</applyValidateInsertingRecord>")
            definition.Append("<applyValidateUpdatingRecord>N</applyValidateUpdatingRecord>")
            definition.Append("<applyDefaultValue>N</applyDefaultValue>")
            definition.Append("<insertingRecordFormula></insertingRecordFormula>")
            definition.Append("<readingRecordFormula></readingRecordFormula>")
            definition.Append("<updatingRecordFormula></updatingRecordFormula>")
            definition.Append("<insertingFormula></insertingFormula>")
            definition.Append("<updatingFormula></updatingFormula>")
            definition.Append("</Column>")
            ' OpenDate is a nullable datetime with an empty length set. Nothing in the definition
            ' relates it to ExpirationDate, so no ordering between the two dates is expressed
            ' here.
            definition.Append("<Column InternalName=""2"" Priority=""3"" ColumnNum=""2"">")
            definition.Append("<columnName>OpenDate</columnName>")
            definition.Append("<columnUIName>Open Date</columnUIName>")
            definition.Append("<columnType>Date</columnType>")
            definition.Append("<columnDBType>datetime</columnDBType>")
            definition.Append("<columnLengthSet></columnLengthSet>")
            definition.Append("<columnDefault></columnDefault>")
            definition.Append("<columnDBDefault></columnDBDefault>")
            definition.Append("<columnIndex>N</columnIndex>")
            definition.Append("<columnUnique>N</columnUnique>")
            definition.Append("<columnFunction></columnFunction>")
            ' columnFormat appears only in the two date columns. The other columns leave the
            ' element out rather than sending it empty.
            definition.Append("<columnFormat></columnFormat>")
            definition.Append("<columnDBFormat></columnDBFormat>")
            definition.Append("<columnPK>N</columnPK>")
            definition.Append("<columnPermanent>N</columnPermanent>")
            definition.Append("<columnComputed>N</columnComputed>")
            definition.Append("<columnIdentity>N</columnIdentity>")
            definition.Append("<columnReadOnly>N</columnReadOnly>")
            definition.Append("<columnRequired>N</columnRequired>")
            definition.Append("<columnNotNull>N</columnNotNull>")
            definition.Append("<columnCaseSensitive>N</columnCaseSensitive>")
            definition.Append("<columnCollation></columnCollation>")
            definition.Append("<columnFullText>N</columnFullText>")
            definition.Append("<columnVisibleWidth>%ISD_DEFAULT%</columnVisibleWidth>")
            definition.Append("<columnTableAliasName></columnTableAliasName>")
            definition.Append("<applyLabelText>Y</applyLabelText>")
            definition.Append("<applyDFKA>N</applyDFKA>")
            definition.Append("<applyInitializeInsertingRecord>N</applyInitializeInsertingRecord>")
            definition.Append("<applyInitializeReadingRecord>N</applyInitializeReadingRecord>")
            definition.Append("<applyInitializeUpdatingRecord>N</applyInitializeUpdatingRecord>")
            definition.Append("<applyValidateInsertingRecord>N</applyValidateInsertingRecord>")
            definition.Append("<applyValidateUpdatingRecord>N</applyValidateUpdatingRecord>")
            definition.Append("<applyDefaultValue>N</applyDefaultValue>")
            definition.Append("<insertingRecordFormula></insertingRecordFormula>")
            definition.Append("<readingRecordFormula></readingRecordFormula>")
            definition.Append("<updatingRecordFormula></updatingRecordFormula>")
            definition.Append("<insertingFormula></insertingFormula>")
            definition.Append("<updatingFormula></updatingFormula>")
            definition.Append("</Column>")
            ' ExpirationDate matches OpenDate in every setting except name and position, and is
            ' equally optional (Required N, NotNull N).
            definition.Append("<Column InternalName=""3"" Priority=""4"" ColumnNum=""3"">")
            definition.Append("<columnName>ExpirationDate</columnName>")
            definition.Append("<columnUIName>Expiration Date</columnUIName>")
            definition.Append("<columnType>Date</columnType>")
            definition.Append("<columnDBType>datetime</columnDBType>")
            definition.Append("<columnLengthSet></columnLengthSet>")
            definition.Append("<columnDefault></columnDefault>")
            definition.Append("<columnDBDefault></columnDBDefault>")
            definition.Append("<columnIndex>N</columnIndex>")
            definition.Append("<columnUnique>N</columnUnique>")
            definition.Append("<columnFunction></columnFunction>")
            definition.Append("<columnFormat></columnFormat>")
            definition.Append("<columnDBFormat></columnDBFormat>")
            definition.Append("<columnPK>N</columnPK>")
            definition.Append("<columnPermanent>N</columnPermanent>")
            definition.Append("<columnComputed>N</columnComputed>")
            definition.Append("<columnIdentity>N</columnIdentity>")
            definition.Append("<columnReadOnly>N</columnReadOnly>")
            definition.Append("<columnRequired>N</columnRequired>")
            definition.Append("<columnNotNull>N</columnNotNull>")
            definition.Append("<columnCaseSensitive>N</columnCaseSensitive>")
            definition.Append("<columnCollation></columnCollation>")
            definition.Append("<columnFullText>N</columnFullText>")
            definition.Append("<columnVisibleWidth>%ISD_DEFAULT%</columnVisibleWidth>")
            definition.Append("<columnTableAliasName></columnTableAliasName>")
            definition.Append("<applyLabelText>Y</applyLabelText>")
            definition.Append("<applyDFKA>N</applyDFKA>")
            definition.Append("<applyInitializeInsertingRecord>N</applyInitializeInsertingRecord>")
            definition.Append("<applyInitializeReadingRecord>N</applyInitializeReadingRecord>")
            definition.Append("<applyInitializeUpdatingRecord>N</applyInitializeUpdatingRecord>")
            definition.Append("<applyValidateInsertingRecord>N</applyValidateInsertingRecord>")
            definition.Append("<applyValidateUpdatingRecord>N</applyValidateUpdatingRecord>")
            definition.Append("<applyDefaultValue>N</applyDefaultValue>")
            definition.Append("<insertingRecordFormula></insertingRecordFormula>")
            definition.Append("<readingRecordFormula></readingRecordFormula>")
            definition.Append("<updatingRecordFormula></updatingRecordFormula>")
            definition.Append("<insertingFormula></insertingFormula>")
            definition.Append("<updatingFormula></updatingFormula>")
            definition.Append("</Column>")
            ' Description is the only large-text column: ntext, with its length set recorded
            ' exactly as given, no index, and optional.
            definition.Append("<Column InternalName=""4"" Priority=""5"" ColumnNum=""4"">")
            definition.Append("<columnName>Description</columnName>")
            definition.Append("<columnUIName>Description</columnUIName>")
            definition.Append("<columnType>Very Large String</columnType>")
            definition.Append("<columnDBType>ntext</columnDBType>")
            definition.Append("<columnLengthSet>536870911</columnLengthSet>")
            definition.Append("<columnDefault></columnDefault>")
            definition.Append("<columnDBDefault></columnDBDefault>")
            definition.Append("<columnIndex>N</columnIndex>")
            definition.Append("<columnUnique>N</columnUnique>")
            definition.Append("<columnFunction></columnFunction>")
            definition.Append("<columnDBFormat></columnDBFormat>")
            definition.Append("<columnPK>N</columnPK>")
            definition.Append("<columnPermanent>N</columnPermanent>")
            definition.Append("<columnComputed>N</columnComputed>")
            definition.Append("<columnIdentity>N</columnIdentity>")
            definition.Append("<columnReadOnly>N</columnReadOnly>")
            definition.Append("<columnRequired>N</columnRequired>")
            definition.Append("<columnNotNull>N</columnNotNull>")
            ' In this file, the Source="Database" attribute on columnCaseSensitive appears only in
            ' this column. The other columns send the element without it.
            definition.Append("<columnCaseSensitive Source=""Database"">N</columnCaseSensitive>")
            definition.Append("<columnCollation></columnCollation>")
            definition.Append("<columnFullText>N</columnFullText>")
            definition.Append("<columnVisibleWidth>%ISD_DEFAULT%</columnVisibleWidth>")
            definition.Append("<columnTableAliasName></columnTableAliasName>")
            definition.Append("<applyLabelText>Y</applyLabelText>")
            definition.Append("<applyDFKA>N</applyDFKA>")
            definition.Append("<applyInitializeInsertingRecord>N</applyInitializeInsertingRecord>")
            definition.Append("<applyInitializeReadingRecord>N</applyInitializeReadingRecord>")
            definition.Append("<applyInitializeUpdatingRecord>N</applyInitializeUpdatingRecord>")
            definition.Append("<applyValidateInsertingRecord>N</applyValidateInsertingRecord>")
            definition.Append("<applyValidateUpdatingRecord>N</applyValidateUpdatingRecord>")
            definition.Append("<applyDefaultValue>N</applyDefaultValue>")
            definition.Append("<insertingRecordFormula></insertingRecordFormula>")
            definition.Append("<readingRecordFormula></readingRecordFormula>")
            definition.Append("<updatingRecordFormula></updatingRecordFormula>")
            definition.Append("<insertingFormula></insertingFormula>")
            definition.Append("<updatingFormula></updatingFormula>")
            definition.Append("</Column>")
            ' DepartmentID differs from JobPosition in being optional (Required N, NotNull N) and
            ' unindexed. An opening may therefore have no department even though this column
            ' carries a foreign key.
            definition.Append("<Column InternalName=""5"" Priority=""6"" ColumnNum=""5"">")
            definition.Append("<columnName>DepartmentID</columnName>")
            definition.Append("<columnUIName>Department</columnUIName>")
            definition.Append("<columnType>Number</columnType>")
            definition.Append("<columnDBType>int</columnDBType>")
            definition.Append("<columnLengthSet>10.0</columnLengthSet>")
            definition.Append("<columnDefault></columnDefault>")
            definition.Append("<columnDBDefault></columnDBDefault>")
            definition.Append("<columnIndex>N</columnIndex>")
            definition.Append("<columnUnique>N</columnUnique>")
            definition.Append("<columnFunction></columnFunction>")
            definition.Append("<columnDBFormat></columnDBFormat>")
            definition.Append("<columnPK>N</columnPK>")
            definition.Append("<columnPermanent>N</columnPermanent>")
            definition.Append("<columnComputed>N</columnComputed>")
            definition.Append("<columnIdentity>N</columnIdentity>")
            definition.Append("<columnReadOnly>N</columnReadOnly>")
            definition.Append("<columnRequired>N</columnRequired>")
            definition.Append("<columnNotNull>N</columnNotNull>")
            definition.Append("<columnCaseSensitive>N</columnCaseSensitive>")
            definition.Append("<columnCollation></columnCollation>")
            definition.Append("<columnFullText>N</columnFullText>")
            definition.Append("<columnVisibleWidth>%ISD_DEFAULT%</columnVisibleWidth>")
            definition.Append("<columnTableAliasName></columnTableAliasName>")
            definition.Append("<applyLabelText>Y</applyLabelText>")
            ' Links DepartmentID to the ID column of the departments table class and uses its Name
            ' column for display. Because DepartmentID may be null, anything that follows this
            ' link must allow for a missing department.
            definition.Append("<foreignKey>")
            definition.Append("<columnFKName>DepartmentsJobOpenings</columnFKName>")
            definition.Append("<columnFKTable>JobApplicationSystem.Business.DepartmentsTable, JobApplicationSystem.Business</columnFKTable>")
            definition.Append("<columnFKOwner></columnFKOwner>")
            definition.Append("<columnFKColumn>ID</columnFKColumn>")
            definition.Append("<columnFKColumnDisplay>Name</columnFKColumnDisplay>")
            definition.Append("<foreignKeyType>Explicit</foreignKeyType>")
            definition.Append("</foreignKey>")
            definition.Append("<applyDFKA>Y</applyDFKA>")
            definition.Append("<applyInitializeInsertingRecord>N</applyInitializeInsertingRecord>")
            definition.Append("<applyInitializeReadingRecord>N</applyInitializeReadingRecord>")
            definition.Append("<applyInitializeUpdatingRecord>N</applyInitializeUpdatingRecord>")
            definition.Append("<applyValidateInsertingRecord>N</applyValidateInsertingRecord>")
            definition.Append("<applyValidateUpdatingRecord>N</applyValidateUpdatingRecord>")
            definition.Append("<applyDefaultValue>N</applyDefaultValue>")
            definition.Append("<insertingRecordFormula></insertingRecordFormula>")
            definition.Append("<readingRecordFormula></readingRecordFormula>")
            definition.Append("<updatingRecordFormula></updatingRecordFormula>")
            definition.Append("<insertingFormula></insertingFormula>")
            definition.Append("<updatingFormula></updatingFormula>")
            definition.Append("</Column>")
            definition.Append("</ColumnDefinition>")
            ' Table-level settings follow the column list. TableAliasName is the table name with a
            ' trailing underscore, so JobOpenings becomes JobOpenings_.
            definition.Append("<TableName>JobOpenings</TableName>")
            definition.Append("<Version>1</Version>")
            definition.Append("<Owner></Owner>")
            definition.Append("<TableAliasName>JobOpenings_</TableAliasName>")
            definition.Append("<ConnectionName>DatabaseJobApplication.sdf</ConnectionName>")
            ' All four record operations (create, edit, delete and view) are Y, and each is marked
            ' as sourced from the database.
            definition.Append("<canCreateRecords Source=""Database"">Y</canCreateRecords>")
            definition.Append("<canEditRecords Source=""Database"">Y</canEditRecords>")
            definition.Append("<canDeleteRecords Source=""Database"">Y</canDeleteRecords>")
            definition.Append("<canViewRecords Source=""Database"">Y</canViewRecords>")
            definition.Append("<AppShortName>JobApplicationSystem</AppShortName>")
            ' The code name and folder use JobOpenings without a space, while MenuName holds the
            ' spaced label Job Openings.
            definition.Append("<TableCodeName>JobOpenings</TableCodeName>")
            definition.Append("<FolderName>JobOpenings</FolderName>")
            definition.Append("<MenuName>Job Openings</MenuName>")
            ' The folder segment of this relative path matches FolderName above, so renaming the
            ' folder means changing both values.
            definition.Append("<QSPath>../JobOpenings/JobOpenings-QuickSelector.aspx</QSPath>")
            definition.Append("<TableStoredProcPrefix></TableStoredProcPrefix>")
            definition.Append("</XMLDefinition>")
            ' Storing the finished text happens only here, after the whole document is assembled.
            ' If a call fails partway, the field stays empty and the next call builds again.
            _DefinitionString = definition.ToString()
        End If

        ' Callers all receive the cached string. .NET strings are immutable, so no caller can
        ' alter the text that others receive.
        Return _DefinitionString
    End Function

End Class

End Namespace
