/*
 * Holds what a SharePoint lookup needs: the list, the field compared with the lookup value, and
 * the fields to return. The base class receives a .NET type name derived from the match field's
 * type.
 */
using Galtarix.ASBU.Xml;
using Galtarix.SharePoint.Connector;
using Galtarix.SharePoint.ConnectorInterface;
using System.Collections.Generic;
using IEnumerableBackendField = System.Collections.Generic.IEnumerable<Galtarix.SharePoint.ConnectorInterface.IBackendField>;

namespace Galtarix.DBLookup
{
    internal class SharePointCommand : DbLookupCommand
    {
        private readonly IBackendLibrary _list;
        private readonly IBackendField _matchField;
        private readonly List<IBackendField> _selectFields = new List<IBackendField>();

        protected internal SharePointCommand(IBackendLibrary list, IBackendField matchField, List<IBackendField> selectFields)
                : base(GetColumnDataType(matchField))
        {
            _list = list;
            _matchField = matchField;
            _selectFields = selectFields;
        }

        public IBackendField MatchField
        {
            get { return _matchField; }
        }

        public string ListId
        {
            get { return _list.Id; }
        }

        public List<IBackendField> SelectFields
        {
            get { return _selectFields; }
        }

        #region Constructor helper methods
        /// <summary>
        /// Maps DateTime to "System.DateTime", Number and Currency to "System.Decimal", Boolean to
        /// "System.Boolean", and every other type, or a null field, to "System.String". A lookup
        /// whose match column was not found therefore gets the string type.
        /// </summary>
        public static string GetColumnDataType(IBackendField field)
        {
            if (field != null)
            {
                switch (field.Type)
                {
                    case IBackendField.TypeEnum.DateTime:
                        return "System.DateTime";
                    case IBackendField.TypeEnum.Number:
                    case IBackendField.TypeEnum.Currency:
                        return "System.Decimal";
                    case IBackendField.TypeEnum.Boolean:
                        return "System.Boolean";
                    default:
                        return "System.String";
                }
            }
            return "System.String";
        } 
        #endregion Constructor helper methods

    }
}
