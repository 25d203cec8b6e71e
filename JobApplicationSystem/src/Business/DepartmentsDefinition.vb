' Builds a fixed XML description of the Departments table once and returns the same string on
' every later call. GetXMLString checks the shared _DefinitionString field, which starts empty; on
' the first call it appends each fragment to a StringBuilder in document order and stores the
' result. Every call then returns that stored text. The XML lists four columns, each a Column
' element with the same sequence of child settings, followed by table-level settings such as the
' table name, alias, connection name and record permissions. No input is read, so the output never
' varies between calls.
Imports System.Text

Namespace Business

Public Class DepartmentsDefinition

    ''' <summary>
    ''' Cache for the built XML, shared by all callers and starting as an empty string, which
    ''' GetXMLString reads as not yet built. The field is private and its only later assignment is
    ''' the one in GetXMLString, so once filled it keeps that text.
    ''' </summary>
    Private Shared _DefinitionString As String = ""

    ''' <summary>
    ''' Returns the whole definition. After the first call the cached string comes back unchanged,
    ''' so edits to the literals below take effect only when the shared field is created again.
    ''' </summary>
    Public Shared Function GetXMLString() As String
        ' The built text is never empty, so this branch builds the XML only while the cache is
        ' still unfilled.
        If _DefinitionString = "" Then
            ' The fragments are appended with no separators, so the result is one line of XML with
            ' no whitespace between elements.
            Dim sb As StringBuilder = New StringBuilder()

            ' Opens the root element, which the last append closes; every other fragment must stay
            ' between the two for the XML to remain well formed.
            sb.Append("<XMLDefinition Generator=""Iron Speed Designer"" Version=""12.0"" Type=""GENERIC"">")
            ' Wraps the four Column elements. InternalName and ColumnNum count from 0 while
            ' Priority counts from 1, so the third column has InternalName 2, ColumnNum 2 and
            ' Priority 3.
            sb.Append("<ColumnDefinition>")
            ' ID is a numeric int column flagged as primary key, identity, computed, read-only,
            ' indexed, unique and not null, so the definition marks it as generated by the
            ' database rather than entered by users.
            sb.Append("<Column InternalName=""0"" Priority=""1"" ColumnNum=""0"">")
            sb.Append("<columnName>ID</columnName>")
            sb.Append("<columnUIName>ID</columnUIName>")
            sb.Append("<columnType>Number</columnType>")
            sb.Append("<columnDBType>int</columnDBType>")
            sb.Append("<columnLengthSet>10.0</columnLengthSet>")
            sb.Append("<columnDefault></columnDefault>")
            sb.Append("<columnDBDefault></columnDBDefault>")
            sb.Append("<columnIndex>Y</columnIndex>")
            sb.Append("<columnUnique>Y</columnUnique>")
            sb.Append("<columnFunction></columnFunction>")
            sb.Append("<columnDBFormat></columnDBFormat>")
            sb.Append("<columnPK>Y</columnPK>")
            sb.Append("<columnPermanent>N</columnPermanent>")
            sb.Append("<columnComputed>Y</columnComputed>")
            sb.Append("<columnIdentity>Y</columnIdentity>")
            sb.Append("<columnReadOnly>Y</columnReadOnly>")
            sb.Append("<columnRequired>N</columnRequired>")
            sb.Append("<columnNotNull>Y</columnNotNull>")
            sb.Append("<columnCaseSensitive>N</columnCaseSensitive>")
            sb.Append("<columnCollation></columnCollation>")
            sb.Append("<columnFullText>N</columnFullText>")
            ' The %ISD_DEFAULT% token is written as literal text in every column's visible width,
            ' and nothing in this method replaces it.
            sb.Append("<columnVisibleWidth>%ISD_DEFAULT%</columnVisibleWidth>")
            sb.Append("<columnTableAliasName></columnTableAliasName>")
            ' In every column applyLabelText is Y and the other apply flags are N, and the formula
            ' elements that follow stay empty.
            sb.Append("<applyLabelText>Y</applyLabelText>")
            sb.Append("<applyDFKA>N</applyDFKA>")
            sb.Append("<applyInitializeInsertingRecord>N</applyInitializeInsertingRecord>")
            sb.Append("<applyInitializeReadingRecord>N</applyInitializeReadingRecord>")
            sb.Append("<applyInitializeUpdatingRecord>N</applyInitializeUpdatingRecord>")
            sb.Append("<applyValidateInsertingRecord>N</applyValidateInsertingRecord>")
            sb.Append("<applyValidateUpdatingRecord>N</applyValidateUpdatingRecord>")
            sb.Append("<applyDefaultValue>N</applyDefaultValue>")
            sb.Append("<insertingRecordFormula></insertingRecordFormula>")
            sb.Append("<readingRecordFormula></readingRecordFormula>")
            sb.Append("<updatingRecordFormula></updatingRecordFormula>")
            sb.Append("<insertingFormula></insertingFormula>")
            sb.Append("<updatingFormula></updatingFormula>")
            sb.Append("</Column>")
            ' Name is a String column stored as nvarchar, indexed but neither unique, required nor
            ' not-null, so this definition rules out neither duplicate nor missing names.
            sb.Append("<Column InternalName=""1"" Priority=""2"" ColumnNum=""1"">")
            sb.Append("<columnName>Name</columnName>")
            sb.Append("<columnUIName>Name</columnUIName>")
            sb.Append("<columnType>String</columnType>")
            sb.Append("<columnDBType>nvarchar</columnDBType>")
            ' Length 50 is the nvarchar size; Image below uses 100.
            sb.Append("<columnLengthSet>50</columnLengthSet>")
            sb.Append("<columnDefault></columnDefault>")
            sb.Append("<columnDBDefault></columnDBDefault>")
            sb.Append("<columnIndex>Y</columnIndex>")
            sb.Append("<columnUnique>N</columnUnique>")
            sb.Append("<columnFunction></columnFunction>")
            sb.Append("<columnDBFormat></columnDBFormat>")
            sb.Append("<columnPK>N</columnPK>")
            sb.Append("<columnPermanent>N</columnPermanent>")
            sb.Append("<columnComputed>N</columnComputed>")
            sb.Append("<columnIdentity>N</columnIdentity>")
            sb.Append("<columnReadOnly>N</columnReadOnly>")
            sb.Append("<columnRequired>N</columnRequired>")
            sb.Append("<columnNotNull>N</columnNotNull>")
            ' Name and Image carry a Source attribute on the case-sensitivity element and ID and
            ' Photo do not, though the value is N in all four.
            sb.Append("<columnCaseSensitive Source=""Database"">N</columnCaseSensitive>")
            sb.Append("<columnCollation></columnCollation>")
            sb.Append("<columnFullText>N</columnFullText>")
            sb.Append("<columnVisibleWidth>%ISD_DEFAULT%</columnVisibleWidth>")
            sb.Append("<columnTableAliasName></columnTableAliasName>")
            sb.Append("<applyLabelText>Y</applyLabelText>")
            sb.Append("<applyDFKA>N</applyDFKA>")
            sb.Append("<applyInitializeInsertingRecord>N</applyInitializeInsertingRecord>")
            sb.Append("<applyInitializeReadingRecord>N</applyInitializeReadingRecord>")
            sb.Append("<applyInitializeUpdatingRecord>N</applyInitializeUpdatingRecord>")
            sb.Append("<applyValidateInsertingRecord>N</applyValidateInsertingRecord>")
            sb.Append("<applyValidateUpdatingRecord>N</applyValidateUpdatingRecord>")
            sb.Append("<applyDefaultValue>N</applyDefaultValue>")
            sb.Append("<insertingRecordFormula></insertingRecordFormula>")
            sb.Append("<readingRecordFormula></readingRecordFormula>")
            sb.Append("<updatingRecordFormula></updatingRecordFormula>")
            sb.Append("<insertingFormula></insertingFormula>")
            sb.Append("<updatingFormula></updatingFormula>")
            sb.Append("</Column>")
            ' Image is a String column stored as nvarchar and not indexed. It holds text, unlike
            ' Photo, whose database type is image.
            sb.Append("<Column InternalName=""2"" Priority=""3"" ColumnNum=""2"">")
            sb.Append("<columnName>Image</columnName>")
            sb.Append("<columnUIName>Image</columnUIName>")
            sb.Append("<columnType>String</columnType>")
            sb.Append("<columnDBType>nvarchar</columnDBType>")
            sb.Append("<columnLengthSet>100</columnLengthSet>")
            sb.Append("<columnDefault></columnDefault>")
            sb.Append("<columnDBDefault></columnDBDefault>")
            sb.Append("<columnIndex>N</columnIndex>")
            sb.Append("<columnUnique>N</columnUnique>")
            sb.Append("<columnFunction></columnFunction>")
            sb.Append("<columnDBFormat></columnDBFormat>")
            sb.Append("<columnPK>N</columnPK>")
            sb.Append("<columnPermanent>N</columnPermanent>")
            sb.Append("<columnComputed>N</columnComputed>")
            sb.Append("<columnIdentity>N</columnIdentity>")
            sb.Append("<columnReadOnly>N</columnReadOnly>")
            sb.Append("<columnRequired>N</columnRequired>")
            sb.Append("<columnNotNull>N</columnNotNull>")
            sb.Append("<columnCaseSensitive Source=""Database"">N</columnCaseSensitive>")
            sb.Append("<columnCollation></columnCollation>")
            sb.Append("<columnFullText>N</columnFullText>")
            sb.Append("<columnVisibleWidth>%ISD_DEFAULT%</columnVisibleWidth>")
            sb.Append("<columnTableAliasName></columnTableAliasName>")
            sb.Append("<applyLabelText>Y</applyLabelText>")
            sb.Append("<applyDFKA>N</applyDFKA>")
            sb.Append("<applyInitializeInsertingRecord>N</applyInitializeInsertingRecord>")
            sb.Append("<applyInitializeReadingRecord>N</applyInitializeReadingRecord>")
            sb.Append("<applyInitializeUpdatingRecord>N</applyInitializeUpdatingRecord>")
            sb.Append("<applyValidateInsertingRecord>N</applyValidateInsertingRecord>")
            sb.Append("<applyValidateUpdatingRecord>N</applyValidateUpdatingRecord>")
            sb.Append("<applyDefaultValue>N</applyDefaultValue>")
            sb.Append("<insertingRecordFormula></insertingRecordFormula>")
            sb.Append("<readingRecordFormula></readingRecordFormula>")
            sb.Append("<updatingRecordFormula></updatingRecordFormula>")
            sb.Append("<insertingFormula></insertingFormula>")
            sb.Append("<updatingFormula></updatingFormula>")
            sb.Append("</Column>")
            ' Photo is the only column whose columnType and columnDBType are both image; apart
            ' from the name, type and length, its settings match Image's.
            sb.Append("<Column InternalName=""3"" Priority=""4"" ColumnNum=""3"">")
            sb.Append("<columnName>Photo</columnName>")
            sb.Append("<columnUIName>Photo</columnUIName>")
            sb.Append("<columnType>Image</columnType>")
            sb.Append("<columnDBType>image</columnDBType>")
            sb.Append("<columnLengthSet>1073741823</columnLengthSet>")
            sb.Append("<columnDefault></columnDefault>")
            sb.Append("<columnDBDefault></columnDBDefault>")
            sb.Append("<columnIndex>N</columnIndex>")
            sb.Append("<columnUnique>N</columnUnique>")
            sb.Append("<columnFunction></columnFunction>")
            sb.Append("<columnDBFormat></columnDBFormat>")
            sb.Append("<columnPK>N</columnPK>")
            sb.Append("<columnPermanent>N</columnPermanent>")
            sb.Append("<columnComputed>N</columnComputed>")
            sb.Append("<columnIdentity>N</columnIdentity>")
            sb.Append("<columnReadOnly>N</columnReadOnly>")
            sb.Append("<columnRequired>N</columnRequired>")
            sb.Append("<columnNotNull>N</columnNotNull>")
            sb.Append("<columnCaseSensitive>N</columnCaseSensitive>")
            sb.Append("<columnCollation></columnCollation>")
            sb.Append("<columnFullText>N</columnFullText>")
            sb.Append("<columnVisibleWidth>%ISD_DEFAULT%</columnVisibleWidth>")
            sb.Append("<columnTableAliasName></columnTableAliasName>")
            sb.Append("<applyLabelText>Y</applyLabelText>")
            sb.Append("<applyDFKA>N</applyDFKA>")
            sb.Append("<applyInitializeInsertingRecord>N</applyInitializeInsertingRecord>")
            sb.Append("<applyInitializeReadingRecord>N</applyInitializeReadingRecord>")
            sb.Append("<applyInitializeUpdatingRecord>N</applyInitializeUpdatingRecord>")
            sb.Append("<applyValidateInsertingRecord>N</applyValidateInsertingRecord>")
            sb.Append("<applyValidateUpdatingRecord>N</applyValidateUpdatingRecord>")
            sb.Append("<applyDefaultValue>N</applyDefaultValue>")
            sb.Append("<insertingRecordFormula></insertingRecordFormula>")
            sb.Append("<readingRecordFormula></readingRecordFormula>")
            sb.Append("<updatingRecordFormula></updatingRecordFormula>")
            sb.Append("<insertingFormula></insertingFormula>")
            sb.Append("<updatingFormula></updatingFormula>")
            sb.Append("</Column>")
            ' Closes the column list; the table-level settings after it must stay outside
            ' ColumnDefinition.
            sb.Append("</ColumnDefinition>")
            ' The table name and its alias differ only by the trailing underscore (Departments and
            ' Departments_), and TableCodeName, FolderName and MenuName repeat the plain name.
            sb.Append("<TableName>Departments</TableName>")
            sb.Append("<Version>1</Version>")
            ' Owner is written as an empty element rather than left out; TableStoredProcPrefix
            ' below is handled the same way.
            sb.Append("<Owner></Owner>")
            sb.Append("<TableAliasName>Departments_</TableAliasName>")
            ' The connection is named here only; no connection string or credentials appear in
            ' this definition.
            sb.Append("<ConnectionName>DatabaseJobApplication.sdf</ConnectionName>")
            ' All four record permissions (create, edit, delete, view) are Y, and each is tagged
            ' with a Database source.
            sb.Append("<canCreateRecords Source=""Database"">Y</canCreateRecords>")
            sb.Append("<canEditRecords Source=""Database"">Y</canEditRecords>")
            sb.Append("<canDeleteRecords Source=""Database"">Y</canDeleteRecords>")
            sb.Append("<canViewRecords Source=""Database"">Y</canViewRecords>")
            sb.Append("<AppShortName>JobApplicationSystem</AppShortName>")
            sb.Append("<TableCodeName>Departments</TableCodeName>")
            sb.Append("<FolderName>Departments</FolderName>")
            sb.Append("<MenuName>Departments</MenuName>")
            ' A relative path starting with ../, so it resolves from a sibling folder to the
            ' Departments quick-selector page.
            sb.Append("<QSPath>../Departments/Departments-QuickSelector.aspx</QSPath>")
            sb.Append("<TableStoredProcPrefix></TableStoredProcPrefix>")
            sb.Append("</XMLDefinition>")

            ' Stores the built text so later calls skip the builder entirely.
            _DefinitionString = sb.ToString()
        End If
        ' Returns the text just stored on the first call and the cached copy on every call after
        ' it.
        Return _DefinitionString
    End Function
End Class
End Namespace
