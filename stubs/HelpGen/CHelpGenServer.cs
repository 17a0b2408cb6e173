// Stand-in for the help generator, a whole program that can't be had here: its server and proxy.
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using helpgen8;

namespace HelpGen {
  [ProgId("helpgen8.CHelpGenServerProxy")]
  public class CHelpGenServerProxy : _CHelpGenServerProxy {
    public object App { get; private set; }
    public string ClientName { get; private set; }

    public void Connect(object app, string clientName) {
      App = app;
      ClientName = clientName;
    }

    public object HelpGenServerObject {
      get { return CHelpGenServer.Instance; }
    }
  }

  /// <summary>The help generator's server: the process has one.</summary>
  [ProgId("helpgen8.CHelpGenServer")]
  public class CHelpGenServer : CallbackSource, _CHelpGenServer {
    public static readonly CHelpGenServer Instance = new CHelpGenServer();

    public CHelpGenServer() : base(typeof(__CHelpGenServer)) {
    }

    protected override void Raise(object sink, ref string result, string xmlCommand) {
      ((__CHelpGenServer)sink).HelpGenClientCallBack(ref result, xmlCommand);
    }

    public int Connect() {
      Console.WriteLine("Help generator: client connected");
      return 0;
    }

    public void Disconnect() {
      Console.WriteLine("Help generator: client disconnected");
    }

    public void CloseFormsOnDisconnection() {
      // The stand-in opens no forms of its own, so there is none to close.
    }

    public void RuntimeErrorMessage(long number, int line, string source, string description, string extraInfo, string procedure, string module, bool flag) {
      Console.Error.WriteLine("Help generator: error " + number + " in " + module + "." + procedure + " line " + line + ": " + description + (string.IsNullOrEmpty(extraInfo) ? "" : " (" + extraInfo + ")"));
    }

    public void GetNonClientMetrics(int borderStyle, ref int insideHeight, ref int offsetX, ref int offsetY) {
      insideHeight = borderStyle != 0 ? SystemInformation.CaptionHeight : 0;
      offsetX = SystemInformation.BorderSize.Width;
      offsetY = SystemInformation.MenuHeight;
    }

    public int GetWindowHwnd(int parentHwnd, string caption, int flags) {
      foreach (Form form in Application.OpenForms) {
        if (form.Text == caption) return form.Handle.ToInt32();
      }
      return 0;
    }
  }
}
