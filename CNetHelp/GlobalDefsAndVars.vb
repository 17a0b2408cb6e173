' Holds the add-in's shared constants and enums: names of XML commands and their parameters, file
' extensions, template and folder names, menu captions and icon IDs, and tree-view operation
' codes. It also holds a few read-only properties and functions that find the add-in on disk.
' App_Path gives the folder of the executing assembly. GetRedirectedValue reads the first line of
' a link file in that folder's Redirect subfolder. TemplateFilesFolder uses that redirected path
' when it is present and otherwise falls back to a Templates subfolder under App_Path. App_Path
' and APP_VERSION ask the assembly again on every call, so no result is cached.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.IO

''' <summary>
''' Module members are shared and can be used anywhere in the assembly without the module name.
''' Friend keeps them out of reach of other assemblies.
''' </summary>
Friend Module GlobalDefsAndVars


#Region " Global Constants-Enums Declarations "

    ''' <summary>
    ''' This name is a plain string, so whatever uses it must spell it exactly the same way.
    ''' </summary>
    Public Const HELP_PROVIDER_COMPONENT_NAME As String = "CNetHelpProvider"


#Region " Public Constants "

#Region " GDI-related Constants "
    ' Pinvokes
    Public Const vbSrcCopy As Long = &HCC0020
    Public Const vbFromUnicode As Long = &H80
#End Region

    ' General Constants
    Private Const mcstrModuleName As String = "basAddInGlobalConstants"

    ' Wizard
    Public Const WIZARD_FORM_PREVIEW_ZOOM_FACTOR As String = "0.8"
    Public Const WIZARD_FORM_INTRO_HTML_FILE_NAME As String = "WizardIntroduction.htm"

    ' MSXML Constants 
    Public Const MSXML2_DOM_DOCUMENT As String = "MSXML2.DOMDocument"

    ''' <summary>
    ''' These two constants form a success/failure pair of return codes, with zero meaning success.
    ''' </summary>
    Public Const RET_OK As Integer = 0
    Public Const RET_FAIL As Integer = -2147222007


    ''' <summary>
    ''' These project type names are display-style labels. The project kinds further down are braced
    ''' GUID strings, and the two sets are separate.
    ''' </summary>
    Public Const PROJECT_TYPE_VB6 As String = "VB6"
    Public Const PROJECT_TYPE_MS_ACCESS As String = "MS ACCESS"
    Public Const PROJECT_TYPE_VS_NET As String = "VS.NET"
    Public Const PROJECT_TYPE_VB_NET As String = "VB.NET"
    Public Const PROJECT_TYPE_CS As String = "C#"
    Public Const PROJECT_TYPE_JS As String = "J#"
    Public Const PROJECT_TYPE_CPP As String = "C++"
    Public Const PROJECT_TYPE_ASP_NET As String = "ASP.NET"


    ''' <summary>
    ''' These are braced upper-case GUID strings. They compare without regard to case only in files
    ''' that use Option Compare Text; a caller using binary comparison must match the case exactly.
    ''' </summary>
    Public Const PROJECT_KIND_VB_NET As String = "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}"
    Public Const PROJECT_KIND_CS As String = "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}"
    Public Const PROJECT_KIND_JS As String = "{E6FDF86B-F3D1-11D4-8576-0002A516ECE8}"
    Public Const PROJECT_KIND_CPP As String = "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}"
    Public Const PROJECT_KIND_ASP_NET As String = "{E24C65DC-7377-472B-9ABA-BC803B73C61A}"

    Public Const PROJECT_ITEM_IS_FILE As String = "{6BB5F8EE-4483-11D3-8BCF-00C04F8EC28C}"

    ' Access-Related Constants
    Public Const acForm = 2
    Public Const acReport = 3

    ' XML Constants
    Public Const XML_FILE_HEADER As String = "<?xml version=""1.0"" encoding=""utf-8"" ?>"

    ' VBIDE-Related Constants
    Public Const VBIDE_vbext_VBADisplayModel_vbext_dm_MDI = 1
    ''' <summary>
    ''' The window type values are listed out of numeric order, but together they cover 0 through 15
    ''' with no gaps and no repeats.
    ''' </summary>
    Public Const VBIDE_vbext_WindowState_vbext_ws_Maximize = 2
    Public Const VBIDE_vbext_WindowType_vbext_wt_Find = 8
    Public Const VBIDE_vbext_WindowType_vbext_wt_FindReplace = 9
    Public Const VBIDE_vbext_WindowType_vbext_wt_Toolbox = 10
    Public Const VBIDE_vbext_WindowType_vbext_wt_LinkedWindowFrame = 11
    Public Const VBIDE_vbext_WindowType_vbext_wt_MainWindow = 12
    Public Const VBIDE_vbext_WindowType_vbext_wt_CodeWindow = 0
    Public Const VBIDE_vbext_WindowType_vbext_wt_Designer = 1
    Public Const VBIDE_vbext_WindowType_vbext_wt_Browser = 2
    Public Const VBIDE_vbext_WindowType_vbext_wt_Watch = 3
    Public Const VBIDE_vbext_WindowType_vbext_wt_Locals = 4
    Public Const VBIDE_vbext_WindowType_vbext_wt_Immediate = 5
    Public Const VBIDE_vbext_WindowType_vbext_wt_ProjectWindow = 6
    Public Const VBIDE_vbext_WindowType_vbext_wt_PropertyWindow = 7
    Public Const VBIDE_vbext_WindowType_vbext_wt_Preview = 13
    Public Const VBIDE_vbext_WindowType_vbext_wt_ColorPalette = 14
    Public Const VBIDE_vbext_WindowType_vbext_wt_ToolWindow = 15

    ' Add-In Constants
    Public Const ADD_IN_TITLE = "Help Generator Add-In for Visual Studio 2005"
    Public Const ADD_IN_SUPPORT_URL = "support@addin.example"

    ' GUI objects constants
    Public Const GUI_OBJECT_SUBTYPE_USERCONTROL = "UserControl"
    ''' <summary>
    ''' These two subtype names are compared as strings and differ only in their second word.
    ''' </summary>
    Public Const GUI_OBJECT_SUBTYPE_USERDOCUMENT = "UserDocument"
    ' Used when we need to create a temp ASP.NET project file to target and parse
    Public Const HELPGEN_TEMP_ASP_NET_8_PROJECT_FILE_NAME As String = "~HelpGeneratorTempSourceProjectFile4ASPNET8"
    ''' <summary>
    ''' The temporary project file name starts with "~", the same marker used by
    ''' HTML_FILES_LIST_TEMP_FILE_NAME, and takes this extension.
    ''' </summary>
    Public Const HELPGEN_TEMP_ASP_NET_8_PROJECT_FILE_EXT As String = ".xml"

    ' Add-In Component Types Constants
    Public Const COMPONENT_TYPE_NAME_WPF_DESIGNER As String = "Designer"

    ' XML FORM Tags
    Public Const XML_FORM_ROOT_NODE_TAG As String = "MyXaml"

    ' Add-In Commands
    Public Const XmlCmd_ProcessComponent = "ProcessComponent"
    ''' <summary>
    ''' Each command name below is a plain string, so both the code that sends a command and the
    ''' code that receives it must use the same literal.
    ''' </summary>
    Public Const XmlCmd_ComponentExists = "ComponentExistsTest"
    Public Const XmlCmd_SetComponentHelpContextId = "SetComponentHelpContextId"
    Public Const XmlCmd_GetWinFormNameByHWND = "GetWinFormNameByHWND"
    Public Const XmlCmd_TakeScreenshot = "TakeScreenshot"
    ''' <summary>
    ''' PicFullPath and HTMLFullPath are parameter names, not commands, even though they sit in the
    ''' command list.
    ''' </summary>
    Public Const XmlCmdParam_PicFullPath = "PicFullPath"

    Public Const XmlCmdParam_HTMLFullPath = "HTMLFullPath"

    Public Const XmlCmd_CurrentSourceProjectIsMDEorADE As String = "CurrentSourceProjectIsMDEorADE"

    Public Const XmlCmd_IDEDisplayModelIsMDI As String = "IDEDisplayModelIsMDI"

    Public Const XmlCmd_GetSourceProjectsList As String = "GetSourceProjectsList"
    Public Const XmlCmd_GetSourceFormsList As String = "GetSourceFormsList"
    Public Const XmlCmd_GetSourceReportsList As String = "GetSourceReportsList"
    Public Const XmlCmd_SetCurrentSourceProject As String = "SetCurrentSourceProject"
    Public Const XmlCmd_AreThereAnySourceProjectsOpened As String = "AreThereAnySourceProjectsOpened"
    Public Const XmlCmd_CurrentSourceProjectIsDirty As String = "CurrentSourceProjectIsDirty"
    Public Const XmlCmd_CurrentSourceProjectFullPath As String = "CurrentSourceProjectFullPath"
    Public Const XmlCmd_CurrentSourceProjectTypeName As String = "CurrentSourceProjectTypeName"
    Public Const XmlCmd_CurrentSourceProjectName As String = "CurrentSourceProjectName"
    Public Const XmlCmd_CurrentSourceProjectLocation As String = "CurrentSourceProjectLocation"
    Public Const XmlCmd_SetHelpFileForCurrentSourceProject As String = "SetHelpFileForCurrentSourceProject"
    Public Const XmlCmd_ParseSourceProject As String = "ParseSourceProject"
    Public Const XmlCmd_HostAppMainWindowHWnd As String = "HostAppMainWindowHWnd"
    Public Const XmlCmd_HideIDEWindows As String = "HideIDEWindows"
    Public Const XmlCmd_ResetIDEWindows As String = "ResetIDEWindows"

    Public Const XmlCmd_SaveMakeRun As String = "SaveMakeRun"
    Public Const XmlCmd_SetComponentHelp As String = "SetComponentHelp"

    Public Const XmlCmd_ProgressMeterInit As String = "ProgressMeterInit"
    Public Const XmlCmd_ProgressMeterToggle As String = "ProgressMeterToggle"
    Public Const XmlCmd_ProgressMeterUpdate As String = "ProgressMeterUpdate"
    Public Const XmlCmd_ProgressMeterRemove As String = "ProgressMeterRemove"

    Public Const XmlCmd_HourglassOn As String = "HourglassOn"
    Public Const XmlCmd_HourglassOff As String = "HourglassOff"
    Public Const XmlCmd_HourglassOffFinal As String = "HourglassOffFinal"

    Public Const XmlCmd_Doevents As String = "Doevents"

    Public Const XmlCmd_CurrentObjectName As String = "CurrentObjectName"
    Public Const XmlCmd_CurrentObjectType As String = "CurrentObjectType"
    Public Const XmlCmd_SaveAsText As String = "SaveAsText"
    Public Const XmlCmd_CloseComponent As String = "CloseComponent"
    Public Const XmlCmd_ActivateComponent As String = "ActivateComponent"

    ''' <summary>
    ''' These two values differ from their constant names. The literal value is what gets sent and
    ''' matched, so keep it unchanged unless every place that uses it changes too.
    ''' </summary>
    Public Const XmlCmd_CorrectInsideWidthAndHeight As String = "CorrectInsideWidthAndHeigh"
    Public Const XmlCmd_ResetInsideWidthAndHeight As String = "ResetInsideWidthAndHeigh"
    Public Const XmlCmd_GetSourceTablesList As String = "GetSourceTablesList"
    Public Const XmlCmd_GetComponentDescription As String = "GetComponentDescription"
    Public Const XmlCmdParam_UseProjectGroupAsSourceFlag As String = "UseProjectGroupAsSourceFlag"
    Public Const XmlCmd_SetUseProjectGroupAsSourceFlag As String = "SetUseProjectGroupAsSourceFlag"
    Public Const XmlCmd_CurrentSourceProjectIsNewUnsaved As String = "CurrentSourceProjectIsNewUnsaved"
    Public Const XmlCmd_CurrentSourceProjectCodeIsDisabled As String = "CurrentSourceProjectCodeIsDisabled"
    ''' <summary>
    ''' XmlCmd_FormNamePrefix and XmlCmdParam_FormNamePrefix hold the same string "FormNamePrefix",
    ''' and the report pair does the same. One name therefore works both as a command and as a
    ''' parameter.
    ''' </summary>
    Public Const XmlCmd_FormNamePrefix As String = "FormNamePrefix"
    Public Const XmlCmd_ReportNamePrefix As String = "ReportNamePrefix"
    Public Const XmlCmd_ActivateControl As String = "ActivateControl"

    ' Add-In Commands Return Codes
    Public Const RetValue_XmlCmd_ParamName As String = "RetValue"

    ' Add-In Commands Params
    Public Const XmlCmdParam_HelpContextId = "HelpContextId"
    Public Const XmlCmdParam_ProjectName = "ProjectName"
    Public Const XmlCmdParam_HWND = "HWND"

    Public Const XmlCmdParam_HelpFileFullPath = "HelpFileFullPath"

    Public Const XmlCmdParam_SaveAppChanges = "SaveAppChanges"

    Public Const XmlCmdParam_MakeApp = "MakeApp"

    Public Const XmlCmdParam_RunApp = "RunApp"
    Public Const XmlCmdParam_CompXml = "CompXml"
    Public Const XmlCmdParam_CompName = "CompName"
    Public Const XmlCmdParam_CompType = "CompType"
    Public Const XmlCmdParam_Message = "Message"
    Public Const XmlCmdParam_MaxVal As String = "MaxVal"
    Public Const XmlCmdParam_OnFlag As String = "OnFlag"
    Public Const XmlCmdParam_ObjName As String = "ObjName"
    Public Const XmlCmdParam_SaveComponentFlag As String = "SaveComponentFlag"
    Public Const XmlCmdParam_ObjType = "ObjType"
    Public Const XmlCmdParam_FullPath = "FullPath"
    Public Const XmlCmdParam_CurrentValue = "CurrentValue"
    Public Const XmlCmdParam_RuntimeFlag = "RuntimeFlag"
    Public Const XmlCmdParam_SetFocusFlag = "SetFocusFlag"
    Public Const XmlCmdParam_ControlFullPath = "ControlFullPath"

    ' Add-In Special Params
    Public Const XmlCmdParam_FormNamePrefix As String = "FormNamePrefix"
    ''' <summary>
    ''' These special parameter names repeat the values of XmlCmd_FormNamePrefix and
    ''' XmlCmd_ReportNamePrefix above.
    ''' </summary>
    Public Const XmlCmdParam_ReportNamePrefix As String = "ReportNamePrefix"

    ' Projects
    Public Const BORDER_WIDTH_MULTIPLIER As Integer = 4

    ' Add-In Component Types Constants
    Public Const COMPONENT_TYPE_NAME_FORM As String = "Form"
    Public Const COMPONENT_TYPE_NAME_REPORT As String = "Report"

    Public Const OBJECT_TYPE_NAME_PREFIX_FORM As String = "Form_"
    ''' <summary>
    ''' The length must equal Len(OBJECT_TYPE_NAME_PREFIX_FORM): "Form_" has 5 characters, and
    ''' "Report_" has 7. If a prefix is edited without its length, any code that cuts text by this
    ''' count will cut in the wrong place.
    ''' </summary>
    Public Const OBJECT_TYPE_NAME_PREFIX_FORM_LENGTH As Integer = 5
    Public Const OBJECT_TYPE_NAME_PREFIX_REPORT As String = "Report_"
    Public Const OBJECT_TYPE_NAME_PREFIX_REPORT_LENGTH As Integer = 7

    ' XML Control Tag Types
    Public Const XML_CONTROL_TYPE_LABEL As String = "Label"
    Public Const XML_CONTROL_TYPE_COMMAND_BUTTON As String = "CommandButton"
    Public Const XML_CONTROL_TYPE_CHECK_BOX As String = "CheckBox"
    Public Const XML_CONTROL_TYPE_TAB_PAGE As String = "Page"
    Public Const XML_CONTROL_TYPE_TAB_CONTROL As String = "TabControl"
    Public Const XML_CONTROL_TYPE_TAB_CONTROL_SSTAB As String = "SSTab"
    Public Const XML_CONTROL_TYPE_TABSTRIP As String = "TabStrip"
    Public Const XML_CONTROL_TYPE_FRAME As String = "Frame"
    Public Const XML_CONTROL_TYPE_SHAPE As String = "Shape"
    Public Const XML_CONTROL_TYPE_GROUP_BOX As String = "GroupBox"
    Public Const XML_CONTROL_TYPE_PICTURE_BOX As String = "PictureBox"
    Public Const XML_CONTROL_TYPE_OPTION_GROUP As String = "OptionGroup"
    Public Const XML_CONTROL_TYPE_SUBFORM As String = "Subform"
    Public Const XML_CONTROL_TYPE_SUBREPORT As String = "Subreport"
    Public Const XML_CONTROL_TYPE_PANEL As String = "Panel"
    Public Const XML_CONTROL_TYPE_MAINMENU As String = "MainMenu"
    Public Const XML_CONTROL_TYPE_MENU_STRIP As String = "MenuStrip"
    Public Const XML_CONTROL_TYPE_DATA_GRID_VIEW As String = "DataGridView"
    Public Const XML_CONTROL_TYPE_FORM_VIEW As String = "FormView"

    ' Access Property-related Constants
    Public Const strprpCaption = "Caption"
    Public Const strprpName = "Name"
    ''' <summary>
    ''' These three prefixes each end in an underscore, the same as FORM_KEY_PREFIX and
    ''' REPORT_KEY_PREFIX.
    ''' </summary>
    Public Const strprpDIALOG_ As String = "dlg_"
    Public Const strprpFORM_ As String = "frm_"
    Public Const strprpREPORT_ As String = "rpt_"

    ' Add-In Output file type constants
    Public Const strextHGP As String = ".hgp"
    Public Const strextCHM As String = ".chm"
    Public Const strextHHC As String = ".hhc"
    Public Const strextHHK As String = ".hhk"
    Public Const strextHHP As String = ".hhp"
    Public Const strextBMP As String = ".bmp"
    Public Const strextJPG As String = ".jpg"
    Public Const strextDOC As String = ".doc"
    Public Const strextXML As String = ".xml"

    ' Add-In File type constants
    Public Const STR_PICTURE_TYPE_BMP As String = "bmp"
    ''' <summary>
    ''' Unlike the strext constants, these picture type names have no leading dot.
    ''' </summary>
    Public Const STR_PICTURE_TYPE_JPG As String = "jpg"

    Public Const strextHTM As String = ".htm"
    ''' <summary>
    ''' This becomes ".htm#": the HTM extension followed by a hash, ready for an anchor name to be
    ''' added after it.
    ''' </summary>
    Public Const strextHTMs As String = strextHTM & "#"
    Public Const strHHCEXE As String = "hhc.exe"

    ' Add-In Templates Constants
    Public Const strOfficeCSS As String = "Office10.css"
    Public Const strDefaultHTM As String = "Default.htm"
    Public Const strFormTemplateHTM As String = "Form.htm"
    Public Const strReportTemplateHTM As String = "Report.htm"
    Public Const strContentsTemplateHTM = "Contents.htm"

    ''' <summary>
    ''' This evaluates to "TOC.htm". It is a suffix, so a base name goes in front of it.
    ''' </summary>
    Public Const strTOCFileNameSuffix As String = "TOC" & strextHTM

    ' Add-In Directory constants
    Public Const cDirImages As String = "images"
    Public Const cDirBackup As String = "Backup"
    Public Const cDirScreenshots As String = "Screenshots"
    Public Const cReplaceImage As String = "<****>"
    Public Const cDefine As String = "#define IDH_"
    ''' <summary>
    ''' The trailing backslash lets a file or folder name be appended directly after the
    ''' placeholder.
    ''' </summary>
    Public Const cDir As String = "{Project Location}\"

    ' Treeview ICON INDEXES constants
    Public Const ICON_IDX_CLOSED_BOOK As Integer = 0
    Public Const ICON_IDX_SKIPPED As Integer = 1
    Public Const ICON_IDX_OPENED_BOOK As Integer = 2
    Public Const ICON_IDX_DOCUMENT As Integer = 3
    Public Const ICON_IDX_DOCUMENT1 As Integer = 4
    Public Const ICON_IDX_FORM As Integer = 5
    Public Const ICON_IDX_REPORT As Integer = 6

    ' XML tags
    Public Const pcstrXMLTagProject = "Project"
    Public Const pcstrXMLTagDialogs = "Dialogs"
    Public Const pcstrXMLTagForms = "Forms"
    Public Const pcstrXMLTagReports = "Reports"
    Public Const pcstrAllDialogs = "All Dialogs"
    Public Const pcstrAllForms = "All Forms"
    Public Const pcstrAllReports = "All Reports"

    ''' <summary>
    ''' Each attribute fragment has a space before and after it, so it can be joined between other
    ''' attributes. For example, "&lt;item" &amp; pcstrIconForm &amp; "&gt;" gives &lt;item
    ''' icon="form" &gt;.
    ''' </summary>
    Public Const pcstrHiddenTrue = " hidden=""true"" "
    Public Const pcstrIconForm = " icon=""form"" "
    Public Const pcstrIconReport = " icon=""report"" "

    ''' <summary>
    ''' The HHC comment pieces are kept as separate strings: a head, two brackets and key names.
    ''' Code that writes the comment and code that reads it must join them the same way.
    ''' </summary>
    Public Const pcstrHHCCommentHead = "HelpGen:"
    Public Const pcstrHHCCommentLeftBracket = "{"
    Public Const pcstrHHCCommentRightBracket = "}"
    Public Const pcstrHHCCommentVersion = "Version"
    Public Const pcstrHHCCommentSourceApp = "SourceApp"
    Public Const pcstrHHCCommentSourceObjectType = "SourceObjectType"
    Public Const pcstrHHCCommentSkipped = "Skipped"
    Public Const pcstrHHCCommentIndexes = "Indexes"
    Public Const pcstrHHCCommentExtraValue = "ExtraValue"
    Public Const pcstrHHCCommentProcessCode = "ProcessCode"
    Public Const pcstrHHCCommentHidden = "Hidden"

    Public Const pcstrSourceObjectTypeDialog = "Dialog"
    Public Const pcstrSourceObjectTypeForm = "Form"
    Public Const pcstrSourceObjectTypeReport = "Report"
    Public Const pcstrSourceObjectTypeControl = "Control"

    ' Treeview Operations Constants
    Public Const TREEVIEW_OPERATION_UNDO_STACK_MAX_LENGTH = 16
    ''' <summary>
    ''' The operation codes are free text, and a few contain spaces, such as "Paste Special" and
    ''' "Edit Node Index". They have to be matched as whole strings.
    ''' </summary>
    Public Const TREEVIEW_OPERATION_CODE_UNDO As String = "Undo"
    Public Const TREEVIEW_OPERATION_CODE_MOVE_NODE As String = "MoveNode"
    Public Const TREEVIEW_OPERATION_CODE_CUT As String = "Cut"
    Public Const TREEVIEW_OPERATION_CODE_COPY As String = "Copy"
    Public Const TREEVIEW_OPERATION_CODE_PASTE As String = "Paste"
    Public Const TREEVIEW_OPERATION_CODE_PASTE_SPECIAL As String = "Paste Special"
    Public Const TREEVIEW_OPERATION_CODE_DELETE As String = "Delete"
    Public Const TREEVIEW_OPERATION_CODE_NEW As String = "New"
    Public Const TREEVIEW_OPERATION_CODE_EDIT As String = "Edit"
    Public Const TREEVIEW_OPERATION_CODE_UP As String = "Up"
    Public Const TREEVIEW_OPERATION_CODE_DOWN As String = "Down"
    Public Const TREEVIEW_OPERATION_CODE_LEFT As String = "Left"
    Public Const TREEVIEW_OPERATION_CODE_RIGHT As String = "Right"
    Public Const TREEVIEW_OPERATION_CODE_GET_HHC As String = "HHC"
    Public Const TREEVIEW_OPERATION_CODE_GET_XML As String = "XML"
    Public Const TREEVIEW_OPERATION_CODE_EDIT_NODE_INDEX As String = "Edit Node Index"

    ' Treeview Temporary File Names Constants
    Public Const HTML_FILES_LIST_TEMP_FILE_NAME As String = "~htmlFiles.txt"

    ' XML Spreadsheet Keys
    Public Const XML_KEY_PROJECT As String = "Project"
    Public Const XML_KEY_GETTING_STARTED As String = "GetStart"
    Public Const XML_KEY_INSTALLATION As String = "Install"
    Public Const XML_KEY_STARTING_PROGRAM As String = "StartProgram"
    Public Const XML_KEY_TUTORIAL As String = "Tutorial"
    Public Const XML_KEY_DIALOGS As String = "Dialogs"
    Public Const XML_KEY_REG_AND_SUPPORT As String = "RegSupport"
    Public Const XML_KEY_REGISTRATION As String = "Registration"
    Public Const XML_KEY_SUPPORT As String = "Support"
    Public Const XML_KEY_COPYRIGHT As String = "Copyright"
    ''' <summary>
    ''' FORM_KEY_PREFIX and REPORT_KEY_PREFIX match the object type name prefixes above, so the
    ''' lengths 5 and 7 apply to them as well.
    ''' </summary>
    Public Const FORM_KEY_PREFIX As String = "Form_"
    Public Const REPORT_KEY_PREFIX As String = "Report_"
    Public Const FORM_REPORT_PROCESS_CODE As Integer = 999

    ' Testing Constants
    Public Const TESTING_FOLDER As String = "f:\!code-vb\Testing\"
    Public Const TESTING_FILE_FULLPATH As String = "f:\!code-vb\Testing\testing.txt"
    Public Const TESTING_TARGET_FOLDER As String = "f:\!code-vb\Testing\HelpGen\CHM"

    ' Object types constants
    Public Const OBJECT_TYPE_FORM As Integer = 2
    Public Const OBJECT_TYPE_REPORT As Integer = 3

    ' Object different views constants
    ' Constants on how to view/open the form in MS ACCESS.
    Public Const OBJECT_VIEW_NORMAL As Integer = 0
    Public Const OBJECT_VIEW_DESIGN As Integer = 1

    ' Popup Screenshot dialog open modes
    Public Const SCREENSHOT_DIALOG_OPEN_MODE_OPTIONS As Integer = 0
    Public Const SCREENSHOT_DIALOG_OPEN_MODE_TAKE As Integer = 1

    ' Add-In Menu Constants
    Public Const ADD_IN_MAIN_MENU As String = "Help &Generator"
    Public Const ADD_IN_SUBMENU_NEW_PROJECT As String = "&New Help Project"
    Public Const ADD_IN_SUBMENU_OPEN_PROJECT As String = "&Open Help Project..."
    Public Const ADD_IN_SUBMENU_NEW_WIZARD As String = "&Wizard..."
    Public Const ADD_IN_SUBMENU_EDITOR As String = "&Editor..."
    ''' <summary>
    ''' By its caption this entry is "&amp;Generator...", while the "&amp;Wizard..." caption belongs
    ''' to ADD_IN_SUBMENU_NEW_WIZARD. Go by the values, not the constant names.
    ''' </summary>
    Public Const ADD_IN_SUBMENU_WIZARD As String = "&Generator..."
    Public Const ADD_IN_SUBMENU_SCREENSHOT As String = "Take &Screenshot"
    Public Const ADD_IN_SUBMENU_SCREENSHOT_OPTIONS As String = "Screenshot &Options..."
    Public Const ADD_IN_SUBMENU_RECOMPILE_HTML_HELP_PROJECT As String = "&Recompile Help Project"
    Public Const ADD_IN_SUBMENU_OPEN_HTML_HELP As String = "Open &Help"
    Public Const ADD_IN_SUBMENU_OPEN_HTML_HELP_PROJECT As String = "Open Help &Project"
    Public Const ADD_IN_SUBMENU_OPEN_HTML_HELP_PROJECT_INDEX As String = "Open Help &Index"
    Public Const ADD_IN_SUBMENU_OPEN_HTML_HELP_FOLDER As String = "&Explore Help Folder"
    Public Const ADD_IN_SUBMENU_MSWORDEXPORT As String = "Export to &Word"
    Public Const ADD_IN_SUBMENU_LICENSE As String = "&License..."
    Public Const ADD_IN_SUBMENU_HELP_TOPICS As String = "Help &Contents"
    Public Const ADD_IN_SUBMENU_ABOUT As String = "&About..."

    ' Add-In menu IDs for the icons attached
    Public Const MENU_ICON_ID_GENERATOR As Integer = 1010
    Public Const MENU_ICON_ID_SNAPSHOT As Integer = 1020
    Public Const MENU_ICON_ID_OPEN_HELP As Integer = 1030
    Public Const MENU_ICON_ID_OPEN_HELP_PROJECT As Integer = 1040
    Public Const MENU_ICON_ID_OPEN_HELP_PROJECT_INDEX As Integer = 1090
    Public Const MENU_ICON_ID_OPEN_HELP_FOLDER As Integer = 1050
    Public Const MENU_ICON_ID_RECOMPILE_HELP As Integer = 1060
    Public Const MENU_ICON_ID_MSWORDEXPORT As Integer = 1070
    Public Const MENU_ICON_HELP_TOPICS As Integer = 1080
    Public Const MENU_ICON_OPEN_PROJECT As Integer = 1100


    Public Const ADD_IN_TASK_GENERATE_HELP = 1

    ''' <summary>
    ''' Link files with these names are looked for in the Redirect subfolder under App_Path.
    ''' GetRedirectedValue reads them, and TemplateFilesFolder uses Templates.rdt.
    ''' </summary>
    Public Const REDIRECTED_SETTINGS_FOLDER_LINK_FILENAME As String = "Settings.rdt"
    Public Const REDIRECTED_TEMPLATES_FOLDER_LINK_FILENAME As String = "Templates.rdt"

