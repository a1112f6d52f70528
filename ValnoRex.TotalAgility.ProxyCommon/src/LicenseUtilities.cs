/*
 * Static helpers for protecting data with Windows machine-scoped data protection, encrypting text
 * with a password through LicenseCrypto, creating a named event that other processes can share,
 * reading typed app settings, and retrying busy remote calls. Protect, Unprotect, Encrypt, Decrypt
 * and CreateSharedEvent each run inside a logger activity, log any exception as an error and
 * rethrow it unchanged, so callers still get the original failure. Protect and Unprotect are a
 * matched pair that share Salt and ASCII encoding. Encrypt and Decrypt are a matched pair over
 * base64 text.
 */
using System;
using System.Configuration;
using System.Runtime.Remoting;
using System.Security.AccessControl;
using System.Security.Principal;
using System.ServiceModel;
using System.Threading;
using ValnoRex.TotalAgility.ProxyCommon.Logging;

namespace ValnoRex
{
    public class LicenseUtilities
    {
        /// <summary>
        /// The trace source is named after the assembly that contains LicenseUtilities, so
        /// listeners configured for that name receive every message from this class.
        /// </summary>
        private static readonly Logger Log = Logger.GetAssemblyLogger<LicenseUtilities>();
        /// <summary>
        /// Optional entropy passed to both ProtectedData calls; Unprotect succeeds only when it
        /// gets the same bytes that Protect used.
        /// </summary>
        private static readonly byte[] Salt = { 0, 0, 0, 0, 0, 0, 0, 0 };

        /// <summary>
        /// Has the shape of int.TryParse and similar methods, so GetAppSetting can take those
        /// directly as method groups.
        /// </summary>
        public delegate bool TryParseHandler<T>(String input, out T output);

        public static string Protect(string input)
        {
            using (Log.StartNewActivity(StringDecoder.Decode("ᒹᓛᓘᓝᓎᓌᓝᒉᓍᓊᓝᓊ")))
            {
                try
                {
                    // LocalMachine scope lets any account on this machine unprotect the result,
                    // but the data cannot be unprotected on another machine. The bytes are base64
                    // encoded so they can be stored as text.
                    return Convert.ToBase64String(System.Security.Cryptography.ProtectedData.Protect(
                        new System.Text.ASCIIEncoding().GetBytes(input),
                        Salt,
                        System.Security.Cryptography.DataProtectionScope.LocalMachine));
                }
                catch (Exception ex)
                {
                    Log.LogError(StringDecoder.Decode("ᒯᓊᓒᓕᓎᓍᒉᓝᓘᒉᓙᓛᓘᓝᓎᓌᓝᒉᓍᓊᓝᓊᒣᒉᓤᒙᓦ"), ex.ToString());
                    throw;
                }
            }
        }
        public static string Unprotect(string input)
        {
            using (Log.StartNewActivity(StringDecoder.Decode("ᒾᓗᓙᓛᓘᓝᓎᓌᓝᒉᓍᓊᓝᓊ")))
            {
                try
                {
                    byte[] bytes = System.Security.Cryptography.ProtectedData.Unprotect(
                        Convert.FromBase64String(input),
                        Salt,
                        System.Security.Cryptography.DataProtectionScope.LocalMachine);
                    // Decodes as ASCII to mirror the encoding used in Protect.
                    return new System.Text.ASCIIEncoding().GetString(bytes);
                }
                catch (Exception ex)
                {
                    Log.LogError(StringDecoder.Decode("ᒯᓊᓒᓕᓎᓍᒉᓝᓘᒉᓞᓗᓙᓛᓘᓝᓎᓌᓝᒉᓍᓊᓝᓊᒣᒉᓤᒙᓦ"), ex.ToString());
                    throw;
                }
            }
        }
        public static string Encrypt(string plainText, string secret)
        {
            using (Log.StartNewActivity(StringDecoder.Decode("ᒮᓗᓌᓛᓢᓙᓝᒉᓜᓝᓛᓒᓗᓐ")))
            {
                try
                {
                    // The secret must have at least LicenseCrypto.MinPasswordLength characters and
                    // the plaintext must not be empty, otherwise the ArgumentException is logged
                    // and rethrown. The output differs on every call because the salts and IV are
                    // random.
                    return LicenseCrypto.EncryptToBase64(plainText, secret);
                }
                catch (Exception ex)
                {
                    Log.LogError(StringDecoder.Decode("ᒯᓊᓒᓕᓎᓍᒉᓝᓘᒉᓎᓗᓌᓛᓢᓙᓝᒉᓜᓝᓛᓒᓗᓐᒣᒉᓤᒙᓦ"), ex.ToString());
                    throw;
                }
            }
        }
        public static string Decrypt(string cipherText, string secret)
        {
            using (Log.StartNewActivity(StringDecoder.Decode("ᒭᓎᓌᓛᓢᓙᓝᒉᓜᓝᓛᓒᓗᓐ")))
            {
                try
                {
                    // A wrong secret or altered text makes the tag check fail, so this returns
                    // null instead of throwing; input that is not valid base64 still throws.
                    return LicenseCrypto.DecryptFromBase64(cipherText, secret);
                }
                catch (Exception ex)
                {
                    Log.LogError(StringDecoder.Decode("ᒯᓊᓒᓕᓎᓍᒉᓝᓘᒉᓍᓎᓌᓛᓢᓙᓝᒉᓜᓝᓛᓒᓗᓐᒣᒉᓤᒙᓦ"), ex.ToString());
                    throw;
                }
            }
        }
        public static EventWaitHandle CreateSharedEvent(string eventWaitHandleName)
        {
            using (Log.StartNewActivity(StringDecoder.Decode("ᒬᓛᓎᓊᓝᓎᒉᓜᓢᓗᓌᓑᓛᓘᓗᓒᓣᓊᓝᓒᓘᓗᒉᓖᓞᓝᓎᓡ")))
            {
                try
                {
                    // Granting the World SID Modify and Synchronize lets processes running under
                    // other accounts set, reset and wait on the event.
                    var manualResetEventAccessRule = new EventWaitHandleAccessRule(
                       new SecurityIdentifier(WellKnownSidType.WorldSid, null),
                       EventWaitHandleRights.Modify | EventWaitHandleRights.Synchronize,
                       AccessControlType.Allow);

                    var readEventSecurity = new EventWaitHandleSecurity();
                    readEventSecurity.AddAccessRule(manualResetEventAccessRule);

                    bool readCreatedNew;
                    // If an event with this name already exists, it is opened instead of created,
                    // and readCreatedNew is not checked. The event starts unsignaled and, being
                    // manual-reset, stays signaled until it is reset.
                    return new EventWaitHandle(false, EventResetMode.ManualReset, eventWaitHandleName, out readCreatedNew, readEventSecurity);
                }
                catch (Exception ex)
                {
                    Log.LogError(StringDecoder.Decode("ᒯᓊᓒᓕᓎᓍᒉᓝᓘᒉᓌᓛᓎᓊᓝᓎᒉᓜᓢᓗᓌᓑᓛᓘᓗᓒᓣᓊᓝᓒᓘᓗᒉᓖᓞᓝᓎᓡᒣᒉᓤᒙᓦ"), ex.ToString());
                    throw;
                }
            }
        }

