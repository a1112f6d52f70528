/*
 * Hosts one license-service object over WCF, .NET Remoting, or both, and controls its lifetime.
 * Init copies the options and sets up the service object, Start opens the transports the options
 * select, and Stop tears them down. The same m_oLicInterface instance serves every transport, so
 * both kinds of client reach the same license state. IsRunning treats the server as started once
 * either the WCF host or the remoting channel exists. Calls must run Init first, then Start, then
 * Stop; Init and Start are refused while running, and Stop is refused when nothing is running.
 */
using System;
using System.Reflection;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Http;
using System.Security.Principal;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Description;
using ACLicInf;
using ValnoRex;
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;

namespace Galtarix.SAL.Server
{
   [global::System.Serializable]
   [global::System.Runtime.Remoting.Metadata.SoapType(XmlNamespace = "http://schemas.microsoft.com/clr/nsassem/Galtarix.ASBU.ACLicSrv/ACLicSrv%2C%20Version%3D6.0.0.0%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3D2a06c44ecf114f0f")]
   public class SALicSvr
   {
      /// <summary>
      /// Refused while running, so ports and transport mode cannot change under open listeners. The
      /// flag is set before the settings are copied, and the license object is put in standalone
      /// mode only when ServerType is STANDALONE.
      /// </summary>
      public void Init(SALicSvrOptions opts)
      {
         if (this.IsRunning())
         {
            throw new InvalidOperationException(StringDecoder.Decode("ᒼᒪᒵᓒᓌᒼᓟᓛᒗᒲᓗᓒᓝᒉᓖᓞᓜᓝᒉᒷᒸᒽᒉᓋᓎᒉᓠᓑᓒᓕᓎᒉᓝᓑᓎᒉᓜᓎᓛᓟᓒᓌᓎᒉᓒᓜᒉᓛᓞᓗᓗᓒᓗᓐᒗ"));
         }
         this.m_bInitialized = true;
         // The handler is added on every call to Init and is never removed in this class.
         AppDomain.CurrentDomain.AssemblyResolve += SALicSvr.OnAssemblyResolve;
         this.m_WcfServerType = opts.WcfServerType;
         this.m_nWcfServerPort = opts.WcfServerPort;
         this.m_nLegacyServerPort = opts.LegacyServerPort;
         this.m_bIsEnabledHttps = opts.EnableHttps;
         this.m_oLicInterface.Init(opts.ServerType == eSALicSvrType.STANDALONE, opts.MaxSessionsNonEnterprise);
      }

      /// <summary>
      /// When the runtime fails to load an assembly whose name starts with the decoded prefix, this
      /// returns the already loaded assembly that defines ILicenseInfo. For every other name it
      /// returns null, so normal load failure still applies. Any exception in the check is
      /// swallowed and also gives null.
      /// </summary>
      private static Assembly OnAssemblyResolve(object sender, ResolveEventArgs args)
      {
         try
         {
            if (args.Name.StartsWith(StringDecoder.Decode("ᒪᒬᒵᓒᓌᒲᓗᓏᒕᒉ")))
            {
               return typeof(ILicenseInfo).Assembly;
            }
         }
         catch (Exception)
         {
         }
         return null;
      }

      private bool IsRunning()
      {
         // Either transport counts. A server started in LEGACYONLY mode has a channel but no host,
         // and still reports that it is running.
         return this.m_WcfServiceHost != null || this.m_oChannel != null;
      }

