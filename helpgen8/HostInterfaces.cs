/*
 * Declares, with no bodies, the interfaces the add-in implements for the help generator:
 * _IHostIDEContext about the host and its source projects, _IHostIDEContextCommands acting on
 * components given by type code and name, and IClientFormProcessor acting on component, form and
 * control objects passed as object. Each I-prefixed context interface only re-exposes its
 * underscore-prefixed one. Results mostly come back through ref arguments rather than return
 * values.
 */
namespace helpgen8 {
  // The interfaces the add-in implements for the help generator, with the members that
  // C4_IDEVSNetContext.vb and C4_IDEVSNetFormProcessor.vb implement.
  public interface _IHostIDEContext {
    int Connect(object robjApp);
    int Disconnect();
    /// <summary>
    /// Takes an XML command text and returns a string, the same pair the HelpGenClientCallBack
    /// delegates carry as vstrXmlCommand and ref rstrResult.
    /// </summary>
    string ProcessCallBack(string vstrXmlCommand);
    bool AreThereAnySourceProjectsOpened { get; }
    string CurrentObjectName { get; }
    /// <summary>
    /// Typed int; HelpGenObjectType names Form as 2 and Report as 3.
    /// </summary>
    int CurrentObjectType { get; }
    void SetCurrentSourceProject(string vstrProjectName);
    bool CurrentSourceProjectCodeIsDisabled { get; }
    bool CurrentSourceProjectIsNewUnsaved { get; }
    bool CurrentSourceProjectIsDirty { get; }
    string CurrentSourceProjectLocation { get; }
    string CurrentSourceProjectName { get; }
    string CurrentSourceProjectTypeName { get; }
    void HideIDEWindows();
    int HostAppMainWindowHWnd { get; }
    void ResetIDEWindows();
    string SourceProjectsList { get; }
    object CurrentProject { get; }
    object GetCurrentProjectItemByName(string vstrItemName);
    object IDE { get; }
    bool IDEDisplayModelIsMDI { get; }
    bool CurrentSourceProjectIsMDEorADE { get; }
    bool CurrentSourceProjectIsADPorADE { get; }
    /// <summary>
    /// The only member of this interface with a setter.
    /// </summary>
    bool UseProjectGroupAsSource { get; set; }
  }

  /// <summary>
  /// Declares nothing beyond _IHostIDEContext; IHostIDEContextCommands stands to
  /// _IHostIDEContextCommands the same way.
  /// </summary>
  public interface IHostIDEContext : _IHostIDEContext {
  }

  public interface _IHostIDEContextCommands {
    /// <summary>
    /// Both flags default to false, so a call with only a type and a name passes false for each.
    /// </summary>
    int ActivateComponent(int vlngCompType, string vstrCompName, bool vfForceOpenInDesignView = false, bool vfHidden = false);
    void CloseComponent(int vlngCompType, string vstrCompName, bool vfSave);
    bool ComponentExists(int vlngCompType, string vstrCompName);
    string FormNamePrefix { get; }
    void HourglassOff();
    void HourglassOffFinal();
    void HourglassOn();
    void ProgressMeterInit(string vstrMsg, int vlngMaxVal);
    void ProgressMeterRemove();
    void ProgressMeterToggle(bool vfOn);
    void ProgressMeterUpdate(int vlngCurVal);
    string ReportNamePrefix { get; }
    void SaveMakeRun(bool vfSaveAppChanges, bool vfMakeApp, bool vfRunApp);
    void SetHelpFileForCurrentSourceProject(string vstrHelpFileFullPath);
    /// <summary>
    /// The ScreenshotDispatcher's ActivateControl command carries paths shaped like
    /// Form.&lt;form&gt;.TabControl.&lt;tab&gt;.Page.&lt;page&gt;.[&lt;index&gt;].
    /// </summary>
    bool ActivateControl(string vstrControlFullPath, bool vfRuntime, bool vfSetFocus);
    /// <summary>
    /// Matches IClientFormProcessor's method of the same name, but names the object by type and
    /// name instead of passing it by ref.
    /// </summary>
    void CorrectInsideWidthAndHeight(int vlngObjType, string vstrObjName, bool vfCompIsInDesignView);
    void ResetInsideWidthAndHeight(int vlngObjType, string vstrObjName, bool vfCompIsInDesignView);
    void SetComponentHelp(int vlngCompType, string vstrCompName, int vlngHelpContextId);
    string TableNamePrefix { get; }
    string MacroNamePrefix { get; }
    string QueryNamePrefix { get; }
  }

  public interface IHostIDEContextCommands : _IHostIDEContextCommands {
  }

