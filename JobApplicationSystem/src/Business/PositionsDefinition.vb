' Supplies the XML description of the Positions table in the same shape as the JobOpenings
' definition: four Column elements (ID, Title, Image, Photo) followed by table-level settings.
' GetXMLString builds the text once from literal fragments, keeps it in a shared field and returns
' the stored copy on later calls. The ID and Title columns described here are the key and display
' columns that the JobOpenings definition names for its JobPosition foreign key, so changes to
' them must be matched there. None of these columns carries a foreign key of its own.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Text

Namespace Business

''' <summary>
''' Used only through its shared function and cached field; it has no instance members.
''' </summary>
Public Class PositionsDefinition
	
	' used to retain XML Definition during code generation.
	Private Shared _DefinitionString As String = ""
	
    ''' <summary>
    ''' Returns the Positions definition. It builds the text on the first call, while the shared
    ''' field still holds its initial empty string, and returns the stored text after that.
    ''' </summary>
    Public Shared Function GetXMLString() As String
        If _DefinitionString = "" Then
            ' Fragments are concatenated with no whitespace and no escaping, so the result is one
            ' line of XML, and any new literal must already be valid XML text.
            Dim definition As StringBuilder = New StringBuilder()
            definition.Append("<XMLDefinition Generator=""Iron Speed Designer"" Version=""12.0"" Type=""GENERIC"">")
            ' Column numbering follows the same pattern as the JobOpenings definition:
            ' InternalName and ColumnNum start at 0 and Priority is one higher. The last column,
            ' Photo, therefore has InternalName 3, ColumnNum 3 and Priority 4.
            definition.Append("<ColumnDefinition>")
            ' ID is an identity, computed, read-only primary key that is unique, indexed and not
            ' null, while Required stays N because no value is entered for it. It is the column
            ' that the JobOpenings foreign key points to.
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
            definition.Append("<columnVisibleWidth>%ISD_DEFAULT%</columnVisibleWidth>")
            definition.Append("<columnTableAliasName></columnTableAliasName>")
            definition.Append("<applyLabelText>Y</applyLabelText>")
            ' Every column in this file repeats the same block: applyLabelText is Y, every other
            ' switch is N and every formula is empty. Because no column has a foreignKey element,
            ' applyDFKA is N throughout.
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
            ' Title is an indexed nvarchar of length 40 and the display column named by the
            ' JobOpenings foreign key, so its name must stay in step with that definition. It is
            ' neither Required nor NotNull, so a position may be stored without a title.
            definition.Append("<Column InternalName=""1"" Priority=""2"" ColumnNum=""1"">")
            definition.Append("<columnName>Title</columnName>")
            definition.Append("<columnUIName>Title</columnUIName>")
            definition.Append("<columnType>String</columnType>")
            definition.Append("<columnDBType>nvarchar</columnDBType>")
            definition.Append("<columnLengthSet>40</columnLengthSet>")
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
            definition.Append("<columnRequired>N</columnRequired>")
            definition.Append("<columnNotNull>N</columnNotNull>")
            ' The Source="Database" attribute appears on Title and Image, the two nvarchar
            ' columns, and not on ID or Photo.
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
            ' Image is an optional, unindexed nvarchar of length 100. Its column type is String,
            ' unlike Photo, whose column type is Image.
            definition.Append("<Column InternalName=""2"" Priority=""3"" ColumnNum=""2"">")
            definition.Append("<columnName>Image</columnName>")
            definition.Append("<columnUIName>Image</columnUIName>")
            definition.Append("<columnType>String</columnType>")
            definition.Append("<columnDBType>nvarchar</columnDBType>")
            definition.Append("<columnLengthSet>100</columnLengthSet>")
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
            ' Photo is the binary column: type Image, database type image, its length set recorded
            ' as given, optional and unindexed.
            definition.Append("<Column InternalName=""3"" Priority=""4"" ColumnNum=""3"">")
            definition.Append("<columnName>Photo</columnName>")
            definition.Append("<columnUIName>Photo</columnUIName>")
            definition.Append("<columnType>Image</columnType>")
            definition.Append("<columnDBType>image</columnDBType>")
            definition.Append("<columnLengthSet>1073741823</columnLengthSet>")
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
            definition.Append("</ColumnDefinition>")
            ' TableAliasName adds a trailing underscore, so Positions becomes Positions_. The
            ' connection name matches the one in the JobOpenings definition, so both tables are
            ' described against the same connection.
            definition.Append("<TableName>Positions</TableName>")
            definition.Append("<Version>1</Version>")
            definition.Append("<Owner></Owner>")
            definition.Append("<TableAliasName>Positions_</TableAliasName>")
            definition.Append("<ConnectionName>DatabaseJobApplication.sdf</ConnectionName>")
            ' All four record operations are Y, and each is marked as coming from the database.
            definition.Append("<canCreateRecords Source=""Database"">Y</canCreateRecords>")
            definition.Append("<canEditRecords Source=""Database"">Y</canEditRecords>")
            definition.Append("<canDeleteRecords Source=""Database"">Y</canDeleteRecords>")
            definition.Append("<canViewRecords Source=""Database"">Y</canViewRecords>")
            definition.Append("<AppShortName>JobApplicationSystem</AppShortName>")
            definition.Append("<TableCodeName>Positions</TableCodeName>")
            definition.Append("<FolderName>Positions</FolderName>")
            definition.Append("<MenuName>Positions</MenuName>")
            ' The folder segment of QSPath matches FolderName, so renaming one requires changing
            ' the other.
            definition.Append("<QSPath>../Positions/Positions-QuickSelector.aspx</QSPath>")
            definition.Append("<TableStoredProcPrefix></TableStoredProcPrefix>")
            definition.Append("</XMLDefinition>")
            ' The shared field is written only after the whole document is assembled, so a call
            ' that fails midway leaves it empty and the next call builds again.
            _DefinitionString = definition.ToString()
        End If

        ' Returns the cached text. Strings are immutable, so callers cannot change the shared
        ' copy.
        Return _DefinitionString
    End Function

End Class

End Namespace
