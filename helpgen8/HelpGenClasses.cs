/*
 * Gives the add-in typed .NET objects in front of the help generator's late-bound ones.
 * Interaction.CreateObject runs in each wrapper's field initializer or constructor, so a failed
 * creation or a failed cast to the underscore interface comes out of the wrapper's constructor as
 * an exception. The proxy's HelpGenServerObject returns the server it gets wrapped in a
 * CHelpGenServerClass. The server and popup menu wrappers build their event provider from the raw
 * object, and only when the first HelpGenClientCallBack handler is added.
 */
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;

namespace helpgen8 {
  // Each XClass makes the help generator's object by its ProgId and hands each call on to it.

  [ClassInterface(ClassInterfaceType.None)]
  public class CHelpGenServerProxyClass : CHelpGenServerProxy {
    private readonly _CHelpGenServerProxy m_Proxy = (_CHelpGenServerProxy)Interaction.CreateObject("helpgen8.CHelpGenServerProxy");

    public void Connect(object app, string clientName) {
      m_Proxy.Connect(app, clientName);
    }

    public CHelpGenServer HelpGenServerObject {
      // Each read builds a new wrapper around the object the proxy returns, so two reads give two
      // CHelpGenServerClass instances with separate event providers, and a handler must be removed
      // through the instance it was added to.
      get { return new CHelpGenServerClass(m_Proxy.HelpGenServerObject); }
    }

    /// <summary>
    /// Callers that reach the property through _CHelpGenServerProxy also get the wrapper, not the
    /// raw object.
    /// </summary>
    object _CHelpGenServerProxy.HelpGenServerObject {
      get { return HelpGenServerObject; }
    }
  }

  [ClassInterface(ClassInterfaceType.None)]
  public class CHelpGenServerClass : CHelpGenServer {
    /// <summary>
    /// Kept untyped so it can go as it is to the event provider; Server casts it to _CHelpGenServer
    /// at each call.
    /// </summary>
    private readonly object m_Server;
    private __CHelpGenServer_EventProvider m_EventProvider;

    public CHelpGenServerClass() : this(Interaction.CreateObject("helpgen8.CHelpGenServer")) {
    }

    /// <summary>
    /// Wraps an object that already exists, as HelpGenServerObject does, instead of creating one by
    /// ProgId.
    /// </summary>
    internal CHelpGenServerClass(object server) {
      m_Server = server;
    }

    private _CHelpGenServer Server {
      get { return (_CHelpGenServer)m_Server; }
    }

    public int Connect() { return Server.Connect(); }
    public void Disconnect() { Server.Disconnect(); }
    public void CloseFormsOnDisconnection() { Server.CloseFormsOnDisconnection(); }

    public void RuntimeErrorMessage(long number, int line, string source, string description, string extraInfo, string procedure, string module, bool flag) {
      Server.RuntimeErrorMessage(number, line, source, description, extraInfo, procedure, module, flag);
    }

    public void GetNonClientMetrics(int borderStyle, ref int insideHeight, ref int offsetX, ref int offsetY) {
      // The three ref arguments carry the server's values back to the caller.
      Server.GetNonClientMetrics(borderStyle, ref insideHeight, ref offsetX, ref offsetY);
    }

    public int GetWindowHwnd(int parentHwnd, string caption, int flags) {
      return Server.GetWindowHwnd(parentHwnd, caption, flags);
    }

    public event __CHelpGenServer_HelpGenClientCallBackEventHandler HelpGenClientCallBack {
      add {
        // Only creation is locked, so two first subscribers that race still share one provider;
        // the subscription itself runs after the lock is released.
        lock (this) {
          if (m_EventProvider == null) m_EventProvider = new __CHelpGenServer_EventProvider(m_Server);
        }
        m_EventProvider.add_HelpGenClientCallBack(value);
      }
      remove {
        // Removing a handler before any was added does nothing, because no provider exists yet.
        if (m_EventProvider != null) m_EventProvider.remove_HelpGenClientCallBack(value);
      }
    }
  }

  [ClassInterface(ClassInterfaceType.None)]
  public class CHelpGenPopupMenuClass : CHelpGenPopupMenu {
    private readonly object m_Menu = Interaction.CreateObject("helpgen8.CHelpGenPopupMenu");
    private __CHelpGenPopupMenu_EventProvider m_EventProvider;

    private _CHelpGenPopupMenu Menu {
      get { return (_CHelpGenPopupMenu)m_Menu; }
    }

    public int Connect8(object app) { return Menu.Connect8(app); }
    public void Disconnect8() { Menu.Disconnect8(); }
    public void NewProject() { Menu.NewProject(); }
    public void OpenProject() { Menu.OpenProject(); }
    public void LicenseForm() { Menu.LicenseForm(); }
    public void HelpTopics() { Menu.HelpTopics(); }
    public void AboutForm() { Menu.AboutForm(); }

    public event __CHelpGenPopupMenu_HelpGenClientCallBackEventHandler HelpGenClientCallBack {
      add {
        // Same pattern as the server's event: one provider, built from the menu object on the
        // first subscription.
        lock (this) {
          if (m_EventProvider == null) m_EventProvider = new __CHelpGenPopupMenu_EventProvider(m_Menu);
        }
        m_EventProvider.add_HelpGenClientCallBack(value);
      }
      remove {
        if (m_EventProvider != null) m_EventProvider.remove_HelpGenClientCallBack(value);
      }
    }
  }

  [ClassInterface(ClassInterfaceType.None)]
  public class ScreenshotDispatcherClass : ScreenshotDispatcher {
    private readonly _ScreenshotDispatcher m_Dispatcher = (_ScreenshotDispatcher)Interaction.CreateObject("helpgen8.ScreenshotDispatcher");

    public int Init4DotNetApp(string hgpFullPath) { return m_Dispatcher.Init4DotNetApp(hgpFullPath); }
    public void Dispose() { m_Dispatcher.Dispose(); }
  }

  [ClassInterface(ClassInterfaceType.None)]
  public class ScreenshotClass : Screenshot {
    private readonly _Screenshot m_Screenshot = (_Screenshot)Interaction.CreateObject("helpgen8.Screenshot");

    public int TakeWindowScreenshot(int hwnd, int picType, string targetFolder, string picFileNameExt) {
      return m_Screenshot.TakeWindowScreenshot(hwnd, picType, targetFolder, picFileNameExt);
    }
  }

  [ClassInterface(ClassInterfaceType.None)]
  public class CHelpPrjSourceItemClass : CHelpPrjSourceItem {
    private readonly _CHelpPrjSourceItem m_Item = (_CHelpPrjSourceItem)Interaction.CreateObject("helpgen8.CHelpPrjSourceItem");

    public int Parse(string fullPath, string projectTypeName, bool flag) { return m_Item.Parse(fullPath, projectTypeName, flag); }
    public string FormName { get { return m_Item.FormName; } }
    public void Terminate() { m_Item.Terminate(); }
  }

  [ClassInterface(ClassInterfaceType.None)]
  public class CTraceLogClass : CTraceLog {
    private readonly _CTraceLog m_Log = (_CTraceLog)Interaction.CreateObject("helpgen8.CTraceLog");

    public int addMessage(string message, bool forceLogging) { return m_Log.addMessage(message, forceLogging); }
  }
}