  /// <summary>
  /// Components, forms, reports and controls travel as object and mostly by ref, so an
  /// implementation can both read an argument and assign a new value to it.
  /// </summary>
  public interface IClientFormProcessor {
    int ActivateComponent(ref object robjComp);
    void ActualFormClose(ref object robjComp, ref object rfrm, bool vfSave = false);
    void ActualReportClose(ref object robjComp, ref object rrpt, bool vfSave = false);
    int BorderStyle(ref object rfrmActual);
    string ComponentCaptionGet(ref object robjComp);
    string ComponentTypeName(ref object robjComp);
    string ComponentWindowCaptionGet(ref object robjComp);
    string ControlCaptionGet(ref object TheControl);
    string ControlNameGet(ref object TheControl);
    object ControlsCollectionGet(ref object rctl);
    string ControlSectionName(ref object rctl);
    int ControlSectionOffsetX(ref object rctl);
    int ControlSectionOffsetY(ref object rctl);
    int ControlSectionTitleHeight(ref object rctl);
    string ControlSeedTextGet(ref object rfrmActual, ref object rctl);
    void CorrectInsideWidthAndHeight(int vlngObjectType, ref object rfrm, bool vfCompIsInDesignView);
    int DisplayModel();
    /// <summary>
    /// The optional flags come in the order hidden, then force design view: the reverse of
    /// ActivateComponent in _IHostIDEContextCommands, so positional calls must not be copied
    /// between the two.
    /// </summary>
    object FindActualFormOfComponent(ref object robjComp, bool vfHidden = false, bool vfForceOpenInDesignView = false);
    object FindActualReportOfComponent(ref object robjComp, bool vfHidden = false, bool vfForceOpenInDesignView = false);
    int FormClientAreaOffsetX(ref object rfrmActual);
    int FormClientAreaOffsetY(ref object rfrmActual);
    bool FormHasMenus(object frmActual);
    string FormNamePrefix { get; }
    string FormSectionsXML(ref object rfrmActual);
    int GetComponentHwnd(int vlngHostAppHWND, ref object robjComp, ref object rfrmActual);
    /// <summary>
    /// Width and height come back as ref object, unlike the rectangle methods, which use ref int.
    /// </summary>
    void GetComponentWidthAndHeightInTwips(ref object robjComp, ref object rfrmActual, ref object rvarWidth, ref object rvarHeight, bool vfCaptureReportPreviewAreaOnly);
    void GetControlIndexes(ref object rctl, ref int rlngTabIndex, ref int rlngIndex);
    void GetControlRectangleInTwips(ref object robjComp, ref object rctl, ref int rlngLeft, ref int rlngTop, ref int rlngWidth, ref int rlngHeight);
    string GetLabelControlParentName(ref object rctl);
    void GetTabPageTabRectangleInTwips(int vlngTabIdx, ref object robjComp, ref object rctl, ref int rlngLeft, ref int rlngTop, ref int rlngWidth, ref int rlngHeight);
    bool HasProperty(ref object robjComp, string vstrPropertyName);
    bool IsCorrectTypeForAForm(ref int TypeComponent);
    bool IsMSAccess { get; }
    void myDoevents();
    string ObjectTypeName(ref object robj);
    object PropertyValue(ref object robjComp, string vstrPropertyName);
    string ReportNamePrefix { get; }
    void ResetInsideWidthAndHeight(int vlngObjectType, ref object rfrm, bool vfCompIsInDesignView);
    int ScaleMode(ref object rfrmActual);
    void SetFirstPageVisibleForTabControls(ref object rfrmActual);
    void SetIdeAppInstance(ref object robjApp);
    string TabControlCaptionGet(ref object rctlTab);
    int TabControlPagesQtyGet(ref object rctlTab);
    object TabPageActivate(ref object rfrmActual, ref object rctlTabComp, int vlngTabPageIdx);
    /// <summary>
    /// vfSetTabAsActive defaults to true, while every other optional flag in this file defaults to
    /// false.
    /// </summary>
    string TabPageCaptionGet(ref object rctlTabComp, int vlngTabIdx, bool vfSetTabAsActive = true);
    object TabPageControlsCollectionGet(ref object rctlTab, int vlngTabIdx);
    void Terminate();
    string FormMenusXML(ref object rfrmActual);
    int GetComponentHelpContextId(ref object robjComp, ref object rfrmActual);
    int GetControlHelpContextId(ref object robjControl);
    void SetComponentHelpContextId(ref object robjComp, ref object rfrmActual, int vlngHelpContextId);
    void GetToolbarButtonRectangleInTwips(int vlngIdx, ref object robjComp, ref object rctl, ref int rlngLeft, ref int rlngTop, ref int rlngWidth, ref int rlngHeight);
    object ToolbarButtonsCollectionGet(ref object rctlTab);
    int ToolbarButtonsQtyGet(ref object rctlTab);
    object FieldsCollectionGet(string vstrObjName, string vstrObjectTypeName);
    /// <summary>
    /// The five name-prefix properties appear on both _IHostIDEContextCommands and
    /// IClientFormProcessor.
    /// </summary>
    string TableNamePrefix { get; }
    string MacroNamePrefix { get; }
    string QueryNamePrefix { get; }
  }
}
