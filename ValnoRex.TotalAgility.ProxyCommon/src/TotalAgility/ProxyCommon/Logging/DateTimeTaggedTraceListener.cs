/*
 * Writes trace output to a text file with the current date and time at the start of each line. The
 * initializeData string holds a file name and, after a semicolon, an optional date format. An
 * empty file name puts a dated file in a folder under the common application data directory,
 * creating that folder if needed. A relative name is resolved against the folder of the executing
 * assembly. A missing format, or an empty one, falls back to DefaultDateTimeFormat.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Reflection;

namespace ValnoRex.TotalAgility.ProxyCommon.Logging
{
    public class DateTimeTaggedTraceListener : TextWriterTraceListener
    {
        private const string DefaultDateTimeFormat = "MM/dd/yyyy hh:mm:ss.fff tt"; // Produces a date and time stamp like 02/17/2008 09:07:35.123 AM
        private const char Separator = ';';
        private readonly string _dateTimeFormat;

        /// <summary>
        /// For example, "trace.log;HH:mm:ss" writes trace.log beside the assembly, with stamps such
        /// as 14:03:07; a null value throws ArgumentNullException before the base writer is
        /// created.
        /// </summary>
        public DateTimeTaggedTraceListener(string initializedData)
            : base(GetFilename(initializedData))
        {
            _dateTimeFormat = GetFormat(initializedData);
        }

        /// <summary>
        /// Has no writer, so it does not open a file of its own.
        /// </summary>
        public DateTimeTaggedTraceListener()
        {
            _dateTimeFormat = DefaultDateTimeFormat;
        }

        protected override void WriteIndent()
        {
            // NeedIndent is cleared before the stamp is written so that Write does not call
            // WriteIndent again, then set back so the base method still adds the indent after the
            // stamp.
            NeedIndent = false;
            Write(DateTime.Now.ToString(_dateTimeFormat, CultureInfo.CurrentCulture));
            Write(" ");
            NeedIndent = true;
            base.WriteIndent();
        }

        private static string GetFilename(string initializeData)
        {
            if (initializeData == null)
            {
                throw new ArgumentNullException("initializeData");
            }

            string[] initParameters = initializeData.Split(Separator);

            string filename = initParameters[0];
            if (string.IsNullOrEmpty(filename))
            {
                var logPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), StringDecoder.Decode("ᒴᓘᓏᓊᓡᓅᒴᒼᒪᒵᓒᓌᓅᓕᓘᓐᓜᓅ"));

                // Create if it doesn't yet exist.
                if (!Directory.Exists(logPath))
                {
                    Directory.CreateDirectory(logPath);
                }

                // Use the date in the name of this log file.
                filename = string.Format(CultureInfo.InvariantCulture, StringDecoder.Decode("ᒹᓛᓘᓡᓢᓈᓤᒙᓦᒗᓕᓘᓐ"), DateTime.Now.ToString(StringDecoder.Decode("ᓢᓢᒶᒶ")));

                // Put the file into the log path.
                return Path.Combine(logPath, filename);
            }

            // Path.Combine returns the file name unchanged if it is already absolute, so absolute
            // paths are also accepted.
            return Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), filename);
        }

        private static string GetFormat(string initializeData)
        {
            if (initializeData == null)
            {
                throw new ArgumentNullException("initializeData");
            }

            string[] initParameters = initializeData.Split(Separator);
            if (initParameters.Length < 2)
            {
                return DefaultDateTimeFormat;
            }

            if (!string.IsNullOrEmpty(initParameters[1]))
            {
                return initParameters[1];
            }

            return DefaultDateTimeFormat;
        }
    }
}
