/*
 * The server's counterpart of the popup menu plumbing. Each sink helper forwards callbacks to one
 * delegate. The event interface routes to add_ and remove_, and Finalize unadvises every helper by
 * its cookie.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace helpgen8 {
  /// <summary>The sink advised on the server's connection point: it hands each call to its handler.</summary>
  [ClassInterface(ClassInterfaceType.None)]
  internal sealed class __CHelpGenServer_SinkHelper : __CHelpGenServer {
    /// <summary>
    /// The cookie Finalize hands back to Unadvise for this helper.
    /// </summary>
    public int m_dwCookie;
    public __CHelpGenServer_HelpGenClientCallBackEventHandler m_HelpGenClientCallBackDelegate;

    public void HelpGenClientCallBack(ref string rstrResult, string vstrXmlCommand) {
      if (m_HelpGenClientCallBackDelegate != null) m_HelpGenClientCallBackDelegate(ref rstrResult, vstrXmlCommand);
    }
  }

  internal sealed partial class __CHelpGenServer_EventProvider {
    event __CHelpGenServer_HelpGenClientCallBackEventHandler __CHelpGenServer_Event.HelpGenClientCallBack {
      add { add_HelpGenClientCallBack(value); }
      remove { remove_HelpGenClientCallBack(value); }
    }

    /// <summary>Unadvises every sink and releases the connection point.</summary>
    public void Finalize() {
      System.Threading.Monitor.Enter(this);
      try {
        // Both fields are nulled below, so a second call finds m_ConnectionPoint null and does
        // nothing.
        if (m_ConnectionPoint != null) {
          foreach (__CHelpGenServer_SinkHelper pSink in m_aEventSinkHelpers) {
            m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
          }
          // Only a COM wrapper is released; a managed connection point object is simply dropped.
          if (Marshal.IsComObject(m_ConnectionPoint)) Marshal.ReleaseComObject(m_ConnectionPoint);
          m_ConnectionPoint = null;
          m_aEventSinkHelpers = null;
        }
      } catch (Exception) {
      } finally {
        System.Threading.Monitor.Exit(this);
      }
    }
  }
}
