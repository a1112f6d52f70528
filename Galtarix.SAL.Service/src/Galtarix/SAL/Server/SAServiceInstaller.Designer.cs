using System;
using System.ServiceProcess;
using System.Configuration.Install;
using ValnoRex;
namespace Galtarix.SAL.Server
{
    [System.ComponentModel.RunInstaller(true)]
    public class SAServiceInstaller : Installer
    {
        /// <summary>
        /// Creates the installers for the service process and the service.
        /// </summary>
        public SAServiceInstaller()
        {
            using (ServiceProcessInstaller serviceProcessInstaller = new ServiceProcessInstaller())
            using (ServiceInstaller serviceInstaller = new ServiceInstaller())
            {
                //# Service Account Information
                serviceProcessInstaller.Account = ServiceAccount.LocalSystem;

                //# Service Information
                serviceInstaller.StartType = ServiceStartMode.Automatic;
                serviceInstaller.ServiceName = StringDecoder.Decode("ᒴᒼᒪᒵᓒᓌᓎᓗᓜᓎᒼᓎᓛᓟᓒᓌᓎ");
                serviceInstaller.DisplayName = SAServiceResource.DisplayName;
                serviceInstaller.Description = SAServiceResource.Description;
                Installers.Add(serviceProcessInstaller);
                Installers.Add(serviceInstaller);
            }
        }

        protected override void OnCommitted(System.Collections.IDictionary savedState)
        {
            try
            {
                using (ServiceController sc = new ServiceController(StringDecoder.Decode("ᒴᒼᒪᒵᓒᓌᓎᓗᓜᓎᒼᓎᓛᓟᓒᓌᓎ")))
                {
                    sc.Start();
                }
            }
            catch (Exception)
            {
            }
            base.OnCommitted(savedState);
        }
    }
}
