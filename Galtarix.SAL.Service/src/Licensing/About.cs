namespace Licensing
{
    /// <summary>
    /// Product information of the licence service's assembly.
    /// </summary>
    internal static class AssemblyInfo
    {
        internal const string ProductCompany = "Galtarix";
        internal const string Product = "Galtarix SAL License Server";
        internal const string Copyright = "Copyright © Galtarix";
        /// <summary>
        /// As a const, this value is copied into every use when that code is compiled.
        /// </summary>
        internal const string Version = "6.1.0.0";
        internal const string Description = "Serves licences to the product's stations.";
    }
}
