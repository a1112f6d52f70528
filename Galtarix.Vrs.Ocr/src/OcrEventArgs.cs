using System;

namespace Galtarix.Vrs.Ocr
{
	/// <summary>
	/// Contains all the information that is passed to an OCR Progress event.
	/// </summary>
	public class OcrEventArgs : EventArgs
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="OcrEventArgs"/> class.
		/// </summary>
		public OcrEventArgs()
		{
			// These assignments match the field defaults. A new instance starts with no flag set,
			// both page counts at 0 and CurrentStatus null until a sender fills them in.
			Cancelled = false;
			Completed = false;
			EngineError = false;
		}

		/// <summary>
		/// Gets or sets the total page.
		/// </summary>
		/// <value>
		/// The total page.
		/// </value>
		public int TotalPage
		{
			get { return m_nTotalPage; }
			set { m_nTotalPage = value; }
		}

		/// <summary>
		/// Gets or sets the current page.
		/// </summary>
		/// <value>
		/// The current page.
		/// </value>
		public int CurrentPage
		{
			get { return m_nCurrentPage; }
			set { m_nCurrentPage = value; }
		}

		/// <summary>
		/// Gets or sets the current status.
		/// </summary>
		/// <value>
		/// The current status.
		/// </value>
		public string CurrentStatus
		{
			get { return m_strCurrentStatus; }
			set { m_strCurrentStatus = value; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether this <see cref="OcrEventArgs"/> is cancelled.
		/// </summary>
		/// <value>
		///   <c>true</c> if cancelled; otherwise, <c>false</c>.
		/// </value>
		public bool Cancelled
		{
			get { return m_bCancelled; }
			set { m_bCancelled = value; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether this <see cref="OcrEventArgs"/> is completed.
		/// </summary>
		/// <value>
		///   <c>true</c> if completed; otherwise, <c>false</c>.
		/// </value>
		public bool Completed
		{
			get { return m_bCompleted; }
			set { m_bCompleted = value; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether [engine error].
		/// </summary>
		/// <value>
		///   <c>true</c> if [engine error]; otherwise, <c>false</c>.
		/// </value>
		public bool EngineError
		{
			get { return m_bEngineError; }
			set { m_bEngineError = value; }
		}

		#region private members

		/// <summary>
		/// These are plain fields with no validation. Nothing ties CurrentPage to TotalPage, and
		/// Cancelled, Completed and EngineError can all be true at once.
		/// </summary>
		private int m_nTotalPage;
		private int m_nCurrentPage;
		private string m_strCurrentStatus;
		private bool m_bCancelled;
		private bool m_bCompleted;
		private bool m_bEngineError;

		#endregion private members
	}
}
