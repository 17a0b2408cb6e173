/*
 * Connects .NET handlers for the server's HelpGenClientCallBack event to the COM object's
 * connection point. Each add creates a sink helper, advises it on the connection point, and keeps
 * it in a list with its cookie. Each remove unadvises the first matching helper. When the list
 * empties, the connection point and the list are dropped, so the next add looks the connection
 * point up again. All access to this shared state happens under a lock on the instance.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Threading;
using System.Collections;

namespace helpgen8 {
  [ClassInterface(ClassInterfaceType.None)]
  internal sealed partial class __CHelpGenServer_EventProvider : __CHelpGenServer_Event, IDisposable {
    private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
    private System.Collections.ArrayList m_aEventSinkHelpers;
    /// <summary>
    /// This field doubles as the "initialized" flag: add runs Init only while it is null.
    /// </summary>
    private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
    /// <summary>
    /// Finds the connection point whose id is the source interface's and starts an
    /// empty sink list; runs again after the last handler is removed.
    /// </summary>
    private void Init() {
      System.Runtime.InteropServices.ComTypes.IConnectionPoint pCP = null;
      Guid iidSourceInterface = typeof(__CHelpGenServer).GUID;
      m_ConnectionPointContainer.FindConnectionPoint(ref iidSourceInterface, out pCP);
      m_ConnectionPoint = (System.Runtime.InteropServices.ComTypes.IConnectionPoint)pCP;
      m_aEventSinkHelpers = new System.Collections.ArrayList();
    }

    public void add_HelpGenClientCallBack(__CHelpGenServer_HelpGenClientCallBackEventHandler eventSink) {
      // Locking on the instance makes concurrent add and remove calls take turns on the shared
      // list and connection point.
      Monitor.Enter(this);
      try {
        if (m_ConnectionPoint == null) {
          Init();
        }
        __CHelpGenServer_SinkHelper pSinkHelper = new __CHelpGenServer_SinkHelper();
        int dwCookie;
        // Advise hands the sink to the COM source, and the returned cookie, kept on the helper,
        // identifies this subscription for Unadvise.
        this.m_ConnectionPoint.Advise(pSinkHelper, out dwCookie);
        pSinkHelper.m_dwCookie = dwCookie;
        pSinkHelper.m_HelpGenClientCallBackDelegate = eventSink;
        m_aEventSinkHelpers.Add(pSinkHelper);
      } finally {
        Monitor.Exit(this);
      }
    }
    public void remove_HelpGenClientCallBack(__CHelpGenServer_HelpGenClientCallBackEventHandler eventSink) {
      Monitor.Enter(this);
      try {
        if (m_aEventSinkHelpers != null) {
          int cnt = m_aEventSinkHelpers.Count;
          for (int index=0; index < cnt; index++) {
            __CHelpGenServer_SinkHelper pSink = (__CHelpGenServer_SinkHelper)(m_aEventSinkHelpers[index]);
            if (pSink.m_HelpGenClientCallBackDelegate != null && pSink.m_HelpGenClientCallBackDelegate.Equals(eventSink)) {
              m_aEventSinkHelpers.RemoveAt(index);
              this.m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
              // With one stored helper, cnt is 1, so after RemoveAt the list is empty and both
              // fields are nulled. With two helpers, cnt is 2 and the remaining subscription stays
              // live.
              if (cnt == 1) {
                if (Marshal.IsComObject(m_ConnectionPoint)) Marshal.ReleaseComObject(m_ConnectionPoint);
                m_ConnectionPoint = null;
                m_aEventSinkHelpers = null;
              }
              break;
            }
          }
        }
      } finally {
        Monitor.Exit(this);
      }
    }
  
    public  __CHelpGenServer_EventProvider(object pUnk) {
      // The cast throws if pUnk does not implement IConnectionPointContainer, so a provider is
      // never built without a container.
      m_ConnectionPointContainer=(System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)pUnk;
    }

    public void Dispose() {
      Finalize();
      GC.SuppressFinalize(this);
    }
  }
}
