// Stand-in for the capture product's help finder COM library. There is no CHM viewer here: the help request
// is shown in a message box naming the topic and the help file (the program's name with .chm).
using System.IO;
using System.Windows.Forms;

namespace Galtarix.KHelpFinder
{
    public interface IKChmHlp
    {
        void ShowHelp(string strProgramOrHelpFile, int nContextId);
    }

    public class KChmHlp : IKChmHlp
    {
        public void ShowHelp(string strProgramOrHelpFile, int nContextId)
        {
            MessageBox.Show(string.Format("Help topic {0} of {1}", nContextId, Path.ChangeExtension(strProgramOrHelpFile, ".chm")), "Help");
        }
    }

    public class KChmHlpClass : KChmHlp
    {
    }
}
