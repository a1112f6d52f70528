/*
 * A DevExpress dialog that edits one PDF output profile and manages the stored list of profiles.
 * On Load it reads the store through the profile manager, fills each combo box with pairs of
 * caption and engine value, and shows the chosen profile. The Settings property holds the working
 * profile, and SelectProfile, LoadSettingsDlgData and SaveSettingsDlgData move values between that
 * object and the controls. Change handlers enable Save only while a non-default profile is active
 * and a control differs from Settings. Save, Save As and Delete rewrite the store and reload the
 * profile array; OK validates, copies the controls into Settings and closes. A failed validation
 * sets a flag that the FormClosing handler uses to keep the dialog open.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using GaltarixVRS.Common;
using Galtarix.Vrs.Ocr;
using Galtarix.Vrs.OmniPageOcr.Properties;


namespace Galtarix.Vrs.OmniPageOcr
{
	/// <summary>
	/// This Dialog box takes care of activating all the Profile Settings for Make Searchable PDF profiles
	/// It also takes care of creation/deletion of new profiles
	/// It loads all the profile settings and does the validation on all the user data
	/// </summary>
	public class PdfSettingsDlg : XtraForm
	{
		#region ========== Constructor/Destructor/Overrides ==========

		/// <summary>
		/// Builds the controls and sets the state the Load handler relies on; profiles are not read
		/// here but in PdfSettingsDlg_Load, so the caller can assign Settings between construction
		/// and showing.
		/// </summary>
		public PdfSettingsDlg()
		{
			InitializeComponent();

			// Starts true; only btnOK_Click sets it false, and PdfSettingsDlg_FormClosing or
			// LoadSettingsDlgData set it back.
			m_bFormDataValid = true;
			m_oOcrProfileMgr = new OcrProfileMgr();
			// Starting empty means a SelectProfile call skips its lookup only once
			// InitAndLoadProfiles or an earlier selection has set this name.
			m_strActiveProfileName = string.Empty;

			chkEditAllowCopyExtract.ShowToolTips = false;
			chkEditAllowModify.ShowToolTips = false;
			chkEditAllowPrint.ShowToolTips = false;
			chkEditMakePdfSearchable.ShowToolTips = false;

			// Caps both passwords at 32 characters; ValidateSettingsDlgData adds a lower bound of
			// 4 for any non-empty password, so a password accepted from these boxes is empty or 4
			// to 32 characters long.
			txtEditOpenPassword.Properties.MaxLength = 32;
			txtEditPermissionPassword.Properties.MaxLength = 32;

            // Used only by the HelpRequested handler.
            m_oOcrHelpManager = OcrHelpManager.GetInstance();
        }

		/// <summary>
		/// The m_bDisposed guard makes repeated calls return at once; components are disposed only
		/// on an explicit Dispose, while the event unhooking below runs on both paths.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
            if (m_bDisposed)
            {
                return;
            }

			if (disposing && (components != null))
			{
				components.Dispose();
			}

			// Every handler attached in InitializeComponent is detached here, so a handler added
			// there must also be removed here.
			cboEditProfileName.SelectedIndexChanged -= cboEditProfileName_SelectedIndexChanged;
			cboEditColorImageQuality.SelectedIndexChanged -= cboEditColorImageQuality_SelectedIndexChanged;
			cboEditColorGrayscale.SelectedIndexChanged -= cboEditColorGrayscale_SelectedIndexChanged;
			cboEditBlackAndWhite.SelectedIndexChanged -= cboEditBlackAndWhite_SelectedIndexChanged;
			cboEditImageResolution.SelectedIndexChanged -= cboEditImageResolution_SelectedIndexChanged;
			cboEditCompatibility.SelectedIndexChanged -= cboEditCompatibility_SelectedIndexChanged;
			chkEditAllowPrint.CheckedChanged -= chckEditAllowPrint_CheckedChanged;
			chkEditAllowModify.CheckedChanged -= chkEditAllowModify_CheckedChanged;
			chkEditAllowCopyExtract.CheckedChanged -= chkEditAllowCopyExtract_CheckedChanged;
			txtEditPermissionPassword.EditValueChanged -= txtEditPermissionPassword_EditValueChanged;
			txtEditOpenPassword.EditValueChanged -= txtEditPassword_EditValueChanged;
			cboEditEncryption.SelectedIndexChanged -= cboEditEncryption_SelectedIndexChanged;
			btnAdvancedSettings.Click -= btnAdvancedSettings_Click;
			btnSelectLanguages.Click -= btnSelectLanguages_Click;
			cboEditPageContent.SelectedIndexChanged -= cboEditPageContent_SelectedIndexChanged;
			chkEditMakePdfSearchable.CheckedChanged -= chkEditMakePdfSearchable_CheckedChanged;
			btnSave.Click -= btnSave_Click;
			btnSaveAs.Click -= btnSaveAs_Click;
			btnDelete.Click -= btnDelete_Click;
			btnOK.Click -= btnOK_Click;

			FormClosing -= PdfSettingsDlg_FormClosing;
			Load -= PdfSettingsDlg_Load;
			HelpRequested -= PdfSettingsDlg_HelpRequested;

			base.Dispose(disposing);

            // Set after base.Dispose, so the guard takes effect only once the whole teardown has
            // run.
            m_bDisposed = true;
        }

		#endregion

		#region ========== Private Methods ==========

		/// <summary>
		/// Reacts to the user picking another entry in the profile list. Names compare ignoring
		/// case, as in SelectProfile, so choosing the profile already shown does nothing and does
		/// not reload the controls over unsaved edits.
		/// </summary>
		private void cboEditProfileName_SelectedIndexChanged(object sender, EventArgs e)
		{
			object objProfileName = cboEditProfileName.SelectedItem;

			if (objProfileName != null)
			{
				string strProfileName = objProfileName.ToString();

				if (string.Compare(strProfileName, m_strActiveProfileName, StringComparison.OrdinalIgnoreCase) != 0)
				{
					SelectProfile(strProfileName);
				}
			}
		}

		/// <summary>
		/// The combo handlers share one rule: while a profile other than the default is active,
		/// Save is enabled as soon as the chosen engine value differs from the one in Settings.
		/// None of them disables Save when the original value is picked again; only
		/// LoadSettingsDlgData and SaveSettingsDlgData do that.
		/// </summary>
		private void cboEditCompatibility_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
			{
				EngineSettingItem item = cboEditCompatibility.SelectedItem as EngineSettingItem;
				if (item != null)
				{
					// For example, with Settings.Compatibility at 3 and the user choosing the
					// entry whose value is 9, Save becomes enabled; choosing the entry with 3
					// leaves Save as it was.
					if (item.IntValue != Settings.Compatibility)
					{
						btnSave.Enabled = true;
					}
				}
			}
		}

		/// <summary>
		/// Compared against Settings.Pictures, the value this combo is matched to in
		/// LoadSettingsDlgData.
		/// </summary>
		private void cboEditImageResolution_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
			{
				EngineSettingItem item = cboEditImageResolution.SelectedItem as EngineSettingItem;
				if (item != null)
				{
					if (item.IntValue != Settings.Pictures)
					{
						btnSave.Enabled = true;
					}
				}
			}
		}

		/// <summary>
		/// Same rule for black-and-white compression, compared against
		/// Settings.BlackAndWhiteCompression.
		/// </summary>
		private void cboEditBlackAndWhite_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
			{
				EngineSettingItem item = cboEditBlackAndWhite.SelectedItem as EngineSettingItem;
				if (item != null)
				{
					if (item.IntValue != Settings.BlackAndWhiteCompression)
					{
						btnSave.Enabled = true;
					}
				}
			}
		}

		/// <summary>
		/// Same rule for colour and grayscale compression.
		/// </summary>
		private void cboEditColorGrayscale_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
			{
				EngineSettingItem item = cboEditColorGrayscale.SelectedItem as EngineSettingItem;
				if (item != null)
				{
					if (item.IntValue != Settings.ColorAndGrayscaleCompression)
					{
						btnSave.Enabled = true;
					}
				}
			}
		}

		/// <summary>
		/// Same rule for colour image quality.
		/// </summary>
		private void cboEditColorImageQuality_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
			{
				EngineSettingItem item = cboEditColorImageQuality.SelectedItem as EngineSettingItem;
				if (item != null)
				{
					if (item.IntValue != Settings.ColorImageQuality)
					{
						btnSave.Enabled = true;
					}
				}
			}
		}

		/// <summary>
		/// Unlike the other combo handlers, this one also runs its first part for the default
		/// profile, because it decides which password and permission controls can be used. An
		/// engine value of 0 is treated as no encryption: both password boxes are disabled, and the
		/// permission check boxes are enabled only when encryption is on and the permission
		/// password is non-blank after trimming.
		/// </summary>
		private void cboEditEncryption_SelectedIndexChanged(object sender, EventArgs e)
		{
			EngineSettingItem item = cboEditEncryption.SelectedItem as EngineSettingItem;
			if (item != null)
			{
				bool bNoEncryption = (item.IntValue == 0);

				txtEditOpenPassword.Enabled = !bNoEncryption;
				txtEditPermissionPassword.Enabled = !bNoEncryption;

				string strPermissionPassword = txtEditPermissionPassword.Text.Trim();

				// Example: an encryption value other than 0 with a permission password of three
				// spaces trims to length 0, so all three check boxes stay disabled. The same rule
				// is repeated in txtEditPermissionPassword_EditValueChanged and
				// LoadSettingsDlgData and has to stay in step with them.
				chkEditAllowCopyExtract.Enabled = !bNoEncryption && (strPermissionPassword.Length > 0);
				chkEditAllowModify.Enabled = !bNoEncryption && (strPermissionPassword.Length > 0);
				chkEditAllowPrint.Enabled = !bNoEncryption && (strPermissionPassword.Length > 0);

				if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
				{
					if (item.IntValue != Settings.SecurityMode)
					{
						btnSave.Enabled = true;
					}
				}
			}
		}

		/// <summary>
		/// Compares the trimmed text with the stored open password ignoring case, so typing "ABCD"
		/// over a stored "abcd" leaves Save as it was, while SaveSettingsDlgData later stores the
		/// text with its case as typed.
		/// </summary>
		private void txtEditPassword_EditValueChanged(object sender, EventArgs e)
		{
			if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
			{
				string strOpenPassword = txtEditOpenPassword.Text.Trim();

				if (string.Compare(Settings.OpenPassword, strOpenPassword, StringComparison.OrdinalIgnoreCase) != 0)
				{
					btnSave.Enabled = true;
				}
			}
		}

		/// <summary>
		/// Recomputes the permission check box state on every edit, for the default profile too,
		/// since it depends on whether this box is blank; the Save check below uses the same
		/// comparison ignoring case as the open password.
		/// </summary>
		private void txtEditPermissionPassword_EditValueChanged(object sender, EventArgs e)
		{
			string strPermissionPassword = txtEditPermissionPassword.Text.Trim();

			EngineSettingItem item = cboEditEncryption.SelectedItem as EngineSettingItem;
			if (item != null)
			{
				bool bNoEncryption = (item.IntValue == 0);

				chkEditAllowCopyExtract.Enabled = !bNoEncryption && (strPermissionPassword.Length > 0);
				chkEditAllowModify.Enabled = !bNoEncryption && (strPermissionPassword.Length > 0);
				chkEditAllowPrint.Enabled = !bNoEncryption && (strPermissionPassword.Length > 0);
			}

			if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
			{
				if (string.Compare(Settings.PermissionPassword, strPermissionPassword, StringComparison.OrdinalIgnoreCase) != 0)
				{
					btnSave.Enabled = true;
				}
			}
		}

		/// <summary>
		/// The three permission handlers enable Save when a check box no longer matches its flag in
		/// Settings.
		/// </summary>
		private void chkEditAllowCopyExtract_CheckedChanged(object sender, EventArgs e)
		{
			if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
			{
				if (chkEditAllowCopyExtract.Checked != Settings.AllowCopyExtract)
				{
					btnSave.Enabled = true;
				}
			}
		}

		private void chkEditAllowModify_CheckedChanged(object sender, EventArgs e)
		{
			if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
			{
				if (chkEditAllowModify.Checked != Settings.AllowModify)
				{
					btnSave.Enabled = true;
				}
			}
		}

		private void chckEditAllowPrint_CheckedChanged(object sender, EventArgs e)
		{
			if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
			{
				if (chkEditAllowPrint.Checked != Settings.AllowPrint)
				{
					btnSave.Enabled = true;
				}
			}
		}

		/// <summary>
		/// Turning searchable output on or off enables or disables the page content, language and
		/// advanced OCR controls together; LoadSettingsDlgData repeats the same six assignments
		/// after loading Settings.OcrEnabled.
		/// </summary>
		private void chkEditMakePdfSearchable_CheckedChanged(object sender, EventArgs e)
		{
			cboEditPageContent.Enabled = chkEditMakePdfSearchable.Checked;
			txtEditLanguages.Enabled = chkEditMakePdfSearchable.Checked;
			btnSelectLanguages.Enabled = chkEditMakePdfSearchable.Checked;
			btnAdvancedSettings.Enabled = chkEditMakePdfSearchable.Checked;
			lblPageContent.Enabled = chkEditMakePdfSearchable.Checked;
			lblLanguages.Enabled = chkEditMakePdfSearchable.Checked;

			if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
			{
				if (chkEditMakePdfSearchable.Checked != Settings.OcrEnabled)
				{
					btnSave.Enabled = true;
				}
			}
		}

		/// <summary>
		/// Compared against Settings.PageContent, whose combo holds the two text and image layouts
		/// added in Load.
		/// </summary>
		private void cboEditPageContent_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
			{
				EngineSettingItem item = cboEditPageContent.SelectedItem as EngineSettingItem;
				if (item != null)
				{
					if (item.IntValue != Settings.PageContent)
					{
						btnSave.Enabled = true;
					}
				}
			}
		}

		/// <summary>
		/// Edits language, code page and text direction in a child dialog. The child gets a copy of
		/// Settings plus the engine's language and code page lists, so cancelling leaves Settings
		/// untouched; on OK only the four fields this dialog owns are copied back, and only when
		/// SettingsEquals reports a difference.
		/// </summary>
		private void btnSelectLanguages_Click(object sender, EventArgs e)
		{
			using (Languages oLanguages = new Languages())
			{
				// We have to do a deep copy here
				IOcrEngineSettings oOrg = Settings;

				// oOrg is the live Settings object, not a snapshot; it stays unchanged for the
				// comparison only because the child works on this copy.
				IPdfOcrProfileSettings copy = Settings.MakeCopy() as IPdfOcrProfileSettings;
				oLanguages.Settings = copy;

				// Both lists come from the caller through the public properties; this dialog does
				// not fill them.
				oLanguages.AvailableLanguages = EngineLanguages; 
				oLanguages.CodePageNames = EngineCodePages;

				DialogResult dlgRes = oLanguages.ShowDialog(this);
				if (dlgRes == DialogResult.OK)
				{
					IOcrEngineSettings sets = oLanguages.Settings;

					bool bProfileChanged = false;
					if (!EngineSettingsExtensions.SettingsEquals(oOrg, sets))
					{
						bProfileChanged = true;
					}

					if (bProfileChanged)
					{
						// Copied field by field into the existing Settings object rather than
						// replacing it, so every other setting on it is kept.
						Settings.SystemCodePage = sets.SystemCodePage;
						Settings.CodePage = sets.CodePage;
						Settings.TextDirection = sets.TextDirection;
						Settings.Languages = sets.Languages;

						// Languages are shown joined with "; ", the same form LoadSettingsDlgData
						// uses; the text box is read-only, so apart from loading a profile this is
						// how its content changes.
						string strLanguages = Settings.Languages.ToDelimitedString("; ");
						txtEditLanguages.Text = strLanguages;

                        if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
						{
							btnSave.Enabled = true;
						}
					}
				}
			}
		}

		/// <summary>
		/// Same copy, compare and copy-back steps as the language dialog, for the engine
		/// performance, rotation, resolution enhancement and text type fields.
		/// </summary>
		private void btnAdvancedSettings_Click(object sender, EventArgs e)
		{
			using (AdvancedOcrSettingsDlg dlg = new AdvancedOcrSettingsDlg())
			{
				// We have to do a deep copy here
				IOcrEngineSettings oOrg = Settings;

				IPdfOcrProfileSettings copy = Settings.MakeCopy() as IPdfOcrProfileSettings;
				dlg.Settings = copy;
				
				DialogResult dlgRes = dlg.ShowDialog(this);
				if (dlgRes == DialogResult.OK)
				{
					IOcrEngineSettings sets = dlg.Settings;

					bool bProfileChanged = false;
					if (!EngineSettingsExtensions.SettingsEquals(oOrg, sets))
					{
						bProfileChanged = true;
					}

					if (bProfileChanged)
					{
						Settings.EnginePerformance = sets.EnginePerformance;
						Settings.ImageRotation = sets.ImageRotation;
						Settings.ImageResolutionEnhancement  = sets.ImageResolutionEnhancement;
						Settings.TextType = sets.TextType;

						if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
						{
							btnSave.Enabled = true;
						}
					}
				}
			}
		}

		/// <summary>
		/// Overwrites the stored profile of the current name with the dialog's values. Controls are
		/// first copied into Settings, then the entry of that name is removed and Settings is added
		/// again, so this call does not add the name twice; the store is written and the array
		/// reloaded only when the manager returns an id above 0.
		/// </summary>
		private void btnSave_Click(object sender, EventArgs e)
		{
			// Save profile changes here.
            if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName) && ValidateSettingsDlgData())
			{
				SaveSettingsDlgData();

				string strCurrentProfileName = Settings.Name;

				m_oOcrProfileMgr.RemovePdfOcrProfile(strCurrentProfileName);
				int iProfileId = m_oOcrProfileMgr.AddPdfOcrProfile(Settings);

				if (iProfileId > 0)
				{
					m_oOcrProfileMgr.SaveProfiles();
					// RefreshProfiles reloads m_oPdfOcrProfiles so a later Save As, Delete or
					// profile selection sees the saved values; the controls are not reloaded,
					// since they already show them.
					RefreshProfiles();
				}
			}
		}

		/// <summary>
		/// Save As is allowed for the default profile too. Validation and SaveSettingsDlgData run
		/// before the name dialog opens, so Settings already holds the control values even if that
		/// dialog is cancelled, though nothing reaches the store then.
		/// </summary>
		private void btnSaveAs_Click(object sender, EventArgs e)
		{
			if (ValidateSettingsDlgData())
			{
				SaveSettingsDlgData();

				using (SaveAsProfile dlg = new SaveAsProfile())
				{
					// The names from the last loaded array are handed to the name dialog.
					List<string> oProfileNames = new List<string>();

					foreach (IPdfOcrProfileSettings sets in m_oPdfOcrProfiles)
					{
						oProfileNames.Add(sets.Name);
					}
					dlg.ProfileNames = oProfileNames.ToArray();

					if (dlg.ShowDialog(this) == DialogResult.OK)
					{
                        string strProfileName = dlg.ProfileName;

                        // The stored profile is a renamed copy, so Settings keeps its old name
                        // until SelectProfile below replaces it with the stored copy of the new
                        // profile.
                        IPdfOcrProfileSettings sets = Settings.MakeCopy() as IPdfOcrProfileSettings;

						// Move current profile to top of list.
						m_oOcrProfileMgr.RemovePdfOcrProfile(strProfileName);
						sets.Name = strProfileName;
						// Removing any profile with the chosen name first means Save As onto an
						// existing name replaces that profile.
						int iProfileId = m_oOcrProfileMgr.AddPdfOcrProfile(sets);

						if (iProfileId > 0)
						{
							m_oOcrProfileMgr.SaveProfiles();

							RefreshProfiles();

							// Select the newly added profile
							SelectProfile(strProfileName);
						}
					}
				}
			}
		}

		/// <summary>
		/// Does nothing for the default profile or for a Settings object without a name. After the
		/// user confirms, the profile is removed by name, the store written and the array reloaded,
		/// then the default profile is selected; since the deleted name was active, SelectProfile
		/// looks it up and reloads the controls.
		/// </summary>
		private void btnDelete_Click(object sender, EventArgs e)
		{
			if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
			{
				string strProfileName = Settings.Name;

				if (!string.IsNullOrEmpty(strProfileName))
				{
					// The resource text is used as a format string with the profile name as its
					// only argument.
					string strMessage = string.Format(Resources.DELETE_PROFILE_QUESTION, strProfileName);

					if (XtraMessageBox.Show(this, strMessage, Resources.DELETE_PROFILE_CAPTION, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
					{
						bool bRemoved = m_oOcrProfileMgr.RemovePdfOcrProfile(strProfileName);

						if (bRemoved)
						{
							m_oOcrProfileMgr.SaveProfiles();
							RefreshProfiles();

							// Select the top item on the list
							strProfileName = OmniPageConstants.DEFAULT_OCR_PROFILENAME;

							SelectProfile(strProfileName);
						}
					}
				}
			}
		}
		
		/// <summary>
		/// The designer gives btnOK a DialogResult of OK, so the form would close after this click
		/// even when validation fails; setting m_bFormDataValid to false is what lets
		/// PdfSettingsDlg_FormClosing cancel that close, which arrives with CloseReason.None.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			if (!ValidateSettingsDlgData())
			{
				m_bFormDataValid = false;

				return;
			}

			// Only on success are the control values copied into Settings, which the caller reads
			// after the dialog returns OK; nothing is written to the profile store here.
			SaveSettingsDlgData();

			DialogResult = DialogResult.OK;
			Close();
		}

		/// <summary>
		/// InitAndLoadProfiles must run first so the profile array and active name exist; every
		/// combo is then filled before SelectProfile, because LoadSettingsDlgData picks each combo
		/// entry by matching its engine value.
		/// </summary>
		private void PdfSettingsDlg_Load(object sender, EventArgs e)
		{
			InitAndLoadProfiles();

			// Each entry pairs a localized caption with the engine value stored in
			// Settings.Compatibility; the values are not in list order, so a combo position cannot
			// stand in for the value, and a new entry needs both its caption resource and its
			// value.
			List<EngineSettingItem> oCompatibilityItems = new List<EngineSettingItem>
			{
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_FORCESIZE , IntValue = 0 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_FORCEQUALITY , IntValue = 1 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDF10 , IntValue = 7 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDF11 , IntValue = 6 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDF12 , IntValue = 5 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDF13 , IntValue = 4 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDF14 , IntValue = 3 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDF15 , IntValue = 2 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDF16 , IntValue = 9 },
                new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDF17 , IntValue = 10 },
                new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDF20 , IntValue = 18 },                
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDFA1A , IntValue = 13 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDFA2A , IntValue = 14 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDFA2B , IntValue = 11 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDFA2U , IntValue = 12 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDFA3A , IntValue = 17 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDFA3B , IntValue = 15 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDFA3U , IntValue = 16 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDFUA1 , IntValue = 19 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_COMPRESSION_PDFUA2 , IntValue = 20 }
			};

			cboEditCompatibility.AddComboBoxEditItems(oCompatibilityItems);

			// The resolution, compression, quality, encryption and page content lists below use
			// the same caption and value pairs, mostly cast from engine enumerations.
			List<EngineSettingItem> oImageResolutionItems = new List<EngineSettingItem>
			{
				new EngineSettingItem(SettingType.Int) { Name = Resources.DPI_ORIGINAL , IntValue = (int)OcrPicture.Original },
				new EngineSettingItem(SettingType.Int) { Name = Resources.DPI_72 , IntValue = (int)OcrPicture.PNG_72dpi },
				new EngineSettingItem(SettingType.Int) { Name = Resources.DPI_100 , IntValue = (int)OcrPicture.PNG_100dpi },
				new EngineSettingItem(SettingType.Int) { Name = Resources.DPI_150 , IntValue = (int)OcrPicture.PNG_150dpi },
				new EngineSettingItem(SettingType.Int) { Name = Resources.DPI_200 , IntValue = (int)OcrPicture.PNG_200dpi },
				new EngineSettingItem(SettingType.Int) { Name = Resources.DPI_300 , IntValue = (int)OcrPicture.PNG_300dpi }
			};

            cboEditImageResolution.AddComboBoxEditItems(oImageResolutionItems);

			List<EngineSettingItem> oBlackAndWhiteFormatItems = new List<EngineSettingItem>
			{
				new EngineSettingItem(SettingType.Int) { Name = Resources.FORMAT_BLACKANDWHITE_JBIG2 , IntValue = (int)Compression.JBIG2 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.FORMAT_BLACKANDWHITE_CCITI4 , IntValue = (int)Compression.TIF_G4 }
			};

			cboEditBlackAndWhite.AddComboBoxEditItems(oBlackAndWhiteFormatItems);

			List<EngineSettingItem> oColorAndGrayscaleFormatItems = new List<EngineSettingItem>
			{
				new EngineSettingItem(SettingType.Int) { Name = Resources.FORMAT_COLORANDGRAY_JPEG2000 , IntValue = (int)Compression.JPEG2000 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.FORMAT_COLORANDGRAY_JPEG , IntValue = (int)Compression.JPEG }
			};

			cboEditColorGrayscale.AddComboBoxEditItems(oColorAndGrayscaleFormatItems);

			List<EngineSettingItem> oColorImageQualityItems = new List<EngineSettingItem>
			{
				new EngineSettingItem(SettingType.Int) { Name = Resources.COLORQUALITY_MINIMAL , IntValue = 0 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.COLORQUALITY_GOOD , IntValue = 1 },
				new EngineSettingItem(SettingType.Int) { Name = Resources.COLORQUALITY_LOSSLESS , IntValue = 2 }
			};

			cboEditColorImageQuality.AddComboBoxEditItems(oColorImageQualityItems);

			// These values feed the enable rules above, which treat a value of 0 as no encryption.
			List<EngineSettingItem> oEncryptionSecurityItems = new List<EngineSettingItem>
			{
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_SECURITY_NONE , IntValue = (int)PdfSecurity.PDFSECURITYNONE },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_SECURITY_40BITS , IntValue = (int)PdfSecurity.PDFSECURITY40BITS  },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_SECURITY_128BITS , IntValue = (int)PdfSecurity.PDFSECURITY128BITS },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_SECURITY_AES , IntValue = (int)PdfSecurity.PDFSECURITYAES },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_SECURITY_AES256 , IntValue = (int)PdfSecurity.PDFSECURITYAES256 }
			};

			cboEditEncryption.AddComboBoxEditItems(oEncryptionSecurityItems);

			List<EngineSettingItem> oPageTextItems = new List<EngineSettingItem>
			{
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_PAGE_TEXT_UNDER_IMAGE , IntValue = (int)PageContent.ImageOnText },
				new EngineSettingItem(SettingType.Int) { Name = Resources.PDF_PAGE_TEXT_OVER_IMAGE , IntValue = (int)PageContent.TextOnImage }
			};

			cboEditPageContent.AddComboBoxEditItems(oPageTextItems);

			// With no Settings supplied, the combos are filled but nothing is selected, and the
			// rest of the form keeps its designer defaults.
			if (Settings != null)
			{
				SelectProfile(Settings.Name);
			}
		}

		/// <summary>
		/// Only a close triggered by a dialog button (CloseReason.None) or by the user is checked.
		/// After a failed validation the flag is reset and this one close is cancelled, so the next
		/// attempt, such as Cancel, closes normally.
		/// </summary>
		void PdfSettingsDlg_FormClosing(object sender, FormClosingEventArgs e)
		{
			if ((e.CloseReason == CloseReason.None) || 
                (e.CloseReason == CloseReason.UserClosing))
			{
				if (!m_bFormDataValid)
				{
					m_bFormDataValid = true;

					// Do not close dialog.
					e.Cancel = true;
				}
			}
		}

		/// <summary>
		/// This method takes care of loading and initializing the profiles 
		/// </summary>
		private void InitAndLoadProfiles()
		{
			// Loads the store, then settles which profile is active. A Settings object with no
			// name is treated as the default profile: it is given that name and stored in place of
			// any existing default, and the active name stays empty, so Load's SelectProfile call
			// replaces Settings with the stored copy. A named Settings sets the active name at
			// once, so that SelectProfile call keeps the caller's object and its values.
			if (m_oOcrProfileMgr != null)
			{
				m_oOcrProfileMgr.LoadProfiles();

				if (Settings != null)
				{
					string strProfileName = Settings.Name;
					if (string.IsNullOrEmpty(strProfileName))
					{
						strProfileName = OmniPageConstants.DEFAULT_OCR_PROFILENAME;
						Settings.Name = strProfileName;

						m_oOcrProfileMgr.RemovePdfOcrProfile(strProfileName);

						int iProfileId = m_oOcrProfileMgr.AddPdfOcrProfile(Settings);

						if (iProfileId > 0)
						{
							m_oOcrProfileMgr.SaveProfiles();
						}
					}
					else
					{
						m_strActiveProfileName = strProfileName;
					}
				}

				// The array is loaded only while still null, which it is on the first call; later
				// reloads go through RefreshProfiles directly.
				if (m_oPdfOcrProfiles == null)
				{
					// Load the Profiles
					RefreshProfiles();
				}
			}
		}

		/// <summary>
		/// This method takes care of refreshing existing profiles
		/// </summary>
		private void RefreshProfiles()
		{
			// The array is replaced only when LoadProfiles reports success; on failure the
			// previously loaded profiles are kept, and before the first success the field stays
			// null.
			if ((m_oOcrProfileMgr != null) && m_oOcrProfileMgr.LoadProfiles())
			{
				m_oPdfOcrProfiles = m_oOcrProfileMgr.GetPdfProfiles();
			}
		}

		/// <summary>
		/// Makes the named profile current and shows it. When the name differs from the active one,
		/// ignoring case, the first stored profile with that name is copied into Settings, so edits
		/// go to the copy rather than the loaded entry, and the active name takes the stored
		/// spelling. An unknown name leaves Settings and the active name as they were. The controls
		/// are reloaded in every case, including when the name is already active.
		/// </summary>
		private void SelectProfile(string strProfileName)
		{
			if (string.Compare(m_strActiveProfileName, strProfileName, StringComparison.OrdinalIgnoreCase) != 0)
			{
				if (m_oPdfOcrProfiles != null)
				{
					foreach (IPdfOcrProfileSettings sets in m_oPdfOcrProfiles)
					{
						if (string.Compare(sets.Name, strProfileName, StringComparison.OrdinalIgnoreCase) == 0)
						{
							Settings = sets.MakeCopy() as IPdfOcrProfileSettings;

							m_strActiveProfileName = sets.Name;

							break;
						}
					}
				}
			}

			LoadSettingsDlgData();
		}

		/// <summary>
		/// Pushes Settings into every control. Profile names come from the loaded array, and each
		/// combo is selected by the engine value in Settings.
		/// </summary>
		private void LoadSettingsDlgData()
		{
			List<string> oProfileNames = new List<string>();
			if (m_oPdfOcrProfiles != null)
			{
				foreach (IPdfOcrProfileSettings sets in m_oPdfOcrProfiles)
				{
					oProfileNames.Add(sets.Name);
				}
			}

			cboEditProfileName.AddComboBoxEditItems(oProfileNames);

			cboEditProfileName.SelectComboEditItem(m_strActiveProfileName);
			cboEditCompatibility.SelectComboEditItem(Settings.Compatibility);
			cboEditImageResolution.SelectComboEditItem(Settings.Pictures);
			cboEditBlackAndWhite.SelectComboEditItem(Settings.BlackAndWhiteCompression);
			cboEditColorGrayscale.SelectComboEditItem(Settings.ColorAndGrayscaleCompression);
			cboEditColorImageQuality.SelectComboEditItem(Settings.ColorImageQuality);
			cboEditEncryption.SelectComboEditItem(Settings.SecurityMode);

			// Setting these values raises the change handlers above, which may turn Save on; that
			// is why Save is disabled again near the end of this method, after every control is
			// set.
			txtEditOpenPassword.Text = Settings.OpenPassword;
			txtEditPermissionPassword.Text = Settings.PermissionPassword;

			chkEditAllowCopyExtract.Checked = Settings.AllowCopyExtract;
			chkEditAllowModify.Checked = Settings.AllowModify;
			chkEditAllowPrint.Checked = Settings.AllowPrint;

			string strPermissionPassword = txtEditPermissionPassword.Text.Trim();
			bool bNoEncryption = (Settings.SecurityMode == 0);

			// Same permission rule as the encryption handler, computed here from
			// Settings.SecurityMode instead of the combo.
			chkEditAllowCopyExtract.Enabled = !bNoEncryption && (strPermissionPassword.Length > 0);
			chkEditAllowModify.Enabled = !bNoEncryption && (strPermissionPassword.Length > 0);
			chkEditAllowPrint.Enabled = !bNoEncryption && (strPermissionPassword.Length > 0);

			cboEditPageContent.SelectComboEditItem(Settings.PageContent);

			// When Settings.Languages is null the text box is left as it is.
			if (Settings.Languages != null)
			{
				string strLangauges = Settings.Languages.ToDelimitedString("; ");
				txtEditLanguages.Text = strLangauges;
			}
			
			chkEditMakePdfSearchable.Checked = Settings.OcrEnabled;
			cboEditPageContent.Enabled = chkEditMakePdfSearchable.Checked;
            txtEditLanguages.Enabled = chkEditMakePdfSearchable.Checked;
            btnSelectLanguages.Enabled = chkEditMakePdfSearchable.Checked;
            btnAdvancedSettings.Enabled = chkEditMakePdfSearchable.Checked;
            lblPageContent.Enabled = chkEditMakePdfSearchable.Checked;
            lblLanguages.Enabled = chkEditMakePdfSearchable.Checked;

			// Save starts disabled for every profile and only the change handlers turn it on;
			// Delete is available for any profile other than the default.
			if (OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
			{
				btnSave.Enabled = false;
				btnDelete.Enabled = false;
			}
			else
			{
				// Enable this only after some modifications are made.
				btnSave.Enabled = false;
				btnDelete.Enabled = true;
			}

			// Loading a profile also clears any pending failed-validation state.
			m_bFormDataValid = true;
		}

		/// <summary>
		/// Runs the checks in order and stops at the first failure, showing an error box and
		/// usually focusing the box at fault; the password checks run only when the chosen
		/// encryption value is not 0.
		/// </summary>
		private bool ValidateSettingsDlgData()
		{
            #region Language selected .....

            // A language is required even when searchable output is unchecked, since this check
            // does not look at that check box.
            string strLanguages = txtEditLanguages.Text;
			if (strLanguages != null)
			{
				strLanguages = strLanguages.Trim();
				if (string.IsNullOrEmpty(strLanguages))
				{
					string strMessage = Resources.LANGUAGE_REQUIRES_FOR_OCR;
					string strMsgCaption = Resources.SETTINGS_ERROR;

					DorvolinDevXMessageBox oMsgBox = new DorvolinDevXMessageBox(strMessage, strMsgCaption, new[] { DialogResult.OK }, MsgBoxIconType.Error);
					oMsgBox.Show(this);

					return false;
				}
			}

			EngineSettingItem security = cboEditEncryption.SelectedItem as EngineSettingItem;
			bool bEncrypted = (security.IntValue != 0);

			#endregion

			if (bEncrypted)
			{
				#region Check open and permission password lengths...

				string strOpenPassword = txtEditOpenPassword.Text;
				string strOpenPasswordTemp = (string) strOpenPassword.Clone();

				string strPermissionsPassword = txtEditPermissionPassword.Text;
				string strPermissionsPasswordTemp = (string) strPermissionsPassword.Clone();

				// Trimming and removing spaces shortens the text only when it has whitespace at
				// the ends or a space inside; for example "ab cd" becomes "abcd", 4 characters
				// against 5, so it is rejected.
				strOpenPasswordTemp = strOpenPasswordTemp.Trim();
				strOpenPasswordTemp = strOpenPasswordTemp.Replace(" ", string.Empty);

				strPermissionsPasswordTemp = strPermissionsPasswordTemp.Trim();
				strPermissionsPasswordTemp = strPermissionsPasswordTemp.Replace(" ", string.Empty);

				if (strOpenPasswordTemp.Length != strOpenPassword.Length)
				{
					string strMessage = Resources.OPEN_PASSWORD_INVALID;
					string strMsgCaption = Resources.SETTINGS_ERROR;

					DorvolinDevXMessageBox oMsgBox = new DorvolinDevXMessageBox(strMessage, strMsgCaption, new[] { DialogResult.OK }, MsgBoxIconType.Error);
					oMsgBox.Show(this);

					txtEditOpenPassword.Focus();
					txtEditOpenPassword.SelectAll();
					return false;
				}

				// An empty password passes this check; otherwise it needs at least 4 characters,
				// with 32 as the box's maximum, so "abc" is rejected and "abcd" accepted.
				if (strOpenPassword.Length > 0)
				{
					if (strOpenPassword.Length < 4)
					{
						string strMessage = Resources.DOC_OPEN_PASSWORD_LEN_REQ;
						string strMsgCaption = Resources.SETTINGS_ERROR;

						DorvolinDevXMessageBox oMsgBox = new DorvolinDevXMessageBox(strMessage, strMsgCaption, new[] { DialogResult.OK }, MsgBoxIconType.Error);
						oMsgBox.Show(this);

						txtEditOpenPassword.Focus();
						txtEditOpenPassword.SelectAll();
						return false;
					}
				}

				if (strPermissionsPasswordTemp.Length != strPermissionsPassword.Length)
				{
					string strMessage = Resources.PERMISSIONS_PWD_INVALID;
					string strMsgCaption = Resources.SETTINGS_ERROR;

					DorvolinDevXMessageBox oMsgBox = new DorvolinDevXMessageBox(strMessage, strMsgCaption, new[] { DialogResult.OK }, MsgBoxIconType.Error);
					oMsgBox.Show(this);

					txtEditPermissionPassword.Focus();
					txtEditPermissionPassword.SelectAll();
					return false;
				}

				if (strPermissionsPassword.Length > 0)
				{
					if (strPermissionsPassword.Length < 4)
					{
						string strMessage = Resources.DOC_PERMISSIONS_PASSWORD_LEN_REQ;
						string strMsgCaption = Resources.SETTINGS_ERROR;

						DorvolinDevXMessageBox oMsgBox = new DorvolinDevXMessageBox(strMessage, strMsgCaption, new[] { DialogResult.OK }, MsgBoxIconType.Error);
						oMsgBox.Show(this);

						txtEditPermissionPassword.Focus();
						txtEditPermissionPassword.SelectAll();
						return false;
					}
				}

				#endregion

				#region Check if the passwords are consistent...

				// Once encryption is on, at least one of the two passwords must be given.
				if (string.IsNullOrEmpty(strOpenPassword)
					&& string.IsNullOrEmpty(strPermissionsPassword))
				{
					string strMessage = Resources.OPEN_PERMISSIONS_PASSWORD_MUST_SPECIFIED;
					string strMsgCaption = Resources.SETTINGS_ERROR;

					DorvolinDevXMessageBox oMsgBox = new DorvolinDevXMessageBox(strMessage, strMsgCaption, new[] { DialogResult.OK }, MsgBoxIconType.Error);
					oMsgBox.Show(this);

					txtEditOpenPassword.Focus();
					return false;
				}

				// The two passwords must differ even when case is ignored, so "Abcd" with "abcd"
				// is rejected.
				if (string.Compare(strOpenPassword, strPermissionsPassword, StringComparison.OrdinalIgnoreCase) == 0)
				{
					string strMessage = Resources.OPEN_PERMISSIONS_SAME_PASSWORD;
					string strMsgCaption = Resources.SETTINGS_ERROR;

					DorvolinDevXMessageBox oMsgBox = new DorvolinDevXMessageBox(strMessage, strMsgCaption, new[] { DialogResult.OK }, MsgBoxIconType.Error);
					oMsgBox.Show(this);

					txtEditPermissionPassword.Focus();
					txtEditPermissionPassword.SelectAll();
					return false;
				}

				// Confirmation is asked only for a password that differs, by exact comparison,
				// from the one in Settings; Settings still holds the earlier values here because
				// SaveSettingsDlgData runs after validation. Cancelling the confirmation fails
				// validation.
				if (!string.IsNullOrEmpty(strOpenPassword))
				{
					string strPassword = Settings.OpenPassword;
					if (string.Compare(strPassword, strOpenPassword, StringComparison.Ordinal) != 0)
					{
						using (ConfirmUserPasswordDlg dlg = new ConfirmUserPasswordDlg(UserPasswordType.DocumentOpenPassword))
						{
							dlg.ExpectedPassword = strOpenPassword;

							if (dlg.ShowDialog(this) == DialogResult.Cancel)
							{
								txtEditOpenPassword.Focus();
								txtEditOpenPassword.SelectAll();
								return false;
							}
						}
					}
				}

				if (!string.IsNullOrEmpty(strPermissionsPassword))
				{
					string strPassword = Settings.PermissionPassword;
					if (string.Compare(strPassword, strPermissionsPassword, StringComparison.Ordinal) != 0)
					{
						using (ConfirmUserPasswordDlg dlg = new ConfirmUserPasswordDlg(UserPasswordType.DocumentPermissionsPassword))
						{
							dlg.ExpectedPassword = strPermissionsPassword;

							if (dlg.ShowDialog(this) == DialogResult.Cancel)
							{
								txtEditPermissionPassword.Focus();
								txtEditPermissionPassword.SelectAll();
								return false;
							}
						}
					}
				}

				#endregion
			}

			// Everything seems fine.
			return true;
		}

		/// <summary>
		/// Copies the controls back into Settings. A combo with no selected entry leaves its
		/// Settings value unchanged, and passwords are stored trimmed. Languages and the advanced
		/// fields are not read here because their dialogs already wrote them into Settings. Save is
		/// disabled at the end since Settings now matches the controls.
		/// </summary>
		private void SaveSettingsDlgData()
		{
			EngineSettingItem item;

			item = cboEditCompatibility.SelectedItem as EngineSettingItem;
			if (item != null)
			{
				Settings.Compatibility = item.IntValue;
			}

			item = cboEditImageResolution.SelectedItem as EngineSettingItem;
			if (item != null)
			{
				Settings.Pictures = item.IntValue;
			}

			item = cboEditBlackAndWhite.SelectedItem as EngineSettingItem;
			if (item != null)
			{
				Settings.BlackAndWhiteCompression = item.IntValue;
			}

			item = cboEditColorGrayscale.SelectedItem as EngineSettingItem;
			if (item != null)
			{
				Settings.ColorAndGrayscaleCompression = item.IntValue;
			}

			item = cboEditColorImageQuality.SelectedItem as EngineSettingItem;
			if (item != null)
			{
				Settings.ColorImageQuality = item.IntValue;
			}

			item = cboEditEncryption.SelectedItem as EngineSettingItem;
			if (item != null)
			{
				Settings.SecurityMode = item.IntValue;
			}

			Settings.OcrEnabled = chkEditMakePdfSearchable.Checked;

			string strPassword = txtEditOpenPassword.Text.Trim();
			Settings.OpenPassword = strPassword;

			strPassword = txtEditPermissionPassword.Text.Trim();
			Settings.PermissionPassword = strPassword;

			Settings.AllowCopyExtract = chkEditAllowCopyExtract.Checked;
			Settings.AllowModify = chkEditAllowModify.Checked;
			Settings.AllowPrint = chkEditAllowPrint.Checked;

			item = cboEditPageContent.SelectedItem as EngineSettingItem;
			if (item != null)
			{
				Settings.PageContent = item.IntValue;
			}

			btnSave.Enabled = false;
		}

        /// <summary>
        /// Marking the request handled stops the default help handling after the topic is shown.
        /// </summary>
        private void PdfSettingsDlg_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            m_oOcrHelpManager.ShowHelp(HelpID.c_pdf_settings, null);
            hlpevent.Handled = true;
        }

        #endregion

        #region ========== Public Properties ==========

        /// <summary>
        /// IOcrProfileSettings
        /// </summary>
        public IPdfOcrProfileSettings Settings
        {
            // Working profile: the caller may set it before showing, SelectProfile replaces it
            // with a copy of a stored profile, and after OK it holds the edited values.
            get; set;
        }

		/// <summary>
		/// Passed unchanged to the language dialog; it is read only when that dialog opens,
		/// together with EngineCodePages.
		/// </summary>
		public IOcrLanguage[] EngineLanguages
		{
			get; set;
		}

		public string[] EngineCodePages
		{
			get; set;
		}
		#endregion

		#region ========== Windows Forms Designer generated code ==========

		/// <summary>
		/// Designer-built layout. Besides creating the controls, it wires each event handler that
		/// Dispose unhooks, masks both password boxes with '*', makes the language box read-only
		/// and the combos pick-only, and gives OK and Cancel their dialog results, which the
		/// closing logic depends on.
		/// </summary>
		private void InitializeComponent()
		{
			var resources = new System.ComponentModel.ComponentResourceManager(typeof(PdfSettingsDlg));
			this.lblProfileName = new DevExpress.XtraEditors.LabelControl();
			this.cboEditProfileName = new DevExpress.XtraEditors.ComboBoxEdit();
			this.grbGeneral = new DevExpress.XtraEditors.GroupControl();
			this.cboEditColorImageQuality = new DevExpress.XtraEditors.ComboBoxEdit();
			this.lblColorImageQuality = new DevExpress.XtraEditors.LabelControl();
			this.cboEditColorGrayscale = new DevExpress.XtraEditors.ComboBoxEdit();
			this.lblColorGrayscaleFormat = new DevExpress.XtraEditors.LabelControl();
			this.cboEditBlackAndWhite = new DevExpress.XtraEditors.ComboBoxEdit();
			this.lblBWFormat = new DevExpress.XtraEditors.LabelControl();
			this.cboEditImageResolution = new DevExpress.XtraEditors.ComboBoxEdit();
			this.lblImageResolution = new DevExpress.XtraEditors.LabelControl();
			this.cboEditCompatibility = new DevExpress.XtraEditors.ComboBoxEdit();
			this.lblCompatibility = new DevExpress.XtraEditors.LabelControl();
			this.grbDocumentProperties = new DevExpress.XtraEditors.GroupControl();
			this.chkEditAllowPrint = new DevExpress.XtraEditors.CheckEdit();
			this.chkEditAllowModify = new DevExpress.XtraEditors.CheckEdit();
			this.chkEditAllowCopyExtract = new DevExpress.XtraEditors.CheckEdit();
			this.txtEditPermissionPassword = new DevExpress.XtraEditors.TextEdit();
			this.lblPasswordRetype = new DevExpress.XtraEditors.LabelControl();
			this.txtEditOpenPassword = new DevExpress.XtraEditors.TextEdit();
			this.lblOpenPassword = new DevExpress.XtraEditors.LabelControl();
			this.cboEditEncryption = new DevExpress.XtraEditors.ComboBoxEdit();
			this.lblEncryptionAlgorithm = new DevExpress.XtraEditors.LabelControl();
			this.grbSearchablePDF = new DevExpress.XtraEditors.GroupControl();
			this.btnAdvancedSettings = new DevExpress.XtraEditors.SimpleButton();
			this.btnSelectLanguages = new DevExpress.XtraEditors.SimpleButton();
			this.txtEditLanguages = new DevExpress.XtraEditors.TextEdit();
			this.lblLanguages = new DevExpress.XtraEditors.LabelControl();
			this.cboEditPageContent = new DevExpress.XtraEditors.ComboBoxEdit();
			this.lblPageContent = new DevExpress.XtraEditors.LabelControl();
			this.chkEditMakePdfSearchable = new DevExpress.XtraEditors.CheckEdit();
			this.btnSave = new DevExpress.XtraEditors.SimpleButton();
			this.btnSaveAs = new DevExpress.XtraEditors.SimpleButton();
			this.btnDelete = new DevExpress.XtraEditors.SimpleButton();
			this.btnOK = new DevExpress.XtraEditors.SimpleButton();
			this.btnCancel = new DevExpress.XtraEditors.SimpleButton();
			((System.ComponentModel.ISupportInitialize)(this.cboEditProfileName.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grbGeneral)).BeginInit();
			this.grbGeneral.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.cboEditColorImageQuality.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditColorGrayscale.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditBlackAndWhite.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditImageResolution.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditCompatibility.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grbDocumentProperties)).BeginInit();
			this.grbDocumentProperties.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.chkEditAllowPrint.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.chkEditAllowModify.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.chkEditAllowCopyExtract.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.txtEditPermissionPassword.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.txtEditOpenPassword.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditEncryption.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grbSearchablePDF)).BeginInit();
			this.grbSearchablePDF.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.txtEditLanguages.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditPageContent.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.chkEditMakePdfSearchable.Properties)).BeginInit();
			this.SuspendLayout();
			// 
			// lblProfileName
			// 
			resources.ApplyResources(this.lblProfileName, "lblProfileName");
			this.lblProfileName.Name = "lblProfileName";
			// 
			// cboEditProfileName
			// 
			resources.ApplyResources(this.cboEditProfileName, "cboEditProfileName");
			this.cboEditProfileName.Name = "cboEditProfileName";
			this.cboEditProfileName.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("cboEditProfileName.Properties.Buttons"))))});
			this.cboEditProfileName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
			this.cboEditProfileName.SelectedIndexChanged += new System.EventHandler(this.cboEditProfileName_SelectedIndexChanged);
			// 
			// grbGeneral
			// 
			this.grbGeneral.Controls.Add(this.cboEditColorImageQuality);
			this.grbGeneral.Controls.Add(this.lblColorImageQuality);
			this.grbGeneral.Controls.Add(this.cboEditColorGrayscale);
			this.grbGeneral.Controls.Add(this.lblColorGrayscaleFormat);
			this.grbGeneral.Controls.Add(this.cboEditBlackAndWhite);
			this.grbGeneral.Controls.Add(this.lblBWFormat);
			this.grbGeneral.Controls.Add(this.cboEditImageResolution);
			this.grbGeneral.Controls.Add(this.lblImageResolution);
			this.grbGeneral.Controls.Add(this.cboEditCompatibility);
			this.grbGeneral.Controls.Add(this.lblCompatibility);
			this.grbGeneral.GroupStyle = DevExpress.Utils.GroupStyle.Title;
			resources.ApplyResources(this.grbGeneral, "grbGeneral");
			this.grbGeneral.Name = "grbGeneral";
			// 
			// cboEditColorImageQuality
			// 
			resources.ApplyResources(this.cboEditColorImageQuality, "cboEditColorImageQuality");
			this.cboEditColorImageQuality.Name = "cboEditColorImageQuality";
			this.cboEditColorImageQuality.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("cboEditColorImageQuality.Properties.Buttons"))))});
			this.cboEditColorImageQuality.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
			this.cboEditColorImageQuality.SelectedIndexChanged += new System.EventHandler(this.cboEditColorImageQuality_SelectedIndexChanged);
			// 
			// lblColorImageQuality
			// 
			resources.ApplyResources(this.lblColorImageQuality, "lblColorImageQuality");
			this.lblColorImageQuality.Name = "lblColorImageQuality";
			// 
			// cboEditColorGrayscale
			// 
			resources.ApplyResources(this.cboEditColorGrayscale, "cboEditColorGrayscale");
			this.cboEditColorGrayscale.Name = "cboEditColorGrayscale";
			this.cboEditColorGrayscale.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("cboEditColorGrayscale.Properties.Buttons"))))});
			this.cboEditColorGrayscale.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
			this.cboEditColorGrayscale.SelectedIndexChanged += new System.EventHandler(this.cboEditColorGrayscale_SelectedIndexChanged);
			// 
			// lblColorGrayscaleFormat
			// 
			resources.ApplyResources(this.lblColorGrayscaleFormat, "lblColorGrayscaleFormat");
			this.lblColorGrayscaleFormat.Name = "lblColorGrayscaleFormat";
			// 
			// cboEditBlackAndWhite
			// 
			resources.ApplyResources(this.cboEditBlackAndWhite, "cboEditBlackAndWhite");
			this.cboEditBlackAndWhite.Name = "cboEditBlackAndWhite";
			this.cboEditBlackAndWhite.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("cboEditBlackAndWhite.Properties.Buttons"))))});
			this.cboEditBlackAndWhite.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
			this.cboEditBlackAndWhite.SelectedIndexChanged += new System.EventHandler(this.cboEditBlackAndWhite_SelectedIndexChanged);
			// 
			// lblBWFormat
			// 
			resources.ApplyResources(this.lblBWFormat, "lblBWFormat");
			this.lblBWFormat.Name = "lblBWFormat";
			// 
			// cboEditImageResolution
			// 
			resources.ApplyResources(this.cboEditImageResolution, "cboEditImageResolution");
			this.cboEditImageResolution.Name = "cboEditImageResolution";
			this.cboEditImageResolution.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("cboEditImageResolution.Properties.Buttons"))))});
			this.cboEditImageResolution.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
			this.cboEditImageResolution.SelectedIndexChanged += new System.EventHandler(this.cboEditImageResolution_SelectedIndexChanged);
			// 
			// lblImageResolution
			// 
			resources.ApplyResources(this.lblImageResolution, "lblImageResolution");
			this.lblImageResolution.Name = "lblImageResolution";
			// 
			// cboEditCompatibility
			// 
			resources.ApplyResources(this.cboEditCompatibility, "cboEditCompatibility");
			this.cboEditCompatibility.Name = "cboEditCompatibility";
			this.cboEditCompatibility.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("cboEditCompatibility.Properties.Buttons"))))});
			this.cboEditCompatibility.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
			this.cboEditCompatibility.SelectedIndexChanged += new System.EventHandler(this.cboEditCompatibility_SelectedIndexChanged);
			// 
			// lblCompatibility
			// 
			resources.ApplyResources(this.lblCompatibility, "lblCompatibility");
			this.lblCompatibility.Name = "lblCompatibility";
			// 
			// grbDocumentProperties
			// 
			this.grbDocumentProperties.Controls.Add(this.chkEditAllowPrint);
			this.grbDocumentProperties.Controls.Add(this.chkEditAllowModify);
			this.grbDocumentProperties.Controls.Add(this.chkEditAllowCopyExtract);
			this.grbDocumentProperties.Controls.Add(this.txtEditPermissionPassword);
			this.grbDocumentProperties.Controls.Add(this.lblPasswordRetype);
			this.grbDocumentProperties.Controls.Add(this.txtEditOpenPassword);
			this.grbDocumentProperties.Controls.Add(this.lblOpenPassword);
			this.grbDocumentProperties.Controls.Add(this.cboEditEncryption);
			this.grbDocumentProperties.Controls.Add(this.lblEncryptionAlgorithm);
			this.grbDocumentProperties.GroupStyle = DevExpress.Utils.GroupStyle.Title;
			resources.ApplyResources(this.grbDocumentProperties, "grbDocumentProperties");
			this.grbDocumentProperties.Name = "grbDocumentProperties";
			// 
			// chkEditAllowPrint
			// 
			resources.ApplyResources(this.chkEditAllowPrint, "chkEditAllowPrint");
			this.chkEditAllowPrint.Name = "chkEditAllowPrint";
			this.chkEditAllowPrint.Properties.Caption = resources.GetString("chkEditAllowPrint.Properties.Caption");
			this.chkEditAllowPrint.CheckedChanged += new System.EventHandler(this.chckEditAllowPrint_CheckedChanged);
			// 
			// chkEditAllowModify
			// 
			resources.ApplyResources(this.chkEditAllowModify, "chkEditAllowModify");
			this.chkEditAllowModify.Name = "chkEditAllowModify";
			this.chkEditAllowModify.Properties.Caption = resources.GetString("chkEditAllowModify.Properties.Caption");
			this.chkEditAllowModify.CheckedChanged += new System.EventHandler(this.chkEditAllowModify_CheckedChanged);
			// 
			// chkEditAllowCopyExtract
			// 
			resources.ApplyResources(this.chkEditAllowCopyExtract, "chkEditAllowCopyExtract");
			this.chkEditAllowCopyExtract.Name = "chkEditAllowCopyExtract";
			this.chkEditAllowCopyExtract.Properties.Caption = resources.GetString("chkEditAllowCopyExtract.Properties.Caption");
			this.chkEditAllowCopyExtract.CheckedChanged += new System.EventHandler(this.chkEditAllowCopyExtract_CheckedChanged);
			// 
			// txtEditPermissionPassword
			// 
			resources.ApplyResources(this.txtEditPermissionPassword, "txtEditPermissionPassword");
			this.txtEditPermissionPassword.Name = "txtEditPermissionPassword";
			this.txtEditPermissionPassword.Properties.PasswordChar = '*';
			this.txtEditPermissionPassword.EditValueChanged += new System.EventHandler(this.txtEditPermissionPassword_EditValueChanged);
			// 
			// lblPasswordRetype
			// 
			resources.ApplyResources(this.lblPasswordRetype, "lblPasswordRetype");
			this.lblPasswordRetype.Name = "lblPasswordRetype";
			// 
			// txtEditOpenPassword
			// 
			resources.ApplyResources(this.txtEditOpenPassword, "txtEditOpenPassword");
			this.txtEditOpenPassword.Name = "txtEditOpenPassword";
			this.txtEditOpenPassword.Properties.PasswordChar = '*';
			this.txtEditOpenPassword.EditValueChanged += new System.EventHandler(this.txtEditPassword_EditValueChanged);
			// 
			// lblOpenPassword
			// 
			resources.ApplyResources(this.lblOpenPassword, "lblOpenPassword");
			this.lblOpenPassword.Name = "lblOpenPassword";
			// 
			// cboEditEncryption
			// 
			resources.ApplyResources(this.cboEditEncryption, "cboEditEncryption");
			this.cboEditEncryption.Name = "cboEditEncryption";
			this.cboEditEncryption.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("cboEditEncryption.Properties.Buttons"))))});
			this.cboEditEncryption.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
			this.cboEditEncryption.SelectedIndexChanged += new System.EventHandler(this.cboEditEncryption_SelectedIndexChanged);
			// 
			// lblEncryptionAlgorithm
			// 
			resources.ApplyResources(this.lblEncryptionAlgorithm, "lblEncryptionAlgorithm");
			this.lblEncryptionAlgorithm.Name = "lblEncryptionAlgorithm";
			// 
			// grbSearchablePDF
			// 
			this.grbSearchablePDF.Controls.Add(this.btnAdvancedSettings);
			this.grbSearchablePDF.Controls.Add(this.btnSelectLanguages);
			this.grbSearchablePDF.Controls.Add(this.txtEditLanguages);
			this.grbSearchablePDF.Controls.Add(this.lblLanguages);
			this.grbSearchablePDF.Controls.Add(this.cboEditPageContent);
			this.grbSearchablePDF.Controls.Add(this.lblPageContent);
			this.grbSearchablePDF.Controls.Add(this.chkEditMakePdfSearchable);
			this.grbSearchablePDF.GroupStyle = DevExpress.Utils.GroupStyle.Title;
			resources.ApplyResources(this.grbSearchablePDF, "grbSearchablePDF");
			this.grbSearchablePDF.Name = "grbSearchablePDF";
			// 
			// btnAdvancedSettings
			// 
			resources.ApplyResources(this.btnAdvancedSettings, "btnAdvancedSettings");
			this.btnAdvancedSettings.Name = "btnAdvancedSettings";
			this.btnAdvancedSettings.Click += new System.EventHandler(this.btnAdvancedSettings_Click);
			// 
			// btnSelectLanguages
			// 
			resources.ApplyResources(this.btnSelectLanguages, "btnSelectLanguages");
			this.btnSelectLanguages.Name = "btnSelectLanguages";
			this.btnSelectLanguages.Click += new System.EventHandler(this.btnSelectLanguages_Click);
			// 
			// txtEditLanguages
			// 
			resources.ApplyResources(this.txtEditLanguages, "txtEditLanguages");
			this.txtEditLanguages.Name = "txtEditLanguages";
			this.txtEditLanguages.Properties.ReadOnly = true;
			// 
			// lblLanguages
			// 
			resources.ApplyResources(this.lblLanguages, "lblLanguages");
			this.lblLanguages.Name = "lblLanguages";
			// 
			// cboEditPageContent
			// 
			resources.ApplyResources(this.cboEditPageContent, "cboEditPageContent");
			this.cboEditPageContent.Name = "cboEditPageContent";
			this.cboEditPageContent.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("cboEditPageContent.Properties.Buttons"))))});
			this.cboEditPageContent.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
			this.cboEditPageContent.SelectedIndexChanged += new System.EventHandler(this.cboEditPageContent_SelectedIndexChanged);
			// 
			// lblPageContent
			// 
			resources.ApplyResources(this.lblPageContent, "lblPageContent");
			this.lblPageContent.Name = "lblPageContent";
			// 
			// chkEditMakePdfSearchable
			// 
			resources.ApplyResources(this.chkEditMakePdfSearchable, "chkEditMakePdfSearchable");
			this.chkEditMakePdfSearchable.Name = "chkEditMakePdfSearchable";
			this.chkEditMakePdfSearchable.Properties.Caption = resources.GetString("chkEditMakePdfSearchable.Properties.Caption");
			this.chkEditMakePdfSearchable.CheckedChanged += new System.EventHandler(this.chkEditMakePdfSearchable_CheckedChanged);
			// 
			// btnSave
			// 
			resources.ApplyResources(this.btnSave, "btnSave");
			this.btnSave.Name = "btnSave";
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// btnSaveAs
			// 
			resources.ApplyResources(this.btnSaveAs, "btnSaveAs");
			this.btnSaveAs.Name = "btnSaveAs";
			this.btnSaveAs.Click += new System.EventHandler(this.btnSaveAs_Click);
			// 
			// btnDelete
			// 
			resources.ApplyResources(this.btnDelete, "btnDelete");
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			// 
			// btnOK
			// 
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Name = "btnOK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			resources.ApplyResources(this.btnCancel, "btnCancel");
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Name = "btnCancel";
			// 
			// PdfSettingsDlg
			// 
			this.AcceptButton = this.btnOK;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnDelete);
			this.Controls.Add(this.btnSaveAs);
			this.Controls.Add(this.btnSave);
			this.Controls.Add(this.grbSearchablePDF);
			this.Controls.Add(this.grbDocumentProperties);
			this.Controls.Add(this.grbGeneral);
			this.Controls.Add(this.cboEditProfileName);
			this.Controls.Add(this.lblProfileName);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "PdfSettingsDlg";
			this.ShowInTaskbar = false;
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.PdfSettingsDlg_FormClosing);
			this.Load += new System.EventHandler(this.PdfSettingsDlg_Load);
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.PdfSettingsDlg_HelpRequested);
			((System.ComponentModel.ISupportInitialize)(this.cboEditProfileName.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grbGeneral)).EndInit();
			this.grbGeneral.ResumeLayout(false);
			this.grbGeneral.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.cboEditColorImageQuality.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditColorGrayscale.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditBlackAndWhite.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditImageResolution.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditCompatibility.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grbDocumentProperties)).EndInit();
			this.grbDocumentProperties.ResumeLayout(false);
			this.grbDocumentProperties.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.chkEditAllowPrint.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.chkEditAllowModify.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.chkEditAllowCopyExtract.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.txtEditPermissionPassword.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.txtEditOpenPassword.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditEncryption.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grbSearchablePDF)).EndInit();
			this.grbSearchablePDF.ResumeLayout(false);
			this.grbSearchablePDF.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.txtEditLanguages.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditPageContent.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.chkEditMakePdfSearchable.Properties)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		
		private DevExpress.XtraEditors.LabelControl lblProfileName;
		private DevExpress.XtraEditors.ComboBoxEdit cboEditProfileName;
		private DevExpress.XtraEditors.GroupControl grbGeneral;
		private DevExpress.XtraEditors.ComboBoxEdit cboEditColorImageQuality;
		private DevExpress.XtraEditors.LabelControl lblColorImageQuality;
		private DevExpress.XtraEditors.ComboBoxEdit cboEditColorGrayscale;
		private DevExpress.XtraEditors.LabelControl lblColorGrayscaleFormat;
		private DevExpress.XtraEditors.ComboBoxEdit cboEditBlackAndWhite;
		private DevExpress.XtraEditors.LabelControl lblBWFormat;
		private DevExpress.XtraEditors.ComboBoxEdit cboEditImageResolution;
		private DevExpress.XtraEditors.LabelControl lblImageResolution;
		private DevExpress.XtraEditors.ComboBoxEdit cboEditCompatibility;
		private DevExpress.XtraEditors.LabelControl lblCompatibility;
		private DevExpress.XtraEditors.GroupControl grbDocumentProperties;
		private DevExpress.XtraEditors.CheckEdit chkEditAllowPrint;
		private DevExpress.XtraEditors.CheckEdit chkEditAllowModify;
		private DevExpress.XtraEditors.CheckEdit chkEditAllowCopyExtract;
		private DevExpress.XtraEditors.TextEdit txtEditPermissionPassword;
		private DevExpress.XtraEditors.LabelControl lblPasswordRetype;
		private DevExpress.XtraEditors.TextEdit txtEditOpenPassword;
		private DevExpress.XtraEditors.LabelControl lblOpenPassword;
		private DevExpress.XtraEditors.ComboBoxEdit cboEditEncryption;
		private DevExpress.XtraEditors.LabelControl lblEncryptionAlgorithm;
		private DevExpress.XtraEditors.GroupControl grbSearchablePDF;
		private DevExpress.XtraEditors.SimpleButton btnAdvancedSettings;
		private DevExpress.XtraEditors.SimpleButton btnSelectLanguages;
		private DevExpress.XtraEditors.TextEdit txtEditLanguages;
		private DevExpress.XtraEditors.LabelControl lblLanguages;
		private DevExpress.XtraEditors.ComboBoxEdit cboEditPageContent;
		private DevExpress.XtraEditors.LabelControl lblPageContent;
		private DevExpress.XtraEditors.CheckEdit chkEditMakePdfSearchable;
		private DevExpress.XtraEditors.SimpleButton btnSave;
		private DevExpress.XtraEditors.SimpleButton btnSaveAs;
		private DevExpress.XtraEditors.SimpleButton btnDelete;
		private DevExpress.XtraEditors.SimpleButton btnOK;
		private DevExpress.XtraEditors.SimpleButton btnCancel;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Reads and writes the stored profile list; changes to the store go through its remove and
		/// add calls followed by SaveProfiles.
		/// </summary>
		private IOcrProfileMgr m_oOcrProfileMgr;
		/// <summary>
		/// Last successfully loaded profiles; SelectProfile copies from it and the name lists are
		/// built from it. Null until the first successful load.
		/// </summary>
		private IPdfOcrProfileSettings[] m_oPdfOcrProfiles;
		/// <summary>
		/// Name of the profile shown, in its stored spelling; it is compared ignoring case, and the
		/// default-profile checks on it decide whether Save and Delete are allowed.
		/// </summary>
		private string m_strActiveProfileName;
		/// <summary>
		/// False only between a failed OK click and the close it cancels.
		/// </summary>
		private bool m_bFormDataValid;
        private OcrHelpManager m_oOcrHelpManager;
        /// <summary>
        /// Set at the end of Dispose so that repeated calls do nothing.
        /// </summary>
        private bool m_bDisposed;

		#endregion

    }
}
