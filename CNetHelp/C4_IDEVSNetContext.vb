' Connects the help generator's host interfaces to either a live DTE automation object or a
' runtime screenshot context, and answers its queries and commands about projects, forms and IDE
' state. Connect picks the mode: a DTE is kept in mobjApp, and anything else is kept as the
' runtime context while mobjApp stays Nothing, which is all IsRunTime tests. Most requests arrive
' as XML in ProcessCallBack, which dispatches on the command name to the members below and writes
' results back into the same command as parameters before serializing it. At design time a
' component is found through CurrentProject and CurrentProjectItemByName, wrapped in clsWinForm
' and handed to a C4_IDEVSNetFormProcessor; at runtime the form is resolved from a window handle
' instead. Hourglass nesting, progress-meter state and the list of hidden IDE windows live in
' fields, so paired calls (On/Off, Init/Update/Remove, Hide/Reset) must run on the same instance.
Option Compare Text
Imports EnvDTE
Imports EnvDTE80
Imports VB = Microsoft.VisualBasic


''' <summary>
''' One object implements both host interfaces, so the queries (IHostIDEContext) and the actions
''' (IHostIDEContextCommands) share the same DTE reference, runtime context and UI state fields.
''' </summary>
Friend Class C4_IDEVSNetContext
    Implements helpgen8.IHostIDEContext
    Implements helpgen8.IHostIDEContextCommands

    ''' <summary>
    ''' Passed to every error handler call in this class so logged errors name where they came from.
    ''' </summary>
    Const mcstrModuleName = "C4_IDEVSNetContext"


    '### Application Object
    ' ReSharper disable once InconsistentNaming
    Private mobjApp As DTE
    ''' <summary>
    ''' Set only by Connect when it is not given a DTE; its CurrentFormHWND is the window handle
    ''' that runtime activation works on, set by ProcessComponent and reset to -1 by CloseComponent.
    ''' </summary>
    Private mobjScreenshotRuntimeContext As CScreenshotRuntimeContext
    ''' <summary>
    ''' Holds exactly the windows HideIDEWindows made invisible, so ResetIDEWindows can show those
    ''' again; it is Nothing before the first hide and after each reset.
    ''' </summary>
    Private mcolIDEWindows As Collection

    ' ReSharper disable once InconsistentNaming
    Private mintHGCallLevel As Integer
    ' ReSharper disable once InconsistentNaming
    Private mMousePointer As System.Windows.Forms.Cursor
    ' ReSharper disable once InconsistentNaming
    Private mfProgressMeterOn As Boolean = False
    ' ReSharper disable once InconsistentNaming
    Private mstrProgressMeterMsg As String = ""
    ' ReSharper disable once InconsistentNaming
    Private mfProgressMeterVisible As Boolean = False
    ' ReSharper disable once InconsistentNaming
    Private mlngProgressMeterMaxValue As Long = 0
    ' ReSharper disable once InconsistentNaming
    Private mlngProgressMeterCurValue As Long = 0

    ' ReSharper disable once InconsistentNaming
    Private mfUseProjectGroupAsSource As Boolean = False

    ''' <summary>
    ''' Chooses the mode for the rest of the object's life: a DTE argument means design time,
    ''' anything else is cast to the runtime context. A failed cast is logged, not rethrown, and the
    ''' result is 0 in every case.
    ''' </summary>
    Private Function IHostIDEContext_Connect(robjApp As Object) As Integer Implements helpgen8._IHostIDEContext.Connect
        Try
            If TypeOf robjApp Is EnvDTE.DTE Then
                mobjApp = CType(robjApp, EnvDTE.DTE)
            Else
                ' Clearing mobjApp before the cast means that even when the cast fails, every
                ' later IsRunTime check reports runtime.
                mobjApp = Nothing
                mobjScreenshotRuntimeContext = CType(robjApp, CScreenshotRuntimeContext)
            End If
        Catch ex As Exception
            SEHErrorHandle(ex, "", "Connect", mcstrModuleName)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Drops only the DTE reference, so after this call IsRunTime reports True and design-time
    ''' members that read mobjApp fall into their error paths.
    ''' </summary>
    Private Function IHostIDEContext_Disconnect() As Integer Implements helpgen8._IHostIDEContext.Disconnect
        On Error GoTo L1
        mobjApp = Nothing
L0:
        Exit Function
