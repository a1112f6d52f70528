using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galtarix.SAL.SALicImpLib
{
	/// <summary>
	/// A licence of the engine's activation, as GetLicenseInfoFromID and GetLicenseInfoFromIndex
	/// return it: its volume and feature counters and its term licences.
	/// </summary>
	[Guid("6B0C2E57-5F0E-4D7B-9B3C-2F4E7A1C9D21")]
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface CLicenseInfoImp
	{
		[DispId(1)]
		int ID { [DispId(1)][MethodImpl(MethodImplOptions.InternalCall)] get; }

		[DispId(2)]
		string Name { [DispId(2)][MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.BStr)] get; }

		[DispId(3)]
		int AbsoluteVolumeMax { [DispId(3)][MethodImpl(MethodImplOptions.InternalCall)] get; }

		[DispId(4)]
		int AbsoluteVolumeCurrent { [DispId(4)][MethodImpl(MethodImplOptions.InternalCall)] get; }

		[DispId(5)]
		int PeriodicVolumeMax { [DispId(5)][MethodImpl(MethodImplOptions.InternalCall)] get; }

		[DispId(6)]
		int PeriodicVolumeCurrent { [DispId(6)][MethodImpl(MethodImplOptions.InternalCall)] get; }

		[DispId(7)]
		int FeatureCountMax { [DispId(7)][MethodImpl(MethodImplOptions.InternalCall)] get; }

		[DispId(8)]
		int FeatureCountCurrent { [DispId(8)][MethodImpl(MethodImplOptions.InternalCall)] get; }

		/// <summary>
		/// True when the licence is granted only through its term licences.
		/// </summary>
		[DispId(9)]
		bool TermOnly { [DispId(9)][MethodImpl(MethodImplOptions.InternalCall)] get; }

		[DispId(10)]
		int TermLicenseCount { [DispId(10)][MethodImpl(MethodImplOptions.InternalCall)] get; }

		[DispId(11)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		ITermLicenseImp GetTermLicenseFromIndex([In] int index);
	}

	/// <summary>
	/// A reserved feature of a term licence; nothing here reads its members.
	/// </summary>
	[Guid("0E4D9B7A-3C61-4F25-8A0B-6D2E9F13C5A8")]
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface CReserveFeatureImp
	{
	}
}
