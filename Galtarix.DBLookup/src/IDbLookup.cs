/*
 * Defines the contract each lookup backend implements: open a source, check it is usable, build a
 * command for a table or custom query, then run that command for one lookup value.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Galtarix.ASBU.Xml;

namespace Galtarix.DBLookup
{
    interface IDbLookup : IDisposable
    {
        bool IsValid();
        DbLookupCommand GetTableCommand(
            string strTableOwner,
            string strTableName,
            string strTableData,
            string strMatchColumn,
            List<DataElement> oColumnElements
            );
        DbLookupCommand GetCustomCommand(
            string strTableData,
            string strCommandText,
            string strDataType
            );
        DataTable ExecuteCommand(DbLookupCommand oCommand, object oValue);
    }
}
