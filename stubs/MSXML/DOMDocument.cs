// Stand-in for MSXML's DOM, which is not to be had on this machine: the documents that the add-in
// makes with CreateObject("MSXML2.DOMDocument") and CreateObject("Microsoft.XMLDOM"), over
// System.Xml, with just the members CXmlCommand.vb and clsWinForm.vb call (late bound, by name).
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Xml;

namespace MSXML {
  [ProgId("MSXML2.DOMDocument")]
  public class DOMDocument : XMLDOMNode {
    private readonly XmlDocument m_Document;
    private readonly XMLDOMParseError m_ParseError = new XMLDOMParseError();

    public DOMDocument() : this(new XmlDocument()) {
    }

    private DOMDocument(XmlDocument document) : base(document) {
      m_Document = document;
    }

    public bool async { get; set; }
    public bool resolveExternals { get; set; }

    public XMLDOMParseError ParseError {
      get { return m_ParseError; }
    }

    public XMLDOMNode documentElement {
      get { return Wrap(m_Document.DocumentElement); }
    }

    /// <summary>Parses the text; false, with ParseError set, when it is not well formed.</summary>
    public bool LoadXML(string xml) {
      return Read(() => m_Document.LoadXml(xml));
    }

    /// <summary>Reads the file; false, with ParseError set, when it can't be read or parsed.</summary>
    public bool Load(string path) {
      return Read(() => m_Document.Load(path));
    }

    private bool Read(Action read) {
      m_Document.XmlResolver = resolveExternals ? new XmlUrlResolver() : null;
      try {
        read();
        m_ParseError.Set(0, "");
        return true;
      } catch (Exception ex) {
        m_Document.RemoveAll();
        m_ParseError.Set(1, ex.Message);
        return false;
      }
    }

    public XMLDOMNode selectSingleNode(string xpath) {
      return Wrap(m_Document.SelectSingleNode(xpath));
    }
  }

  [ProgId("Microsoft.XMLDOM")]
  public class XMLDOMDocument : DOMDocument {
  }

  public class XMLDOMParseError {
    public int errorCode { get; private set; }
    public string reason { get; private set; }

    internal void Set(int code, string text) {
      errorCode = code;
      reason = text;
    }
  }

  public class XMLDOMNode {
    private readonly XmlNode m_Node;

    internal XMLDOMNode(XmlNode node) {
      m_Node = node;
    }

    internal static XMLDOMNode Wrap(XmlNode node) {
      return node == null ? null : new XMLDOMNode(node);
    }

    public string nodeName { get { return m_Node.Name; } }
    public string basename { get { return m_Node.LocalName; } }
    public object nodeValue { get { return m_Node.Value; } }
    public object nodeTypedValue { get { return m_Node.InnerText; } }
    public string Text { get { return m_Node.InnerText; } }
    public string xml { get { return m_Node.OuterXml; } }

    /// <summary>1 for an element, 2 for an attribute, 3 for text, as in the DOM.</summary>
    public int NodeType { get { return (int)m_Node.NodeType; } }

    public XMLDOMNode firstChild { get { return Wrap(m_Node.FirstChild); } }
    public bool hasChildNodes { get { return m_Node.HasChildNodes; } }
    public XMLDOMNodeList childNodes { get { return new XMLDOMNodeList(m_Node.ChildNodes); } }

    public XMLDOMNodeList Attributes {
      get { return m_Node.Attributes == null ? null : new XMLDOMNodeList(m_Node.Attributes); }
    }

    /// <summary>The attribute's value, or Nothing when the element has no such attribute.</summary>
    public object getAttribute(string name) {
      XmlAttribute attribute = m_Node.Attributes == null ? null : m_Node.Attributes[name];
      return attribute == null ? null : attribute.Value;
    }

    /// <summary>The elements below this node with that name, in document order.</summary>
    public XMLDOMNodeList getElementsByTagName(string name) {
      var document = m_Node as XmlDocument;
      return new XMLDOMNodeList(document != null ? document.GetElementsByTagName(name) : ((XmlElement)m_Node).GetElementsByTagName(name));
    }
  }

  public class XMLDOMNodeList : IEnumerable {
    private readonly IList m_Nodes = new ArrayList();

    internal XMLDOMNodeList(IEnumerable nodes) {
      foreach (XmlNode node in nodes) m_Nodes.Add(new XMLDOMNode(node));
    }

    public int Length { get { return m_Nodes.Count; } }

    /// <summary>The node at that position, or null past either end, as in MSXML.</summary>
    public XMLDOMNode this[int index] {
      get { return index >= 0 && index < m_Nodes.Count ? (XMLDOMNode)m_Nodes[index] : null; }
    }

    public IEnumerator GetEnumerator() {
      return m_Nodes.GetEnumerator();
    }
  }
}
