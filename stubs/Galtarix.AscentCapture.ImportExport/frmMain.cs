// Stand-in for the capture product's batch-class import/export engine: its progress window, which runs the
// engine's steps (see Work.cs) and reports their failures as the COM engine does.
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Galtarix.AscentCapture.ImportExport
{
    public class frmMain : Form
    {
        private readonly Work m_oWork;
        public Label lblCaption;

        public frmMain(Work oWork)
        {
            m_oWork = oWork;
            lblCaption = new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter };
            Controls.Add(lblCaption);
            ClientSize = new Size(320, 80);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            ControlBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
        }

        public bool SuccessfulImport { get; private set; }

        public void Unpack(string strCabFile)
        {
            Run(() => m_oWork.Unpack(strCabFile));
        }

        public void ClearScreen()
        {
            Show();
            Refresh();
        }

        /// <summary>
        /// Exports the chosen batch classes into the file, or with no file imports them from the unpacked
        /// package.
        /// </summary>
        public void Transfer(string strFile)
        {
            Run(() =>
            {
                if (string.IsNullOrEmpty(strFile))
                {
                    m_oWork.Import();
                }
                else
                {
                    m_oWork.Export(strFile);
                }
            });
            SuccessfulImport = true;
        }

        private void Run(Action fnStep)
        {
            ClearScreen();
            try
            {
                fnStep();
            }
            catch (Exception e)
            {
                throw e as COMException ?? new COMException(e.Message);
            }
            finally
            {
                Close();
            }
        }
    }
}
