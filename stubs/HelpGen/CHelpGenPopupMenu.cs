// Stand-in for the help generator, a whole program that can't be had here: its Tools popup menu.
// Each command prints what the help generator would do instead of opening its windows.
using System;
using System.Runtime.InteropServices;
using helpgen8;

namespace HelpGen {
  [ProgId("helpgen8.CHelpGenPopupMenu")]
  public class CHelpGenPopupMenu : CallbackSource, _CHelpGenPopupMenu {
    public CHelpGenPopupMenu() : base(typeof(__CHelpGenPopupMenu)) {
    }

    protected override void Raise(object sink, ref string result, string xmlCommand) {
      ((__CHelpGenPopupMenu)sink).HelpGenClientCallBack(ref result, xmlCommand);
    }

    public int Connect8(object app) {
      return 0;
    }

    public void Disconnect8() {
    }

    public void NewProject() {
      if (Ask("AreThereAnySourceProjectsOpened") == "True") {
        Console.WriteLine("Help generator: New help project for " + Ask("CurrentSourceProjectName") + " (" + Ask("CurrentSourceProjectFullPath") + ")");
      } else {
        Console.WriteLine("Help generator: no source project is open");
      }
    }

    public void OpenProject() {
      Console.WriteLine("Help generator: Open help project, offering: " + Ask("GetSourceProjectsList").Replace("|", ", "));
    }

    public void LicenseForm() {
      // The licence check: the stand-in always refuses.
      Console.WriteLine("Help generator: this product is not licensed");
    }

    public void HelpTopics() {
      Console.WriteLine("Help generator: would open its help contents window");
    }

    public void AboutForm() {
      Console.WriteLine("Help generator: would open its About window");
    }
  }
}
