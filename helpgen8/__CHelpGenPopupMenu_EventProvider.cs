/*
 * Connects .NET handlers for the popup menu's HelpGenClientCallBack event to a COM connection
 * point. The constructor keeps the COM object's connection point container. The first add looks up
 * the connection point, and every add advises a new sink helper that carries the handler and its
 * cookie. A remove finds the first helper with an equal delegate and unadvises it by cookie. After
 * the last helper is removed, the connection point is released, so a later add starts over through
 * Init.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Threading;
using System.Collections;

namespace helpgen8 {
  [ClassInterface(ClassInterfaceType.None)]
  internal sealed partial class __CHelpGenPopupMenu_EventProvider : __CHelpGenPopupMenu_Event, IDisposable {
    private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
    private System.Collections.ArrayList m_aEventSinkHelpers;
    /// <summary>
    /// Null until the first add and again after the last remove; add checks for this null to decide
    /// whether to run Init.
    /// </summary>
    private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
    /// <summary>
    /// Runs lazily on the first add, and again after the last handler is removed, against the
    /// connection point whose id is the source interface's.
    /// </summary>
    private void Init() {
      System.Runtime.InteropServices.ComTypes.IConnectionPoint pCP = null;
      Guid iidSourceInterface = typeof(__CHelpGenPopupMenu).GUID;
      m_ConnectionPointContainer.FindConnectionPoint(ref iidSourceInterface, out pCP);
      m_ConnectionPoint = (System.Runtime.InteropServices.ComTypes.IConnectionPoint)pCP;
      m_aEventSinkHelpers = new System.Collections.ArrayList();
    }

    public void add_HelpGenClientCallBack(__CHelpGenPopupMenu_HelpGenClientCallBackEventHandler eventSink) {
      Monitor.Enter(this);
      try {
        if (m_ConnectionPoint == null) {
          Init();
        }
        __CHelpGenPopupMenu_SinkHelper pSinkHelper = new __CHelpGenPopupMenu_SinkHelper();
        int dwCookie;
        this.m_ConnectionPoint.Advise(pSinkHelper, out dwCookie);
        // The cookie returned by Advise is what Unadvise needs later to detach exactly this sink.
        pSinkHelper.m_dwCookie = dwCookie;
        pSinkHelper.m_HelpGenClientCallBackDelegate = eventSink;
        m_aEventSinkHelpers.Add(pSinkHelper);
      } finally {
        Monitor.Exit(this);
      }
    }
    public void remove_HelpGenClientCallBack(__CHelpGenPopupMenu_HelpGenClientCallBackEventHandler eventSink) {
      Monitor.Enter(this);
      try {
        if (m_aEventSinkHelpers != null) {
          int cnt = m_aEventSinkHelpers.Count;
          for (int index=0; index < cnt; index++) {
            __CHelpGenPopupMenu_SinkHelper pSink = (__CHelpGenPopupMenu_SinkHelper)(m_aEventSinkHelpers[index]);
            // Only the first helper whose delegate equals eventSink is removed, so a handler added
            // twice needs two removes, and a handler that was never added changes nothing.
            if (pSink.m_HelpGenClientCallBackDelegate != null && pSink.m_HelpGenClientCallBackDelegate.Equals(eventSink)) {
              m_aEventSinkHelpers.RemoveAt(index);
              this.m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
              // cnt was read before RemoveAt, so cnt == 1 means the list is now empty; the break
              // that follows keeps the loop from indexing past the shortened list.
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
  
    public  __CHelpGenPopupMenu_EventProvider(object pUnk) {
      m_ConnectionPointContainer=(System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)pUnk;
    }

    public void Dispose() {
      // Runs the finalizer's work directly, then tells the GC not to run the finalizer again for
      // this instance.
      Finalize();
      GC.SuppressFinalize(this);
    }
  }
}
