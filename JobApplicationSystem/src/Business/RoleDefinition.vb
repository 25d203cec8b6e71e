' Builds an XML string describing the Role table and keeps it in a shared field, so the whole
' class holds one cached copy. The XML has a block for each of the two columns, RoleID and
' RoleName, followed by table-level settings such as the table name, alias, connection, permission
' flags and navigation names. GetXMLString is the only entry point. The first call that finds the
' cache empty assembles the text, and later calls return the stored string.
Namespace Business

Public Class RoleDefinition

    ''' <summary>
    ''' Shared cache of the built definition. It starts empty, and GetXMLString fills it once.
    ''' Because it is never cleared, every later call returns the same string.
    ''' </summary>
    Private Shared _DefinitionString As String = ""

    ''' <summary>
    ''' Gets its result by concatenating fixed fragments in order, so the output text never varies.
    ''' Editing any Append changes what every caller receives.
    ''' </summary>
    Public Shared Function GetXMLString() As String
        ' Rebuilding happens only while the cache still equals its initial empty value. After the
        ' assignment at the end of this block, the branch is skipped.
        If _DefinitionString = "" Then
            Dim objStringBuilder As System.Text.StringBuilder = New System.Text.StringBuilder()

            ' Opens the root element that the final Append closes. Every fragment in between must
            ' stay inside it, with the column block first and the table-level elements after it.
            objStringBuilder.Append("<XMLDefinition Generator=""Iron Speed Designer"" Version=""12.0"" Type=""GENERIC"">")

            objStringBuilder.Append("<ColumnDefinition>")
            ' Describes the first column. InternalName, Priority and ColumnNum follow its position
            ' (0, 1, 0), and the second column continues the sequence with 1, 2, 1.
            objStringBuilder.Append("<Column InternalName=""0"" Priority=""1"" ColumnNum=""0"">")
            objStringBuilder.Append("<columnName>RoleID</columnName>")
            objStringBuilder.Append("<columnUIName>Role</columnUIName>")
            objStringBuilder.Append("<columnType>Number</columnType>")
            objStringBuilder.Append("<columnDBType>int</columnDBType>")
            objStringBuilder.Append("<columnLengthSet>10.0</columnLengthSet>")
            objStringBuilder.Append("<columnDefault></columnDefault>")
            objStringBuilder.Append("<columnDBDefault></columnDBDefault>")
            objStringBuilder.Append("<columnIndex>Y</columnIndex>")
            objStringBuilder.Append("<columnUnique>Y</columnUnique>")
            objStringBuilder.Append("<columnFunction></columnFunction>")
            objStringBuilder.Append("<columnDBFormat></columnDBFormat>")
            ' The key column is flagged as primary key, identity, computed and read-only while not
            ' being required. Its value is therefore marked as not supplied on input.
            objStringBuilder.Append("<columnPK>Y</columnPK>")
            objStringBuilder.Append("<columnPermanent>N</columnPermanent>")
            objStringBuilder.Append("<columnComputed>Y</columnComputed>")
            objStringBuilder.Append("<columnIdentity>Y</columnIdentity>")
            objStringBuilder.Append("<columnReadOnly>Y</columnReadOnly>")
            objStringBuilder.Append("<columnRequired>N</columnRequired>")
            objStringBuilder.Append("<columnNotNull>Y</columnNotNull>")
            objStringBuilder.Append("<columnCaseSensitive>N</columnCaseSensitive>")
            objStringBuilder.Append("<columnCollation></columnCollation>")
            objStringBuilder.Append("<columnFullText>N</columnFullText>")
            ' The same placeholder token appears for both columns' visible width instead of a
            ' numeric value.
            objStringBuilder.Append("<columnVisibleWidth>%ISD_DEFAULT%</columnVisibleWidth>")
            objStringBuilder.Append("<columnTableAliasName></columnTableAliasName>")
            objStringBuilder.Append("<applyLabelText>Y</applyLabelText>")
            objStringBuilder.Append("<applyDFKA>N</applyDFKA>")
            objStringBuilder.Append("<applyInitializeInsertingRecord>N</applyInitializeInsertingRecord>")
            objStringBuilder.Append("<applyInitializeReadingRecord>N</applyInitializeReadingRecord>")
            objStringBuilder.Append("<applyInitializeUpdatingRecord>N</applyInitializeUpdatingRecord>")
            objStringBuilder.Append("<applyValidateInsertingRecord>N</applyValidateInsertingRecord>")
            objStringBuilder.Append("<applyValidateUpdatingRecord>N</applyValidateUpdatingRecord>")
            objStringBuilder.Append("<applyDefaultValue>N</applyDefaultValue>")
            objStringBuilder.Append("<insertingRecordFormula></insertingRecordFormula>")
            objStringBuilder.Append("<readingRecordFormula></readingRecordFormula>")
            objStringBuilder.Append("<updatingRecordFormula></updatingRecordFormula>")
            objStringBuilder.Append("<insertingFormula></insertingFormula>")
            objStringBuilder.Append("<updatingFormula></updatingFormula>")
            objStringBuilder.Append("</Column>")
            ' Describes the second column with the same element list in the same order as the
            ' first. The flags differ: this one is not key, identity, computed or read-only, and
            ' it is required.
            objStringBuilder.Append("<Column InternalName=""1"" Priority=""2"" ColumnNum=""1"">")
            objStringBuilder.Append("<columnName>RoleName</columnName>")
            objStringBuilder.Append("<columnUIName>Role Name</columnUIName>")
            objStringBuilder.Append("<columnType>String</columnType>")
            objStringBuilder.Append("<columnDBType>nvarchar</columnDBType>")
            ' A String column with a length set of 25. The key column uses the form 10.0 for its
            ' int type.
            objStringBuilder.Append("<columnLengthSet>25</columnLengthSet>")
            objStringBuilder.Append("<columnDefault></columnDefault>")
            objStringBuilder.Append("<columnDBDefault></columnDBDefault>")
            objStringBuilder.Append("<columnIndex>N</columnIndex>")
            objStringBuilder.Append("<columnUnique>N</columnUnique>")
            objStringBuilder.Append("<columnFunction></columnFunction>")
            objStringBuilder.Append("<columnDBFormat></columnDBFormat>")
            objStringBuilder.Append("<columnPK>N</columnPK>")
            objStringBuilder.Append("<columnPermanent>N</columnPermanent>")
            objStringBuilder.Append("<columnComputed>N</columnComputed>")
            objStringBuilder.Append("<columnIdentity>N</columnIdentity>")
            objStringBuilder.Append("<columnReadOnly>N</columnReadOnly>")
            objStringBuilder.Append("<columnRequired>Y</columnRequired>")
            objStringBuilder.Append("<columnNotNull>Y</columnNotNull>")
            ' Among the column elements, only this case-sensitivity flag carries a
            ' Source="Database" attribute. The first column's equivalent element has no attribute.
            objStringBuilder.Append("<columnCaseSensitive Source=""Database"">N</columnCaseSensitive>")
            objStringBuilder.Append("<columnCollation></columnCollation>")
            objStringBuilder.Append("<columnFullText>N</columnFullText>")
            objStringBuilder.Append("<columnVisibleWidth>%ISD_DEFAULT%</columnVisibleWidth>")
            objStringBuilder.Append("<columnTableAliasName></columnTableAliasName>")
            objStringBuilder.Append("<applyLabelText>Y</applyLabelText>")
            objStringBuilder.Append("<applyDFKA>N</applyDFKA>")
            objStringBuilder.Append("<applyInitializeInsertingRecord>N</applyInitializeInsertingRecord>")
            objStringBuilder.Append("<applyInitializeReadingRecord>N</applyInitializeReadingRecord>")
            objStringBuilder.Append("<applyInitializeUpdatingRecord>N</applyInitializeUpdatingRecord>")
            objStringBuilder.Append("<applyValidateInsertingRecord>N</applyValidateInsertingRecord>")
            objStringBuilder.Append("<applyValidateUpdatingRecord>N</applyValidateUpdatingRecord>")
            objStringBuilder.Append("<applyDefaultValue>N</applyDefaultValue>")
            objStringBuilder.Append("<insertingRecordFormula></insertingRecordFormula>")
            objStringBuilder.Append("<readingRecordFormula></readingRecordFormula>")
            objStringBuilder.Append("<updatingRecordFormula></updatingRecordFormula>")
            objStringBuilder.Append("<insertingFormula></insertingFormula>")
            objStringBuilder.Append("<updatingFormula></updatingFormula>")
            objStringBuilder.Append("</Column>")
            ' Closes the column list. Everything after it describes the table as a whole, not an
            ' individual column.
            objStringBuilder.Append("</ColumnDefinition>")

            objStringBuilder.Append("<TableName>Role</TableName>")
            objStringBuilder.Append("<Version>1</Version>")
            objStringBuilder.Append("<Owner></Owner>")
            ' The alias is the table name followed by an underscore.
            objStringBuilder.Append("<TableAliasName>Role_</TableAliasName>")
            objStringBuilder.Append("<ConnectionName>DatabaseJobApplication.sdf</ConnectionName>")
            ' All four create, edit, delete and view flags are Y, and each is marked with
            ' Source="Database".
            objStringBuilder.Append("<canCreateRecords Source=""Database"">Y</canCreateRecords>")
            objStringBuilder.Append("<canEditRecords Source=""Database"">Y</canEditRecords>")
            objStringBuilder.Append("<canDeleteRecords Source=""Database"">Y</canDeleteRecords>")
            objStringBuilder.Append("<canViewRecords Source=""Database"">Y</canViewRecords>")
            objStringBuilder.Append("<AppShortName>JobApplicationSystem</AppShortName>")
            objStringBuilder.Append("<TableCodeName>Role</TableCodeName>")
            objStringBuilder.Append("<FolderName>Role</FolderName>")
            objStringBuilder.Append("<MenuName>Role</MenuName>")
            ' A relative path one folder up into the Role folder. It matches the FolderName value
            ' below.
            objStringBuilder.Append("<QSPath>../Role/Role-QuickSelector.aspx</QSPath>")
            objStringBuilder.Append("<TableStoredProcPrefix></TableStoredProcPrefix>")

            objStringBuilder.Append("</XMLDefinition>")
            ' Storing the result here is what makes later calls skip the build.
            _DefinitionString = objStringBuilder.ToString()
        End If
        Return (_DefinitionString)
    End Function

End Class
End Namespace
