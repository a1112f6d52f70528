namespace Galtarix.AdminDialogs
{
	/// <summary>
	/// One release setup's login, as loaded, edited and saved by the credential dialogs.
	/// </summary>
	public struct ReleaseSetupInfo
	{
		public string m_strUser;
		public string m_strPassword;
		public string m_strSetupProgID;
		public string m_strObjectID;
		public string m_strRelSetupName;
		public string m_strRelSetupType;
		public string m_strBatchClassName;
		public string m_strDocClassName;
		public int m_nRelSetupID;
		public int m_nBatchDefID;
		public bool m_bEnhancedEncryption;
		public bool m_bEnableEncryption;
		public bool m_bModified;
	}

	/// <summary>
	/// One grid row: a user name under one connector type.
	/// </summary>
	public struct UserInfo
	{
		public string m_strUserName;
		public string m_strPassword;
		public string m_strRelSetupType;
	}

	/// <summary>
	/// Which encryption layers a release setup's login carries.
	/// </summary>
	public struct EncryptionInfo
	{
		public string m_strObjectID;
		public string m_strSetupProgID;
		public bool m_bEnableEncryption;
		public bool m_bEnhancedEncryption;
	}

	/// <summary>
	/// One stored row of the ExportCredentials table.
	/// </summary>
	public struct ExportCredentialsInfo
	{
		public int m_nExportCredentialsID;
		public string m_strBatchClass;
		public string m_strUserName;
		public string m_strPassword;
		public string m_strConnectorType;
		public string m_strConnectorName;
	}

	/// <summary>
	/// The cells of one grid row, kept while the details dialog reloads the grid.
	/// </summary>
	public struct CredentialsManagementFormHistory
	{
		public string m_strUserName;
		public string m_strRelSetupType;
		public string m_strUserNameHistory;
		public string m_strPasswordHistory;
		public string m_strConfirmPasswordHistory;
	}
}
