/*
 * Adds two SQL texts to DbLookupCommand and chooses between them by whether the query value is
 * null.
 */
namespace Galtarix.DBLookup
{
	internal class OdbcDbCommand : DbLookupCommand
	{
		private readonly string _nullCommandText;
		private readonly string _commandText;
        
		protected internal OdbcDbCommand(string netDataTypeName, string commandText, string nullCommandText) : base(netDataTypeName)
		{
			_commandText = commandText;
			_nullCommandText = nullCommandText;
		}

		/// <summary>
		/// Null picks the null text; any other value, the empty string included, picks the normal
		/// text.
		/// </summary>
		public string GetCommandText(object value)
		{
			if (value == null)
			{
				return _nullCommandText;
			}

			return _commandText;
		}
	}
}
