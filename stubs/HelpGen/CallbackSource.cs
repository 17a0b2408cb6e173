// Stand-in for the help generator, a whole program that can't be had here: the event source part.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Xml;

namespace HelpGen {
  /// <summary>
  /// An object of the help generator that raises HelpGenClientCallBack: a connection point
  /// container with one connection point, whose sinks are the add-in's event sink helpers.
  /// </summary>
  public abstract class CallbackSource : IConnectionPointContainer {
    private readonly ConnectionPoint m_Point;

    protected CallbackSource(Type sourceInterface) {
      m_Point = new ConnectionPoint(this, sourceInterface.GUID);
    }

    public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) {
      throw new NotImplementedException();
    }

    public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP) {
      if (riid != m_Point.Iid) throw new COMException("No such connection point", unchecked((int)0x80040200));
      ppCP = m_Point;
    }

    /// <summary>Asks each advised sink the XML command and gives back the reply.</summary>
    public string Send(string xmlCommand) {
      string result = "";
      foreach (object sink in m_Point.Sinks) Raise(sink, ref result, xmlCommand);
      return result;
    }

    /// <summary>Asks a command with no parameters and gives the reply's RetValue.</summary>
    protected string Ask(string commandName) {
      var reply = new XmlDocument();
      reply.LoadXml(Send("<cmd name=\"" + commandName + "\"><params /></cmd>"));
      return ((XmlElement)reply.SelectSingleNode("/cmd/params")).GetAttribute("RetValue");
    }

    protected abstract void Raise(object sink, ref string result, string xmlCommand);

    private sealed class ConnectionPoint : IConnectionPoint {
      private readonly IConnectionPointContainer m_Container;
      private readonly Dictionary<int, object> m_Sinks = new Dictionary<int, object>();
      private int m_NextCookie = 1;

      public ConnectionPoint(IConnectionPointContainer container, Guid iid) {
        m_Container = container;
        Iid = iid;
      }

      public Guid Iid { get; private set; }

      public IEnumerable<object> Sinks {
        get { lock (m_Sinks) return new List<object>(m_Sinks.Values); }
      }

      public void GetConnectionInterface(out Guid pIID) {
        pIID = Iid;
      }

      public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC) {
        ppCPC = m_Container;
      }

      public void Advise(object pUnkSink, out int pdwCookie) {
        lock (m_Sinks) {
          pdwCookie = m_NextCookie++;
          m_Sinks.Add(pdwCookie, pUnkSink);
        }
      }

      public void Unadvise(int dwCookie) {
        lock (m_Sinks) m_Sinks.Remove(dwCookie);
      }

      public void EnumConnections(out IEnumConnections ppEnum) {
        throw new NotImplementedException();
      }
    }
  }
}
