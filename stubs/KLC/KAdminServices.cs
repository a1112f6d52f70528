// Stand-in for the licensing client library (ValnoRex KLC), which cannot be had here. It holds no
// licence and makes none: no code is accepted, no product code matches, no grace is granted. The
// plain values it keeps (identity, OEM name, machine id, flags) are stored in the registry.
using System;
using System.IO;
using Microsoft.Win32;

namespace Galtarix.ValnoRex.KLC
{
    /// <summary>
    /// The local licence store.
    /// </summary>
    public static class KAdminServices
    {
        private const string c_StoreKey = @"SOFTWARE\Galtarix\ValnoRex\KLC";

        private static string Read(string name)
        {
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(c_StoreKey))
                return key == null ? string.Empty : (string)key.GetValue(name, string.Empty);
        }

        private static void Write(string name, object value)
        {
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(c_StoreKey))
                key.SetValue(name, value.ToString());
        }

        public static string GetOEMName() { return Read("OEMName"); }

        public static void SetOEMName(string oemName) { Write("OEMName", oemName); }

        /// <summary>
        /// The stored user identity; no 4.x licence is held, so oldLicense is false.
        /// </summary>
        public static void GetUserIdent(out string userName, out string company, out string email, out bool oldLicense)
        {
            userName = Read("UserName");
            company = Read("Company");
            email = Read("Email");
            oldLicense = false;
        }

        public static void SetUserIdent(string userName, string company, string email, bool newLicense)
        {
            Write("UserName", userName);
            Write("Company", company);
            Write("Email", email);
        }

        public static void GetProductIdent(out string partNumber, out string serialNumber, out string productCode)
        {
            partNumber = Read("PartNumber");
            serialNumber = Read("SerialNumber");
            productCode = Read("ProductCode");
        }

        public static void SetProductIdent(string partNumber, string serialNumber, string productCode)
        {
            Write("PartNumber", partNumber);
            Write("SerialNumber", serialNumber);
            Write("ProductCode", productCode);
        }

        /// <summary>
        /// No product code is derived here: the empty result matches no code that is entered.
        /// </summary>
        public static string GetProductCode(string partNumber, string serialNumber) { return string.Empty; }

        public static string GetLicenseCode() { return string.Empty; }

        /// <summary>
        /// Refuses every licence code and stores none.
        /// </summary>
        public static bool SetLicenseCode(string licenseCode) { return false; }

        public static string GetDeactivationCode(string licenseCode) { return string.Empty; }

        /// <summary>
        /// There is no licence code to remove.
        /// </summary>
        public static void DeactivateLicense() { }

        public static bool ValidLicenseExists() { return false; }

        public static bool InGracePeriod() { return false; }

        public static int GetGraceDaysLeft() { return 0; }

        public static bool ActivateReminderNeeded() { return Read("ActivateReminder") == bool.TrueString; }

        public static void SetActivateReminder(bool reminder, int count) { Write("ActivateReminder", reminder); }

        public static bool GetNotifiedGraceExpired() { return Read("NotifiedGraceExpired") == bool.TrueString; }

        public static void SetNotifiedGraceExpired(bool notified) { Write("NotifiedGraceExpired", notified); }

        public static bool GetRegistered() { return Read("Registered") == bool.TrueString; }

        public static void SetRegistered(bool registered) { Write("Registered", registered); }

        /// <summary>
        /// No registration is held: no grace days, no name, no code.
        /// </summary>
        public static int GetRegistrationState(out string name, out string code, out bool corporate)
        {
            name = string.Empty;
            code = string.Empty;
            corporate = false;
            return 0;
        }

        public static LicenseLevel GetProductLevel() { return LicenseLevel.none; }

        public static void SetUpgradeLevel(LicenseLevel level) { Write("UpgradeLevel", level); }

        /// <summary>
        /// The level a part number is sold at, from its fourth character ("VS-D..." is Desktop).
        /// </summary>
        public static LicenseLevel GetPartNumLevel(string partNumber)
        {
            switch (partNumber.Length > 3 ? partNumber[3] : ' ')
            {
                case 'D': return LicenseLevel.Desktop;
                case 'W': return LicenseLevel.Workgroup;
                case 'P': return LicenseLevel.Production;
                default: return LicenseLevel.NoLicense;
            }
        }

        public static string GetMachineID() { return Read("MachineID"); }

        public static void SetMachineID(string machineId) { Write("MachineID", machineId); }

        /// <summary>
        /// Writes the offline activation request: the stored identity and this machine's id.
        /// </summary>
        public static void GenerateActivateFile(string path)
        {
            string userName, company, email, partNumber, serialNumber, productCode;
            bool oldLicense;
            GetUserIdent(out userName, out company, out email, out oldLicense);
            GetProductIdent(out partNumber, out serialNumber, out productCode);
            WriteRequest(path, "UserName=" + userName, "Company=" + company, "Email=" + email, "PartNumber=" + partNumber,
                "SerialNumber=" + serialNumber, "ProductCode=" + productCode, "MachineID=" + GetMachineID(), "OEMName=" + GetOEMName());
        }

        /// <summary>
        /// Writes the offline deactivation request; with no licence its code is empty.
        /// </summary>
        public static void GenerateDeactivateFile(string path)
        {
            string partNumber, serialNumber, productCode;
            GetProductIdent(out partNumber, out serialNumber, out productCode);
            WriteRequest(path, "SerialNumber=" + serialNumber, "MachineID=" + GetMachineID(), "DeactivationCode=" + GetDeactivationCode(GetLicenseCode()));
        }

        private static void WriteRequest(string path, params string[] lines)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllLines(path, lines);
        }

        /// <summary>
        /// Checks a 4.x licence with the licence server; none is known, so every one is refused.
        /// </summary>
        public static bool ValidateOldLicense(string partNumber, string serialNumber, string productCode, string machineId, string licenseCode)
        {
            return false;
        }
    }
}
