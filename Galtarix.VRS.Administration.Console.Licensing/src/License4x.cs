/*
 * Dialog for entering a 4.x license: a part number typed in three boxes, a serial number, a
 * product code and, only when asked for, a license code. The constructor fills the boxes through
 * the Lic4x property setters, and the getters read trimmed text back out of the boxes. The OK
 * handler checks the fields in screen order and focuses the first empty one. It then recomputes
 * the product code from the part and serial numbers with KAdminServices.GetProductCode and closes
 * with OK only when that matches the typed code, ignoring case. License is a separate holder for
 * six strings.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;

using GaltarixVRS.Common;

using Galtarix.ValnoRex.KLC;
using AdminConsoleTools;
using Galtarix.VRS.Administration.Console.Licensing.Properties;

namespace Galtarix.VRS.Administration.Console.Licensing
{
	public partial class License4x : DevExpress.XtraEditors.XtraForm
	{
		// Enums
		public enum LicenseLevel
		{
			/// <summary>
			/// Explicit 0; the members after it number on from 1, so Temporary is 6.
			/// </summary>
			None = 0,
			Purchased,
			Standard,
			Desktop,
			Workgroup,
			Production,
			Temporary
		}

		// Attributes
		private bool            m_bLicenseCodeRequired;

		private string          m_strPartNumber		= string.Empty;
		private string          m_strSerialNumber	= string.Empty;
		private string          m_strProductCode	= string.Empty;
		private string          m_strLicenseCode	= string.Empty;
		private string          m_strMachineID		= string.Empty;

		private VRSActivationServerInterface m_ActivationServer = null;

		// Constructor
		public License4x(string str4xPartNumbers, string str4xSerialNumber, string str4xProductCode, string strMachineID, string strLicenseCode, bool bLicenseCodeRequired=false)
		{
			// Must run first, since the controls set below are created here.
			InitializeComponent();
            m_ActivationServer = new VRSActivationServerInterface();

            txtPartNumber1.SetSuperTip(Resources.LIPart1Tooltip);
            txtPartNumber2.SetSuperTip(Resources.LIPart2Tooltip);
            txtPartNumber3.SetSuperTip(Resources.LIPart3Tooltip);
            txtSerialNumber.SetSuperTip(Resources.LISerialNumberTooltip);
            txtProductCode.SetSuperTip(Resources.LIProductCodeTooltip);
            
            m_strMachineID = strMachineID;

			Lic4xPartNumber		= str4xPartNumbers;
			Lic4xSerialNumber	= str4xSerialNumber;
			Lic4xProductCode	= str4xProductCode;
			Lic4xLicenseCode	= strLicenseCode;

			m_bLicenseCodeRequired = bLicenseCodeRequired;		
			if (!bLicenseCodeRequired)
			{
			    lblLicenseCode.Visible = false;
				txtLicenseCode.Visible = false;
				
				// With the license-code row hidden, the panel and the form each shrink by 20
				// pixels so no empty gap is left.
				tableLayoutPanel1.Size = new System.Drawing.Size(tableLayoutPanel1.Size.Width, (tableLayoutPanel1.Size.Height - 20));
				Size = new System.Drawing.Size(Size.Width, (Size.Height - 20));
			}
		}

		// Properties
		public string Lic4xPartNumber
		{
			get
			{
				// The getter rebuilds the number only when all three boxes are non-empty: "AB",
				// "1234", "5678" gives "AB-1234-5678", otherwise it returns an empty string.
				string strP1 = txtPartNumber1.Text.Trim();
				string strP2 = txtPartNumber2.Text.Trim();
				string strP3 = txtPartNumber3.Text.Trim();

				m_strPartNumber = string.Empty;
				if (!string.IsNullOrEmpty(strP1) && !string.IsNullOrEmpty(strP2) && !string.IsNullOrEmpty(strP3) )
				{
					m_strPartNumber = string.Format("{0}-{1}-{2}", strP1, strP2, strP3);
				}
				return m_strPartNumber;
			}
			set
			{
				m_strPartNumber = value;
				if (!string.IsNullOrEmpty(m_strPartNumber))
				{
					// Empty pieces are dropped, so "AB--1234-5678" still yields three parts; any
					// parts past the third are ignored.
					string[] aParts = m_strPartNumber.Split("-".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
					if (aParts.Length >= 3)
					{
						txtPartNumber1.Text = aParts[0].Trim();
						txtPartNumber2.Text = aParts[1].Trim();
						txtPartNumber3.Text = aParts[2].Trim();
					}
					else
					{
						// Fewer than three parts clears all boxes, while a null or empty value
						// leaves the boxes as they were.
						txtPartNumber1.Text = string.Empty;
						txtPartNumber2.Text = string.Empty;
						txtPartNumber3.Text = string.Empty;
					}
				}
			}
		}
		public string Lic4xSerialNumber
		{
			get
			{
				m_strSerialNumber = txtSerialNumber.Text.Trim();
				return m_strSerialNumber; 
			}
			set	
			{
				m_strSerialNumber = value;
				// A null value becomes empty text in the box.
				if (!string.IsNullOrEmpty(m_strSerialNumber))
				{
					txtSerialNumber.Text = m_strSerialNumber;
				}
                else
                {
                    txtSerialNumber.Text = string.Empty;
                }
			}
		}
		public string Lic4xProductCode
		{
			get { m_strProductCode = txtProductCode.Text.Trim(); return m_strProductCode; }
			set
			{
				m_strProductCode = value;
				if (!string.IsNullOrEmpty(m_strProductCode))
				{
					txtProductCode.Text = m_strProductCode;
				}
                else
                {
                    txtProductCode.Text = string.Empty;
                }
			}
		}
		public string Lic4xLicenseCode
		{ 
			get 
			{
				m_strLicenseCode = txtLicenseCode.Text.Trim();
				return m_strLicenseCode;
			}
			set
			{
				m_strLicenseCode = value;
				// Null is stored as an empty string and anything else is trimmed before it reaches
				// the box.
				if (m_strLicenseCode != null)
				{
				    m_strLicenseCode = m_strLicenseCode.Trim();
				}
				else
				{
				    m_strLicenseCode = string.Empty;
				}
				txtLicenseCode.Text = m_strLicenseCode;
			}
		}

		// EventHandlers

		private void txtPartNumber1_EditValueChanged(object sender, EventArgs e)
		{
			// Moves to the next box once the caret reaches MaxLength. The first box holds 2
			// characters, so typing the second one jumps to the second box.
			if (txtPartNumber1.SelectionStart >= txtPartNumber1.Properties.MaxLength)
			{
				txtPartNumber2.Focus();
			}
		}

		private void txtPartNumber2_EditValueChanged(object sender, EventArgs e)
		{
			if (txtPartNumber2.SelectionStart >= txtPartNumber2.Properties.MaxLength)
			{
				txtPartNumber3.Focus();
			}
		}

		private void txtPartNumber3_EditValueChanged(object sender, EventArgs e)
		{
			if (txtPartNumber3.SelectionStart >= txtPartNumber3.Properties.MaxLength)
			{
				// The last part box hands focus to the serial number.
				txtSerialNumber.Focus();
			}
		}

		private void simpleButtonOK_Click(object sender, EventArgs e)
		{
			// The designer gives the OK button DialogResult.OK, which would close the form on
			// click. Resetting it to None keeps the form open until every check below passes.
			DialogResult = System.Windows.Forms.DialogResult.None;

			if (string.IsNullOrEmpty(txtPartNumber1.Text.Trim()))
			{
				txtPartNumber1.Focus();
				return;
			}

			if (string.IsNullOrEmpty(txtPartNumber2.Text.Trim()))
			{
				txtPartNumber2.Focus();
				return;
			}

			if (string.IsNullOrEmpty(txtPartNumber3.Text.Trim()))
			{
				txtPartNumber3.Focus();
				return;
			}

			if (string.IsNullOrEmpty(txtSerialNumber.Text.Trim()))
			{
				txtSerialNumber.Focus();
				return;
			}

			if (string.IsNullOrEmpty(txtProductCode.Text.Trim()))
			{
				txtProductCode.Focus();
				return;
			}

			// The license code is only checked when the constructor was told it is required.
			if (m_bLicenseCodeRequired)
			{
				if (string.IsNullOrEmpty(txtLicenseCode.Text.Trim()))
				{
					txtLicenseCode.Focus();
					return;
				}
			}

			// These getters also refresh m_strPartNumber and m_strSerialNumber, which the next
			// call reads. Skipping them would pass stale values from the constructor.
			string strPartNumber_    = Lic4xPartNumber;
			string strSerialNumber_  = Lic4xSerialNumber;
			string strProductCode_   = Lic4xProductCode;

			string strNewProductCode = KAdminServices.GetProductCode(m_strPartNumber, m_strSerialNumber);

			// Only an ordinal, case-insensitive match sets OK and closes the dialog; any mismatch
			// shows a warning and leaves the form open for correction.
			if (string.Compare(strNewProductCode, strProductCode_, StringComparison.OrdinalIgnoreCase) == 0)		// Product code is OK
			{
				DialogResult = System.Windows.Forms.DialogResult.OK;
			}
			else																									// Product code is NOT OK
			{
				string strMessage = Resources.Error_ProductCodeInvalid;
				string strTitle   = Resources.Caption_ProductCodeInvalid;
				
				MessageBox.Show(strMessage, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
		}

	} // Cls
 
	/// <summary>
	/// Plain data holder for a user, company, email, part number, serial number and product code.
	/// Every field starts as an empty string, and the setters store values as given, including
	/// null.
	/// </summary>
	public class License
	{
		// attributes
        private string m_UserName		= string.Empty;
		private string m_Company		= string.Empty;
		private string m_Email			= string.Empty;
		private string m_PartNumber		= string.Empty;
		private string m_SerialNumber	= string.Empty;
		private string m_ProductCode	= string.Empty;

		// constructors
		public License()
		{
		}
		public License(string userName, string company, string eMail, string partNumber, string serialNumber, string productCode)
		{
			m_UserName = userName;
			m_Company = company;
			m_Email = eMail;
			m_PartNumber = partNumber;
			m_SerialNumber = serialNumber;
			m_ProductCode = productCode;
		}

		// properties
		public string UserName
		{
			get
			{
				return m_UserName;
			}

			set
			{
				m_UserName = value;
			}
		}

		public string Company
		{
			get
			{
				return m_Company;
			}

			set
			{
				m_Company = value;
			}
		}

		public string Email
		{
			get
			{
				return m_Email;
			}

			set
			{
				m_Email = value;
			}
		}

		public string PartNumber
		{
			get
			{
				return m_PartNumber;
			}

			set
			{
				m_PartNumber = value;
			}
		}

		public string SerialNumber
		{
			get
			{
				return m_SerialNumber;
			}

			set
			{
				m_SerialNumber = value;
			}
		}

		public string ProductCode
		{
			get
			{
				return m_ProductCode;
			}

			set
			{
				m_ProductCode = value;
			}
		}
	}
}
