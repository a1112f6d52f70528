/*
 * Lets the user edit the DOCX OCR settings in Settings and manage stored DOCX profiles through an
 * OcrProfileMgr. On Load, InitAndLoadProfiles reads the profiles, the page-layout and resolution
 * combos are filled, and SelectProfile picks the profile and pushes its values into the controls
 * through LoadSettingsDlgData. Change handlers compare control values with Settings and only
 * enable Save, while SaveSettingsDlgData writes the controls back into Settings. Languages and
 * advanced options are edited on copies in child dialogs and merged into Settings on OK. Settings
 * must be assigned before the dialog is shown, because most handlers read it directly.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using GaltarixVRS.Common;
using GaltarixVRS.Utilities;

using Galtarix.Vrs.Ocr;
using Galtarix.Vrs.OmniPageOcr.Properties;

namespace Galtarix.Vrs.OmniPageOcr
{
	public partial class DocxSettingsDlg : DevExpress.XtraEditors.XtraForm
	{
		#region Constructor
		/// <summary>
		/// The active profile name starts empty, so SelectProfile's name comparison fails for any
		/// non-empty name until a profile has been chosen.
		/// </summary>
		public DocxSettingsDlg()
		{
			InitializeComponent();

			m_oOcrProfileMgr = new OcrProfileMgr();
			this.m_strActiveProfileName = string.Empty;
			m_oOcrHelpManager = OcrHelpManager.GetInstance();

			//Disable tooltips on the check boxes
			chkEditPageBreakAsPageSep.ShowToolTips = false;
			chkEditRetainLineBreaks.ShowToolTips = false;
			chkEditRetainTextColor.ShowToolTips = false;
			chkEditRemovePictures.ShowToolTips = false;
		}
		#endregion

		#region Properties
		/// <summary>
		/// SelectProfile replaces this with a copy of the stored profile, so the caller should read
		/// it back after the dialog closes rather than keep the object it passed in.
		/// </summary>
		public IDocxOcrProfileSettings Settings
		{
			get;
			set;
		}

		/// <summary>
		/// Handed unchanged to the Languages dialog as its list of available languages.
		/// </summary>
		public IOcrLanguage[] EngineLanguages
		{
			get;
			set;
		}

		/// <summary>
		/// Handed unchanged to the Languages dialog as its code page names.
		/// </summary>
		public string[] EngineCodePages
		{
			get;
			set;
		}
		#endregion


		#region Members
		private IOcrProfileMgr m_oOcrProfileMgr = null;
		/// <summary>
		/// Snapshot from GetDocxProfiles. It stays null until RefreshProfiles succeeds once, and
		/// SelectProfile and LoadSettingsDlgData skip their loops while it is null.
		/// </summary>
		private IDocxOcrProfileSettings[] m_oDocxOcrProfiles = null;
		/// <summary>
		/// Name of the profile shown in the dialog. Every Save and Delete decision passes it to
		/// IsDefautlProfileActive.
		/// </summary>
		private string m_strActiveProfileName;
		private OcrHelpManager m_oOcrHelpManager;
		/// <summary>
		/// Cleared by btnOK_Click when validation fails, and consumed by
		/// DocxSettingsDlg_FormClosing to cancel one close.
		/// </summary>
		private bool m_bFormDataValid = true;
		/// <summary>
		/// Makes a second Dispose call return at once.
		/// </summary>
		private bool m_bDisposed = false;
		#endregion

		/// <summary>
		/// Detaches every handler that InitializeComponent attached before calling base.Dispose,
		/// and marks the form disposed so a repeat call does nothing.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( m_bDisposed )
			{
				return;
			}

			if( disposing && (components != null) )
			{
				components.Dispose();
			}

			this.chkEditRetainTextColor.CheckedChanged -= new System.EventHandler( this.chkEditRetainTextColor_CheckedChanged );
			this.chkEditPageBreakAsPageSep.CheckedChanged -= new System.EventHandler( this.chkEditPageBreakAsPageSep_CheckedChanged );
			this.chkEditRetainLineBreaks.CheckedChanged -= new System.EventHandler( this.chkEditRetainLineBreaks_CheckedChanged );
			this.cboEditPageLayout.SelectedIndexChanged -= new System.EventHandler( this.cboEditPageLayout_SelectedIndexChanged );
			this.btnAdvancedOcr.Click -= new System.EventHandler( this.btnAdvancedOcr_Click );
			this.btnSelectLanguages.Click -= new System.EventHandler( this.btnSelectLanguages_Click );
			this.chkEditRemovePictures.CheckedChanged -= new System.EventHandler( this.chkEditRemovePictures_CheckedChanged );
			this.cboEditResolution.SelectedIndexChanged -= new System.EventHandler( this.cboEditResolution_SelectedIndexChanged );
			this.btnSave.Click -= new System.EventHandler( this.btnSave_Click );
			this.btnSaveAs.Click -= new System.EventHandler( this.btnSaveAs_Click );
			this.btnDelete.Click -= new System.EventHandler( this.btnDelete_Click );
			this.btnOK.Click -= new System.EventHandler( this.btnOK_Click );
			this.cboEditProfileName.SelectedIndexChanged -= new EventHandler( this.cboEditProfileName_SelectedIndexChanged );
			this.FormClosing -= new FormClosingEventHandler( this.DocxSettingsDlg_FormClosing );
			this.Load -= new EventHandler( this.DocxSettingsDlg_Load );
			this.HelpRequested -= new HelpEventHandler( this.DocxSettingsDlg_HelpRequested );

			base.Dispose( disposing );

			m_bDisposed = true;
		}

		#region Private methodes
		/// <summary>
		/// When Settings has no name, it is named as the default profile and stored, replacing any
		/// stored profile of that name. It is saved only if the add returns a positive id.
		/// Otherwise the active name is taken from Settings, so the later SelectProfile call in
		/// Load matches it and keeps the caller's Settings instead of loading a stored copy.
		/// </summary>
		private void InitAndLoadProfiles()
		{
			if( m_oOcrProfileMgr != null )
			{
				m_oOcrProfileMgr.LoadProfiles();

				if( this.Settings != null )
				{
					string strSettingsProfileName = this.Settings.Name;
					if( string.IsNullOrEmpty( strSettingsProfileName ) )
					{
						// If Settings has invalid profile name, use Default name instead
						strSettingsProfileName = OmniPageConstants.DEFAULT_OCR_PROFILENAME;
						this.Settings.Name = strSettingsProfileName;
						// Save Settings to the profiles
						m_oOcrProfileMgr.RemoveDocxOcrProfile( strSettingsProfileName );
						int nProfileId = m_oOcrProfileMgr.AddDocxOcrProfile( this.Settings );
						if( nProfileId > 0 )
						{
							m_oOcrProfileMgr.SaveProfiles();
						}
					}
					else
					{
						this.m_strActiveProfileName = strSettingsProfileName;
					}
				}

				// RefreshProfiles loads again, so a default profile added just above is part of
				// the snapshot.
				if( m_oDocxOcrProfiles == null )
				{
					RefreshProfiles();
				}
			}
		}

		/// <summary>
		/// If LoadProfiles returns false, the previous snapshot is kept unchanged.
		/// </summary>
		private void RefreshProfiles()
		{
			if( m_oOcrProfileMgr != null && m_oOcrProfileMgr.LoadProfiles() )
			{
				m_oDocxOcrProfiles = m_oOcrProfileMgr.GetDocxProfiles();
			}
		}
		#endregion


		#region Event handlers
		private void DocxSettingsDlg_Load( object sender, EventArgs e )
		{
			// Profiles are loaded before the combos are filled, and SelectProfile runs last so the
			// combos already hold items to select.
			InitAndLoadProfiles();

			#region Page layout combobox
			// Each item's IntValue is what SaveSettingsDlgData writes to Settings.OutputMode and
			// what cboEditPageLayout_SelectedIndexChanged compares with it.
			List<EngineSettingItem> comboItems =
				new List<EngineSettingItem>(){
					new EngineSettingItem( SettingType.Int )
					{
						Name = Resources.OUTPUTMODE_AUTO,
						IntValue = (int)OcrOutputMode.Auto
					},
					new EngineSettingItem( SettingType.Int )
					{
						Name = Resources.OUTPUTMODE_NOFORMAT,
						IntValue = (int)OcrOutputMode.NoFormattedText
					},
					new EngineSettingItem( SettingType.Int )
					{
						Name = Resources.OUTPUTMODE_TRUEPAGE,
						IntValue = (int)OcrOutputMode.KeepLayout
					},
					new EngineSettingItem( SettingType.Int )
					{
						Name = Resources.OUTPUTMODE_RFP,
						IntValue = (int)OcrOutputMode.BestLayout
					},
					new EngineSettingItem( SettingType.Int )
					{
						Name = Resources.OUTPUTMODE_FLOWINGPAGE,
						IntValue = (int)OcrOutputMode.FlowingDocument
					},
				};
			this.cboEditPageLayout.AddComboBoxEditItems( comboItems );
			#endregion

			#region Resolution combobox
			// Each item's IntValue is what SaveSettingsDlgData writes to Settings.Pictures and
			// what cboEditResolution_SelectedIndexChanged compares with it.
			comboItems =
				new List<EngineSettingItem>(){
					new EngineSettingItem( SettingType.Int )
					{
						Name = Resources.DPI_ORIGINAL,
						IntValue = (int)OcrPicture.Original
					},
					new EngineSettingItem( SettingType.Int )
					{
						Name = Resources.DPI_72,
						IntValue = (int)OcrPicture.PNG_72dpi
					},
					new EngineSettingItem( SettingType.Int )
					{
						Name = Resources.DPI_100,
						IntValue = (int)OcrPicture.PNG_100dpi
					},
					new EngineSettingItem( SettingType.Int )
					{
						Name = Resources.DPI_150,
						IntValue = (int)OcrPicture.PNG_150dpi
					},
					new EngineSettingItem( SettingType.Int )
					{
						Name = Resources.DPI_200,
						IntValue = (int)OcrPicture.PNG_200dpi
					},
					new EngineSettingItem( SettingType.Int )
					{
						Name = Resources.DPI_300,
						IntValue = (int)OcrPicture.PNG_300dpi
					},
				};
			this.cboEditResolution.AddComboBoxEditItems( comboItems );
			#endregion

			// With no Settings, no profile is selected and the controls keep their designer state.
			if( this.Settings != null )
			{
				this.SelectProfile( this.Settings.Name );
			}
		}

		/// <summary>
		/// Button event handler. Shows up select languages dialog box
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnSelectLanguages_Click( object sender, EventArgs e )
		{
			// The Languages dialog edits a copy, so Cancel leaves Settings untouched.
			// currentEngineSettings is the live Settings object, so the comparison is against the
			// values in use. On a difference, only SystemCodePage, CodePage, TextDirection and
			// Languages are copied back. They go straight into Settings, without waiting for Save
			// or OK.
			using( Languages languages = new Languages() )
			{
				IOcrEngineSettings currentEngineSettings = this.Settings;

				// wrap our langauges into the common settings object accepted by the Languages dlg.
				IDocxOcrProfileSettings sourceTextSettingsCopy
					= this.Settings.MakeCopy() as IDocxOcrProfileSettings;
				languages.Settings = sourceTextSettingsCopy;

				languages.AvailableLanguages = this.EngineLanguages;
				languages.CodePageNames = this.EngineCodePages;

				DialogResult result = languages.ShowDialog( this );
				if( result == DialogResult.OK )
				{
					IOcrEngineSettings settings = languages.Settings; 

					bool bSettingsChanged = false;
					if( !currentEngineSettings.SettingsEquals( settings ) )
					{
						bSettingsChanged = true;
					}

					if( bSettingsChanged )
					{
						this.Settings.SystemCodePage = settings.SystemCodePage;
						this.Settings.CodePage = settings.CodePage;
						this.Settings.TextDirection = settings.TextDirection;
						this.Settings.Languages = settings.Languages;

						string strLanguages = this.Settings.Languages.ToDelimitedString( "; " );
						this.txtEditLanguages.Text = strLanguages;

						if( !m_strActiveProfileName.IsDefautlProfileActive() )
						{
							btnSave.Enabled = true;
						}
					}
				}
			}
		}

		/// <summary>
		/// Button event handler. Shows up advanced ocr settings dialog box
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnAdvancedOcr_Click( object sender, EventArgs e )
		{
			// Same copy-and-compare pattern as the languages button. Only EnginePerformance,
			// ImageRotation, ImageResolutionEnhancement and TextType are copied back, directly
			// into Settings.
			using( AdvancedOcrSettingsDlg advOcrSettings = new AdvancedOcrSettingsDlg() )
			{
				IOcrEngineSettings currentEngineSettings = this.Settings;

				IDocxOcrProfileSettings sourceTextSettingsCopy
					= this.Settings.MakeCopy() as IDocxOcrProfileSettings;
				advOcrSettings.Settings = sourceTextSettingsCopy;				

				DialogResult result = advOcrSettings.ShowDialog( this );
				if( result == DialogResult.OK )
				{
					IOcrEngineSettings settings = advOcrSettings.Settings;

					bool bSettingsChanged = false;
					if( !currentEngineSettings.SettingsEquals( settings ) )
					{
						bSettingsChanged = true;
					}

					if( bSettingsChanged )
					{
						this.Settings.EnginePerformance = settings.EnginePerformance;
						this.Settings.ImageRotation = settings.ImageRotation;
						this.Settings.ImageResolutionEnhancement = settings.ImageResolutionEnhancement;
						this.Settings.TextType = settings.TextType;

						if( !m_strActiveProfileName.IsDefautlProfileActive() )
						{
							btnSave.Enabled = true;
						}
					}
				}
			}
		}

		/// <summary>
		/// The case-insensitive check skips SelectProfile when the combo already shows the active
		/// profile, as it does after LoadSettingsDlgData re-selects it. Switching profiles replaces
		/// Settings and reloads the controls, so unsaved edits are dropped.
		/// </summary>
		private void cboEditProfileName_SelectedIndexChanged( object sender, EventArgs e )
		{
			object selectedItem = cboEditProfileName.SelectedItem;
			if( selectedItem != null )
			{
				string strProfile = selectedItem.ToString();
				if( string.Compare( strProfile, this.m_strActiveProfileName, StringComparison.OrdinalIgnoreCase ) != 0 )
				{					
					SelectProfile( strProfile );
				}
			}
		}

		/// <summary>
		/// Only enables or disables the three checkboxes and never changes their Checked state, so
		/// SaveSettingsDlgData still stores the values of disabled boxes. For example,
		/// NoFormattedText disables all three, KeepLayout leaves only text color enabled, and any
		/// other mode enables all three.
		/// </summary>
		private void cboEditPageLayout_SelectedIndexChanged( object sender, EventArgs e )
		{
			EngineSettingItem setting = cboEditPageLayout.SelectedItem as EngineSettingItem;
			if(setting != null)
			{
				if( setting.IntValue == (int)OcrOutputMode.NoFormattedText )
				{
					//Line Breaks, Page Breaks, Text Colors is not supported for raw text
					chkEditRetainLineBreaks.Enabled = false;
					chkEditPageBreakAsPageSep.Enabled = false;
					chkEditRetainTextColor.Enabled = false;
				}
				else if( setting.IntValue == (int)OcrOutputMode.KeepLayout )
				{
					//Only Text colors is supported for true page
					chkEditRetainLineBreaks.Enabled = false;
					chkEditPageBreakAsPageSep.Enabled = false;
					chkEditRetainTextColor.Enabled = true;
				}
				else
				{
					//All settings supported
					chkEditRetainLineBreaks.Enabled = true;
					chkEditPageBreakAsPageSep.Enabled = true;
					chkEditRetainTextColor.Enabled = true;
				}

				// Save is enabled only for a non-default profile whose stored OutputMode differs
				// from the chosen item. Choosing the stored value again does not disable Save.
				if(!m_strActiveProfileName.IsDefautlProfileActive()&&
					this.Settings.OutputMode != setting.IntValue)
				{
					btnSave.Enabled = true;
				}	
			}
		}

		/// <summary>
		/// Enables Save when the box differs from Settings.LineBreaks. Like the other change
		/// handlers, it never turns Save off again.
		/// </summary>
		private void chkEditRetainLineBreaks_CheckedChanged(object sender, EventArgs e)
		{
			if(!m_strActiveProfileName.IsDefautlProfileActive()&&
			   chkEditRetainLineBreaks.Checked !=  this.Settings.LineBreaks)
			{
				btnSave.Enabled = true;

			}
		}

		/// <summary>
		/// Compares against Settings.PageBreaks.
		/// </summary>
		private void chkEditPageBreakAsPageSep_CheckedChanged(object sender, EventArgs e)
		{	
			if(!m_strActiveProfileName.IsDefautlProfileActive()&&
			   chkEditPageBreakAsPageSep.Checked !=  this.Settings.PageBreaks)
			{
				btnSave.Enabled = true;
			}
		}

		/// <summary>
		/// Compares against Settings.CharColors.
		/// </summary>
		private void chkEditRetainTextColor_CheckedChanged(object sender, EventArgs e)
		{
			if(!m_strActiveProfileName.IsDefautlProfileActive()&&
			   chkEditRetainTextColor.Checked != this.Settings.CharColors)
			{
				btnSave.Enabled = true;
			}
		}

		/// <summary>
		/// Removing pictures greys out the resolution combo and its label, but the selected
		/// resolution is still written to Settings.Pictures on save.
		/// </summary>
		private void chkEditRemovePictures_CheckedChanged(object sender, EventArgs e)
		{
			bool removePictures = chkEditRemovePictures.Checked;
			cboEditResolution.Enabled = !removePictures;
			lblResolution.Enabled = !removePictures;

			if(!m_strActiveProfileName.IsDefautlProfileActive()&&
			   removePictures != this.Settings.RemovePictures)
			{
				btnSave.Enabled = true;

			}
		}

		/// <summary>
		/// A combo with no selection item never enables Save.
		/// </summary>
		private void cboEditResolution_SelectedIndexChanged(object sender, EventArgs e)
		{
			if(!m_strActiveProfileName.IsDefautlProfileActive())
			{
				EngineSettingItem setting = cboEditResolution.SelectedItem as EngineSettingItem;
				if( setting != null && this.Settings.Pictures != setting.IntValue)
				{
					btnSave.Enabled = true;
				}	
			}
		}

		/// <summary>
		/// Button event handler. Saves profile
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnSave_Click( object sender, EventArgs e )
		{
			// Writes the controls into Settings, removes the stored profile with its name, then
			// adds Settings back. The profiles are saved and the snapshot refreshed only if the
			// add returns a positive id.
			if( !m_strActiveProfileName.IsDefautlProfileActive() )
			{
				SaveSettingsDlgData();

				string strCurrentName = this.Settings.Name;
				m_oOcrProfileMgr.RemoveDocxOcrProfile( strCurrentName );

				int nProfileId = m_oOcrProfileMgr.AddDocxOcrProfile( this.Settings );
				if( nProfileId > 0 )
				{
					// Save all profiles to XML
					m_oOcrProfileMgr.SaveProfiles();
					// Refresh current list of profiles
					RefreshProfiles();
				}
			}
		}

		/// <summary>
		/// Button event handler. Saves profile as
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnSaveAs_Click( object sender, EventArgs e )
		{
			// Validation runs first, then SaveSettingsDlgData writes the controls into the current
			// Settings before it is copied. Existing names are passed to the SaveAsProfile dialog.
			// Removing strNewProfileName before the add means a stored profile of that name is
			// overwritten. On success, SelectProfile switches Settings to a copy of the new
			// profile.
			if( ValidateSettingsDlgData() )
			{
				SaveSettingsDlgData();

				using( var saveAsProfile = new SaveAsProfile() )
				{
					List<string> profileNames = new List<string>();
					foreach( var profile in m_oDocxOcrProfiles )
					{
						profileNames.Add( profile.Name );
					}
					saveAsProfile.ProfileNames = profileNames.ToArray();
					DialogResult result = saveAsProfile.ShowDialog( this );
					if( result == DialogResult.OK )
					{
						string strNewProfileName = saveAsProfile.ProfileName;

						// Don't touch current object, copy and save a new profile
						var settingsCopy = this.Settings.MakeCopy() as IDocxOcrProfileSettings;

						m_oOcrProfileMgr.RemoveDocxOcrProfile( strNewProfileName );
						settingsCopy.Name = strNewProfileName;
						int nProfileId = m_oOcrProfileMgr.AddDocxOcrProfile( settingsCopy );
						if( nProfileId > 0 )
						{
							// Save all profiles to XML
							m_oOcrProfileMgr.SaveProfiles();
							// Refresh current list of profiles
							RefreshProfiles();
							// Load all data into UI and select a new Active profile
							this.SelectProfile( strNewProfileName );
						}
					}
				}
			}
		}

		/// <summary>
		/// Button event handler. Deletes profile
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnDelete_Click( object sender, EventArgs e )
		{
			// Nothing happens for a profile for which IsDefautlProfileActive returns true, or for
			// an unnamed profile. After a confirmed and successful removal, the profiles are saved
			// and refreshed and the dialog switches to the default profile.
			if( !m_strActiveProfileName.IsDefautlProfileActive() )
			{
				string strProfileName = this.Settings.Name;
				if( string.IsNullOrEmpty( strProfileName ) )
				{
					return;
				}

				string strMessage = string.Format( Resources.DELETE_PROFILE_QUESTION, strProfileName );
				DialogResult result = DevExpress.XtraEditors.XtraMessageBox.Show( this, strMessage, Resources.DELETE_PROFILE_CAPTION, MessageBoxButtons.YesNo, MessageBoxIcon.Question );
				if( result == DialogResult.Yes )
				{
					bool bSuccess = m_oOcrProfileMgr.RemoveDocxOcrProfile( strProfileName );
					if( bSuccess )
					{
						m_oOcrProfileMgr.SaveProfiles();
						RefreshProfiles();

						strProfileName = OmniPageConstants.DEFAULT_OCR_PROFILENAME;
						SelectProfile( strProfileName );
					}
				}
			}
		}

		/// <summary>
		/// Button event handler. Verifies input and saves profile/settings
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnOK_Click( object sender, EventArgs e )
		{
			// btnOK carries DialogResult.OK, so the form tries to close after this handler runs. A
			// failed validation only sets the flag, and DocxSettingsDlg_FormClosing cancels that
			// close.
			if( !ValidateSettingsDlgData() )
			{
				m_bFormDataValid = false;
				return;
			}

			SaveSettingsDlgData();
		}

		/// <summary>
		/// Example: the languages text is blank and OK is clicked. The error box is shown, the flag
		/// becomes false, this close is cancelled, and the flag is reset so a later Cancel or close
		/// is not blocked.
		/// </summary>
		private void DocxSettingsDlg_FormClosing( object sender, FormClosingEventArgs e )
		{
			if( e.CloseReason == CloseReason.None || e.CloseReason == CloseReason.UserClosing )
			{
				if( !m_bFormDataValid )
				{
					m_bFormDataValid = true;
					e.Cancel = true;
				}
			}
		}
		#endregion

		#region Setting dialog logic
		/// <summary>
		/// Selects a profile by name and loads its settings to dlg
		/// </summary>
		/// <param name="strProfileName">profile name</param>
		private void SelectProfile( string strProfileName )
		{
			// Names are matched case-insensitively, and the active name takes the stored profile's
			// own casing. If no profile matches, Settings and the active name stay as they were.
			if( string.Compare( this.m_strActiveProfileName, strProfileName, StringComparison.OrdinalIgnoreCase ) != 0 )
			{
				if( m_oDocxOcrProfiles != null )
				{
					foreach( var profile in m_oDocxOcrProfiles )
					{
						if( string.Compare( profile.Name, strProfileName, StringComparison.OrdinalIgnoreCase ) == 0 )
						{
							this.Settings = profile.MakeCopy() as IDocxOcrProfileSettings;
							this.m_strActiveProfileName = profile.Name;
							break;
						}
					}
				}
			}
			// Runs even when the profile did not change, so the controls always reflect the
			// current Settings.
			LoadSettingsDlgData();
		}
		#endregion


		#region Settings dlg loading/saving/validation logic
		/// <summary>
		/// Rebuilds the profile list from the snapshot and selects the active name in it, then
		/// copies each Settings value into its control.
		/// </summary>
		private void LoadSettingsDlgData()
		{
			// Fill profiles combo box
			List<string> profileNames = new List<string>();
			if( m_oDocxOcrProfiles != null )
			{
				foreach( var profile in m_oDocxOcrProfiles )
				{
					profileNames.Add( profile.Name );
				}
			}
			cboEditProfileName.AddComboBoxEditItems( profileNames );
			cboEditProfileName.SelectComboEditItem( this.m_strActiveProfileName );

			#region TextOutput settings
			this.cboEditPageLayout.SelectComboEditItem( this.Settings.OutputMode );

			// When Languages is null, the languages text keeps whatever it showed before.
			if( this.Settings.Languages != null )
			{
				string strLanguages = this.Settings.Languages.ToDelimitedString( "; " );
				this.txtEditLanguages.Text = strLanguages;
			}

			this.chkEditRetainLineBreaks.Checked = this.Settings.LineBreaks;
			this.chkEditPageBreakAsPageSep.Checked = this.Settings.PageBreaks;
			this.chkEditRetainTextColor.Checked = this.Settings.CharColors;
			this.chkEditRemovePictures.Checked = this.Settings.RemovePictures;
			this.cboEditResolution.SelectComboEditItem( this.Settings.Pictures );
			#endregion

			// Save starts disabled in both branches and is re-enabled only by a change handler.
			// Delete is allowed only when IsDefautlProfileActive is false.
			if( this.m_strActiveProfileName.IsDefautlProfileActive() )
			{
				this.btnSave.Enabled = false;
				this.btnDelete.Enabled = false;
			}
			else
			{
				this.btnSave.Enabled = false;
				this.btnDelete.Enabled = true;
			}

			// A fresh load clears any pending cancel from a failed OK.
			m_bFormDataValid = true;
		}

		/// <summary>
		/// The only check is that the read-only languages text, trimmed, is not empty. For example,
		/// "   " becomes empty and shows the error, while "English; German" passes. A null text
		/// also passes.
		/// </summary>
		private bool ValidateSettingsDlgData()
		{
			#region TextOutput settings
			string strLanguages = this.txtEditLanguages.Text;
			if( strLanguages != null )
			{
				strLanguages = strLanguages.Trim();
				if( string.IsNullOrEmpty( strLanguages ) )
				{
					string strMsgText = Resources.LANGUAGE_REQUIRES_FOR_OCR;
					string strMsgCaption = Resources.SETTINGS_ERROR;
					var dlgMessage = new DorvolinDevXMessageBox(
						strMsgText, strMsgCaption, new DialogResult[] { DialogResult.OK }, MsgBoxIconType.Error );
					dlgMessage.Show( this );
					return false;
				}
			}	
			#endregion
			return true;
		}

		/// <summary>
		/// Writes only the layout, three checkboxes, remove-pictures and resolution settings.
		/// Languages and advanced options were already written by their buttons. A combo with no
		/// selected item leaves its Settings value unchanged.
		/// </summary>
		private void SaveSettingsDlgData()
		{
			#region TextOutput settings
			var selectedItem = this.cboEditPageLayout.SelectedItem;
			EngineSettingItem setting = selectedItem as EngineSettingItem;
			if(setting != null)
			{
				this.Settings.OutputMode = setting.IntValue;
			}
			this.Settings.LineBreaks = this.chkEditRetainLineBreaks.Checked;
			this.Settings.PageBreaks = this.chkEditPageBreakAsPageSep.Checked;
			this.Settings.CharColors = this.chkEditRetainTextColor.Checked;

			this.Settings.RemovePictures = this.chkEditRemovePictures.Checked;
			selectedItem = this.cboEditResolution.SelectedItem;
			setting = selectedItem as EngineSettingItem;
			if(setting != null)
			{
				this.Settings.Pictures = setting.IntValue;
			}
			#endregion

			// Disables Save because the controls and Settings now agree.
			btnSave.Enabled = false;
		}
		#endregion
		#region Help TopicSupport
		/// <summary>
		/// Shows the help topic of the docx settings dialog
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="hlpevent"></param>
		private void DocxSettingsDlg_HelpRequested(object sender, HelpEventArgs hlpevent)
		{
			// Marks the event handled after showing the docx settings topic, so the request goes
			// no further.
			m_oOcrHelpManager.ShowHelp(HelpID.c_docx_settings, null);
			hlpevent.Handled = true;
		}
		#endregion

	}
}