      /// <summary>
      /// Builds a ServiceHost around the existing license object, with two endpoints and a metadata
      /// GET behaviour. One is a SOAP endpoint for ISALicInterface, relative to the base address.
      /// The other is a REST endpoint for ISALicMetaInterface, whose absolute address also includes
      /// the port. The HTTPS branch uses transport security with no client credential on both
      /// bindings and enables metadata over HTTPS. The plain branch uses BasicHttpBinding and
      /// metadata over HTTP. Both set MaxReceivedMessageSize to int.MaxValue (2147483647), so
      /// message size is not what limits a request.
      /// </summary>
      private void StartWcfService()
      {
         if (this.m_bIsEnabledHttps)
         {
            // The configured WCF port is put into the base address through the format placeholder.
            Uri uri = new Uri(string.Format(StringDecoder.Decode("ᓑᓝᓝᓙᓜᒣᒘᒘᓕᓘᓌᓊᓕᓑᓘᓜᓝᒣᓤᒙᓦᒘᒼᒪᒵ"), this.m_nWcfServerPort));
            this.m_WcfServiceHost = new ServiceHost(this.m_oLicInterface, new Uri[] { uri });
            this.m_WcfServiceHost.AddServiceEndpoint(typeof(ISALicInterface), new WSHttpBinding
            {
               MaxReceivedMessageSize = 2147483647L,
               Security = 
               {
                  Mode = SecurityMode.Transport,
                  Transport = 
                  {
                     ClientCredentialType = System.ServiceModel.HttpClientCredentialType.None
                  }
               }
            }, StringDecoder.Decode("ᒲᒵᓒᓌᒲᓗᓝᓎᓛᓏᓊᓌᓎ"));
            this.m_WcfServiceHost.AddServiceEndpoint(typeof(ISALicMetaInterface), new WebHttpBinding
            {
               MaxReceivedMessageSize = 2147483647L,
               Security = 
               {
                  Mode = WebHttpSecurityMode.Transport,
                  Transport = 
               {
                  ClientCredentialType = System.ServiceModel.HttpClientCredentialType.None
               }
               }
            }, string.Format(StringDecoder.Decode("ᓑᓝᓝᓙᓜᒣᒘᒘᓕᓘᓌᓊᓕᓑᓘᓜᓝᒣᓤᒙᓦᒘᒼᒪᒵᒶᓎᓝᓊᓍᓊᓝᓊ"), this.m_nWcfServerPort)).Behaviors.Add(new WebHttpBehavior());
            // Without HttpsGetEnabled, HTTPS clients could not fetch the service description from
            // the host.
            ServiceMetadataBehavior serviceMetadataBehavior = new ServiceMetadataBehavior();
            serviceMetadataBehavior.HttpsGetEnabled = true;
            this.m_WcfServiceHost.Description.Behaviors.Add(serviceMetadataBehavior);
            // Open binds the listeners and can throw, for example AddressAccessDeniedException,
            // which StartServices reports specially.
            this.m_WcfServiceHost.Open();
            return;
         }
         Uri httpUri = new Uri(string.Format(StringDecoder.Decode("ᓑᓝᓝᓙᒣᒘᒘᓕᓘᓌᓊᓕᓑᓘᓜᓝᒣᓤᒙᓦᒘᒼᒪᒵ"), this.m_nWcfServerPort));
         this.m_WcfServiceHost = new ServiceHost(this.m_oLicInterface, new Uri[] { httpUri });
         this.m_WcfServiceHost.AddServiceEndpoint(typeof(ISALicInterface), new BasicHttpBinding
         {
            MaxReceivedMessageSize = 2147483647L
         }, StringDecoder.Decode("ᒲᒵᓒᓌᒲᓗᓝᓎᓛᓏᓊᓌᓎ"));
         this.m_WcfServiceHost.AddServiceEndpoint(typeof(ISALicMetaInterface), new WebHttpBinding
         {
            MaxReceivedMessageSize = 2147483647L
         }, string.Format(StringDecoder.Decode("ᓑᓝᓝᓙᒣᒘᒘᓕᓘᓌᓊᓕᓑᓘᓜᓝᒣᓤᒙᓦᒘᒼᒪᒵᒶᓎᓝᓊᓍᓊᓝᓊ"), this.m_nWcfServerPort)).Behaviors.Add(new WebHttpBehavior());
         ServiceMetadataBehavior httpMetadataBehavior = new ServiceMetadataBehavior();
         httpMetadataBehavior.HttpGetEnabled = true;
         this.m_WcfServiceHost.Description.Behaviors.Add(httpMetadataBehavior);
         this.m_WcfServiceHost.Open();
      }

      /// <summary>
      /// Publishes the license object over an HTTP remoting channel. If a channel is already
      /// registered under the decoded name, it is reused and left unowned. Otherwise a channel is
      /// created on the legacy port and registered, and m_bWeRegisteredChannel records that Stop
      /// must unregister it.
      /// </summary>
      private void StartLegacyRemoting()
      {
         if (RemotingConfiguration.CustomErrorsMode != CustomErrorsModes.Off)
         {
            // With CustomErrorsModes.Off, remote callers get full exception details instead of a
            // generic error.
            RemotingConfiguration.CustomErrorsMode = CustomErrorsModes.Off;
         }
         this.m_oChannel = (HttpChannel)ChannelServices.GetChannel(StringDecoder.Decode("ᓑᓝᓝᓙ"));
         if (this.m_oChannel == null)
         {
            this.m_oChannel = new HttpChannel(this.m_nLegacyServerPort);
            ChannelServices.RegisterChannel(this.m_oChannel, false);
            this.m_bWeRegisteredChannel = true;
         }
         // The returned ObjRef is kept for Stop.
         this.m_objRef = RemotingServices.Marshal(this.m_oLicInterface, StringDecoder.Decode("ᒵᓒᓌᒲᓗᓝᓎᓛᓏᓊᓌᓎ"));
      }

