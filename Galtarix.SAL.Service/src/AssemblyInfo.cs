using System;
using System.Reflection;
using System.Runtime.InteropServices;

#region About.cs file
[assembly: AssemblyCompany(Licensing.AssemblyInfo.ProductCompany)]
[assembly: AssemblyProduct(Licensing.AssemblyInfo.Product)]
[assembly: AssemblyCopyright(Licensing.AssemblyInfo.Copyright)]
[assembly: AssemblyVersion(Licensing.AssemblyInfo.Version)]

//The following information is displayed by the Windows Explorer on the Details tab when you
//view the properties for the assembly.

[assembly: AssemblyDescription(Licensing.AssemblyInfo.Description)]
#endregion


// General Information about an assembly is controlled through the following
// set of attributes. Change these attribute values to modify the information
// associated with an assembly.
[assembly: AssemblyTitle("KSA License Service")]
[assembly: AssemblyConfiguration("")]
[assembly: AssemblyTrademark("")]
[assembly: AssemblyCulture("")]		

// Version information for an assembly consists of the following four values:
//
//      Major Version
//      Minor Version 
//      Build Number
//      Revision
//
[assembly: AssemblyFileVersion("6.1.0.0")]

// Setting ComVisible to false makes the types in this assembly not visible 
// to COM components.  If you need to access a type in this assembly from 
// COM, set the ComVisible attribute to true on that type.
[assembly: ComVisible(false)]
