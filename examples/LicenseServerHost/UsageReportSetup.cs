// The usage report's database for runs here (the host and the licence server tests): the report's
// configuration file beside its DLL, naming the local PostgreSQL database, and the report's table.
// The file name, the connection string's name and the table's and columns' names are hidden names of
// the report, so they are taken from its code at run time: the same StringDecoder calls on the
// literals of SALicBackgroundDataReport.ReadConfiguration and UsageReportWriter.WriteReportData.
using System;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using ValnoRex;

namespace LicenseServerHost
{
    internal static class UsageReportSetup
    {
        internal const string ConnectionString = "Host=localhost;Port=5432;Database=ksal;Username=ksal;Password=ksal;Enlist=false";
        internal const string ProviderName = "Npgsql";

        /// <summary>
        /// The SQL types of the values the writer sends, in the order of its INSERT's columns.
        /// </summary>
        private static readonly string[] sm_astrColumnTypes = { "varchar(32)", "varchar(64)", "varchar(255)", "varchar(64)", "integer", "varchar(255)", "bigint", "bigint", "varchar(64)", "bigint", "bigint" };

        /// <summary>
        /// The report's table and its columns, in the order the writer inserts them.
        /// </summary>
        internal static string Table => sm_oInsert.Groups[1].Value;

        internal static string[] Columns => sm_oInsert.Groups[2].Value.Split(',').Select(s => s.Trim()).ToArray();

        private static readonly Match sm_oInsert = Regex.Match(StringDecoder.Decode("ᒲᒷᒼᒮᒻᒽᒉᒲᒷᒽᒸᒉᒾᓜᓊᓐᓎᓜᒑᒭᓊᓝᓎᒽᓒᓖᓎᒕᒼᓎᓛᓒᓊᓕᒷᓞᓖᓋᓎᓛᒕᒶᓊᓌᓑᓒᓗᓎᒷᓊᓖᓎᒕᒲᒹᒪᓍᓍᓛᓎᓜᓜᒕᒵᓒᓌᓎᓗᓜᓎᒲᓍᒕᒵᓒᓌᓎᓗᓜᓎᒷᓊᓖᓎᒕᒾᓜᓊᓐᓎᒕᒬᓞᓛᓛᓎᓗᓝᒿᓘᓕᓞᓖᓎᒕᒮᓟᓎᓗᓝᒕᒵᓘᓐᒲᓗᓝᓎᓛᓟᓊᓕᒕᒬᓑᓎᓌᓔᒼᓞᓖᒒᒉᒿᒪᒵᒾᒮᒼᒑᒩᓍᓝᒕᒉᒩᒼᓎᓛᓒᓊᓕᒷᓞᓖᓋᓎᓛᒕᒉᒩᒶᓊᓌᓑᓒᓗᓎᒷᓊᓖᓎᒕᒉᒩᒲᓙᒪᓍᓍᓛᓎᓜᓜᒕᒉᒩᒵᓒᓌᓎᓗᓜᓎᒲᓍᒕᒉᒩᒵᓒᓌᓎᓗᓜᓎᒷᓊᓖᓎᒕᒉᒩᒾᓜᓊᓐᓎᒕᒉᒩᒬᓞᓛᓛᓎᓗᓝᒿᓘᓕᓞᓖᓎᒕᒉᒩᒮᓟᓎᓗᓝᒕᒉᒩᒵᓘᓐᒲᓗᓝᓎᓛᓟᓊᓕᒕᒉᒩᒬᓑᓎᓌᓔᓜᓞᓖᒒ"), @"INTO\s+(\w+)\s*\(([^)]*)\)", RegexOptions.IgnoreCase);

        /// <summary>
        /// Writes the configuration file when it is missing, then creates the table when it is
        /// missing.
        /// </summary>
        internal static void Prepare()
        {
            string strFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, StringDecoder.Decode("ᒴᒼᒪᒵᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᒗᓌᓘᓗᓏᓒᓐ"));
            if (!File.Exists(strFile))
            {
                new XElement("configuration", new XElement("connectionStrings", new XElement("add",
                    new XAttribute("name", StringDecoder.Decode("ᒻᓎᓙᓘᓛᓝᒭᓊᓝᓊᓋᓊᓜᓎ")), new XAttribute("providerName", ProviderName), new XAttribute("connectionString", ConnectionString)))).Save(strFile);
            }
            using (DbConnection connection = Open())
            {
                DbCommand command = connection.CreateCommand();
                command.CommandText = $"CREATE TABLE IF NOT EXISTS {Table} ({string.Join(", ", Columns.Select((strColumn, i) => strColumn + " " + sm_astrColumnTypes[i]))})";
                command.ExecuteNonQuery();
            }
        }

        internal static DbConnection Open()
        {
            DbConnection connection = DbProviderFactories.GetFactory(ProviderName).CreateConnection();
            connection.ConnectionString = ConnectionString;
            connection.Open();
            return connection;
        }
    }
}
