/*
 * Background worker that asks the license implementation to generate its regular report on each
 * pass, at the delay given to the base class. It starts itself from its constructor and ignores
 * any exception passed to HandleException.
 */
using System;
using System.Threading;
using Galtarix.SAL.Common;
using Galtarix.SAL.SALicImpLib;
namespace ValnoRex
{
	internal class RegularReportWorker : SABackgroundWorker
	{
		internal RegularReportWorker(ILicInterfaceImp oImp, TimeSpan oDelayTime) : base(oDelayTime, ThreadPriority.Normal)
		{
			this.licenseImp = oImp;
			base.OnStart();
		}

		protected override void HandleException(Exception oException)
		{
		}

		protected override string GetBackgroundThreadName()
		{
			return StringDecoder.Decode("ᒼᒪᒵᓒᓌᒻᓎᓙᓘᓛᓝᓜᒰᓎᓗᓎᓛᓊᓝᓒᓘᓗ");
		}

		/// <summary>
		/// Returns false on every pass after generating the report.
		/// </summary>
		protected override bool DoWork()
		{
			this.licenseImp.GenerateRegularReport();
			return false;
		}

		private ILicInterfaceImp licenseImp;
	}
}