        /// <summary>
        /// Returns defaultValue when the key is missing or empty or when parse fails; for example,
        /// with int.TryParse, a default of 30 and a stored value "abc", the result is 30.
        /// </summary>
        public static T GetAppSetting<T>(string configurationName, TryParseHandler<T> parse, T defaultValue)
        {
            T value = defaultValue;
            string configSetting = ConfigurationManager.AppSettings[configurationName];
            if (!String.IsNullOrEmpty(configSetting))
            {
                if (parse(configSetting, out var result))
                {
                    value = result;
                }
            }
            return value;
        }

        public static void RetryOnBusy(Action action, TimeSpan throttleTime, string actionName)
        {
            using (Log.StartNewActivity(StringDecoder.Decode("ᒻᓎᓝᓛᓢᒉᒐᓤᒙᓦᒐ"), actionName))
            {
                // The throttle window is measured from the first attempt, not from each retry.
                DateTime startTime = DateTime.Now;

                for (;;)
                {
                    try
                    {
                        action();
                        Log.LogVerbose(StringDecoder.Decode("ᒪᓌᓝᓒᓘᓗᒉᒐᓤᒙᓦᒐᒉᓠᓊᓜᒉᓜᓞᓌᓌᓎᓜᓜᓏᓞᓕᓕᓢᒉᓙᓎᓛᓏᓘᓛᓖᓎᓍ"), actionName);
                        return;
                    }
                    catch (Exception ex)
                    {
                        Log.LogWarning(StringDecoder.Decode("ᒮᓡᓌᓎᓙᓝᓒᓘᓗᒉᓘᓌᓌᓞᓛᓎᓍᒉᓠᓑᓒᓕᓎᒉᓙᓎᓛᓏᓘᓛᓖᓒᓗᓐᒉᓊᓌᓝᓒᓘᓗᒉᒐᓤᒙᓦᒐᒣᒉᓤᒚᓦ"),
                            actionName, ex.Message);
                        // Only a busy server, or an endpoint that cannot be reached because of a
                        // remoting or web failure, is retried; any other exception is rethrown at
                        // once.
                        if (ex is ServerTooBusyException ||
                            (ex is EndpointNotFoundException && 
                            (ex.InnerException is RemotingException ||
                             ex.InnerException is System.Net.WebException)))
                        {
                            // With a throttleTime of 2 seconds and an action that fails at once,
                            // attempts run at about 0, 0.5, 1, 1.5 and 2 seconds, and the last
                            // failure is rethrown.
                            if (DateTime.Now - startTime >= throttleTime)
                            {
                                Log.LogError(
                                    StringDecoder.Decode("ᒻᓎᓝᓛᓢᒉᓑᓊᓜᒉᓎᓡᓌᓎᓎᓍᓎᓍᒉᓜᓙᓎᓌᓒᓏᓎᓍᒉᓝᓒᓖᓎᒉᓒᓗᓝᓎᓛᓟᓊᓕᒗᒉᒽᓑᓛᓘᓠᒉᓎᓡᓌᓎᓙᓝᓒᓘᓗᒉᓘᓞᓝᒣᒉᓤᒙᓦ"),
                                    ex.ToString());
                                throw;
                            }
                            // A fixed half-second pause between attempts keeps the loop from
                            // flooding a busy server.
                            Thread.Sleep(TimeSpan.FromMilliseconds(500));
                        }
                        else
                        {
                            throw;
                        }
                    }
                }
            }
        }
    }
}