#End Region

#Region " Public Enums "

    ''' <summary>
    ''' These values are not in declaration order, and 0 is vbUser. A variable of this type that is
    ''' never assigned therefore reads as vbUser.
    ''' </summary>
    Public Enum ScaleModeConstants
        ' Specifies the measurement unit for coordinates and sizes when drawing.
        vbCentimeters = 7          ' Centimeter (1 cm = 567 twips, approximately)
        vbCharacters = 4           ' Character (1 horizontal unit = 120 twips, 1 vertical unit = 240 twips)
        vbContainerPosition = 9   ' Container position
        vbContainerSize = 10       '   Container size
        vbHimetric = 8             ' 0.01 millimeter (1 mm = approximately 57 twips)
        vbInches = 5               ' Inch (1 inch = 1440 twips)
        vbMillimeters = 6          ' Millimeter (1 mm = approximately 57 twips)
        vbPixels = 3               ' Pixel (1280 x 1024 screen = 1 screen = 1024 vertical units)
        vbPoints = 2               ' Point (1 point = 20 twips, approximately)
        vbTwips = 1                ' Twip (567 twips = 1 centimeter)
        vbUser = 0                 ' Set property values using custom scale
    End Enum

    ' Access command bar control IDs
    ' References:
    '   CommandBarControl   Represents any control that resides on a CommandBar object.
    '   CommandBar9         Represents a command bar in the Microsoft Access application. It can be either a menu bar, a toolbar, or a shortcut menu. 
    '   CommandBars         Returns a collection of CommandBar objects.
    '   AcBuiltInControl    Specifies commands on a built-in Microsoft Access command bar.
    '   acCmdRuler          Toggles the ruler when in Design view.
    '   acCmdGrid           Toggles the grid when in Design view.
    '   acCmdForm           Switches to Form view.
    '   acCmdDesignView     Switches to Design view.
    '   acCmdForm           Switches to Form view.
    '   acCmdWindowList     Moves to the window specified, which will display as the active window.
    '   acCmdNewForm        Moves to the window specified, which will display as the active window.
    '   acCmdPrintPreview   Displays a preview of what printed pages will look like.
    '   acCmdAutoFormat     Opens the AutoFormat dialog box so that you can change the format of the selected object.
    '   acCmdNewObjectReport    Displays the New Object: AutoReport toolbar 
    '   acCmdToolbox        Toggles the Toolbox toolbar in Design view.
    '   acCmdFieldListWindow    Toggles the field list window in Design view.
    '   acCmdPageHeaderFooter   Toggles page headers and footers in Design view.
    '   acCmdFormHdrFtr     Toggles form headers and footers in Design view.
    '   acCmdReportHdrFtr   Toggles report headers and footers in Design view.
    '   acCmdPropertiesWindow   Displays the properties sheet for the selected object.

    Public Enum eAccCommandBarControls
        ''' <summary>
        ''' These are fixed numeric control IDs. They are not ordered, and all eight are different.
        ''' </summary>
        GRID = 966
        RULER = 967
        TOOLBOX = 548
        FIELD_LIST_WINDOW = 501
        PAGE_HEADER_FOOTER = 556
        FORM_HEADER_FOOTER = 557
        REPORT_HEADER_FOOTER = 574
        PROPERTIES_WINDOW = 222
    End Enum

    Public Enum eAddinApplication
        ''' <summary>
        ''' eNotInitialized is 0, the default value of an enum variable. A variable of this type
        ''' that was never set reads as eNotInitialized.
        ''' </summary>
        eNotInitialized = 0
        eVB = 1
        eWord = 2
        eExcel = 3
        eAccess = 4
        eVSNet = 5
    End Enum

    Public Enum eIdentifyControls
        eCaption = 0
        eName = 1
    End Enum

    Public Enum eSavePicture
        ''' <summary>
        ''' No member equals 0. A newly declared variable of this type holds 0 and so matches none
        ''' of eNotSaved, eSavedBitmap or eSavedJpeg.
        ''' </summary>
        eNotSaved = -1
        eSavedBitmap = 1
        eSavedJpeg = 2
    End Enum

#End Region

#End Region


#Region " Properties and Methods "

    ''' <summary>
    ''' Returns the folder of the assembly file that contains this code. It is computed again on
    ''' each read by passing FileInfo.Directory.FullName through rDirNameFix.
    ''' </summary>
    Public ReadOnly Property App_Path() As String
        Get
            ' Fix for Access 2007. App.Path is Change Now.
            Dim FileInfo As New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)

            ' rDirNameFix is applied here. GetRedirectedValue then applies it again to this result
            ' before adding "Redirect".
            App_Path = rDirNameFix(FileInfo.Directory.FullName)

        End Get
    End Property


    Public ReadOnly Property APP_TITLE() As String
        Get
            APP_TITLE = ADD_IN_TITLE
        End Get
    End Property

    Public ReadOnly Property APP_VERSION() As String
        Get
            Dim myFileVersion As String

            ' GetVersionInfo is called three times on the same path, once for each part. The parts
            ' are joined with "." by implicit conversion of the integers to strings.
            myFileVersion = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart & "." & _
                            System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart & "." & _
                            System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileBuildPart

            APP_VERSION = myFileVersion
        End Get
    End Property

    Public ReadOnly Property APP_TITLE_AND_VERSION() As String
        Get
            ' The result looks like "<ADD_IN_TITLE> v.2.1.45", with no space between "v." and the
            ' version.
            APP_TITLE_AND_VERSION = APP_TITLE & " v." & APP_VERSION
        End Get
    End Property

#Region " Folder Locations Related "
    ''' <summary>
    ''' Returns the folder that holds the template files. A redirected folder named in Templates.rdt
    ''' takes precedence; otherwise it is the "Templates\" folder under App_Path.
    ''' </summary>
    Public Function TemplateFilesFolder() As String
        Dim strResult As String
        Dim strRedirectedFolder As String

        ' An empty string comes back when the link file is missing, when its first line is empty
        ' or blank, or when reading fails. Any of these sends control to the fallback.
        strRedirectedFolder = GetRedirectedValue(REDIRECTED_TEMPLATES_FOLDER_LINK_FILENAME)

        ' Len returns an Integer, which is converted to Boolean here. Any nonzero length is True.
        If Len(strRedirectedFolder) Then
            ' The redirected folder is used as it is, passed only through rDirNameFix. No
            ' "Templates" subfolder is added to it.
            strResult = rDirNameFix(strRedirectedFolder)
        Else
            strResult = App_Path
            ' A backslash is added only when the path is not empty and does not already end in
            ' one. For example, "C:\AddIn" becomes "C:\AddIn\Templates\". An empty App_Path would
            ' leave just "Templates\".
            If Len(strResult) > 0 Then If Right$(strResult, 1) <> "\" Then strResult = strResult & "\"
            strResult = strResult & "Templates" & "\"
        End If

        TemplateFilesFolder = strResult

    End Function

#End Region

    ''' <summary>
    ''' Reads the single value stored in a link file under App_Path\Redirect\ and returns it. It
    ''' returns an empty string when the file is absent, when the file is empty, or when an error is
    ''' caught first.
    ''' </summary>
    Private Function GetRedirectedValue(ByVal vstrRedirectionFileName As String) As String

        Dim strResult As String = ""
        Dim strRedirectedValue As String = ""

        Try


            Dim intFile As Short
            Dim strRedirectedSettingsFolder As String
            Dim strRedirectedSettingsFolderLinkFileFullPath As String

            strResult = ""
            ' The link file path is App_Path passed through rDirNameFix, then "Redirect\", then
            ' the file name given by the caller.
            strRedirectedSettingsFolder = rDirNameFix(App_Path) & "Redirect" & "\"
            strRedirectedSettingsFolderLinkFileFullPath = strRedirectedSettingsFolder & vstrRedirectionFileName

            ' When the file does not exist, the function skips reading and returns the empty
            ' initial value.
            If FileExists(strRedirectedSettingsFolderLinkFileFullPath) Then

                ' FreeFile gives a file number that is not already open, so this read does not
                ' clash with other files opened through the VB file functions.
                intFile = FreeFile()
                FileOpen(intFile, strRedirectedSettingsFolderLinkFileFullPath, OpenMode.Input)

                ' Read the only line representing the full path (maybe network-shared) folder that keeps
                ' the Add-In settings files
                If Not EOF(intFile) Then
                    ' Only the first line is read. Any further lines in the link file are ignored.
                    strRedirectedValue = LineInput(intFile)
                    ' CR/LF pairs are removed and surrounding spaces are trimmed. A first line
                    ' made up only of spaces therefore becomes an empty string and counts as "no
                    ' redirection".
                    strRedirectedValue = Trim$(Replace(strRedirectedValue, vbCrLf, "", , , CompareMethod.Text))

                End If

                ' The file number is released here so it can be used again.
                FileClose(intFile)

            End If

        Catch SEHException As Exception

            ' Any exception is handed to the shared error handler along with this function's name
            ' and the module label. The function then returns whatever value it had read so far.
            Call thisErrorHandle.SEHErrorHandle(SEHException, "", "GetRedirectedValue", mcstrModuleName)

        End Try

        ' The result comes from strRedirectedValue. strResult is not used to build the return
        ' value.
        GetRedirectedValue = strRedirectedValue

    End Function

#End Region

End Module
