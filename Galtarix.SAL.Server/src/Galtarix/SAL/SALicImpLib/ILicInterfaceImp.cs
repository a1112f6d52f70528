/*
 * Declares the managed view of a COM dual interface through which the server calls a native
 * licensing component. The component handles feature and volume license checks, remote and central
 * site records, activation codes and named-user licenses. Every member is an InternalCall stub
 * with no managed body, so the runtime forwards each call to the COM object's vtable and turns a
 * failing HRESULT into a thrown exception. Many calls pass an int Challenge by reference, and the
 * component's value is copied back into the caller's variable when the call returns.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galtarix.SAL.SALicImpLib
{
	/// <summary>
	/// The Guid must equal the IID the COM object implements, or casting the COM object to this
	/// interface fails with InvalidCastException. Callers from .NET are early-bound through the
	/// vtable, so the members must stay in their current order: inserting, removing or reordering
	/// one shifts every later slot. DispIds serve only late-bound IDispatch callers and need not be
	/// consecutive, but each must match the number the COM type declares.
	/// </summary>
	[Guid("FACEDD72-33F5-4DF1-BAE3-C52072F0249E")]
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface ILicInterfaceImp
	{
		[DispId(2)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int GetVersion();

		[DispId(3)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int GetAscentSerialNumber();

		/// <summary>
		/// A bool result in a COM interface marshals as VARIANT_BOOL by default, so the native side
		/// reports zero for false and nonzero for true.
		/// </summary>
		[DispId(4)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		bool IsEvaluationMode();

		/// <summary>
		/// Challenge is marshaled both ways: the caller's value goes to the component, and whatever
		/// the component writes is copied back. After the call, the local variable holds the
		/// component's value, not the one passed in.
		/// </summary>
		[DispId(5)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void RequestFeatureLicense([In] int LicenseID, [In][Out] ref int Challenge);

		[DispId(6)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void CheckFeatureLicense([In] int LicenseID, [In][Out] ref int Challenge);

		[DispId(7)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void ReleaseFeatureLicense([In] int LicenseID);

		/// <summary>
		/// The int result is the COM method's retval. A failing HRESULT throws instead of
		/// returning, so no return value is seen on failure.
		/// </summary>
		[DispId(8)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int UseVolumeLicense([In] int LicenseID, [In] int Units, [In][Out] ref int Challenge);

		[DispId(10)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int GetLicenseCount();

		/// <summary>
		/// The returned interface pointer is wrapped in a runtime callable wrapper exposed as
		/// CLicenseInfoImp.
		/// </summary>
		[DispId(11)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		CLicenseInfoImp GetLicenseInfoFromID([In] int LicenseID);

		[DispId(12)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		CLicenseInfoImp GetLicenseInfoFromIndex([In] int LicenseIndex);

		[DispId(13)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetLicenseName([In] int LicenseID, [In][MarshalAs(UnmanagedType.BStr)] string LicenseName);

		/// <summary>
		/// This Dispose is an ordinary COM method. The interface does not extend IDisposable, so a
		/// using block never calls it, and calling it does not release the runtime callable
		/// wrapper's own reference.
		/// </summary>
		[DispId(14)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Dispose();

		[DispId(15)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void RemoteCheckOutFeature([In][MarshalAs(UnmanagedType.BStr)] string ClientSiteGuid, [In][MarshalAs(UnmanagedType.BStr)] string CentralSiteGuid, [In] int LicenseID, [In] int Units, [In][Out] ref int Challenge);

		[DispId(16)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void RemoteCheckInFeatures([In][MarshalAs(UnmanagedType.BStr)] string ClientSiteGuid, [In][MarshalAs(UnmanagedType.BStr)] string CentralSiteGuid);

		/// <summary>
		/// String arguments and results cross as BSTRs. The returned BSTR is copied into a managed
		/// string, and the marshaler frees the native copy.
		/// </summary>
		[DispId(17)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetRemoteActivationCode([In][MarshalAs(UnmanagedType.BStr)] string ClientSiteGuid, [In][MarshalAs(UnmanagedType.BStr)] string CentralSiteGuid, [In][Out] ref int Challenge);

		[DispId(18)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetRemoteActivationCode([In][MarshalAs(UnmanagedType.BStr)] string Code, [In] int ClientChallenge, [In] int ClientResponse);

		[DispId(19)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetRemoteClientInfo([In][MarshalAs(UnmanagedType.BStr)] string ClientSiteGuid, [In][MarshalAs(UnmanagedType.BStr)] string ClientSiteName, [In][MarshalAs(UnmanagedType.BStr)] string CentralSiteGuid);

		[DispId(20)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int GetRemoteClientCount();

		/// <summary>
		/// Each [In][Out] ref string sends the caller's current string in as a BSTR and replaces
		/// the variable with whatever the component writes back. Any value the caller stored there
		/// beforehand is overwritten.
		/// </summary>
		[DispId(21)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetRemoteClientInfo([In] int ClientIndex, [In][Out][MarshalAs(UnmanagedType.BStr)] ref string ClientSiteGuid, [In][Out][MarshalAs(UnmanagedType.BStr)] ref string ClientSiteName, [In][Out][MarshalAs(UnmanagedType.BStr)] ref string CentralSiteGuid);

		[DispId(22)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int GetRemoteClientVersion([In][MarshalAs(UnmanagedType.BStr)] string ClientSiteGuid, [In][MarshalAs(UnmanagedType.BStr)] string CentralSiteGuid);

		[DispId(23)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int GetRemoteClientFeatureCount([In][MarshalAs(UnmanagedType.BStr)] string ClientSiteGuid, [In][MarshalAs(UnmanagedType.BStr)] string CentralSiteGuid);

		[DispId(24)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetRemoteClientFeature([In][MarshalAs(UnmanagedType.BStr)] string ClientSiteGuid, [In][MarshalAs(UnmanagedType.BStr)] string CentralSiteGuid, [In] int FeatureIndex, [In][Out] ref int LicenseID, [In][Out] ref int Units);

		[DispId(25)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetCurrentVolumeActivation([In][Out] ref int Challenge);

		[DispId(26)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetVolumeActivation([In][MarshalAs(UnmanagedType.BStr)] string Code, [In] int ClientChallenge, [In] int ClientResponse);

		[DispId(27)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetLastVolumeActivation();

		[DispId(28)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string UseVolumeActivations([In][MarshalAs(UnmanagedType.BStr)] string OldCode, [In][MarshalAs(UnmanagedType.BStr)] string NewCode, [In][Out] ref int Challenge);

		[DispId(29)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetCurrentRemoteSiteGuid([In][Out] ref int Challenge);

		[DispId(30)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetDisplayAscentSerialNumber();

		[DispId(31)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void BackgroundFlush();

		[DispId(32)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void CheckForBackgroundException();

		[DispId(33)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetExpireSoonWarning();

		[DispId(34)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetRealDisplayAscentSerialNumber();

		[DispId(35)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int GetActivationChecksum();

		[DispId(37)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int UpgradeEquivalentFeatureLicense([In] int LicenseID, [In] int OldLicenseID, [In][Out] ref int Challenge);

		[DispId(38)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int GetLicenseEquivalencyID([In] int LicenseID);

		[DispId(39)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetCurrentCentralSiteGuid([In][Out] ref int Challenge);

		[DispId(40)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int GetLastUnlockCode();

		[DispId(41)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetAllRemoteSitesFeatures([In][MarshalAs(UnmanagedType.BStr)] string CentralSiteGuid, [In][MarshalAs(UnmanagedType.BStr)] string Features, [In][Out][MarshalAs(UnmanagedType.BStr)] ref string FirstFailedSiteGuid, [In][Out] ref int Challenge);

		[DispId(42)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetVolumeLimits([In][MarshalAs(UnmanagedType.BStr)] string CentralSiteGuid, [In][MarshalAs(UnmanagedType.BStr)] string RemoteSiteGuid, [In][MarshalAs(UnmanagedType.BStr)] string Limits);

		/// <summary>
		/// The three out ints need no initial value; the marshaler assigns them from the callee's
		/// outputs. Challenge remains in/out, and the int result is the retval.
		/// </summary>
		[DispId(43)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int UseVolumeLicenseWithRollover([In] int LicenseID, [In] int Units, out int RolloverId, out int RolloverUnits, out int RolloverUnitsUsed, [In][Out] ref int Challenge);

		[DispId(44)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetSystemLicenseName([In] int LicenseID);

		[DispId(45)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		bool HasLicense([In] int LicenseID);

		/// <summary>
		/// Unlike UseVolumeLicense, this call carries SavedUsage in both directions as a BSTR. The
		/// caller's string goes in, and the component's replacement comes back alongside the
		/// updated Challenge.
		/// </summary>
		[DispId(46)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int UseVolumeLicense2([In] int LicenseID, [In] int Units, [In][Out][MarshalAs(UnmanagedType.BStr)] ref string SavedUsage, [In][Out] ref int Challenge);

		[DispId(47)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int UseVolumeLicenseWithRollover2([In] int LicenseID, [In] int Units, out int RolloverId, out int RolloverUnits, out int RolloverUnitsUsed, [In][Out][MarshalAs(UnmanagedType.BStr)] ref string SavedUsage, [In][Out] ref int Challenge);

		[DispId(48)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetMachineID();

		[DispId(49)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetProductCode();

		[DispId(50)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetRemoteBackupActivationCode([In][MarshalAs(UnmanagedType.BStr)] string Code, [In] int ClientChallenge, [In] int ClientResponse);

		[DispId(52)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void ReleaseClusteredFeatureLicenses([In] int LicenseID, [In] int UnitsRequested, [In][Out] ref int Challenge);

		[DispId(53)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void ResetRemoteBackupExpiration([In] int ClientChallenge, [In] int ClientResponse);

		/// <summary>
		/// Mixes both directions: Challenge is in/out, while ReserveID, ReserveUnits and
		/// RolloverUnitsUsed are out only. Those three are assigned from the callee regardless of
		/// what the caller held.
		/// </summary>
		[DispId(54)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int RequestSharedFeatureLicenses([In] int LicenseID, [In] int UnitsRequested, [In][Out] ref int Challenge, out int ReserveID, out int ReserveUnits, out int RolloverUnitsUsed);

		[DispId(55)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int FindEquivalentLicenseInActivation([In] int LicenseID);

		/// <summary>
		/// Each output arrives as a SAFEARRAY, with VT_I4 and VT_BSTR elements respectively, and is
		/// unpacked into a new managed array. The signature itself does not tie one array's length
		/// to the other's.
		/// </summary>
		[DispId(56)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetLicenseNames([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_I4)] out int[] pKeys, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)] out string[] pNames);

		/// <summary>
		/// pIsUsingDatabase is an out bool, marshaled as VARIANT_BOOL and set by the callee.
		/// </summary>
		[DispId(57)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Init2([In][MarshalAs(UnmanagedType.BStr)] string bootGuid, out bool pIsUsingDatabase);

		[DispId(58)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		bool IsNamedUserLicense([In] int LicenseID);

		[DispId(59)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void RequestNamedUserLicense([In] int LicenseID, [In][MarshalAs(UnmanagedType.BStr)] string NamedUser, [In][MarshalAs(UnmanagedType.BStr)] string Host, [In][MarshalAs(UnmanagedType.BStr)] string WinSID, [In][Out] ref int Challenge);

		[DispId(60)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GenerateRegularReport();

		[DispId(61)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void NamedUserLicClean();

		[DispId(62)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void RefreshNamedUserWhiteList();
		
		/// <summary>
		/// allowTerms crosses as VARIANT_BOOL, so true is sent as -1 and false as 0.
		/// </summary>
		[DispId(63)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Activate2([In][MarshalAs(UnmanagedType.BStr)] string Code, [In] bool allowTerms);
	}
}
