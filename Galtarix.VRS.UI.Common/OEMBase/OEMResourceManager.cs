// Common library of the VRS user interfaces (missing from the repo), written from its callers.
using System;
using System.Drawing;

namespace Galtarix.VRS.UI.Common.OEMBase
{
	/// <summary>
	/// The branding of one application: images, colours and copyright texts. Applications derive
	/// from it and override what their OEM branding changes; these are the plain Galtarix defaults.
	/// </summary>
	public class OEMResourceManager
	{
		/// <summary>
		/// The id of the application whose branding this is.
		/// </summary>
		protected readonly string m_strApplicationId;

		public OEMResourceManager(string strApplicationId)
		{
			m_strApplicationId = strApplicationId;
		}

		public virtual Image ApplicationMenuImage
		{
			get { return null; }
		}

		public virtual Image AboutImage
		{
			get { return null; }
		}

		public virtual Image AboutEliteImage
		{
			get { return null; }
		}

		public virtual Image SplashScreenImage
		{
			get { return null; }
		}

		public virtual Color AboutForeColor
		{
			get { return Color.Black; }
		}

		public virtual Color AboutBackColor
		{
			get { return Color.White; }
		}

		/// <summary>
		/// The short copyright line.
		/// </summary>
		public virtual string Copyright
		{
			get { return "Copyright \u00a9 Galtarix. All rights reserved."; }
		}

		/// <summary>
		/// The full legal notices.
		/// </summary>
		public virtual string FullCopyright
		{
			get
			{
				return Copyright + Environment.NewLine + Environment.NewLine
					+ "This software is protected by copyright law and international treaties. "
					+ "Unauthorized reproduction or distribution of it, or of any part of it, is prohibited."
					+ Environment.NewLine + Environment.NewLine
					+ "Galtarix and VirtualReScan (VRS) are trademarks of Galtarix. "
					+ "Other product names are trademarks of their respective owners.";
			}
		}
	}
}