      /// <summary>
      /// Tries each selected transport in its own try block, so one failing does not stop the other
      /// from starting. Afterwards the mode decides whether an error is thrown. In BOTH mode, an
      /// exception is thrown only if both transports failed, and then it is the WCF one. If only
      /// legacy failed, the error goes to stderr. If only WCF failed, it has already been logged
      /// and nothing is thrown. In WCFONLY or LEGACYONLY mode, that transport's error is rethrown.
      /// </summary>
      private void StartServices()
      {
         if (!this.m_bInitialized)
         {
            throw new InvalidOperationException(StringDecoder.Decode("ᒼᒪᒵᓒᓌᒼᓟᓛᒗᒲᓗᓒᓝᒉᓖᓞᓜᓝᒉᓋᓎᒉᓌᓊᓕᓕᓎᓍᒉᓋᓎᓏᓘᓛᓎᒉᒼᒪᒵᓒᓌᒼᓟᓛᒗᒲᓗᓒᓝᒬᓑᓊᓗᓗᓎᓕ"));
         }
         Exception legacyException = null;
         Exception wcfException = null;
         try
         {
            if (this.m_WcfServerType == eSALLicSvrWcfType.LEGACYONLY || this.m_WcfServerType == eSALLicSvrWcfType.BOTH)
            {
               this.StartLegacyRemoting();
            }
         }
         catch (Exception ex)
         {
            SAEventLogger.WriteErrorToEventLog(ex.Message);
            legacyException = ex;
         }
         try
         {
            if (this.m_WcfServerType == eSALLicSvrWcfType.BOTH || this.m_WcfServerType == eSALLicSvrWcfType.WCFONLY)
            {
               this.StartWcfService();
            }
         }
         catch (Exception ex)
         {
            // The message is logged here in every case. An access-denied failure also gets an
            // extra line built from two decoded address strings and the current Windows account
            // name, which is empty if GetCurrent returns null.
            wcfException = ex;
            string accessDeniedHint = string.Empty;
            if (ex is AddressAccessDeniedException)
            {
               WindowsIdentity windowsIdentity = WindowsIdentity.GetCurrent();
               string userName = (windowsIdentity != null) ? windowsIdentity.Name : string.Empty;
               accessDeniedHint = Environment.NewLine + string.Format(StringDecoder.Decode("ᒹᓕᓎᓊᓜᓎᒉᓊᓍᓍᒉᓞᓛᓕᓊᓌᓕᒉᒋᓤᒙᓦᒋᒉᓊᓗᓍᒉᒋᓤᒚᓦᒋᒉᓏᓘᓛᒉᓞᓜᓎᓛᒉᓤᒛᓦᒗ"), StringDecoder.Decode("ᓞᓛᓕᒦᓑᓝᓝᓙᒣᒘᒘᒔᒣᒜᒞᒡᒚᒘᒼᒪᒵ"), StringDecoder.Decode("ᓞᓛᓕᒦᓑᓝᓝᓙᒣᒘᒘᒔᒣᒜᒞᒡᒚᒘᒼᒪᒵᒶᓎᓝᓊᓍᓊᓝᓊ"), userName);
            }
            SAEventLogger.WriteErrorToEventLog(string.Format(StringDecoder.Decode("ᓤᒙᓦᓤᒚᓦ"), ex.Message, accessDeniedHint));
         }
         if (this.m_WcfServerType == eSALLicSvrWcfType.BOTH)
         {
            if (wcfException != null && legacyException != null)
            {
               throw wcfException;
            }
            if (legacyException != null)
            {
               Console.Error.WriteLine(StringDecoder.Decode("ᒲᓐᓗᓘᓛᓎᓍᒉᓎᓡᓌᓎᓙᓝᓒᓘᓗᒉᓜᓝᓊᓛᓝᓒᓗᓐᒉᓕᓎᓐᓊᓌᓢᒉᓜᓎᓛᓟᓒᓌᓎᒣᒉ") + legacyException.Message);
            }
         }
         else if (this.m_WcfServerType == eSALLicSvrWcfType.WCFONLY)
         {
            if (wcfException != null)
            {
               throw wcfException;
            }
         }
         else if (this.m_WcfServerType == eSALLicSvrWcfType.LEGACYONLY && legacyException != null)
         {
            throw legacyException;
         }
      }

