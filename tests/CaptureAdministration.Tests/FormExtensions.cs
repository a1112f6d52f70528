/*
 * Reflection helpers that let the tests reach a dialog's private control fields, press its buttons
 * and click grid cells as a user would.
 */
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace CaptureAdministration.Tests
{
    internal static class FormExtensions
    {
        public static T Get<T>(this object oForm, string strField)
        {
            // Only non-public instance fields are searched; a missing name makes GetField return
            // null and GetValue throw.
            return (T) oForm.GetType().GetField(strField, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(oForm);
        }

        public static void Press(this Form oForm, string strButton)
        {
            // PerformClick raises the button's Click as a user's click does.
            oForm.Get<Button>(strButton).PerformClick();
        }

        public static DataGridViewRow Row(this DataGridView oGrid, string strFirstCell)
        {
            // Compares the column 0 value as a string; First throws when no row matches.
            return oGrid.Rows.Cast<DataGridViewRow>().First(oRow => (string) oRow.Cells[0].Value == strFirstCell);
        }

        /// <summary>
        /// Clicks a cell as the mouse does (the grids open their details from CellClick).
        /// </summary>
        public static void ClickCell(this DataGridView oGrid, DataGridViewRow oRow, int nColumn)
        {
            // OnCellClick is protected, so it is invoked through reflection to raise CellClick
            // with the given column and row index.
            typeof(DataGridView).GetMethod("OnCellClick", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(oGrid, new object[] { new DataGridViewCellEventArgs(nColumn, oRow.Index) });
        }
    }
}
