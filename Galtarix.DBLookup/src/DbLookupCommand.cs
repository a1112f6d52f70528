/*
 * Base command that knows the .NET type of the lookup column and converts an index value to that
 * type before querying.
 */
using System;
using System.Globalization;

namespace Galtarix.DBLookup
{
    internal class DbLookupCommand
    {
        private readonly string _netDataTypeName;

        protected DbLookupCommand(string netDataTypeName)
        {
            _netDataTypeName = netDataTypeName;
        }

        /// <summary>
        /// True only for a null or empty value on one of the listed types; for any other type an
        /// empty value is treated as a normal value.
        /// </summary>
        internal bool IsValueNull(string value)
        {
            if (!string.IsNullOrEmpty(value))
                return false;

            var bIsNull = false;
            switch (_netDataTypeName)
            {
                case "System.Single":
                case "System.Double":
                case "System.Decimal":
                case "System.Int32":
                case "System.DateTime":
                case "System.String":
                    bIsNull = true;
                    break;
            }

            return bIsNull;
        }

        /// <summary>
        /// Parses with the invariant culture when the value came marked "^", else with the current
        /// culture. Example: "1,5" as Double is 1.5 under a culture with a comma decimal, but 15
        /// under the invariant culture, where the comma is a group separator. Unlisted types stay
        /// strings, and a FormatException from parsing is not caught here and reaches the caller.
        /// </summary>
        internal object FormatForDataType(string value, bool hasInvariantForm)
        {
            object ret;
            var cultureInfo = hasInvariantForm ? CultureInfo.InvariantCulture : CultureInfo.CurrentCulture;
            try
            {
                switch (_netDataTypeName)
                {
                    case "System.Single":
                    case "System.Double":
                         ret = Double.Parse(value, cultureInfo);
                       break;
                    case "System.Decimal":
                        ret = Decimal.Parse(value, cultureInfo);
                        break;
                    case "System.Int32":
                         ret = Int32.Parse(value, cultureInfo);
                        break;
                    case "System.DateTime":
                        ret = DateTime.Parse(value, cultureInfo);
                        break;
                    default:
                        ret = value;
                        break;
                }
            }
            catch (InvalidCastException)
            {
                ret = value;
            }
            return ret;
        }
    }
}
