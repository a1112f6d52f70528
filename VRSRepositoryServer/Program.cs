/*
 * Runs the VRS repository service in a console window. Main reads RepositoryDirectory and
 * RepositoryUrl from the app settings, makes the folder path absolute and creates the folder. It
 * writes each service event as a timestamped console line, then opens a host with one streamed
 * basic HTTP endpoint and keeps it open until Enter is pressed.
 */
using System;
using System.Configuration;
using System.IO;
using System.ServiceModel;
using VRSRepositoryServer.Services;

namespace VRSRepositoryServer
{
    /// <summary>
    /// Hosts the VRS repository service at the address and folder named in the app.config until Enter is pressed.
    /// </summary>
    public static class Program
    {
        public static void Main()
        {
            // GetFullPath resolves a relative setting against the working directory, so the
            // printed path is absolute. A missing setting makes it throw.
            VRSRepositoryService service = new VRSRepositoryService
            {
                RepositoryDirectory = Path.GetFullPath(ConfigurationManager.AppSettings["RepositoryDirectory"])
            };
            // CreateDirectory does nothing if the folder already exists, so restarts keep the
            // stored files.
            Directory.CreateDirectory(service.RepositoryDirectory);
            service.FileRequested += (s, e) => WriteEvent("FileRequested", e);
            service.FileUploaded += (s, e) => WriteEvent("FileUploaded", e);
            service.FileDeleted += (s, e) => WriteEvent("FileDeleted", e);
            service.PasswordQueried += (s, e) => WriteEvent("PasswordQueried", e);
            service.PasswordChecked += (s, e) => WriteEvent("PasswordChecked", e);
            service.PasswordChanged += (s, e) => WriteEvent("PasswordChanged", e);
            service.ProfileListQueried += (s, e) => WriteEvent("ProfileListQueried", e);
            service.TrainingFileListQueried += (s, e) => WriteEvent("TrainingFileListQueried", e);
            service.LastPublishTimeQueried += (s, e) => WriteEvent("LastPublishTimeQueried", e);

            // The using block disposes the host even if Open or the console read throws.
            using (ServiceHost host = CreateHost(service, ConfigurationManager.AppSettings["RepositoryUrl"]))
            {
                host.Open();
                Console.WriteLine($"VRS repository {service.RepositoryDirectory} served at {host.BaseAddresses[0]}. Press Enter to stop.");
                Console.ReadLine();
                host.Close();
            }
        }

        /// <summary>
        /// The service host on a streamed basic HTTP binding, as the repository's clients reach it.
        /// </summary>
        public static ServiceHost CreateHost(VRSRepositoryService service, string url)
        {
            // Passing an instance rather than a type sends every call to this one object, whose
            // event handlers Main attached.
            ServiceHost host = new ServiceHost(service, new Uri(url));
            // The empty relative address places the endpoint at the base URL itself.
            host.AddServiceEndpoint(typeof(IVRSRepositoryService), CreateBinding(), "");
            return host;
        }

        public static BasicHttpBinding CreateBinding()
        {
            // Streamed transfer lets large files pass without being buffered whole. The size limit
            // and reader quotas are raised to their maximum so big messages, arrays and strings
            // are not rejected.
            BasicHttpBinding binding = new BasicHttpBinding { TransferMode = TransferMode.Streamed, MaxReceivedMessageSize = int.MaxValue };
            binding.ReaderQuotas.MaxArrayLength = int.MaxValue;
            binding.ReaderQuotas.MaxStringContentLength = int.MaxValue;
            return binding;
        }

        private static void WriteEvent(string name, VRSRepositoryServerEventArgs e)
        {
            // The T format is the current culture's long time, for example 14:05:09.
            Console.WriteLine($"{DateTime.Now:T} {name} {e.Info}");
        }
    }
}