L1:
        ' Errors are logged and execution resumes at L0, leaving the function with its default
        ' result of 0.
        ErrorHandle(Err, Erl, "", "Disconnect", mcstrModuleName)
        Resume L0
    End Function

    ''' <summary>
    ''' Decodes an XML command, runs the member matching command.Name, and returns the same command
    ''' re-serialized with any results added, usually as RetValue. Because of Option Compare Text
    ''' the Select Case matching ignores case, so "doevents" selects the Doevents case.
    ''' </summary>
    Private Function IHostIDEContext_ProcessCallBack(vstrXmlCommand As String) As String Implements helpgen8._IHostIDEContext.ProcessCallBack
        Dim command As New CXmlCommand
        Try
            ' Deserializing inside the Try means malformed XML is only logged, and the untouched
            ' command is still serialized and returned below.
            command.Deserialize(vstrXmlCommand)
            Dim rtn As String
            Select Case command.Name
                Case "TakeScreenshot"
                    Dim strObjName, strHTMLFullPath, strPicFullPath As String
                    Dim lngObjType As Long
                    strObjName = command.GetParamValue("ObjName")
                    ' myCLng turns a missing or non-numeric ObjType into 0 instead of throwing; it
                    ' goes back to text for TakeScreenshot, which converts it again with CInt.
                    lngObjType = myCLng(command.GetParamValue("ObjType"))
                    strPicFullPath = command.GetParamValue("PicFullPath")
                    strHTMLFullPath = command.GetParamValue("HTMLFullPath")

                    ' The Boolean from TakeScreenshot is stored as the RetValue parameter; False
                    ' covers both a failed capture and a logged exception.
                    command.AddParamValue("RetValue", TakeScreenshot(CStr(lngObjType), strObjName, strPicFullPath, strHTMLFullPath))

                Case "GetWinFormNameByHWND"
                    Dim strHwnd As String
                    strHwnd = command.GetParamValue("HWND")
                    ' Integer.Parse throws on a missing or non-decimal HWND; the exception reaches
                    ' the outer handler and the reply carries no RetValue.
                    command.AddParamValue("RetValue", GetWinFormNameByHwnd(Integer.Parse(strHwnd)))

                Case "CurrentSourceProjectIsMDEorADE"
                    command.AddParamValue("RetValue", Me.CurrentSourceProjectIsMDEorADE)

                Case "IDEDisplayModelIsMDI"
                    command.AddParamValue("RetValue", Me.IHostIDEContext_IDEDisplayModelIsMDI)

                Case "CurrentObjectName"
                    ' These two cases reply under their own parameter names instead of RetValue,
                    ' so callers must read CurrentObjectName and CurrentObjectType.
                    command.AddParamValue("CurrentObjectName", Me.IHostIDEContext_CurrentObjectName)

                Case "CurrentObjectType"
                    command.AddParamValue("CurrentObjectType", Me.IHostIDEContext_CurrentObjectType)

                Case "GetSourceProjectsList"
                    ' The list is the project names joined with "|", as built by
                    ' SourceProjectsList.
                    command.AddParamValue("RetValue", Me.SourceProjectsList)

                Case "SetCurrentSourceProject"
                    ' An empty ProjectName leaves the current source project unchanged, because
                    ' SetCurrentSourceProject returns early on it.
                    Me.IHostIDEContext_SetCurrentSourceProject(command.GetParamValue("ProjectName"))

                Case "CurrentSourceProjectIsDirty"
                    command.AddParamValue("RetValue", Me.IHostIDEContext_CurrentSourceProjectIsDirty)

                Case "AreThereAnySourceProjectsOpened"
                    command.AddParamValue("RetValue", Me.IHostIDEContext_AreThereAnySourceProjectsOpened)

                Case "CurrentSourceProjectFullPath"
                    command.AddParamValue("RetValue", CurrentSourceProjectFullPath)

                Case "CurrentSourceProjectTypeName"
                    command.AddParamValue("RetValue", Me.CurrentSourceProjectTypeName)

                Case "CurrentSourceProjectName"
                    command.AddParamValue("RetValue", Me.CurrentSourceProjectName)

                Case "CurrentSourceProjectLocation"
                    command.AddParamValue("RetValue", Me.CurrentSourceProjectLocation)

                Case "SetHelpFileForCurrentSourceProject"
                    Me.IHostIDEContextCommands_SetHelpFileForCurrentSourceProject(command.GetParamValue("HelpFileFullPath"))

                ' Listing this name keeps it out of Case Else, which would otherwise raise the
                ' undefined-command error.
                Case "ParseSourceProject"
                    '' NOP

                Case "HostAppMainWindowHWnd"
                    command.AddParamValue("RetValue", Me.HostAppMainWindowHWnd)

                Case "HideIDEWindows"
                    Me.IHostIDEContext_HideIDEWindows()

                Case "ResetIDEWindows"
                    Me.IHostIDEContext_ResetIDEWindows()

                Case "SaveMakeRun"
                    ' Each flag goes through myCBool, so "true", "-1", "False" or "0" parse, and
                    ' any unreadable value counts as False.
                    Me.IHostIDEContextCommands_SaveMakeRun(myCBool(command.GetParamValue("SaveAppChanges")), myCBool(command.GetParamValue("MakeApp")), myCBool(command.GetParamValue("RunApp")))

                Case "ProgressMeterInit"
                    ' A non-numeric MaxVal becomes 0 through myCInt rather than raising an error.
                    Me.IHostIDEContextCommands_ProgressMeterInit(command.GetParamValue("Message"), myCInt(command.GetParamValue("MaxVal")))

                Case "ProgressMeterToggle"
                    Me.IHostIDEContextCommands_ProgressMeterToggle(myCBool(command.GetParamValue("OnFlag")))

                Case "ProgressMeterUpdate"
                    Me.IHostIDEContextCommands_ProgressMeterUpdate(myCInt(command.GetParamValue("CurrentValue")))

                Case "ProgressMeterRemove"
                    Me.IHostIDEContextCommands_ProgressMeterRemove()

                Case "HourglassOn"
                    Me.IHostIDEContextCommands_HourglassOn()

                Case "HourglassOff"
                    Me.IHostIDEContextCommands_HourglassOff()

                Case "HourglassOffFinal"
                    Me.IHostIDEContextCommands_HourglassOffFinal()

                Case "Doevents"
                    Me.myDoevents()

                Case "ComponentExistsTest"
                    command.AddParamValue("RetValue", Me.IHostIDEContextCommands_ComponentExists(myCInt(command.GetParamValue("CompType")), command.GetParamValue("CompName")))

                Case "ProcessComponent"
                    ' This first processor only supplies FormNamePrefix for the clsWinForm
                    ' wrapper; the one that does the work is created again after the form is
                    ' found.
                    Dim objFormProcessor As helpgen8.IClientFormProcessor = New C4_IDEVSNetFormProcessor
                    Dim lngObjectType As Integer = myCInt(command.GetParamValue("ObjectType"))
                    Dim strComponentName As String = command.GetParamValue("ComponentName")
                    Dim lngHostAppIDEHwnd As Integer = myCInt(command.GetParamValue("HostAppIDEHwnd"))
                    Dim fCompIsInDesignView As Boolean = myCBool(command.GetParamValue("IsInDesignView"))
                    Dim fReplaceHtml As Boolean = myCBool(command.GetParamValue("ReplaceHtml"))
                    Dim intPictureSaveType As Integer = myCInt(command.GetParamValue("PictureSaveType"))
                    Dim strPicFullPath As String = command.GetParamValue("PicFullPath")
                    Dim strHtmlFullPath As String = command.GetParamValue("HtmlFullPath")
                    Dim strPicSubFolder As String = command.GetParamValue("PicSubFolder")
                    Dim fCaptureRptPreviewAreaOnly As Boolean = myCBool(command.GetParamValue("CaptureRptPreviewAreaOnly"))
                    Dim fNoReportsScreenShots As Boolean = myCBool(command.GetParamValue("NoReportsScreenShots"))
                    Dim strSourceProjectTypeName As String = command.GetParamValue("SourceProjectTypeName")
                    Dim fKeepSourceObjectOpened As Boolean = myCBool(command.GetParamValue("KeepSourceObjectOpened"))

                    ' The prefix comes from the processor, not from this class's own
                    ' FormNamePrefix property.
                    Dim strFormNamePrefix As String = objFormProcessor.FormNamePrefix

                    Dim objPrjItem1 As EnvDTE.ProjectItem
                    Dim objMyINTERNALWinForm As clsWinForm
                    ' At design time ComponentName is a form name looked up among project items;
                    ' at runtime it is a decimal window handle of a live form.
                    If IsRunTime = False Then
                        '' Get Design-Time Project Item
                        objPrjItem1 = Me.CurrentProjectItemByName(strComponentName)

                        If objPrjItem1 Is Nothing Then
                            ' Err.Raise inside a Try surfaces as an exception, so the outer Catch
                            ' logs it and the reply goes back without RetValue.
                            Err.Raise(vbObjectError + 1, mcstrModuleName & ".IHostIDEContext_ProcessCallBack", "Source object not found -> [" & strComponentName & "]")
                        End If
                        '' Instantiate clsWinForm to find the Actual Form
                        objMyINTERNALWinForm = New clsWinForm(objPrjItem1, Me, strFormNamePrefix, strSourceProjectTypeName)
                    Else
                        ' Storing the handle makes later ActivateComponent and ActivateControl
                        ' calls work on this same form until CloseComponent resets it.
                        mobjScreenshotRuntimeContext.CurrentFormHWND = Integer.Parse(strComponentName)
                        Dim frmWinForm As System.Windows.Forms.Form = GetWinFormByHwnd(Integer.Parse(strComponentName))
                        objMyINTERNALWinForm = New clsWinForm(frmWinForm, Me, strFormNamePrefix)
                    End If
                    If objMyINTERNALWinForm.IsLoaded = False Then
                        ' A project item that was found but whose form did not load is reported
                        ' with code vbObjectError + 2, separate from the not-found code + 1.
                        Err.Raise(vbObjectError + 2, mcstrModuleName & ".IHostIDEContext_ProcessCallBack", "Source object found but can't be activated -> [" & strComponentName & "]")
                    End If

                    ' The runtime processor is built with the True flag, which the runtime paths
                    ' elsewhere in this class also pass.
                    If Not IsRunTime Then
                        objFormProcessor = New C4_IDEVSNetFormProcessor
                    Else
                        objFormProcessor = New C4_IDEVSNetFormProcessor(True)
                    End If

                    '' Instantiate a new clsClientUIObject to process the screenshot
                    Dim objCObject As New CClientUIObjectRawXml
                    ' Get_ builds the raw XML description of the form from the processor, the
                    ' wrapper and the host state; only these arguments, not every parameter read
                    ' above, reach it.
                    rtn = objCObject.Get_(objFormProcessor, lngObjectType, objMyINTERNALWinForm,
                                          lngHostAppIDEHwnd, fCompIsInDesignView, strSourceProjectTypeName,
                                          fKeepSourceObjectOpened, Me.CurrentSourceProjectName)

                    ' The processor is terminated once Get_ has finished with it.
                    objFormProcessor.Terminate()
                    objFormProcessor = Nothing

                    command.AddParamValue("RetValue", "0")
                    ' The XML goes in the command's Text while RetValue "0" marks success; on any
                    ' earlier error neither is set.
                    command.Text = rtn

                Case "FormNamePrefix"
                    command.AddParamValue("RetValue", Me.FormNamePrefix)

                Case "ReportNamePrefix"
                    command.AddParamValue("RetValue", Me.ReportNamePrefix)

                Case "SetComponentHelpContextId"
                    Dim enmObjType As Integer
                    Dim strObjName As String
                    Dim lngHelpContextId As Long

                    ' ObjType goes through myCLng and defaults to 0, but HelpContextId uses plain
                    ' CLng, so a non-numeric id throws into the outer handler and no help id is
                    ' set.
                    enmObjType = CInt(myCLng(command.GetParamValue("ObjType")))
                    strObjName = command.GetParamValue("ObjName")
                    lngHelpContextId = CLng(command.GetParamValue("HelpContextId"))
                    Me.IHostIDEContextCommands_SetComponentHelp(enmObjType, strObjName, CInt(lngHelpContextId))

                Case "ActivateComponent"
                    Dim enmObjType As Integer
                    Dim strObjName As String

                    enmObjType = myCInt(command.GetParamValue("ObjType"))
                    strObjName = command.GetParamValue("ObjName")

                    ' RetValue is -1 when the component is not found or activation fails,
                    ' otherwise whatever the form processor returned.
                    command.AddParamValue("RetValue", Me.IHostIDEContextCommands_ActivateComponent(enmObjType, strObjName))

                Case "CloseComponent"
                    Dim enmObjType As Integer
                    Dim strObjName As String
                    Dim fSave As Boolean

                    enmObjType = myCInt(command.GetParamValue("ObjType"))
                    strObjName = command.GetParamValue("ObjName")
                    fSave = myCBool(command.GetParamValue("SaveComponentFlag"))

                    ' At runtime this only resets CurrentFormHWND; the save flag is used only at
                    ' design time.
                    Me.IHostIDEContextCommands_CloseComponent(enmObjType, strObjName, fSave)

                Case "ActivateControl"
                    Dim strControlFullPath As String
                    Dim fRuntime As Boolean
                    Dim fSetFocus As Boolean

                    strControlFullPath = command.GetParamValue("ControlFullPath")
                    fRuntime = myCBool(command.GetParamValue("RuntimeFlag"))
                    fSetFocus = myCBool(command.GetParamValue("SetFocusFlag"))

                    command.AddParamValue("RetValue", Me.IHostIDEContextCommands_ActivateControl(strControlFullPath, fRuntime, fSetFocus))


                Case "CorrectInsideWidthAndHeigh"
                    '' Nop ... Not in VBA


                Case "ResetInsideWidthAndHeigh"
                    '' Nop ... Not in VBA


                Case "GetSourceTablesList"
                    ' Source tables are not supported here, so the reply is always an empty
                    ' RetValue.
                    command.AddParamValue("RetValue", "")

                Case "GetComponentDescription"
                    Dim strCompName, strComponentDescription As String

                    strCompName = command.GetParamValue("CompName")
                    strComponentDescription = ""
                    ' The description is empty for every component name.
                    command.AddParamValue("RetValue", strComponentDescription)
1192:

                Case "SetUseProjectGroupAsSourceFlag"
1193:
                    ' The same field is exposed through UseProjectGroupAsSource, so either route
                    ' sets the flag.
                    mfUseProjectGroupAsSource = myCBool(command.GetParamValue("UseProjectGroupAsSourceFlag"))

                Case "CurrentSourceProjectIsNewUnsaved"
                    command.AddParamValue("RetValue", Me.IHostIDEContext_CurrentSourceProjectIsNewUnsaved)

                Case "CurrentSourceProjectCodeIsDisabled"
                    command.AddParamValue("RetValue", Me.IHostIDEContext_CurrentSourceProjectCodeIsDisabled)

                Case Else
                    ' The whole XML text is placed in the error message so the log shows exactly
                    ' what was received.
                    Err.Raise(vbObjectError + 1, mcstrModuleName & ".IHostIDEContext_ProcessCallBack", "Undefined callback command [" & vstrXmlCommand & "]")

            End Select

        Catch ex As Exception
            ' After logging, control falls through to serialization, so the caller still gets the
            ' command back with whatever parameters were added before the failure.
            SEHErrorHandle(ex, "", "IHostIDEContext_ProcessCallBack", mcstrModuleName)
        End Try

        Try
            ' If even serialization fails, the caller gets an empty string instead of an
            ' exception.
            Return command.Serialize()
        Catch
            Return ""
        End Try
    End Function

    '!--------------------------------------------------------------------------------
    '! Method       : myCBool
    '! Description  : Same as CBool but cannot cause trouble in-process runtime
    '!--------------------------------------------------------------------------------
    Private Function myCBool(vstr As String) As Boolean
        ' Worked cases: "TRUE" lowercases to "true" and gives True, "-1" gives True, "0" gives
        ' False, "yes" goes to CBool, which throws and gives False, and a Nothing argument makes
        ' ToLower throw, which also ends in False.
        Try
            Select Case vstr.ToLower
                Case "true" : Return True
                Case "false" : Return False
                Case "-1" : Return True
                Case "0" : Return False
                Case Else
                    Return CBool(vstr)
            End Select
        Catch
            Return False

        End Try
    End Function

    Private Function myCLng(vstr As String) As Long
        Try
            ' CLng rounds fractional text, so "12.6" gives 13, and text it cannot convert, such as
            ' "" or "abc", gives 0.
            Return CLng(vstr)
        Catch
            Return 0
        End Try
    End Function

    Private Function myCInt(vstr As String) As Integer
        Try
            ' Same fallback as myCLng: any text CInt cannot convert gives 0.
            Return CInt(vstr)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Nothing in runtime mode, so callers must be on the design-time path before using it.
    ''' </summary>
    Friend ReadOnly Property App As EnvDTE.DTE
        Get
            Return mobjApp
        End Get
    End Property


    ''' <summary>
    ''' Finds the build output folder of the current source project from the OutputPath property of
    ''' its active configuration: a rooted path is used as it is, and a relative one is appended to
    ''' the project folder. The result stays empty when no OutputPath property is present; this
    ''' method has no handler, so errors reach the caller.
    ''' </summary>
    Friend Function FolderToCopyGeneratedChm() As String
        Dim result As String = ""

        '' The HLP file must be copied to the folder of the 
        '' .ocx or .exe file because at runtime, it's the location
        '' where the HlpFiles call function looks for the Help file
        Dim strProjectFolder As String = rDirNameFix(CurrentSourceProjectLocation)
        ' The project is looked up by the current source project name, so a project chosen through
        ' SetCurrentSourceProject is used here as well.
        Dim tstProject As EnvDTE.Project = CType(DesignTimeCurrentProject(CurrentSourceProjectName), EnvDTE.Project)
        Dim cfgMngr As EnvDTE.ConfigurationManager = tstProject.ConfigurationManager
        Dim cfg As EnvDTE.Configuration = cfgMngr.ActiveConfiguration
        Dim pOutputPath As EnvDTE.Property
        Dim strOutputPath As String
        For Each pOutputPath In cfg.Properties
            If pOutputPath.Name = "OutputPath" Then
                strOutputPath = CStr(pOutputPath.Value)
                If System.IO.Path.IsPathRooted(strOutputPath) Then
                    result = rDirNameFix(strOutputPath)
                Else
                    If strOutputPath.Substring(0, 1) = "\" Then
                        strOutputPath = strOutputPath.Substring(2)
                    End If
                    result = rDirNameFix(strProjectFolder & strOutputPath)
                End If
                ' Only the first property named OutputPath is used.
                Exit For
            End If
        Next
        Return result

    End Function


    ''' <summary>
    ''' Joins the output folder from FolderToCopyGeneratedChm with the project's OutputFileName
    ''' property; for a name like App.exe the result is the fixed folder text followed by App.exe,
    ''' and it is empty when no OutputFileName property exists.
    ''' </summary>
    Friend Function ExecutableToRunFullPath() As String
        Dim result As String = ""
        Dim strOutputPath As String = rDirNameFix(FolderToCopyGeneratedChm())
        Dim tstProject As EnvDTE.Project = CType(DesignTimeCurrentProject(CurrentSourceProjectName), EnvDTE.Project)
        Dim pOutputName As EnvDTE.Property
        For Each pOutputName In tstProject.Properties
            If pOutputName.Name = "OutputFileName" Then
                result = CStr(strOutputPath & pOutputName.Value)
                Exit For
            End If
        Next
        Return result
    End Function

    '### ICommands
    Function IHostIDEContextCommands_ActivateComponent(vlngCompType As Integer, vstrCompName As String, Optional vfForceOpenInDesignView As Boolean = False, Optional vfHidden As Boolean = False) As Integer Implements helpgen8._IHostIDEContextCommands.ActivateComponent
        ' Returns the form processor's activation result at design time; -1 means the component
        ' was not found, or a runtime call arrived with no current form handle (CurrentFormHWND
        ' not above zero), or an exception was logged.
        Try
            '' Application Object Exists
            If IsRunTime = False Then
                '' We are in "runtime" IN DESIGN MODE
                '' Instantiate a winform object associated with
                '' the winform on the current Active Project Item
                Dim ctlMyWinForm As clsWinForm
                Dim fwcSource As EnvDTE.ProjectItem

                ' The processor supplies the form name prefix for the wrapper and then performs
                ' the activation.
                Dim objFormProcessor As helpgen8.IClientFormProcessor = New C4_IDEVSNetFormProcessor
                '' Use it to get form name prefix ...
                Dim strFormNamePrefix As String = objFormProcessor.FormNamePrefix

                fwcSource = Me.CurrentProjectItemByName(vstrCompName)
                If fwcSource Is Nothing Then
                    '' ERR_OBJECT_NOT_FOUND
                    Return -1
                End If
                Dim strSourceProjectTypeName As String = CurrentSourceProjectTypeName
                ' The wrapper is built from the project item plus the prefix and the project type
                ' name.
                ctlMyWinForm = New clsWinForm(fwcSource, Me, strFormNamePrefix, strSourceProjectTypeName)
                Return objFormProcessor.ActivateComponent(ctlMyWinForm)
            Else
                '' We are in RunTime
                If mobjScreenshotRuntimeContext.CurrentFormHWND > 0 Then
                    '' --> example MDI Child inside an MDI Parent
                    '' Instantiate a winform object associated with the winform in the 
                    '' mobjScreenshotRuntimeContext.CurrentFormHWND key of the collection fcolOpenWinForms
                    Dim ctlMyWinForm As clsWinForm
                    '' Get a reference to the Winform set by the last call to the ShowWinForm method
                    Dim frmWinForm As System.Windows.Forms.Form = GetWinFormByHwnd(mobjScreenshotRuntimeContext.CurrentFormHWND)
                    ' At runtime the processor is created with the True flag, matching
                    ' ProcessComponent.
                    Dim objFormProcessor As helpgen8.IClientFormProcessor = New C4_IDEVSNetFormProcessor(True)
                    Dim strFormNamePrefix As String = objFormProcessor.FormNamePrefix

                    ctlMyWinForm = New clsWinForm(frmWinForm, Me, strFormNamePrefix)
                    If ctlMyWinForm Is Nothing = False Then
                        ' The runtime form gets focus before the processor activates it.
                        ctlMyWinForm.SetFocus()
                        Return objFormProcessor.ActivateComponent(ctlMyWinForm)
                    Else
                        '' ERR_OBJECT_NOT_FOUND
                        Return -1
                    End If

                Else
                    '' UNHANDLED SCENARIO ?
                End If

            End If
        Catch ex As Exception
            SEHErrorHandle(ex, "", "IHostIDEContextCommands_ActivateComponent", mcstrModuleName)
        End Try
        Return -1
    End Function


    ReadOnly Property IHostIDEContext_AreThereAnySourceProjectsOpened() As Boolean Implements helpgen8._IHostIDEContext.AreThereAnySourceProjectsOpened
        Get
            ' Checks in turn that there is a DTE, a solution, a projects collection and at least
            ' one project, then counts the projects getProject returns and isLegalProject accepts.
            ' The numbered trace messages show how far the checks got.
            Try
                Dim TraceLog As CTraceLog = Connect.TraceLog
                ' With debug fixed at True every step writes to the trace log.
                Dim debug As Boolean = True

                Dim eprj As EnvDTE.Project
                If debug Then TraceLog.addMessage("1. IHostIDEContext_AreThereAnySourceProjectsOpened")
                If mobjApp Is Nothing Then
                    Return False
                End If

                If debug Then TraceLog.addMessage("2. IHostIDEContext_AreThereAnySourceProjectsOpened")
                If mobjApp.Solution Is Nothing Then
                    Return False
                End If

                If debug Then TraceLog.addMessage("3. IHostIDEContext_AreThereAnySourceProjectsOpened")
                If mobjApp.Solution.Projects Is Nothing Then
                    Return False
                End If

                If debug Then TraceLog.addMessage("4. IHostIDEContext_AreThereAnySourceProjectsOpened")
                If mobjApp.Solution.Projects.Count <= 0 Then
                    Return False
                End If

                '' If in VS2005/VS2008/VS2010(ASPNet) we are still looking for a project to activated
                '' and if, at the same time, we found one valid project ... this but also means that
                '' the solution has some projects but none of them is valid as a source project
                '' for the help builder project ... in that scenario, we will return "False"
                '' for the functio AreThereAnySourceProjectsOpened ...
                Dim cnt As Long = 0
                If debug Then TraceLog.addMessage("5. IHostIDEContext_AreThereAnySourceProjectsOpened")
                ' The loop index is a 1-based position that getProject matches by walking the
                ' projects enumerator.
                For idx As Long = 1 To mobjApp.Solution.Projects.Count
                    '' mobjAppDTE2.Solution.Projects.Item(n) requires the project name!!!
                    If debug Then TraceLog.addMessage("6. IHostIDEContext_AreThereAnySourceProjectsOpened. index =  " & CStr(idx))
                    eprj = getProject(mobjApp, idx)
                    If Not eprj Is Nothing Then
                        If isLegalProject(eprj) = True Then
                            cnt += 1
                            If debug Then TraceLog.addMessage("7. -> Legal -> " & eprj.Name)
                        Else
                            If debug Then TraceLog.addMessage("8. -> ~Legal -> " & eprj.Name)
                        End If
                    Else
                        If debug Then TraceLog.addMessage("6. -> Nothing")
                    End If
                    If debug Then TraceLog.addMessage("9. -> count = " & cnt.ToString)
                Next
                '' If in new scenarios, at least one legal VS project is open,
                '' the "CurrentProject" method may be still not returning the
                '' correct project (for instance design time development in
                '' ASPNet where project filters do a pretty good job ...
                '' but the final project may not be easy to set
                '' In that kind of scenario, we found a legal project but
                '' it's not the current project ... therefore, we consider that
                '' at this point in time, we haven't found the active project yet and
                '' will be back to find it ...
                If cnt > 0 AndAlso CurrentProject Is Nothing Then
                    ' For example, two counted projects but no resolvable current project still
                    ' give False, so the caller keeps looking for the active project.
                    cnt = 0
                End If
                If debug Then TraceLog.addMessage("10. -> count = " & cnt.ToString)

                Return cnt > 0
            Catch ex As Exception
                SEHErrorHandle(ex, "", "IHostIDEContext_AreThereAnySourceProjectsOpened", mcstrModuleName)
            End Try
            Return False
        End Get
    End Property


    ''' <summary>
    ''' At design time the named item is wrapped and the form processor closes its form, saving only
    ''' when vfSave is True. At runtime nothing is closed; CurrentFormHWND becomes -1, so
    ''' ActivateComponent stops acting until ProcessComponent sets a new handle.
    ''' </summary>
    Private Sub IHostIDEContextCommands_CloseComponent(vlngCompType As Integer, vstrCompName As String, vfSave As Boolean) Implements helpgen8._IHostIDEContextCommands.CloseComponent
        Dim ctlMyWinForm As clsWinForm
        Dim objPrjItem1 As EnvDTE.ProjectItem
        Dim objFormProcessor As helpgen8.IClientFormProcessor
        Try
            If Not IsRunTime Then
                objFormProcessor = New C4_IDEVSNetFormProcessor
                '' Get Design-Time Project Item
                objPrjItem1 = Me.CurrentProjectItemByName(vstrCompName)
                ctlMyWinForm = New clsWinForm(objPrjItem1, Me, objFormProcessor.FormNamePrefix, Me.CurrentSourceProjectTypeName)
                objFormProcessor.ActualFormClose(objPrjItem1, ctlMyWinForm, vfSave)
            Else
                '' We are in RunTime
                mobjScreenshotRuntimeContext.CurrentFormHWND = -1
            End If
        Catch ex As Exception
            SEHErrorHandle(ex, "", "IHostIDEContextCommands_CloseComponent", mcstrModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' True only for type codes 5 through 9; the order of values in the Case list does not matter.
    ''' </summary>
    Private Function IsCorrectTypeForAForm(ByRef TypeComponent As Long) As Boolean
        Try
            Select Case TypeComponent
                Case 5, 6, 8, 9, 7
                    Return True
            End Select
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Some DTE properties throw when their Value is read; returning Nothing lets
    ''' CurrentProjectItemByName skip them.
    ''' </summary>
    Private Function getPropertyValue(ByRef rprp As EnvDTE.Property) As Object
        Try
            Return rprp.Value
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Searches the current project's items depth-first for a form-like item whose parsed form name
    ''' equals vstrItemName, returning the first match. Each item is classified from its SubType,
    ''' FileType or Extension property; Form, UserControl and Designer items are parsed with
    ''' CHelpPrjSourceItem, and other items that have children are searched recursively. Returns
    ''' Nothing when there is no current project, no match, or an exception (which is logged).
    ''' </summary>
    Private Function CurrentProjectItemByName(vstrItemName As String, Optional ByRef robjPrjItem As EnvDTE.ProjectItem = Nothing) As EnvDTE.ProjectItem
        Dim prjItem As EnvDTE.ProjectItem
        Dim subItem As EnvDTE.ProjectItem
        Dim prp As EnvDTE.Property
        Dim fUseProjectGroup As Boolean
        Dim strFullPath As String
        Dim colItems As Collection
        Dim objSourceItem As helpgen8.CHelpPrjSourceItem
        Dim cp As ISourceProject
        Dim prps As EnvDTE.Properties
        Dim strPrjName, strFormName, strPrjTypeName, strSubType As String
        Try
            strSubType = ""
            strFullPath = ""
            strFormName = ""
            cp = CurrentProject
            If cp Is Nothing Then
                Return Nothing
            End If
            fUseProjectGroup = mfUseProjectGroupAsSource
            strPrjTypeName = CurrentSourceProjectTypeName
            strPrjName = CurrentSourceProjectName
            ' The outer call passes no item and starts from the project's own item collection;
            ' recursive calls pass the parent item.
            If robjPrjItem Is Nothing Then
                colItems = cp.ProjectItemsCustomCollection
            Else
                ' Copying the children into a Collection lets the single loop below serve both the
                ' top level and sub-levels.
                colItems = New Collection
                For Each prjItem In robjPrjItem.ProjectItems
                    colItems.Add(prjItem)
                Next
            End If
            For Each prjItem In colItems
                prps = prjItem.Properties
                For Each prp In prps
                    ' Properties whose value is Nothing or unreadable are skipped.
                    If Not getPropertyValue(prp) Is Nothing Then
                        ' Later properties override earlier ones in enumeration order: FileType 3
                        ' gives Form, 4 gives UserControl, and the extensions .aspx, .ascx and
                        ' .xaml give Form, UserControl and Designer.
                        Select Case prp.Name
                            Case "SubType"
                                If prp.Value.ToString().Length > 0 Then
                                    strSubType = CStr(prp.Value)
                                End If
                            Case "FullPath"
                                strFullPath = CStr(prp.Value)
                            Case "FileType"
                                If prp.Value.ToString() = "3" Then
                                    strSubType = "Form"
                                ElseIf prp.Value.ToString() = "4" Then
                                    strSubType = "UserControl"
                                End If
                            Case "Extension"
                                If prp.Value.ToString() = ".aspx" Then
                                    strSubType = "Form"
                                ElseIf prp.Value.ToString() = ".ascx" Then
                                    strSubType = "UserControl"
                                ElseIf prp.Value.ToString() = ".xaml" Then
                                    strSubType = "Designer"
                                End If
                        End Select
                    End If
                Next
                ' Cleared per item so a name parsed for a previous item can never match this one.
                strFormName = ""
                Select Case strSubType
                    Case "Form", "UserControl", "Designer"
                        If strFullPath.Length > 0 Then
                            objSourceItem = New helpgen8.CHelpPrjSourceItem
                            ' Parse returning 0 is the only case where FormName is trusted; any
                            ' other result leaves the name empty and the item cannot match.
                            If objSourceItem.Parse(strFullPath, strPrjTypeName, True) = 0 Then
                                strFormName = objSourceItem.FormName
                            End If
                            objSourceItem.Terminate()
                            objSourceItem = Nothing
                        End If
                    Case Else
                        '' Look into the sub items (i.e. folders)
                        If Not prjItem.ProjectItems Is Nothing AndAlso prjItem.ProjectItems.Count > 0 Then
                            subItem = CurrentProjectItemByName(vstrItemName, prjItem)
                            If Not subItem Is Nothing Then
                                Return subItem
                            End If
                        End If
                End Select
                ' Under Option Compare Text this comparison ignores case, so "frmMain" matches
                ' "FRMMAIN".
                If strFormName = vstrItemName Then
                    Return prjItem
                End If
                ' These are reset because each is set only when its property appears, and would
                ' otherwise carry over to the next item.
                strSubType = ""
                strFullPath = ""
            Next
        Catch ex As Exception
            SEHErrorHandle(ex, "", "CurrentProjectItemByName", mcstrModuleName)
        End Try
        Return Nothing
    End Function


    Function IHostIDEContextCommands_ComponentExists(vlngCompType As Integer, vstrCompName As String) As Boolean Implements helpgen8._IHostIDEContextCommands.ComponentExists
        '' NOTE: THIS CODE WON'T WORK FOR NON Code-Only project
        Try
            Dim vstrPrjName As String = CurrentSourceProjectName()

            ' The component type is not checked; existence means CurrentProjectItemByName found an
            ' item with that form name.
            Dim objPrjItem1 As EnvDTE.ProjectItem = CurrentProjectItemByName(vstrCompName)

            Return Not objPrjItem1 Is Nothing
        Catch ex As Exception
            SEHErrorHandle(ex, "", "IHostIDEContextCommands_ComponentExists", mcstrModuleName)
        End Try
        Return False
    End Function

    ReadOnly Property IHostIDEContext_CurrentObjectName As String Implements helpgen8._IHostIDEContext.CurrentObjectName
        Get
            ' Fixed values: this host reports no current object.
            Return "???"
        End Get
    End Property

    ReadOnly Property IHostIDEContext_CurrentObjectType As Integer Implements helpgen8._IHostIDEContext.CurrentObjectType
        Get
            ' -1 is returned for every call.
            Return -1
        End Get
    End Property

    Private Function isLegalProject(ByVal rprj As EnvDTE.Project) As Boolean
        ' Accepts every project, so the legality checks in the callers let through everything
        ' getProject returns.
        Return True
    End Function

    ''' <summary>
    ''' Finds the project at 1-based position vlngIdx by walking the solution's enumerator and
    ''' counting; a position past the end, or any exception, gives Nothing. For example, position 3
    ''' in a two-project solution returns Nothing.
    ''' </summary>
    Private Function getProject(ByRef robjApp As EnvDTE.DTE, ByVal vlngIdx As Long) As EnvDTE.Project
        Try
            Dim ipj As EnvDTE.Project
            Dim prjs As EnvDTE.Projects = robjApp.Solution.Projects
            Dim enumerator As IEnumerator = prjs.GetEnumerator()
            Dim idx As Long = 1
            enumerator.Reset()
            Do While enumerator.MoveNext()
                ipj = CType(enumerator.Current, EnvDTE.Project)
                If idx = vlngIdx AndAlso isLegalProject(ipj) Then
                    Dim x As String = ipj.Name
                    Return ipj
                End If
                idx += 1
            Loop
        Catch
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' With On Error Resume Next a failed read skips the Return, so the function gives Nothing
    ''' instead of raising.
    ''' </summary>
    Private Function propertyValue(prop As EnvDTE.Property) As String
        On Error Resume Next
        Return CStr(prop.Value)
    End Function

    Private Sub testProperties(eprj As EnvDTE.Project)
        On Error Resume Next
        Dim rtn As String = vbCrLf & eprj.Name & " - " & vbCrLf & "Properties:"
        Dim prp As EnvDTE.Property
        For Each prp In eprj.Properties
            rtn &= vbCrLf & "  " & prp.Name & " = " & propertyValue(prp)
        Next
    End Sub


    '
    ' -1: error/unknown
    '  0: dll
    '  1: exe
    '
    Private Function getProjectOutputType(eprj As EnvDTE.Project) As Long
        ' Reads the OutputType property as a number (0 dll, 1 exe per the note above). When that
        ' fails, a parseable WebSiteType property yields 98; when both fail the result is -1.
        Dim typ As Long

        Try
            ' Returns 0,1 (dll,exe)
            Dim s As String = CStr(eprj.Properties.Item("OutputType").Value)
            typ = Long.Parse(s)
            Return typ
        Catch ex As Exception
            '' Couldn't get the OutputType ...
            '' may be it's a Web app/site
            Try
                ' Only whether WebSiteType parses matters; its value is discarded and 98 is
                ' returned for any number.
                Dim t As Long = Long.Parse(CStr(eprj.Properties.Item("WebSiteType").Value)) '' Any value (i.e. 1 for Web Site Projects ...
                typ = 98 '' The value for Web Site Projects 
                Return typ
            Catch ex2 As Exception
                '' May be a true "WebServiceCacheItem" VB2008 project
                '' where the "WebSiteType" property doesn't exist
            End Try
        End Try
        Return -1 ' Error
    End Function

    ''' <summary>
    ''' Returns the project whose name matches the target: the solution's StartUpProject, or
    ''' projectName when one is given, both normalized by getVS8ASPNetProjectName and compared
    ''' ignoring case. Without a match it falls back by output type: a type-0 project replaces
    ''' anything chosen earlier, while types 1, 2 and 98 are taken only if nothing was chosen yet.
    ''' For example, projects exe A, dll B, dll C with no name match give B, because B replaces A
    ''' and C cannot replace B.
    ''' </summary>
    Private Function DesignTimeCurrentProject(Optional projectName As String = "") As EnvDTE.Project
        Dim rtn As EnvDTE.Project = Nothing
        Dim startProject As String = ""
        Dim idx As Long = -1
        Dim startTyp As Long = -1
        Dim eprj As EnvDTE.Project

        Try
            Dim typ As Long
            Dim s As String

            startProject = getVS8ASPNetProjectName(CStr(mobjApp.Solution.Properties.Item("StartUpProject").Value))

            If projectName.Length > 0 Then
                startProject = projectName
            End If
            For idx = 1 To mobjApp.Solution.Projects.Count
                '' mobjAppDTE2.Solution.Projects.Item(n) requires the project name!!!
                eprj = getProject(mobjApp, idx)
                If Not eprj Is Nothing Then
                    typ = getProjectOutputType(eprj)
                    s = getVS8ASPNetProjectName(eprj.Name)
                    If s = startProject Then
                        ' A name match returns at once, even when a fallback project was already
                        ' recorded.
                        Return eprj
                    End If
                    Select Case typ
                        Case 0 : If startTyp <> 0 Then
                                '   ' engage == DLL -> the highest priority type of project
                                startTyp = 0
                                rtn = eprj
                            End If
                        Case 1 : If startTyp = -1 Then
                                '   ' engage == EXE -> the intermediate priority type of project
                                startTyp = 1
                                rtn = eprj
                            End If
                        Case 2 : If startTyp = -1 Then
                                '   ' engage == "Windows Class Library or Windows Control Library" -> the lowest priority type of project
                                startTyp = 2
                                rtn = eprj
                            End If
                        Case 98 : If startTyp = -1 Then
                                '   ' "WebServiceCacheItem or Web Site" projects
                                startTyp = 98
                                rtn = eprj
                            End If
                    End Select
                End If
            Next
        Catch ex As Exception
            SEHErrorHandle(ex, startProject, "DesignTimeCurrentProject", mcstrModuleName)
        End Try
        ' startTyp stays -1 only when no project had a recognized output type, in which case there
        ' is no fallback to return.
        If startTyp <> -1 Then
            Return rtn
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Set only by SetCurrentSourceProject; CurrentProject prefers it at design time as long as its
    ''' Name is not empty.
    ''' </summary>
    Private mobjCurrentProject As CSourceProjectEmulator = Nothing

    Private ReadOnly Property CurrentProject() As ISourceProject
        Get
            ' At design time this returns the stored project or, failing that, a new emulator
            ' around DesignTimeCurrentProject's choice, built again on every call. At runtime it
            ' returns a new parameterless CSourceProjectEmulator each time.
            Try
                Dim tp As EnvDTE.Project
                Dim et As CSourceProjectEmulator
                '' Handle it differently if In Design or RunTime
                If IsRunTime = False Then
                    ''
                    '' We are in "runtime" IN DESIGN MODE
                    ''
                    If mobjCurrentProject Is Nothing = False Then
                        ' VB.Len gives a number that converts to Boolean, so a zero-length name
                        ' counts as False and the default project is used instead.
                        If VB.Len(mobjCurrentProject.Name) Then
                            Return mobjCurrentProject
                        Else
                            '' Just get the most recent active project
                            tp = DesignTimeCurrentProject()
                            If Not tp Is Nothing Then
                                Return New CSourceProjectEmulator(tp)
                            End If
                        End If
                    Else
                        '' Just get the most recent active project
                        tp = DesignTimeCurrentProject()
                        If Not tp Is Nothing Then
                            Return New CSourceProjectEmulator(tp)
                        End If
                    End If
                Else
                    ''
                    '' We are in RunTime
                    ''
                    et = New CSourceProjectEmulator
                    Return et
                End If
            Catch ex As Exception
                SEHErrorHandle(ex, "", "CurrentProject", mcstrModuleName)
            End Try
            Return Nothing
        End Get
    End Property

    Private Sub IHostIDEContext_SetCurrentSourceProject(vstrProjectName As String) Implements helpgen8._IHostIDEContext.SetCurrentSourceProject
        ' An empty name is ignored and the previous choice stays in force.
        If VB.Len(vstrProjectName) <= 0 Then
            Exit Sub
        End If
        Try
            Dim prj As EnvDTE.Project
            ' If the name matches no project, DesignTimeCurrentProject returns its type-priority
            ' fallback, and that project is what gets stored.
            prj = DesignTimeCurrentProject(vstrProjectName)
            If Not prj Is Nothing Then
                mobjCurrentProject = New CSourceProjectEmulator(prj)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public ReadOnly Property CurrentSourceProjectFullPath() As String
        Get
            On Error Resume Next
            Dim cp As ISourceProject = CurrentProject
            If cp Is Nothing Then
                Return ""
            Else
                ' Empty when there is no current project; otherwise the emulator's FileName.
                Return cp.FileName
            End If
        End Get
    End Property

    ''' <summary>
    ''' C++ projects are judged by IsDirty and all others by Saved; any error jumps to L0, so an
    ''' item whose state cannot be read counts as saved.
    ''' </summary>
    Private Function projectItemIsSaved(ByRef rcmp As EnvDTE.ProjectItem) As Boolean
        On Error GoTo L0
        If CurrentSourceProjectTypeName = "C++" Then
            Return Not rcmp.IsDirty
        Else
            Return rcmp.Saved ' or IsOpen, or Saved ?
        End If
L0:
        Return True
    End Function

    ''' <summary>
    ''' Walks the children depth-first and stops at the first item that is unsaved itself or has an
    ''' unsaved descendant; an error returns whatever had been found so far.
    ''' </summary>
    Private Function subItemsAreDirty(ByRef rcmp As EnvDTE.ProjectItem) As Boolean
        On Error GoTo L0
        Dim cmp1 As EnvDTE.ProjectItem
        Dim rtn As Boolean = False
        If rcmp.ProjectItems.Count > 0 Then
            For Each cmp1 In rcmp.ProjectItems
                If Not projectItemIsSaved(cmp1) Then
                    rtn = True
                    Exit For
                End If
                If subItemsAreDirty(cmp1) Then
                    rtn = True
                    Exit For
                End If
            Next
        End If
L0:
        Return rtn
    End Function

    ReadOnly Property IHostIDEContext_CurrentSourceProjectCodeIsDisabled() As Boolean Implements helpgen8._IHostIDEContext.CurrentSourceProjectCodeIsDisabled
        Get
            Return False
        End Get
    End Property


    ReadOnly Property IHostIDEContext_CurrentSourceProjectIsNewUnsaved() As Boolean Implements helpgen8._IHostIDEContext.CurrentSourceProjectIsNewUnsaved
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Dirty means some item of the current source project, at any depth, is not saved; the first
    ''' such item ends the scan, and a project that cannot be found reports not dirty.
    ''' </summary>
    ReadOnly Property IHostIDEContext_CurrentSourceProjectIsDirty() As Boolean Implements helpgen8._IHostIDEContext.CurrentSourceProjectIsDirty
        Get
            On Error Resume Next
            Dim cmp1 As EnvDTE.ProjectItem
            Dim fDirty As Boolean = False
            ' The current source project, also when one was chosen with SetCurrentSourceProject.
            Dim objPrj As EnvDTE.Project = DesignTimeCurrentProject(CurrentSourceProjectName)
            If Not objPrj Is Nothing Then
                If objPrj.ProjectItems.Count > 0 Then
                    For Each cmp1 In objPrj.ProjectItems
                        If Not projectItemIsSaved(cmp1) Then
                            fDirty = True
                            Exit For
                        End If
                        If subItemsAreDirty(cmp1) Then
                            fDirty = True
                            Exit For
                        End If
                    Next
                End If
            End If

            Return fDirty
        End Get
    End Property

    Public ReadOnly Property CurrentSourceProjectLocation() As String Implements helpgen8._IHostIDEContext.CurrentSourceProjectLocation
        Get
            On Error Resume Next
            Dim cp As ISourceProject = CurrentProject
            If cp Is Nothing Then
                Return ""
            Else
                ' Empty when there is no current project; otherwise the emulator's Folder.
                Return cp.Folder
            End If
        End Get
    End Property

    Public ReadOnly Property CurrentSourceProjectName() As String Implements helpgen8._IHostIDEContext.CurrentSourceProjectName
        Get
            On Error Resume Next
            Dim cp As ISourceProject = CurrentProject
            If cp Is Nothing Then
                Return ""
            Else
                ' Empty when there is no current project; otherwise the emulator's Name, which
                ' other members pass back into DesignTimeCurrentProject.
                Return cp.Name
            End If
        End Get
    End Property

    Public ReadOnly Property CurrentSourceProjectTypeName() As String Implements helpgen8._IHostIDEContext.CurrentSourceProjectTypeName
        Get
            On Error Resume Next
            ' Design time returns the emulator's project type, except that an empty type or one
            ' starting with "?" becomes empty text; runtime always reports "VS.NET". For example
            ' "?x" gives "" and "C++" is returned as is.
            If IsRunTime = False Then
                '' We are in "runtime" IN DESIGN MODE
                Dim s As String
                Dim cp As ISourceProject = CurrentProject
                If cp Is Nothing Then
                    Return ""
                Else
                    s = cp.ProjectType
                    If s.Length = 0 Then
                        Return ""
                    End If
                    If (s.Substring(0, 1) = "?") Then
                        Return ""
                    Else
                        Return s
                    End If
                End If

            Else
                '' We are in RunTime
                Return "VS.NET"
            End If
            Return ""
        End Get
    End Property

    Public ReadOnly Property FormNamePrefix() As String Implements helpgen8._IHostIDEContextCommands.FormNamePrefix
        Get
            ' Fixed prefix; the form processing paths above ask the processor for its own prefix
            ' rather than reading this property.
            Return "dlg"
        End Get
    End Property

    Private Sub IHostIDEContext_HideIDEWindows() Implements helpgen8._IHostIDEContext.HideIDEWindows
        ' Hides each visible window that is not a Document window and not captioned Start Page,
        ' recording it so ResetIDEWindows can restore it. An error jumps to L0, keeping the
        ' windows hidden so far in the new collection.
        On Error GoTo L0

        Dim objWin As EnvDTE.Window
        ' VS.NET
        ' Note: I tested it in VB.NET and it seems to do the work
        mcolIDEWindows = New Collection
        For Each objWin In mobjApp.Windows
            ' Option Compare Text makes both comparisons here ignore case.
            If objWin.Kind.ToString <> "Document" AndAlso objWin.Caption <> "Start Page" Then
                If objWin.Visible Then
                    objWin.Visible = False
                    mcolIDEWindows.Add(objWin)
                End If
            End If
        Next
L0:
    End Sub

    Public ReadOnly Property HostAppMainWindowHWnd() As Integer Implements helpgen8._IHostIDEContext.HostAppMainWindowHWnd
        Get
            On Error Resume Next
            ' In runtime mode mobjApp is Nothing; the error is skipped and the property returns 0.
            Return mobjApp.MainWindow.HWnd
        End Get
    End Property

    Public Sub IHostIDEContextCommands_HourglassOff() Implements helpgen8._IHostIDEContextCommands.HourglassOff
        ' Nested On/Off pairs restore the saved cursor only when the count drops to zero. For
        ' example On, On, Off, Off restores on the second Off only; an extra Off below zero
        ' restores it again.
        mintHGCallLevel -= 1
        If mintHGCallLevel <= 0 Then
            '' Note: I added this line in Beta to restore conflictive mouse pointers (provided from design)
            System.Windows.Forms.Cursor.Current = mMousePointer
        End If

    End Sub

    Public Sub IHostIDEContextCommands_HourglassOffFinal() Implements helpgen8._IHostIDEContextCommands.HourglassOffFinal
        ' Resets the nesting count regardless of how many On calls are outstanding, so the next
        ' HourglassOn saves the pointer afresh.
        mintHGCallLevel = 0
        System.Windows.Forms.Cursor.Current = mMousePointer
    End Sub

    Public Sub IHostIDEContextCommands_HourglassOn() Implements helpgen8._IHostIDEContextCommands.HourglassOn
        '' Only save the current pointer state if HG was previously off...
        If mintHGCallLevel <= 0 Then
            mMousePointer = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' Processing pending messages lets the wait cursor appear before the long work starts.
            Me.myDoevents()
            mintHGCallLevel = 0
        End If
        mintHGCallLevel += 1
    End Sub

    Public Sub myDoevents()
        ' DoEvents can let other code change the current cursor, so it is saved and put back
        ' afterwards; this keeps the hourglass set by HourglassOn in place.
        Dim savepointer As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Cursor.Current = savepointer
    End Sub

    Public Sub IHostIDEContextCommands_ProgressMeterInit(vstrMsg As String, vlngMaxVal As Integer) Implements helpgen8._IHostIDEContextCommands.ProgressMeterInit
        ' Shows the status-bar progress from 1 up to vlngMaxVal and records the message and
        ' maximum for later redraws. The flags are set only after the status-bar call succeeds,
        ' and any failure, such as having no DTE, is silently ignored.
        Try
            mstrProgressMeterMsg = ReplaceSpecialCharsToNormalChars(vstrMsg)
            With mobjApp.StatusBar
                .Progress(True, mstrProgressMeterMsg, 1, vlngMaxVal)
            End With
            mfProgressMeterOn = True
            mfProgressMeterVisible = True
            mlngProgressMeterMaxValue = vlngMaxVal
        Catch ex As Exception
        End Try
    End Sub


    Public Sub IHostIDEContextCommands_ProgressMeterRemove() Implements helpgen8._IHostIDEContextCommands.ProgressMeterRemove
        ' Clearing both flags makes later ProgressMeterToggle and ProgressMeterUpdate calls do
        ' nothing until the next ProgressMeterInit.
        Try
            With mobjApp.StatusBar
                .Progress(False)
                .Highlight(False)
                .Clear()
            End With
            mfProgressMeterOn = False
            mfProgressMeterVisible = False
        Catch ex As Exception
        End Try
    End Sub

    Public Sub IHostIDEContextCommands_ProgressMeterToggle(vfOn As Boolean) Implements helpgen8._IHostIDEContextCommands.ProgressMeterToggle
        ' Each call flips visibility while the meter is on: hiding clears the status bar, and
        ' showing redraws it from the stored message, current value and maximum. The vfOn argument
        ' does not decide the direction.
        Try
            If mfProgressMeterOn = True Then
                If mfProgressMeterVisible = True Then
                    mfProgressMeterVisible = False
                    With mobjApp.StatusBar
                        .Clear()
                    End With
                Else
                    mfProgressMeterVisible = True
                    With mobjApp.StatusBar
                        .Progress(True, mstrProgressMeterMsg, mlngProgressMeterCurValue, mlngProgressMeterMaxValue)
                    End With
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub IHostIDEContextCommands_ProgressMeterUpdate(vlngCurVal As Integer) Implements helpgen8._IHostIDEContextCommands.ProgressMeterUpdate
        ' Updates are kept only while the meter is visible. For example Init with max 10,
        ' Update(4), Toggle, Update(6), Toggle shows 4 of 10 again, because the hidden update was
        ' not stored.
        Try
            If mfProgressMeterVisible = True Then
                mlngProgressMeterCurValue = vlngCurVal
                With mobjApp.StatusBar
                    .Progress(True, mstrProgressMeterMsg, mlngProgressMeterCurValue, mlngProgressMeterMaxValue)
                End With
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public ReadOnly Property ReportNamePrefix() As String Implements helpgen8._IHostIDEContextCommands.ReportNamePrefix
        Get
            ' Fixed prefix reported for report components.
            Return "rpt_"
        End Get
    End Property

    Private Sub IHostIDEContext_ResetIDEWindows() Implements helpgen8._IHostIDEContext.ResetIDEWindows
        ' Shows again the windows HideIDEWindows recorded; the collection is cleared at L0
        ' whatever happens, so a second reset, or a reset with no earlier hide, restores nothing.
        On Error GoTo L0

        '' Un-Trap Errors ?
        '' Whet an error occurs, it must mean that the object cannot be used :-))

        Dim objWin As EnvDTE.Window
        ' VS.NET - 
        ' Note: The code below seems to work
        For Each objWin In mcolIDEWindows
            objWin.Visible = True
        Next
L0:
        mcolIDEWindows = Nothing
    End Sub

    ''' <summary>
    ''' Saves the item when Saved reports False or IsDirty reports True, returning 1 for a save and
    ''' 0 otherwise; any error returns 0.
    ''' </summary>
    Private Function saveProjectItemIfDirty(ByRef ecmp As EnvDTE.ProjectItem) As Integer
        On Error GoTo L0

        '' We don't want to save certain components
        If Not componentIsSaved(ecmp) Then
            ecmp.Save()   '' vs.net
            Return 1
        End If

        If ecmp.IsDirty = True Then
            ecmp.Save()   '' vs.net
            Return 1
        End If

L0:
        Return 0
    End Function

    Private Function saveProjectItems(ByRef rcmp As EnvDTE.ProjectItem) As Integer
        ' Recursively saves every unsaved descendant of rcmp and returns the number of successful
        ' saves, which SaveMakeRun adds up to decide whether the project file needs saving.
        Dim rtn As Integer = 0
        Try
            Dim pc As EnvDTE.ProjectItem

            If Not rcmp.ProjectItems Is Nothing Then
                For Each pc In rcmp.ProjectItems
                    If Not componentIsSaved(pc) Then
                        ' saveProjectItemIfDirty is called once per file of the item, and each
                        ' call that saves adds 1 to the count.
                        For idx As Integer = 1 To pc.FileCount
                            rtn += saveProjectItemIfDirty(pc)
                        Next
                    End If
                    rtn += saveProjectItems(pc)
                Next
            End If
        Catch ex As Exception
            SEHErrorHandle(ex, "", "saveProjectItems", mcstrModuleName)
        End Try
        Return rtn
    End Function

    Private Sub saveCurrentProject()
        ' Saves the project through the emulator; any error is ignored.
        On Error GoTo L0
        Dim prj As ISourceProject = CurrentProject
        If prj Is Nothing = False Then
            prj.Save()
        End If
L0:
    End Sub

    Private Function componentIsSaved(ByRef rcmp As EnvDTE.ProjectItem) As Boolean
        ' It could happen that a member of a VBProject is opened because for instance it was double clicked on the VBP tree
        ' View but it was never activated. In that case, the property IsDirty returns a error object, telling that in that    !
        ' moment it was impossible to determine if the component was or was not "dirty".
        ' In that situation, better skip the component as if it was not dirty and do not save it.

        Try
            ' When Saved cannot be read the item counts as saved and is not saved, as the note
            ' above explains.
            Return rcmp.Saved
        Catch
            Return True
        End Try
    End Function

    Public Sub IHostIDEContextCommands_SaveMakeRun(vfSaveAppChanges As Boolean, vfMakeApp As Boolean, vfRunApp As Boolean) Implements helpgen8._IHostIDEContextCommands.SaveMakeRun
        ' Only the save step is done here: with vfSaveAppChanges, unsaved top-level items and all
        ' their descendants are saved, and the project itself is saved only when at least one item
        ' was. Messages are then pumped, keeping the cursor as it was.
        Try
            Dim cmp As EnvDTE.ProjectItem
            Dim nFiles As Short
            Dim intCompSaves As Integer = 0
            Dim exePath, exeName As String

            Dim prj As ISourceProject = CurrentProject
            exePath = ""
            exeName = ""

            '' Save all components
            If prj Is Nothing = False Then
                If vfSaveAppChanges Then
                    For Each cmp In prj.ProjectItemsCustomCollection
                        ' The property Saved is true if the component document has        !
                        ' not been changed since last saving it or since opening it      !
                        ' For applications maybe the file could have been opened,        !
                        ' but not yet changed ...                                        !
                        If Not componentIsSaved(cmp) Then
                            For nFiles = 1 To cmp.FileCount
                                intCompSaves = intCompSaves + saveProjectItemIfDirty(cmp)
                            Next
                        End If
                        intCompSaves = intCompSaves + saveProjectItems(cmp)
                    Next
                    If intCompSaves > 0 Then
                        saveCurrentProject()
                    End If
                End If

            End If
            myDoevents()
        Catch ex As Exception
            SEHErrorHandle(ex, "", "IHostIDEContextCommands_SaveMakeRun", mcstrModuleName)
        End Try
    End Sub

    Public Sub IHostIDEContextCommands_SetHelpFileForCurrentSourceProject(vstrHelpFileFullPath As String) Implements helpgen8._IHostIDEContextCommands.SetHelpFileForCurrentSourceProject
        ' Has no effect; the callback of the same name therefore changes nothing.
        On Error Resume Next
        ' This method doesn't make sense 
    End Sub

    Private Function vbpNameTrick(ByRef vbp As Object) As String
        On Error Resume Next
        ' Returns the project's Name when isLegalProject accepts it, and empty text otherwise.
        If isLegalProject(CType(vbp, EnvDTE.Project)) Then
            Return CType(vbp, EnvDTE.Project).Name
        End If
        Return ""
    End Function

    '#SANITY_CHECK
    Public ReadOnly Property SourceProjectsList() As String Implements helpgen8._IHostIDEContext.SourceProjectsList
        Get
            ' Joins the names of all solution projects with "|". For A, B the result is "A|B"; the
            ' separator is added before the name is checked, so A, "", B gives "A||B", while a
            ' leading empty name leaves no slot.
            Dim rtn As String = ""
            Dim crr As EnvDTE.Project
            Dim ceml As CSourceProjectEmulator
            Dim s1 As String

            '' VS.NET
            For Each crr In mobjApp.Solution.Projects
                If Len(rtn) > 0 Then rtn &= "|"
                ceml = New CSourceProjectEmulator(crr)
                s1 = ceml.Name
                If Len(s1) > 0 Then
                    rtn &= s1
                End If
            Next
            Return rtn
        End Get
    End Property

    '#SANITY_CHECK
    ReadOnly Property CurrentProject2() As Object Implements helpgen8._IHostIDEContext.CurrentProject
        Get
            Try
                ' Exposes the same ISourceProject that CurrentProject computes, typed as Object
                ' for the interface.
                Return CurrentProject
            Catch
            End Try
            Return Nothing
        End Get
    End Property

    '#RESERVED_METHODS
    Private Function GetCurrentProjectItemByName(vstrItemName As String) As Object Implements helpgen8._IHostIDEContext.GetCurrentProjectItemByName
        Try
            ' Interface entry point for the item search; exceptions are swallowed and give
            ' Nothing.
            Return CurrentProjectItemByName(vstrItemName)
        Catch ex As Exception

        End Try
        Return Nothing
    End Function


    '#SANITY_CHECK
    Public ReadOnly Property IDE2() As Object Implements helpgen8._IHostIDEContext.IDE
        Get
            Try
                ' The raw DTE, which is Nothing in runtime mode.
                Return mobjApp
            Catch
            End Try
            Return Nothing
        End Get
    End Property

    Private Function IHostIDEContextCommands_ActivateControl(vstrControlFullPath As String, vfRuntime As Boolean, vfSetFocus As Boolean) As Boolean Implements helpgen8._IHostIDEContextCommands.ActivateControl
        '' Called from DBE in VB6 + application makefile build - Haven't been tested in C++ ...
        Dim rtn As Boolean
        ' Splits the dotted control path, takes its second segment as the form name and drives the
        ' private ActivateControl on that form. Design time wraps the project item and then
        ' reactivates its designer window; runtime wraps the form at CurrentFormHWND and always
        ' passes vfRuntime as True.
        Dim coll As Collection
        Dim dlg As clsWinForm
        Dim dlgActual As clsWinForm
        Dim fwcMdi As EnvDTE.ProjectItem
        Dim strFormName As String
        Dim objFormProcessor As helpgen8.IClientFormProcessor
        Dim frmFormToActivate As System.Windows.Forms.Form
        Try
1:
            coll = CollectionFromControlPath(vstrControlFullPath)
            ' The Collection is 1-based, so item 2 is the second segment: in
            ' "x.frmMain.Button.cmdOK" the form name is "frmMain".
            strFormName = CStr(coll.Item(2))
            If Not IsRunTime Then
                objFormProcessor = New C4_IDEVSNetFormProcessor
                ' Instantiate a winform object associated with the winform on the current Active Project Item
                fwcMdi = Me.CurrentProjectItemByName(strFormName)
                dlg = New clsWinForm(fwcMdi, Me, objFormProcessor.FormNamePrefix, "")
                dlgActual = CType(objFormProcessor.FindActualFormOfComponent(dlg), clsWinForm)
                '' Then activate the ActionBar/Tab/Frame/Ctrl...
                rtn = Me.ActivateControl(objFormProcessor, dlg, vstrControlFullPath, vfRuntime, vfSetFocus)
                '' May be add a new method to un-verbose mobjClsWinForm
                dlg.DesignerWindowActivate()

            Else
                '' Instantiate a winform object associated with
                '' the winform shown on screen at mobjScreenshotRuntimeContext.FormDlgId
                frmFormToActivate = GetWinFormByHwnd(mobjScreenshotRuntimeContext.CurrentFormHWND)
                objFormProcessor = New C4_IDEVSNetFormProcessor(True)
                dlg = New clsWinForm(frmFormToActivate, Me, objFormProcessor.FormNamePrefix)
                rtn = Me.ActivateControl(objFormProcessor, dlg, vstrControlFullPath, True, vfSetFocus)
            End If
            ' Pending messages are processed after activation so tab changes and focus take effect
            ' before the result is returned.
            objFormProcessor.myDoevents()
            Return rtn
        Catch ex As Exception
            SEHErrorHandle(ex, "", "IHostIDEContextCommands_ActivateControl", mcstrModuleName)
            Return False
        End Try
    End Function

    Private Function CollectionFromControlPath(vstrControlPath As String) As Collection
        '' Split the strKey and Add each value to a new String Collection
        Dim rtn As New Collection
        ' Each dot-separated segment becomes one item in order; "a.b.c" gives items 1 to 3, and an
        ' empty path gives a single empty item.
        Dim arrStrings() As String = Split(vstrControlPath, ".")
        Dim i As Integer
        For i = LBound(arrStrings) To UBound(arrStrings)
            rtn.Add(arrStrings(i))
        Next
        Return rtn
    End Function

    Private Function ActivateControl(ByRef robjFormProcessor As helpgen8.IClientFormProcessor, ByRef rfrmActual As Object, vstrControlFullPathPath As String, vfRuntime As Boolean, vfSetFocus As Boolean) As Boolean
        ' Walks the control path after its first two segments as pairs of type name and control
        ' name, each pair optionally followed by an "[n]" index. Outside "Page" pairs, runtime
        ' calls find the control by name (or take Controls(n) when indexed) and focus it unless it
        ' is a Frame. A "Page" pair selects tab n on the TabControl named just before it. Returns
        ' False after logging any error.
        Try
            '' Bug fix ... frame navigation ... included managment of #<index> for frames
            ''             fixed also the "settings random value" issue
            Dim ctl1, chd As Object
            Dim dlg As clsWinForm
            Dim arrNames As String()
            Dim Top As Boolean = True
            Dim strForm As String
            Dim strObjKind As String
            Dim strName As String
            Dim ctlTab As System.Windows.Forms.TabControl
            Dim intCollIdx As Integer
            Dim intTidx As Integer
            Dim strCurTypeName As String
            ctl1 = Nothing
            dlg = Nothing
            chd = Nothing
10:
            ' For example "P.dlgMain.Tab.tabMain.Page.pgGeneral.[1].Button.cmdOK" gives indexes 0
            ' to 8, with "[1]" at index 6.
            arrNames = Split(vstrControlFullPathPath, ".")

20:
            strForm = arrNames(0)
30:
            strName = arrNames(1)
40:
            dlg = CType(rfrmActual, clsWinForm)
50:
            If vfRuntime Then
60:
                '' QDS 2191 Minimized window: the restore button gets the focus and the key input stops doing something
                If vfSetFocus Then
70:
                    dlg.SetFocus()
80:
                End If
90:
            End If
100:
            Top = True
110:
            ' Index 2 is the first type name; in the example that is "Tab", paired with "tabMain"
            ' at 3.
            intCollIdx = 2 '' First item in the name + First item in the form name + 1 to move to the nex item in the string array arrNames
120:
            While Top = True
130:
                intTidx = -1
140:
                strCurTypeName = arrNames(intCollIdx)

150:
                strObjKind = arrNames(intCollIdx + 1)
160:
                If intCollIdx + 2 <= UBound(arrNames) Then
170:
                    If VB.Left(arrNames(intCollIdx + 2), 1) = "[" Then
180:
                        ' Mid drops the "[" and Val reads digits up to the "]", so "[1]" gives 1
                        ' and "[12]" gives 12.
                        intTidx = Val(VB.Mid(arrNames(intCollIdx + 2), 2))
190:
                    End If
200:
                End If
210:
                ' At design time the non-Page branch does nothing, so only tab page selection
                ' happens.
                If strCurTypeName <> "Page" Then
220:
                    If vfRuntime = True Then
230:
                        If intTidx = -1 Then
240:
                            '' Quick fix
241:
                            ctl1 = dlg.GetControlByName(Nothing, strObjKind)
250:
                        Else
260:
                            ' With an index the control is taken from the form's Controls by
                            ' position rather than by name.
                            ctl1 = dlg.Controls(intTidx)
270:
                        End If
280:
                        If vfSetFocus = True Then
290:
                            ' Frames are skipped when focusing; every other control type gets
                            ' Focus.
                            If strCurTypeName <> "Frame" Then   '' in VB6 the Frames do not support the .SetFocus() method !!! Frames do not suports it directly
300:
                                ctl1.Focus()
310:
                            End If
320:
                        End If
330:
                    End If
340:
                Else
350:
                    ' The TabControl is the control named just before the Page pair: in the
                    ' example, at index 4, arrNames(3) is "tabMain".
                    ctl1 = dlg.GetControlByName(Nothing, arrNames(intCollIdx - 1))
360:
370:
                    ctlTab = CType(ctl1, System.Windows.Forms.TabControl)
380:
                    ' The bracket index is the tab to show, so "[1]" selects the second tab; with
                    ' no index intTidx is -1.
                    ctlTab.SelectedIndex = intTidx
390:
                    robjFormProcessor.myDoevents()
400:
                End If
410:
                If intTidx <> -1 Then
420:
                    ' An index segment takes an extra slot, so the next pair starts one place
                    ' further on.
                    intCollIdx = intCollIdx + 1
430:
                End If
440:
                intCollIdx = intCollIdx + 2
450:
                ' In the example the index moves 2, then 4, then 7, then 9; at 9 it passes the
                ' upper bound of 8 and the loop ends after handling "Button.cmdOK".
                If intCollIdx >= UBound(arrNames) Then
460:
                    Top = False
470:
                End If
480:
            End While
490:

            Return True
        Catch ex As Exception
            SEHErrorHandle(ex, "", "ActivateControl", mcstrModuleName)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Does nothing; ProcessCallBack also treats the matching callback names as no-ops.
    ''' </summary>
    Private Sub IHostIDEContextCommands_CorrectInsideWidthAndHeight(vlngObjType As Integer, vstrObjName As String, vfCompIsInDesignView As Boolean) Implements helpgen8._IHostIDEContextCommands.CorrectInsideWidthAndHeight
    End Sub

    ''' <summary>
    ''' Does nothing, like CorrectInsideWidthAndHeight.
    ''' </summary>
    Private Sub IHostIDEContextCommands_ResetInsideWidthAndHeight(vlngObjType As Integer, vstrObjName As String, vfCompIsInDesignView As Boolean) Implements helpgen8._IHostIDEContextCommands.ResetInsideWidthAndHeight
    End Sub

    Private Sub IHostIDEContextCommands_SetComponentHelp(vlngCompType As Integer, vstrCompName As String, vlngHelpContextId As Integer) Implements helpgen8._IHostIDEContextCommands.SetComponentHelp
        ' At design time the named project item is wrapped and the form processor sets
        ' vlngHelpContextId on it, with the wrapper passed as both the component and its form.
        Try
            If IsRunTime = False Then
                Dim objFormProcessor As helpgen8.IClientFormProcessor = New C4_IDEVSNetFormProcessor
                '' Get Design-Time Project Item
                Dim objPrjItem1 As EnvDTE.ProjectItem = Me.CurrentProjectItemByName(vstrCompName)
                Dim strSourceProjectTypeName As String = CurrentSourceProjectTypeName
                '' Instantiate clsWinForm object
                Dim objMyWinForm As New clsWinForm(objPrjItem1, Me, objFormProcessor.FormNamePrefix, strSourceProjectTypeName)
                objFormProcessor.SetComponentHelpContextId(objMyWinForm, objMyWinForm, vlngHelpContextId)
            Else
                '' We are in RunTime
                '' Instantiate a winform object associated with the 
                '' winform displayed on screen at the moment that this method is called
                Dim frmWinForm As System.Windows.Forms.Form = GetWinFormByHwnd(Integer.Parse(vstrCompName))
                Dim objFormProcessor As helpgen8.IClientFormProcessor = New C4_IDEVSNetFormProcessor(True)
                Dim objMyWinForm As New clsWinForm(frmWinForm, Me, objFormProcessor.FormNamePrefix)
            End If
        Catch ex As Exception
            SEHErrorHandle(ex, "", "IHostIDEContextCommands_SetComponentHelp", mcstrModuleName)
        End Try
    End Sub

    Private ReadOnly Property IHostIDEContext_IDEDisplayModelIsMDI() As Boolean Implements helpgen8._IHostIDEContext.IDEDisplayModelIsMDI
        Get
            ' Always reports an MDI display model.
            Return True
        End Get
    End Property

    'the ByVal argument is the Pointer to the Window, and may not be needed
    ' If it's not needed, you can use the ActiveWindow property of the DTE object
    Private Function GetWinFormNameByHwnd(ByVal vintHwnd As Integer) As String
        ' Control.FromHandle finds only handles of Windows Forms controls in this process, so
        ' other windows give "". A handle of a control that is not a Form makes the cast throw,
        ' which also gives "".
        Try
            Dim thisform As System.Windows.Forms.Form
            Dim wnd As New IntPtr(vintHwnd)
            thisform = CType(System.Windows.Forms.Control.FromHandle(wnd), System.Windows.Forms.Form)
            If Not thisform Is Nothing Then
                Return thisform.Name
            End If
            Return ""
        Catch
            Return ""
        End Try
    End Function

    'the ByVal argument is the Pointer to the Window, and may not be needed
    ' If it's not needed, you can use the ActiveWindow property of the DTE object
    Private Function GetWinFormByHwnd(ByVal vintHwnd As Integer) As System.Windows.Forms.Form
        ' Same lookup as GetWinFormNameByHwnd but returns the Form itself, or Nothing when the
        ' handle is not a form of this process.
        Try
            Dim thisform As System.Windows.Forms.Form
            Dim wnd As New IntPtr(vintHwnd)   '' ' Pointer to the window
            thisform = CType(System.Windows.Forms.Control.FromHandle(wnd), System.Windows.Forms.Form)
            If Not thisform Is Nothing Then
                Return thisform
            Else
                Return Nothing
            End If
        Catch
            Return Nothing
        End Try
    End Function


    ''
    '' Note: This property could khow something about the current runtime
    '' And uses that to find out how to call runtime functions to change the runtime status
    ''
    Private ReadOnly Property IsRunTime() As Boolean
        Get
            '' True if in "runtime"
            Return mobjApp Is Nothing
        End Get
    End Property


    '' Notes:
    '' 1. When performing true runtime actions for .Net applications (not code only)
    '' Not all apps support us using directly the mobjApp object
    '' --> possibility of scenarios where mobjApp is I_UNKNOWN
    '' This scenario will explain some of the code in the property IsRunTime ... but
    '' I guess it's also valid for VB6 and .Net Applications ...



    '' This is the modern "runtime" implementation.
    '' It works by running everything inside the Target App code child
    Friend Function TakeScreenshot(vstrObjectType As String, vstrObjectName As String, vstrPicFullPath As String, vstrHtmlFullPath As String) As Boolean
        ' vstrObjectName must be a form's window handle in decimal, and vstrObjectType must be
        ' numeric text. The form's picture goes to vstrPicFullPath and its XML to vstrHtmlFullPath.
        ' The result is True when both are written and False otherwise.
        Dim objFormProcessor As helpgen8.IClientFormProcessor
        Dim strFormNamePrefix As String
        Dim fCompIsInDesignView As Boolean
        Dim strSourceProjectTypeName As String

        ' The processor is created twice: first only to read the form name prefix, then with True
        ' (Not fCompIsInDesignView) to do the capture. Get_ receives 0 for the host IDE window
        ' handle and True for keeping the object open.
        Try
            '' #1 - Get the form name prefix
            objFormProcessor = New C4_IDEVSNetFormProcessor
            strFormNamePrefix = objFormProcessor.FormNamePrefix
            '' end of #1

            fCompIsInDesignView = False
            ' Same type name that CurrentSourceProjectTypeName reports in runtime mode.
            strSourceProjectTypeName = "VS.NET"

            Dim fReplaceHtml As Boolean = True
            Dim intPictureSaveType As Long = -1

            '' #2 - Get a Winforms Client Wrapper on the object
            Dim frmWinForm As System.Windows.Forms.Form = GetWinFormByHwnd(Integer.Parse(vstrObjectName))                      '' Get a reference to the Winform set by the last call to the OnClick method
            Dim ctlMyWinForm As New clsWinForm(frmWinForm, Me, strFormNamePrefix)
            '' end of #2

            '' #3 - Get a ClientForm Processor to process the screenshot
            objFormProcessor = New C4_IDEVSNetFormProcessor(Not fCompIsInDesignView)
            '' end of #3

            '' #4 - Get a const ClientUIObjecet to process the screenshot
            Dim objCObject As New CClientUIObjectRawXml
            Dim strRtn As String
            '' The live form stays open: there is no host IDE window.
            strRtn = objCObject.Get_(objFormProcessor, CInt(vstrObjectType), ctlMyWinForm,
                                     0, fCompIsInDesignView, strSourceProjectTypeName,
                                     True, Me.CurrentSourceProjectName)
            '' end of #4

            '' #5 - Save the picture and the XML to the given paths
            Dim lngPicResult As Integer = (New helpgen8.Screenshot).TakeWindowScreenshot(Integer.Parse(vstrObjectName), intPictureSaveType,
                                     IO.Path.GetDirectoryName(vstrPicFullPath), IO.Path.GetFileName(vstrPicFullPath))
            ' The append flag is Not fReplaceHtml, which is False, so an existing XML file is
            ' overwritten.
            VB.FileIO.FileSystem.WriteAllText(vstrHtmlFullPath, strRtn, Not fReplaceHtml)
            '' end of #5

            '' #9
            objFormProcessor.Terminate()   '' Only in screenshot code
            objFormProcessor = Nothing     '' Only in screenshot code
            '' end of #9

            Return lngPicResult = 0
        Catch ex As Exception
            SEHErrorHandle(ex, "", "TakeScreenshot", mcstrModuleName)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fixed: this host never reports such a project.
    ''' </summary>
    Public ReadOnly Property CurrentSourceProjectIsMDEorADE() As Boolean Implements helpgen8._IHostIDEContext.CurrentSourceProjectIsMDEorADE
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property IHostIDEContextCommands_SourceTablesList() As String
        Get
            ' Not tied to the interface; ProcessCallBack answers GetSourceTablesList with ""
            ' directly.
            Return ""
        End Get
    End Property

    Private ReadOnly Property IHostIDEContextCommands_GetComponentDescription(vstrCompName As String) As String

        Get
            ' Also fixed at "", matching the GetComponentDescription reply in ProcessCallBack.
            Return ""
        End Get
    End Property

    Public ReadOnly Property TableNamePrefix() As String Implements helpgen8._IHostIDEContextCommands.TableNamePrefix
        Get
            ' Fixed prefix reported for table components.
            Return "tbl"
        End Get
    End Property

    Public ReadOnly Property CurrentSourceProjectIsADPorADE() As Boolean Implements helpgen8._IHostIDEContext.CurrentSourceProjectIsADPorADE
        Get
            ' Always False for this host.
            Return False '' NOT VALID FOR THIS PROVIDER
        End Get
    End Property



    Public ReadOnly Property MacroNamePrefix() As String Implements helpgen8._IHostIDEContextCommands.MacroNamePrefix
        Get
            ' Fixed prefix reported for macro components.
            Return "mcr"
        End Get
    End Property

    Public ReadOnly Property QueryNamePrefix() As String Implements helpgen8._IHostIDEContextCommands.QueryNamePrefix
        Get
            ' Fixed prefix reported for query components.
            Return "qry"
        End Get
    End Property

    Public Property UseProjectGroupAsSource As Boolean Implements helpgen8._IHostIDEContext.UseProjectGroupAsSource
        Get
            ' Same field the SetUseProjectGroupAsSourceFlag callback sets;
            ' CurrentProjectItemByName reads it into a local at the start of each search.
            Return mfUseProjectGroupAsSource
        End Get
        Set(value As Boolean)
            mfUseProjectGroupAsSource = value
        End Set
    End Property
End Class
