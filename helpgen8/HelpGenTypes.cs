using System;
using System.Runtime.InteropServices;

namespace helpgen8 {
  // The help generator's objects as the add-in sees them: one default interface _X per object with
  // the members the add-in calls, and a class interface X whose CoClass XClass makes the object.

  public interface _CHelpGenServerProxy {
    void Connect(object app, string clientName);
    /// <summary>The help generator's one server object.</summary>
    object HelpGenServerObject { get; }
  }

  public interface _CHelpGenServer {
    /// <summary>0 when connected.</summary>
    int Connect();
    void Disconnect();
    void CloseFormsOnDisconnection();
    void RuntimeErrorMessage(long number, int line, string source, string description, string extraInfo, string procedure, string module, bool flag);
    void GetNonClientMetrics(int borderStyle, ref int insideHeight, ref int offsetX, ref int offsetY);
    int GetWindowHwnd(int parentHwnd, string caption, int flags);
  }

  public interface _CHelpGenPopupMenu {
    int Connect8(object app);
    void Disconnect8();
    void NewProject();
    void OpenProject();
    void LicenseForm();
    void HelpTopics();
    void AboutForm();
  }

  public interface _ScreenshotDispatcher {
    int Init4DotNetApp(string hgpFullPath);
    void Dispose();
  }

  public interface _Screenshot {
    int TakeWindowScreenshot(int hwnd, int picType, string targetFolder, string picFileNameExt);
  }

  public interface _CHelpPrjSourceItem {
    /// <summary>0 when parsed.</summary>
    int Parse(string fullPath, string projectTypeName, bool flag);
    string FormName { get; }
    void Terminate();
  }

  public interface _CTraceLog {
    int addMessage(string message, bool forceLogging);
  }

  // Events the help generator raises to ask the add-in something: the reply goes back in rstrResult.
  public delegate void __CHelpGenServer_HelpGenClientCallBackEventHandler(ref string rstrResult, string vstrXmlCommand);
  public delegate void __CHelpGenPopupMenu_HelpGenClientCallBackEventHandler(ref string rstrResult, string vstrXmlCommand);

  /// <summary>Source interface of the server; its id is the connection point the provider looks up.</summary>
  [Guid("625CD4C1-B5C1-41F6-AD04-3D1262361792")]
  public interface __CHelpGenServer {
    void HelpGenClientCallBack(ref string rstrResult, string vstrXmlCommand);
  }

  /// <summary>Source interface of the popup menu; its id is the connection point the provider looks up.</summary>
  [Guid("97118710-7B4C-41F1-A943-AC41C0050A62")]
  public interface __CHelpGenPopupMenu {
    void HelpGenClientCallBack(ref string rstrResult, string vstrXmlCommand);
  }

  public interface __CHelpGenServer_Event {
    event __CHelpGenServer_HelpGenClientCallBackEventHandler HelpGenClientCallBack;
  }

  public interface __CHelpGenPopupMenu_Event {
    event __CHelpGenPopupMenu_HelpGenClientCallBackEventHandler HelpGenClientCallBack;
  }

  [ComImport, Guid("A1E277AA-76B2-4B8F-932C-656092BAC199"), CoClass(typeof(CHelpGenServerProxyClass))]
  public interface CHelpGenServerProxy : _CHelpGenServerProxy {
    new CHelpGenServer HelpGenServerObject { get; }
  }

  [ComImport, Guid("CDED9FE4-F51F-4ADD-BE86-47EBBF35365D"), CoClass(typeof(CHelpGenServerClass))]
  public interface CHelpGenServer : _CHelpGenServer, __CHelpGenServer_Event {
  }

  [ComImport, Guid("79FF0C6F-5FD5-4D7A-86C9-14A9F6AC020C"), CoClass(typeof(CHelpGenPopupMenuClass))]
  public interface CHelpGenPopupMenu : _CHelpGenPopupMenu, __CHelpGenPopupMenu_Event {
  }

  [ComImport, Guid("3A7E8444-D87A-405A-8AAE-3FDDA7900737"), CoClass(typeof(ScreenshotDispatcherClass))]
  public interface ScreenshotDispatcher : _ScreenshotDispatcher {
  }

  [ComImport, Guid("0D632D09-AED7-47F9-A543-9801AC20C8EF"), CoClass(typeof(ScreenshotClass))]
  public interface Screenshot : _Screenshot {
  }

  [ComImport, Guid("679B9B6D-F3C2-4BE8-93C8-2C6989090EBB"), CoClass(typeof(CHelpPrjSourceItemClass))]
  public interface CHelpPrjSourceItem : _CHelpPrjSourceItem {
  }

  [ComImport, Guid("118AC5E5-34C8-4598-9F88-FB88740CA9A9"), CoClass(typeof(CTraceLogClass))]
  public interface CTraceLog : _CTraceLog {
  }

  public enum HelpGenObjectType {
    Form = 2,
    Report = 3
  }
}
