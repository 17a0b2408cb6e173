// Stand-in for the help generator, a whole program that can't be had here: its screenshot
// dispatcher, which runs inside the user's program and documents each of its forms once, and its
// window screenshots.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml;
using helpgen8;

namespace HelpGen {
  [ProgId("helpgen8.ScreenshotDispatcher")]
  public class ScreenshotDispatcher : _ScreenshotDispatcher {
    /// <summary>The help generator's failure code.</summary>
    public const int RET_FAIL = -2147222007;

    private readonly HashSet<IntPtr> m_Documented = new HashSet<IntPtr>();
    private string m_Folder;
    private bool m_Busy;

    /// <summary>0, and capturing starts, when the help project's folder exists; else RET_FAIL.
    /// An empty path is the default project, with no folder to document forms into: 0.</summary>
    public int Init4DotNetApp(string hgpFullPath) {
      if (hgpFullPath.Length == 0) return 0;
      m_Folder = Path.GetDirectoryName(hgpFullPath);
      if (string.IsNullOrEmpty(m_Folder) || !Directory.Exists(m_Folder)) return RET_FAIL;
      Application.Idle += OnIdle;
      return 0;
    }

    public void Dispose() {
      Application.Idle -= OnIdle;
    }

    /// <summary>Once the program is idle, documents each shown form not yet documented.</summary>
    private void OnIdle(object sender, EventArgs e) {
      if (m_Busy) return;
      m_Busy = true;
      try {
        var forms = new List<Form>();
        foreach (Form form in Application.OpenForms) forms.Add(form);
        foreach (Form form in forms) {
          if (!form.IsDisposed && form.Visible && m_Documented.Add(form.Handle)) Document(form.Handle.ToInt32());
        }
      } finally {
        m_Busy = false;
      }
    }

    private static XmlElement Ask(string name, string parameters) {
      var reply = new XmlDocument();
      reply.LoadXml(CHelpGenServer.Instance.Send("<cmd name=\"" + name + "\"><params " + parameters + " /></cmd>"));
      return reply.DocumentElement;
    }

    private static string RetValue(XmlElement reply) {
      return ((XmlElement)reply.SelectSingleNode("params")).GetAttribute("RetValue");
    }

    /// <summary>The form's XML, a picture of each tab page and of the form, as the help generator takes them.</summary>
    private void Document(int hwnd) {
      string formName = RetValue(Ask("GetWinFormNameByHWND", "HWND=\"" + hwnd + "\""));
      XmlElement reply = Ask("ProcessComponent", "ObjectType=\"2\" ComponentName=\"" + hwnd + "\" HostAppIDEHwnd=\"0\" IsInDesignView=\"False\" ReplaceHtml=\"False\"" +
        " PictureSaveType=\"1\" PicFullPath=\"\" HtmlFullPath=\"\" PicSubFolder=\"\" CaptureRptPreviewAreaOnly=\"False\" NoReportsScreenShots=\"False\"" +
        " SourceProjectTypeName=\"VS.NET\" KeepSourceObjectOpened=\"True\"");
      XmlNode form = reply.SelectSingleNode("text/*");
      if (form == null) return;
      File.WriteAllText(Path.Combine(m_Folder, formName + ".xml"), form.OuterXml);
      var screenshot = new Screenshot();
      foreach (XmlElement page in form.SelectNodes("//Page")) {
        var tabControl = (XmlElement)page.ParentNode.ParentNode;
        string path = "Form." + formName + ".TabControl." + tabControl.GetAttribute("Name") + ".Page." + page.GetAttribute("Name") + ".[" + page.GetAttribute("TabPageIndex") + "]";
        Ask("ActivateControl", "ControlFullPath=\"" + path + "\" RuntimeFlag=\"True\" SetFocusFlag=\"False\"");
        screenshot.TakeWindowScreenshot(hwnd, 1, m_Folder, formName + "_" + page.GetAttribute("Name") + ".bmp");
      }
      screenshot.TakeWindowScreenshot(hwnd, 1, m_Folder, formName + ".bmp");
      Ask("CloseComponent", "ObjType=\"2\" ObjName=\"" + formName + "\" SaveComponentFlag=\"False\"");
    }
  }

  [ProgId("helpgen8.Screenshot")]
  public class Screenshot : _Screenshot {
    /// <summary>Writes the window as it shows on the screen: JPEG for picType 2, else BMP. 0 when written.</summary>
    public int TakeWindowScreenshot(int hwnd, int picType, string targetFolder, string picFileNameExt) {
      Control window = Control.FromHandle(new IntPtr(hwnd));
      if (window == null) return 1;
      window.Refresh();
      Rectangle bounds = window.Parent == null ? window.Bounds : window.Parent.RectangleToScreen(window.Bounds);
      using (var picture = new Bitmap(bounds.Width, bounds.Height)) {
        using (Graphics graphics = Graphics.FromImage(picture)) {
          graphics.CopyFromScreen(bounds.Location, Point.Empty, bounds.Size);
        }
        picture.Save(Path.Combine(targetFolder, picFileNameExt), picType == 2 ? ImageFormat.Jpeg : ImageFormat.Bmp);
      }
      return 0;
    }
  }
}
