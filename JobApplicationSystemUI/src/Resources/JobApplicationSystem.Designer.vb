Imports JobApplicationSystem.UI
Namespace Global.Resources
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Web.Application.StronglyTypedResourceProxyBuilder", "12.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class JobApplicationSystem
        ' A strongly-typed resource class, for looking up localized strings, etc.
        ' NOTE: Changes to the following code rely on the pattern as is and may 
        '       be automatically generated.
#Region " Build-time Generated Code "
        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New()
        End Sub
        '*** 
        '<summary>
        '  Returns the cached ResourceManager instance used by this class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources.JobApplicationSystem", Global.System.Reflection.Assembly.Load("App_GlobalResources"))
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        '*** 
        '<summary>
        '  Overrides the current thread's CurrentUICulture property for all
        '  resource lookups using this strongly typed resource class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
#End Region

        Friend Shared ReadOnly Property Btn_Actions() As String
            Get
                Return ResourceManager.GetString("Btn:Actions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Add() As String
            Get
                Return ResourceManager.GetString("Btn:Add", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Back() As String
            Get
                Return ResourceManager.GetString("Btn:Back", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Cancel() As String
            Get
                Return ResourceManager.GetString("Btn:Cancel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Clear() As String
            Get
                Return ResourceManager.GetString("Btn:Clear", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Close() As String
            Get
                Return ResourceManager.GetString("Btn:Close", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Copy() As String
            Get
                Return ResourceManager.GetString("Btn:Copy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Day() As String
            Get
                Return ResourceManager.GetString("Btn:Day", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Delete() As String
            Get
                Return ResourceManager.GetString("Btn:Delete", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Edit() As String
            Get
                Return ResourceManager.GetString("Btn:Edit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_ExpandCollapse() As String
            Get
                Return ResourceManager.GetString("Btn:ExpandCollapse", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Export() As String
            Get
                Return ResourceManager.GetString("Btn:Export", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_ExportExcel() As String
            Get
                Return ResourceManager.GetString("Btn:ExportExcel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Filters() As String
            Get
                Return ResourceManager.GetString("Btn:Filters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_FirstPage() As String
            Get
                Return ResourceManager.GetString("Btn:FirstPage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_ForgetSignInButton() As String
            Get
                Return ResourceManager.GetString("Btn:ForgetSignInButton", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Go() As String
            Get
                Return ResourceManager.GetString("Btn:Go", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Import() As String
            Get
                Return ResourceManager.GetString("Btn:Import", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_LastPage() As String
            Get
                Return ResourceManager.GetString("Btn:LastPage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Menu() As String
            Get
                Return ResourceManager.GetString("Btn:Menu", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Month() As String
            Get
                Return ResourceManager.GetString("Btn:Month", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_New() As String
            Get
                Return ResourceManager.GetString("Btn:New", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_NextPage() As String
            Get
                Return ResourceManager.GetString("Btn:NextPage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_OK() As String
            Get
                Return ResourceManager.GetString("Btn:OK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_PDF() As String
            Get
                Return ResourceManager.GetString("Btn:PDF", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_PreviousPage() As String
            Get
                Return ResourceManager.GetString("Btn:PreviousPage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Print() As String
            Get
                Return ResourceManager.GetString("Btn:Print", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Quarter() As String
            Get
                Return ResourceManager.GetString("Btn:Quarter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Refresh() As String
            Get
                Return ResourceManager.GetString("Btn:Refresh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Reset() As String
            Get
                Return ResourceManager.GetString("Btn:Reset", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Save() As String
            Get
                Return ResourceManager.GetString("Btn:Save", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_SaveNNew() As String
            Get
                Return ResourceManager.GetString("Btn:SaveNNew", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_SearchGoButtonText() As String
            Get
                Return ResourceManager.GetString("Btn:SearchGoButtonText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Send() As String
            Get
                Return ResourceManager.GetString("Btn:Send", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Settings() As String
            Get
                Return ResourceManager.GetString("Btn:Settings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Week() As String
            Get
                Return ResourceManager.GetString("Btn:Week", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Word() As String
            Get
                Return ResourceManager.GetString("Btn:Word", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Btn_Year() As String
            Get
                Return ResourceManager.GetString("Btn:Year", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DeleteConfirm() As String
            Get
                Return ResourceManager.GetString("DeleteConfirm", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DeleteConfirmOneRecord() As String
            Get
                Return ResourceManager.GetString("DeleteConfirmOneRecord", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DeleteRecordConfirm() As String
            Get
                Return ResourceManager.GetString("DeleteRecordConfirm", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DS_Text() As String
            Get
                Return ResourceManager.GetString("DS:Text", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_CannotDelRecs() As String
            Get
                Return ResourceManager.GetString("Err:CannotDelRecs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_EnterPassword() As String
            Get
                Return ResourceManager.GetString("Err:EnterPassword", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_EnterUserName() As String
            Get
                Return ResourceManager.GetString("Err:EnterUserName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_FileDownLoadAlert() As String
            Get
                Return ResourceManager.GetString("Err:FileDownLoadAlert", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_InternalErrorLogin() As String
            Get
                Return ResourceManager.GetString("Err:InternalErrorLogin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_InvalidLoginInfo() As String
            Get
                Return ResourceManager.GetString("Err:InvalidLoginInfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_MoreThanOneRecRetrieved() As String
            Get
                Return ResourceManager.GetString("Err:MoreThanOneRecRetrieved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_NoParentRecId() As String
            Get
                Return ResourceManager.GetString("Err:NoParentRecId", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_NoRecRetrieved() As String
            Get
                Return ResourceManager.GetString("Err:NoRecRetrieved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_NoRecSelected() As String
            Get
                Return ResourceManager.GetString("Err:NoRecSelected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_ParentNotInitialized() As String
            Get
                Return ResourceManager.GetString("Err:ParentNotInitialized", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_RecChangedByOtherUser() As String
            Get
                Return ResourceManager.GetString("Err:RecChangedByOtherUser", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_RecDataSrcNotInitialized() As String
            Get
                Return ResourceManager.GetString("Err:RecDataSrcNotInitialized", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_RecDoesNotExist() As String
            Get
                Return ResourceManager.GetString("Err:RecDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_RetrieveRec() As String
            Get
                Return ResourceManager.GetString("Err:RetrieveRec", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_SelectedItemOverLimit() As String
            Get
                Return ResourceManager.GetString("Err:SelectedItemOverLimit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Err_UrlParamMissing() As String
            Get
                Return ResourceManager.GetString("Err:UrlParamMissing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExportConfirm() As String
            Get
                Return ResourceManager.GetString("ExportConfirm", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_AccessPassword() As String
            Get
                Return ResourceManager.GetString("Import:AccessPassword", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_AccessPasswordOptional() As String
            Get
                Return ResourceManager.GetString("Import:AccessPasswordOptional", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_AccessTable() As String
            Get
                Return ResourceManager.GetString("Import:AccessTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_AccessText() As String
            Get
                Return ResourceManager.GetString("Import:AccessText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_Column() As String
            Get
                Return ResourceManager.GetString("Import:Column", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_ColumnNames() As String
            Get
                Return ResourceManager.GetString("Import:ColumnNames", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_CompositeColumn() As String
            Get
                Return ResourceManager.GetString("Import:CompositeColumn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_CSVText() As String
            Get
                Return ResourceManager.GetString("Import:CSVText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_DuplicateColumn() As String
            Get
                Return ResourceManager.GetString("Import:DuplicateColumn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_ErrorMessage() As String
            Get
                Return ResourceManager.GetString("Import:ErrorMessage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_ExcelSheet() As String
            Get
                Return ResourceManager.GetString("Import:ExcelSheet", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_ExcelText() As String
            Get
                Return ResourceManager.GetString("Import:ExcelText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_FailedToSaveFile() As String
            Get
                Return ResourceManager.GetString("Import:FailedToSaveFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_FileError() As String
            Get
                Return ResourceManager.GetString("Import:FileError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_FileInfoText() As String
            Get
                Return ResourceManager.GetString("Import:FileInfoText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_FileTypeMsg() As String
            Get
                Return ResourceManager.GetString("Import:FileTypeMsg", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_Finish() As String
            Get
                Return ResourceManager.GetString("Import:Finish", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_FirstRowText() As String
            Get
                Return ResourceManager.GetString("Import:FirstRowText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_FirstSkippedRecords() As String
            Get
                Return ResourceManager.GetString("Import:FirstSkippedRecords", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_Import() As String
            Get
                Return ResourceManager.GetString("Import:Import", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_InfoText() As String
            Get
                Return ResourceManager.GetString("Import:InfoText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_LineNumber() As String
            Get
                Return ResourceManager.GetString("Import:LineNumber", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_Next() As String
            Get
                Return ResourceManager.GetString("Import:Next", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_NextMsg() As String
            Get
                Return ResourceManager.GetString("Import:NextMsg", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_Previous() As String
            Get
                Return ResourceManager.GetString("Import:Previous", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_PreviousMsg() As String
            Get
                Return ResourceManager.GetString("Import:PreviousMsg", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_PrimaryKey() As String
            Get
                Return ResourceManager.GetString("Import:PrimaryKey", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_ReadOnly() As String
            Get
                Return ResourceManager.GetString("Import:ReadOnly", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_ResolveForeignKeys() As String
            Get
                Return ResourceManager.GetString("Import:ResolveForeignKeys", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_SelectFile() As String
            Get
                Return ResourceManager.GetString("Import:SelectFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_Skipped() As String
            Get
                Return ResourceManager.GetString("Import:Skipped", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_SkippedRecords() As String
            Get
                Return ResourceManager.GetString("Import:SkippedRecords", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_Step1() As String
            Get
                Return ResourceManager.GetString("Import:Step1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_Step2() As String
            Get
                Return ResourceManager.GetString("Import:Step2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_Success() As String
            Get
                Return ResourceManager.GetString("Import:Success", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_Table() As String
            Get
                Return ResourceManager.GetString("Import:Table", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_TABText() As String
            Get
                Return ResourceManager.GetString("Import:TABText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_Title() As String
            Get
                Return ResourceManager.GetString("Import:Title", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Import_ValidFileMsg() As String
            Get
                Return ResourceManager.GetString("Import:ValidFileMsg", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Language() As String
            Get
                Return ResourceManager.GetString("Language", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LLS_Text() As String
            Get
                Return ResourceManager.GetString("LLS:Text", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Menu_Add() As String
            Get
                Return ResourceManager.GetString("Menu:Add", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Menu_By() As String
            Get
                Return ResourceManager.GetString("Menu:By", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Menu_Edit() As String
            Get
                Return ResourceManager.GetString("Menu:Edit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Menu_EditSearch() As String
            Get
                Return ResourceManager.GetString("Menu:EditSearch", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Menu_EditSelected() As String
            Get
                Return ResourceManager.GetString("Menu:EditSelected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Menu_GroupBy() As String
            Get
                Return ResourceManager.GetString("Menu:GroupBy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Menu_More() As String
            Get
                Return ResourceManager.GetString("Menu:More", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Menu_Show() As String
            Get
                Return ResourceManager.GetString("Menu:Show", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Menu_ShowSearch() As String
            Get
                Return ResourceManager.GetString("Menu:ShowSearch", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Menu_ShowSelected() As String
            Get
                Return ResourceManager.GetString("Menu:ShowSelected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Menu_TableInsideTable() As String
            Get
                Return ResourceManager.GetString("Menu:TableInsideTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Menu_WebReport() As String
            Get
                Return ResourceManager.GetString("Menu:WebReport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg_ErrorProcessing() As String
            Get
                Return ResourceManager.GetString("Msg:ErrorProcessing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg_NoEmail() As String
            Get
                Return ResourceManager.GetString("Msg:NoEmail", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg_NoLoginTable() As String
            Get
                Return ResourceManager.GetString("Msg:NoLoginTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg_PwdEmailed() As String
            Get
                Return ResourceManager.GetString("Msg:PwdEmailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg_SendToFailed() As String
            Get
                Return ResourceManager.GetString("Msg:SendToFailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Title_Add() As String
            Get
                Return ResourceManager.GetString("Title:Add", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Title_Edit() As String
            Get
                Return ResourceManager.GetString("Title:Edit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Title_ForgotUser() As String
            Get
                Return ResourceManager.GetString("Title:ForgotUser", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Title_Search() As String
            Get
                Return ResourceManager.GetString("Title:Search", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Title_SearchAndEdit() As String
            Get
                Return ResourceManager.GetString("Title:SearchAndEdit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Title_Select() As String
            Get
                Return ResourceManager.GetString("Title:Select", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Title_SelectAndEdit() As String
            Get
                Return ResourceManager.GetString("Title:SelectAndEdit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Title_Show() As String
            Get
                Return ResourceManager.GetString("Title:Show", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Title_SignIn() As String
            Get
                Return ResourceManager.GetString("Title:SignIn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Title_SignOut() As String
            Get
                Return ResourceManager.GetString("Title:SignOut", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Title_WebReport() As String
            Get
                Return ResourceManager.GetString("Title:WebReport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Translator_Company() As String
            Get
                Return ResourceManager.GetString("Translator:Company", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Translator_IronSpeedVersion() As String
            Get
                Return ResourceManager.GetString("Translator:IronSpeedVersion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Translator_Name() As String
            Get
                Return ResourceManager.GetString("Translator:Name", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Translator_OriginalIronSpeedVersion() As String
            Get
                Return ResourceManager.GetString("Translator:OriginalIronSpeedVersion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_AddDialogTitle() As String
            Get
                Return ResourceManager.GetString("Txt:AddDialogTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_All() As String
            Get
                Return ResourceManager.GetString("Txt:All", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_Ascending() As String
            Get
                Return ResourceManager.GetString("Txt:Ascending", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_AutoLogin() As String
            Get
                Return ResourceManager.GetString("Txt:AutoLogin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_CloseWindowMessage() As String
            Get
                Return ResourceManager.GetString("Txt:CloseWindowMessage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_Contains() As String
            Get
                Return ResourceManager.GetString("Txt:Contains", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_CopyRecord() As String
            Get
                Return ResourceManager.GetString("Txt:CopyRecord", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_DeleteRecord() As String
            Get
                Return ResourceManager.GetString("Txt:DeleteRecord", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_Descending() As String
            Get
                Return ResourceManager.GetString("Txt:Descending", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_EditDialogTitle() As String
            Get
                Return ResourceManager.GetString("Txt:EditDialogTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_EditRecord() As String
            Get
                Return ResourceManager.GetString("Txt:EditRecord", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_EnterCaptcha() As String
            Get
                Return ResourceManager.GetString("Txt:EnterCaptcha", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_EnterEmail() As String
            Get
                Return ResourceManager.GetString("Txt:EnterEmail", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_ExpandCollapse() As String
            Get
                Return ResourceManager.GetString("Txt:ExpandCollapse", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_ExpandCollapseRow() As String
            Get
                Return ResourceManager.GetString("Txt:ExpandCollapseRow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_FillinCaptcha() As String
            Get
                Return ResourceManager.GetString("Txt:FillinCaptcha", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_ForbiddenLine1() As String
            Get
                Return ResourceManager.GetString("Txt:ForbiddenLine1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_ForbiddenLine2() As String
            Get
                Return ResourceManager.GetString("Txt:ForbiddenLine2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_ForgetSignInButton() As String
            Get
                Return ResourceManager.GetString("Txt:ForgetSignInButton", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_ForgotPassword() As String
            Get
                Return ResourceManager.GetString("Txt:ForgotPassword", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_GetSignin() As String
            Get
                Return ResourceManager.GetString("Txt:GetSignin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_GrandTotal() As String
            Get
                Return ResourceManager.GetString("Txt:GrandTotal", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_Hello() As String
            Get
                Return ResourceManager.GetString("Txt:Hello", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_HereisSignin() As String
            Get
                Return ResourceManager.GetString("Txt:HereisSignin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_ImportSelectColumns() As String
            Get
                Return ResourceManager.GetString("Txt:ImportSelectColumns", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_Items() As String
            Get
                Return ResourceManager.GetString("Txt:Items", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_LoginMsg() As String
            Get
                Return ResourceManager.GetString("Txt:LoginMsg", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_LoginMsgSessionInvalid() As String
            Get
                Return ResourceManager.GetString("Txt:LoginMsgSessionInvalid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_NoSigninInfo() As String
            Get
                Return ResourceManager.GetString("Txt:NoSigninInfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_Of() As String
            Get
                Return ResourceManager.GetString("Txt:Of", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_OpenFile() As String
            Get
                Return ResourceManager.GetString("Txt:OpenFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_Other() As String
            Get
                Return ResourceManager.GetString("Txt:Other", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_Page() As String
            Get
                Return ResourceManager.GetString("Txt:Page", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_PageHeader() As String
            Get
                Return ResourceManager.GetString("Txt:PageHeader", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_PageSize() As String
            Get
                Return ResourceManager.GetString("Txt:PageSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_PageTotal() As String
            Get
                Return ResourceManager.GetString("Txt:PageTotal", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_Password() As String
            Get
                Return ResourceManager.GetString("Txt:Password", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_PasswordCol() As String
            Get
                Return ResourceManager.GetString("Txt:PasswordCol", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_PleaseSelect() As String
            Get
                Return ResourceManager.GetString("Txt:PleaseSelect", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_PrintPage() As String
            Get
                Return ResourceManager.GetString("Txt:PrintPage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_RemainderLabel() As String
            Get
                Return ResourceManager.GetString("Txt:RemainderLabel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_RememberPassword() As String
            Get
                Return ResourceManager.GetString("Txt:RememberPassword", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_RememberUN() As String
            Get
                Return ResourceManager.GetString("Txt:RememberUN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_SaveRecord() As String
            Get
                Return ResourceManager.GetString("Txt:SaveRecord", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_SearchFor() As String
            Get
                Return ResourceManager.GetString("Txt:SearchFor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_SearchForEllipsis() As String
            Get
                Return ResourceManager.GetString("Txt:SearchForEllipsis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_SetLanguage() As String
            Get
                Return ResourceManager.GetString("Txt:SetLanguage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_ShowAll() As String
            Get
                Return ResourceManager.GetString("Txt:ShowAll", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_ShowDirections() As String
            Get
                Return ResourceManager.GetString("Txt:ShowDirections", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_ShowErrorLine1() As String
            Get
                Return ResourceManager.GetString("Txt:ShowErrorLine1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_ShowIncluded() As String
            Get
                Return ResourceManager.GetString("Txt:ShowIncluded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_ShowMap() As String
            Get
                Return ResourceManager.GetString("Txt:ShowMap", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_SignIn() As String
            Get
                Return ResourceManager.GetString("Txt:SignIn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_SignOut() As String
            Get
                Return ResourceManager.GetString("Txt:SignOut", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_SkipNavigation() As String
            Get
                Return ResourceManager.GetString("Txt:SkipNavigation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_SortBy() As String
            Get
                Return ResourceManager.GetString("Txt:SortBy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_StartsWith() As String
            Get
                Return ResourceManager.GetString("Txt:StartsWith", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_SuccessfullySignOut() As String
            Get
                Return ResourceManager.GetString("Txt:SuccessfullySignOut", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_To() As String
            Get
                Return ResourceManager.GetString("Txt:To", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_TotalItems() As String
            Get
                Return ResourceManager.GetString("Txt:TotalItems", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_UpdatePanels() As String
            Get
                Return ResourceManager.GetString("Txt:UpdatePanels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_UserEmailed() As String
            Get
                Return ResourceManager.GetString("Txt:UserEmailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_UserName() As String
            Get
                Return ResourceManager.GetString("Txt:UserName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_UsernameCol() As String
            Get
                Return ResourceManager.GetString("Txt:UsernameCol", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_UserNotSignedIn() As String
            Get
                Return ResourceManager.GetString("Txt:UserNotSignedIn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_ViewDialogTitle() As String
            Get
                Return ResourceManager.GetString("Txt:ViewDialogTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_ViewRecord() As String
            Get
                Return ResourceManager.GetString("Txt:ViewRecord", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Txt_YourMessageGoesHere() As String
            Get
                Return ResourceManager.GetString("Txt:YourMessageGoesHere", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ValidationSummaryHeaderText() As String
            Get
                Return ResourceManager.GetString("ValidationSummaryHeaderText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Val_Separator() As String
            Get
                Return ResourceManager.GetString("Val:Separator", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Val_ValueIsRequired() As String
            Get
                Return ResourceManager.GetString("Val:ValueIsRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Val_ValueTooLong() As String
            Get
                Return ResourceManager.GetString("Val:ValueTooLong", resourceCulture)
            End Get
        End Property

    End Class
End Namespace
