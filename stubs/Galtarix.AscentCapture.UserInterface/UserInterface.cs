// Stand-in for the capture product's user-interface library: the base form of dialogs with context help
// (F1 shows the form's help topic through the help finder) and message helpers.
using System.Windows.Forms;
using Galtarix.ASBU.Error;
using Galtarix.ASBU.Log;
using Galtarix.KHelpFinder;

namespace Galtarix.AscentCapture.UserInterface
{
    public class HelpForm : Form
    {
        private readonly int m_nHelpID;

        public HelpForm()
        {
        }

        public HelpForm(int nHelpID)
        {
            m_nHelpID = nHelpID;
        }

        public void ShowHelpTopic(int nHelpID)
        {
            ((IKChmHlp) new KChmHlpClass()).ShowHelp(Application.ExecutablePath, nHelpID);
        }

        public void ShowHelp()
        {
            ShowHelpTopic(m_nHelpID);
        }

        /// <summary>
        /// A form's own HelpRequested handler may show another topic and mark the request handled.
        /// </summary>
        protected override void OnHelpRequested(HelpEventArgs oHelpEventArgs)
        {
            base.OnHelpRequested(oHelpEventArgs);
            if (!oHelpEventArgs.Handled)
            {
                ShowHelp();
                oHelpEventArgs.Handled = true;
            }
        }
    }

    public static class Utility
    {
        public static string ApplicationTitle
        {
            get { return "%PRODUCT% Administration"; }
        }

        public static void ShowExclamationBox(string strMessage)
        {
            MessageBox.Show(strMessage, DorvolinResourceManager.ReplaceProductTokens(ApplicationTitle), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }

        public static void LogError(string strSource, int nError, string strMessage)
        {
            new CaptureLog().LogError(strSource, 0, nError, 0, 0, 0, strMessage, "", "");
        }
    }
}
