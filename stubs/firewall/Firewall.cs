// Stand-in for the Windows firewall's COM objects (HNetCfg.FwPolicy2 and HNetCfg.FWRule), with
// only the members that FirewallService.AddApp calls. CreateObject finds these classes by their
// ProgId in the program's folder. The rules are kept in the file that FIREWALL_RULES names
// (firewall-rules.txt beside this assembly without it), one line a rule, so that a rule added
// by one process is seen by the next. A change is refused, as Windows refuses it, unless the
// process was started elevated (STUB_ELEVATED=1, which shell32's stand-in sets for runas).
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace FirewallStub
{
    [ProgId("HNetCfg.FwPolicy2")]
    public class FwPolicy2
    {
        public FwRules Rules { get; } = new FwRules();
    }

    public class FwRules
    {
        public static string RulesFile
        {
            get
            {
                return Environment.GetEnvironmentVariable("FIREWALL_RULES")
                    ?? Path.Combine(Path.GetDirectoryName(typeof(FwRules).Assembly.Location), "firewall-rules.txt");
            }
        }

        public void Add(object rule)
        {
            if (Environment.GetEnvironmentVariable("STUB_ELEVATED") != "1")
            {
                throw new UnauthorizedAccessException("Access is denied.");
            }
            FWRule r = (FWRule) rule;
            File.AppendAllText(RulesFile, string.Join("\t", r.Name, r.ApplicationName, r.Direction, r.Action, r.Enabled, r.Description) + Environment.NewLine);
        }
    }

    [ProgId("HNetCfg.FWRule")]
    public class FWRule
    {
        public string Name { get; set; }
        public string Description { get; set; }
        public string ApplicationName { get; set; }
        public int Direction { get; set; }
        public int Action { get; set; }
        public bool Enabled { get; set; }
    }
}
