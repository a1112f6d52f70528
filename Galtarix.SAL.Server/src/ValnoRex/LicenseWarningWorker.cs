/*
 * Runs a periodic background worker that gathers license warnings and passes them to
 * LicenseWarnings. Then it asks the implementation to flush its background work. Each cycle
 * compares the activation checksum with the previous cycle's value. When the data has changed, the
 * warnings bypass the repeat suppression in LicenseWarnings. Warnings are logged under fixed ids:
 * -2 for a background exception, -1 for the expire-soon text, and each term-only license's ID for
 * its term-expiry message.
 */
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;
using Galtarix.SAL.SALicImpLib;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;
using ACLicInf;

namespace ValnoRex
{
    internal class LicenseWarningWorker : SABackgroundWorker
    {
        private readonly ILicInterfaceImp _imp;
        /// <summary>
        /// -1 marks that no checksum has been read yet, so the first cycle never counts as a data
        /// change.
        /// </summary>
        private int _prevChecksum = -1;


        internal LicenseWarningWorker(ILicInterfaceImp oImp, TimeSpan oDelayTime)
            : base(oDelayTime, ThreadPriority.Normal)
        {
            _imp = oImp;
            OnStart();
        }

        protected override void HandleException(Exception oException)
        {
            // Not allowed to throw any Exception
        }


        protected override string GetBackgroundThreadName()
        {
            return "Activation ActivationDataBackgroundWorker";
        }


        protected override bool DoWork()
        {
            DataBackground();

            _imp.BackgroundFlush();

            return false;
        }

        /// <summary>
        /// Considers only term-only licenses and only their terms that have not expired yet; the
        /// SAComDisposer releases each license info object even on the continue paths. A term is
        /// "due" when it would be expired WarningDays from now. Example: with a 30-day warning, a
        /// term that ends in 5 days is due. At most one message is produced per license ID.
        /// </summary>
        private Dictionary<int, string> HandleTermPercentMessage()
        {
            var utcNow = DateTime.UtcNow;

            var warningMessages = new Dictionary<int, string>();
            var licenseCount = _imp.GetLicenseCount();
            
            for (var i = 0; i < licenseCount; i++)
            {
                var info = _imp.GetLicenseInfoFromIndex(i);
                using (new SAComDisposer(info))
                {
                    var info2 = LicenseInfoFactory.GetLicenseInfoObject(info);

                    if (!info2.TermOnly)
                    {
                        continue;
                    }
                    
                    var listTerms = info2.TermLicenses.Where(t => !DateUtility.IsExpired(t.EndDate, utcNow)).ToList();

                    //So `listTerms` is a list of only not expired term licenses.
                    var anyListTerms = listTerms.Any();
                    if (!anyListTerms)
                    {
                        continue;
                    }
                    // When every live term is due, one message names the last term in list order.
                    if (listTerms.All(t => DateUtility.IsExpired(t.EndDate, utcNow.AddDays(t.WarningDays))))
                    {
                        var lastTermLicense = listTerms.Last();

                        warningMessages[info2.ID] = "License " + info2.Name + " " +
                                                    lastTermLicense.StartDate.ToShortDateString() +
                                                    " to " +
                                                    lastTermLicense.EndDate.ToShortDateString() +
                                                    " has expired. It has no granted grace period. All activated units that where dependent on this one-time term license will be automatically deactivated at " +
                                                    lastTermLicense.EndDate.ToShortDateString();
                        continue;
                    }

                    // A due term is reported only if no other live term starts on or before the
                    // day after its end. Example: term A ends on day 10; a term starting on day 11
                    // hides A's warning, but a term starting on day 12 does not.
                    var expiredSoonTermLicenses = listTerms.Where(t => DateUtility.IsExpired(t.EndDate, utcNow.AddDays(t.WarningDays)))
                        .Where(
                            t =>
                                !listTerms.Any(
                                    t2 =>
                                        t2 != t &&
                                        t.EndDate.Date + TimeSpan.FromDays(1) >= t2.StartDate.Date))
                        .ToList();

                    if (expiredSoonTermLicenses.Any())
                    {
                        var sb = new StringBuilder();
                        expiredSoonTermLicenses.ForEach(t => sb.AppendLine("License " + info2.Name + " " +
                                                                           t.StartDate.ToShortDateString() +
                                                                           " to " +
                                                                           t.EndDate.ToShortDateString() +
                                                                           " has expired. It has no granted grace period. All activated units that where dependent on this one-time term license will be automatically deactivated at " +
                                                                           t.EndDate.ToShortDateString()));
                        warningMessages[info2.ID] = sb.ToString();
                    }
                }
            }
            return warningMessages;
        }

        private void DataBackground()
        {
            try
            {
                var newChecksum = _imp.GetActivationChecksum();
                // True only when an earlier checksum exists and differs from the new one.
                var isDataChanged = _prevChecksum != newChecksum && _prevChecksum != -1;
                Interlocked.Exchange(ref _prevChecksum, newChecksum);

                try
                {
                    // A pending background exception is logged under id -2, and the cycle ends
                    // without checking expiry.
                    _imp.CheckForBackgroundException();
                }
                catch (Exception e)
                {
                    LicenseWarnings.LogWarningMessage(-2, e.Message, isDataChanged);
                    return;
                }
                
                var s = _imp.GetExpireSoonWarning();
                if (!String.IsNullOrEmpty(s))
                {
                    LicenseWarnings.LogWarningMessage(-1, s, isDataChanged);
                }

                var warningMessages = HandleTermPercentMessage();
                foreach (var kvp in warningMessages)
                {
                    LicenseWarnings.LogWarningMessage(kvp.Key, kvp.Value, isDataChanged);
                }
            }
            catch (Exception e)
            {
                // Any other failure is written to the event log as an error, so the cycle ends
                // without throwing.
                SAEventLogger.WriteErrorToEventLog(e.Message);
            }
        }
    }
}
