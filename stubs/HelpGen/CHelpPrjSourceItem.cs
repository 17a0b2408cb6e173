// Stand-in for the help generator, a whole program that can't be had here: its source file parser
// and its trace log.
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using helpgen8;

namespace HelpGen {
  [ProgId("helpgen8.CHelpPrjSourceItem")]
  public class CHelpPrjSourceItem : _CHelpPrjSourceItem {
    private static readonly Regex XamlClass = new Regex("x:Class\\s*=\\s*\"([^\"]+)\"");
    private static readonly Regex AspxInherits = new Regex("Inherits\\s*=\\s*\"([^\"]+)\"", RegexOptions.IgnoreCase);
    private static readonly Regex CodeClass = new Regex("^[ \\t]*(?:(?:public|private|friend|internal|protected|partial|sealed|static|abstract|notinheritable|mustinherit)\\s+)*class\\s+(\\w+)", RegexOptions.IgnoreCase | RegexOptions.Multiline);

    public string FormName { get; private set; }

    /// <summary>Reads the source file and finds the name of the first class it declares: 0 when found.</summary>
    public int Parse(string fullPath, string projectTypeName, bool flag) {
      FormName = "";
      string text = File.ReadAllText(fullPath);
      string extension = Path.GetExtension(fullPath).ToLowerInvariant();
      Match match = (extension == ".xaml" ? XamlClass : extension == ".aspx" ? AspxInherits : CodeClass).Match(text);
      if (!match.Success) return 1;
      string name = match.Groups[1].Value;
      FormName = name.Substring(name.LastIndexOf('.') + 1);
      return 0;
    }

    public void Terminate() {
      FormName = "";
    }
  }

  [ProgId("helpgen8.CTraceLog")]
  public class CTraceLog : _CTraceLog {
    /// <summary>Appends the message to helpgen8.log beside the stand-in, when forced or while that file exists.</summary>
    public int addMessage(string message, bool forceLogging) {
      string path = Path.Combine(Path.GetDirectoryName(typeof(CTraceLog).Assembly.Location), "helpgen8.log");
      if (forceLogging || File.Exists(path)) File.AppendAllText(path, message + Environment.NewLine);
      return 0;
    }
  }
}
