// Stand-in for the SharePoint connector's interface library: the contract of an external (plug-in) field
// type, which a plug-in assembly implements and the admin dialogs and data substitution load.
using System.Collections;
using System.Collections.Generic;

namespace Galtarix.SharePoint.ConnectorInterface.Validation
{
    public interface IExternalField
    {
        string Name { get; }
        int Width { get; }
        /// <summary>
        /// The field type's SQL data type code.
        /// </summary>
        int SqlType { get; }
        /// <summary>
        /// Shows the field's properties dialog; true when the user accepted changes.
        /// </summary>
        bool ShowProperties();
        string ToXml();
    }

    public interface IFieldFactory
    {
        IExternalField FromXml(string strXml);
        /// <summary>
        /// Asks the user for a new field; null when cancelled.
        /// </summary>
        IExternalField ShowCreateDialog();
        /// <summary>
        /// The values of the fields (keyed by field definition id) that may be substituted, keyed by a
        /// description of where each is used.
        /// </summary>
        Hashtable SubstitutableValues(ref Dictionary<int, IExternalField> oFields);
        /// <summary>
        /// Replaces each old value (key) by its new value in the fields; true when a field changed.
        /// </summary>
        bool DoSubstitution(ref Hashtable oOldToNew, ref Dictionary<int, IExternalField> oFields);
    }
}
