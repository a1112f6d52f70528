/*
 * Describes a COM dual interface that exposes one term license's dates, unit counts and reserve
 * features, all read-only. Each getter and method forwards to the native object's vtable.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Galtarix.SAL.SALicImpLib
{
	[Guid("F4703C07-F5DC-4A44-A6E6-78FB4AE6CFBA")]
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface ITermLicenseImp
	{
		/// <summary>
		/// DateTime properties marshal from COM DATE values, which are OLE Automation dates, so
		/// their precision and range follow that format rather than DateTime's.
		/// </summary>
		[DispId(1)]
		DateTime StartDate
		{
			[DispId(1)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(2)]
		DateTime EndDate
		{
			[DispId(2)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(3)]
		int Units
		{
			[DispId(3)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(4)]
		int CurrentUsage
		{
			[DispId(4)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(5)]
		int RolloverUnits
		{
			[DispId(5)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(6)]
		int RolloverId
		{
			[DispId(6)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(7)]
		int ExpireWarningDays
		{
			[DispId(7)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(8)]
		int ReserveFeatureCount
		{
			[DispId(8)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		/// <summary>
		/// Returns the reserve feature at the given position, wrapped in a runtime callable wrapper
		/// exposed as CReserveFeatureImp.
		/// </summary>
		[DispId(9)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		CReserveFeatureImp GetReserveFeatureFromIndex([In] int index);
	}
}