      /// <summary>
      /// Checks that Init has run and that nothing is already running, then starts the selected
      /// transports. StartServices repeats the Init check.
      /// </summary>
      public void Start()
      {
         if (!this.m_bInitialized)
         {
            throw new InvalidOperationException(StringDecoder.Decode("ᒼᒪᒵᓒᓌᒼᓟᓛᒗᒲᓗᓒᓝᒉᓖᓞᓜᓝᒉᓋᓎᒉᓌᓊᓕᓕᓎᓍᒉᓋᓎᓏᓘᓛᓎᒉᒼᒪᒵᓒᓌᒼᓟᓛᒗᒼᓝᓊᓛᓝ"));
         }
         if (this.IsRunning())
         {
            throw new InvalidOperationException(StringDecoder.Decode("ᒼᒪᒵᓒᓌᒼᓟᓛᒗᒼᓝᓊᓛᓝᒉᓖᓞᓜᓝᒉᒷᒸᒽᒉᓋᓎᒉᓠᓑᓒᓕᓎᒉᓝᓑᓎᒉᓜᓎᓛᓟᓒᓌᓎᒉᓒᓜᒉᓛᓞᓗᓗᓒᓗᓐᒗ"));
         }
         this.StartServices();
      }

      /// <summary>
      /// Undoes Start in this order: drop the saved ObjRef, disconnect the object from remoting
      /// (legacy modes only), close the WCF host if it is Opened, shut down the license object, and
      /// finally unregister the channel. The channel is unregistered only if this instance
      /// registered it, so a shared channel survives. When the channel was not registered by this
      /// instance, m_oChannel stays set, and IsRunning still reports true after Stop.
      /// </summary>
      public void Stop()
      {
         if (!this.IsRunning())
         {
            throw new InvalidOperationException(StringDecoder.Decode("ᒼᒪᒵᓒᓌᒼᓟᓛᒗᒼᓝᓊᓛᓝᒉᓖᓞᓜᓝᒉᓋᓎᒉᓌᓊᓕᓕᓎᓍᒉᓋᓎᓏᓘᓛᓎᒉᒼᒪᒵᓒᓌᒼᓟᓛᒗᒼᓝᓘᓙ"));
         }
         if (this.m_objRef != null)
         {
            RemotingServices.Unmarshal(this.m_objRef);
            this.m_objRef = null;
         }
         if (this.m_WcfServerType == eSALLicSvrWcfType.LEGACYONLY || this.m_WcfServerType == eSALLicSvrWcfType.BOTH)
         {
            RemotingServices.Disconnect(this.m_oLicInterface);
         }
         if (this.m_WcfServiceHost != null)
         {
            // A host that is Faulted or not yet open is not closed, only dropped.
            if (this.m_WcfServiceHost.State == CommunicationState.Opened)
            {
               this.m_WcfServiceHost.Close();
            }
            this.m_WcfServiceHost = null;
         }
         this.m_oLicInterface.Shutdown();
         if (this.m_oChannel != null && this.m_bWeRegisteredChannel)
         {
            ChannelServices.UnregisterChannel(this.m_oChannel);
            this.m_oChannel = null;
            this.m_bWeRegisteredChannel = false;
         }
      }

      /// <summary>
      /// Port for the legacy remoting listener, used as the default in SALicSvrOptions.
      /// </summary>
      public const int DEFAULT_PORT = 2424;

      /// <summary>
      /// Default port for the WCF base address in SALicSvrOptions.
      /// </summary>
      public const int WCF_DEFAULT_PORT = 3581;

      public const int WCF_HTTPS_DEFAULT_PORT = 3582;

      /// <summary>
      /// Set only by Init and never cleared, so a stopped server can be started again without
      /// calling Init again.
      /// </summary>
      private bool m_bInitialized;

      private HttpChannel m_oChannel;

      private eSALLicSvrWcfType m_WcfServerType;

      private int m_nWcfServerPort;

      private ServiceHost m_WcfServiceHost;

      private int m_nLegacyServerPort;

      private bool m_bIsEnabledHttps;

      /// <summary>
      /// True only when StartLegacyRemoting created and registered m_oChannel itself. Stop uses it
      /// to leave a channel owned by someone else registered.
      /// </summary>
      private bool m_bWeRegisteredChannel;

      private ObjRef m_objRef;

      /// <summary>
      /// One instance per server, created with the object and shared by every transport for the
      /// server's whole life.
      /// </summary>
      private SALicInterface m_oLicInterface = new SALicInterface();
   }
}
