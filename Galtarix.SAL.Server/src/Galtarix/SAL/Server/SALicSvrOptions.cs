/*
 * Settings passed to SALicSvr.Init. The ports default to the server constants, and the
 * non-enterprise session limit defaults to two.
 */
namespace Galtarix.SAL.Server
{
   public class SALicSvrOptions
   {
      public eSALicSvrType ServerType;

      public eSALLicSvrWcfType WcfServerType;

      public bool EnableHttps;

      public int MaxSessionsNonEnterprise = 2;

      public int WcfServerPort = SALicSvr.WCF_DEFAULT_PORT;

      public int LegacyServerPort = SALicSvr.DEFAULT_PORT;
   }
}
