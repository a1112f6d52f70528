using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace CaptureAdministration.Tests
{
    /// <summary>
    /// Plays the user in the modal dialogs of one call: a WinForms timer on the test thread posts each step
    /// when its window is the topmost one (not the window the last step acted on, until another has been on
    /// top). A window that no step expects is closed after 20 s, so the call
    /// returns and the test fails on what it finds. Steps are posted, not run in the tick, because Mono's timer
    /// does not tick while its handler runs, and a step may open a dialog that a later step answers.
    /// </summary>
    internal sealed class Ui : IDisposable
    {
        private readonly Queue<KeyValuePair<Func<Form, bool>, Action<Form>>> m_oSteps = new Queue<KeyValuePair<Func<Form, bool>, Action<Form>>>();
        private readonly Timer m_oTimer = new Timer { Interval = 100 };
        private DateTime m_dtLastStep = DateTime.Now;
        private Form m_oActedOn;

        public readonly List<string> Boxes = new List<string>();
        public readonly HashSet<Type> Seen = new HashSet<Type>();

        public Ui()
        {
            m_oTimer.Tick += OnTick;
            m_oTimer.Start();
        }

        public Ui On<T>(Action<T> fnAct) where T : Form
        {
            return On(oForm => oForm is T, oForm => fnAct((T) oForm));
        }

        public Ui On(Func<Form, bool> fnMatch, Action<Form> fnAct)
        {
            m_oSteps.Enqueue(new KeyValuePair<Func<Form, bool>, Action<Form>>(fnMatch, fnAct));
            return this;
        }

        /// <summary>
        /// Notes the text of the next message box and presses its first button.
        /// </summary>
        public Ui OnBox()
        {
            return On(oForm => oForm.GetType().Name == "MessageBoxForm", oForm =>
            {
                Boxes.Add(oForm.Get<string>("msgbox_text"));
                oForm.Get<Button[]>("buttons")[0].PerformClick();
            });
        }

        public bool Done
        {
            get { return m_oSteps.Count == 0; }
        }

        private void OnTick(object oSender, EventArgs e)
        {
            Form oTop = Application.OpenForms.Cast<Form>().LastOrDefault(oForm => oForm.Visible);
            if (oTop == null)
            {
                return;
            }
            Seen.Add(oTop.GetType());
            if (DateTime.Now - m_dtLastStep > TimeSpan.FromSeconds(20))
            {
                m_dtLastStep = DateTime.Now;
                oTop.Close();
            }
            else if (oTop != m_oActedOn && m_oSteps.Count > 0 && m_oSteps.Peek().Key(oTop))
            {
                m_dtLastStep = DateTime.Now;
                m_oActedOn = oTop;
                Action<Form> fnAct = m_oSteps.Dequeue().Value;
                oTop.BeginInvoke((Action) (() => fnAct(oTop)));
            }
            else if (oTop != m_oActedOn)
            {
                m_oActedOn = null;
            }
        }

        public void Dispose()
        {
            m_oTimer.Dispose();
        }
    }

    internal static class FormExtensions
    {
        public static T Get<T>(this object oForm, string strField)
        {
            return (T) oForm.GetType().GetField(strField, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(oForm);
        }

        public static void Press(this Form oForm, string strButton)
        {
            oForm.Get<Button>(strButton).PerformClick();
        }

        public static DataGridViewRow Row(this DataGridView oGrid, string strFirstCell)
        {
            return oGrid.Rows.Cast<DataGridViewRow>().First(oRow => (string) oRow.Cells[0].Value == strFirstCell);
        }

        /// <summary>
        /// Clicks a cell as the mouse does (the grids open their details from CellClick).
        /// </summary>
        public static void ClickCell(this DataGridView oGrid, DataGridViewRow oRow, int nColumn)
        {
            typeof(DataGridView).GetMethod("OnCellClick", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(oGrid, new object[] { new DataGridViewCellEventArgs(nColumn, oRow.Index) });
        }
    }
}
