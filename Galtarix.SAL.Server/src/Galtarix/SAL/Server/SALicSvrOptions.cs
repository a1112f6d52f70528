namespace Galtarix.SAL.Server
{
   public class SALicSvrOptions
   {
      public eSALicSvrType ServerType;

      public eSALLicSvrWcfType WcfServerType;

      public bool EnableHttps;

      public int MaxSessionsNonEnterprise = 2;

      public int WcfServerPort = 3581;

      public int LegacyServerPort = 2424;
   }
}
