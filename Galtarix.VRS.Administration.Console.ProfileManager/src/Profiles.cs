using System;
using System.Collections.Generic;
using System.IO;
using Galtarix.VRS.UI.Common.Utilities;
namespace Galtarix.VRS.Administration.Console.ProfileManager
{
  /// <summary>  
  /// The Profiles class manages the list of profiles for manager. This includes  
  /// the load, add, replace and delete methods.  
  /// </summary>  
  public class Profiles
  {
    #region Constants

    /// <summary>  
    /// The "-" character.  
    /// </summary>  
    private const Char c_Dash = '-';

    /// <summary>  
    /// The "<S>" tag after the profile name indicates that the profile is shared.  
    /// </summary>  
    private const String c_Shared = " <S>";

    public const string c_DefaultSettings = "Default settings";
    public const int c_Delete = 0;
    public const int c_MoveUp = 1;
    public const int c_MoveDown = 2;
    public const int c_Add = 3;
    public const int c_Update = 4;

    #endregion

    #region Members

    /// <summary>  
    /// The active profile index  
    /// </summary>  
    private int m_ActiveProfileIndex;

    /// <summary>  
    /// The profile list  
    /// </summary>  
    private List<String> m_Profiles = new List<String>();

    /// <summary>  
    /// A map for shared profiles.  
    /// Each item of the map is whether the profile is shared or not.  
    /// "True" indicates a shared profile while "False" means the profile is not within  
    /// the share folder.  
    /// </summary>  
    private List<bool> m_SharedProfile = new List<bool>();

    /// <summary>  
    /// The profile manager control  
    /// </summary>  
    private UserControlProfileManager m_ProfileManager;

    #endregion  // Members

    #region Constructors

    /// <summary>  
    /// Initializes a new instance of the <see cref="Profiles" /> class.  
    /// </summary>  
    /// <param name="profileManager">The profile manager.</param>  
    public Profiles(UserControlProfileManager profileManager)
    {
      m_ProfileManager = profileManager;
    }

    #endregion  // Constructors

    #region ListCount

    /// <summary>  
    /// Gets the list count.  
    /// </summary>  
    public int ListCount
    {
      // This counts the names read by the last InitializeProfiles, not the settings themselves.
      get { return m_Profiles.Count; }
    }

    #endregion

    #region ActiveProfileIndex

    /// <summary>  
    /// Gets or sets the index of the active profile.  
    /// </summary>  
    public int ActiveProfileIndex
    {
      get
      {
        return m_ActiveProfileIndex;
      }
      set
      {
        // Did we get a valid index?  
        if (value >= 0 && value < ListCount)
        {
          // GetProfile may add the shared tag, and LoadProfile strips it again. The index is only
          // set when the name is found in the cached list.
          LoadProfile(GetProfile(value));
        }
        else if (value == -1)
        {
          // Special case.  
          m_ActiveProfileIndex = -1;
        }
        else
        {
          // Return now with an argument exception.  
          throw new ArgumentNullException();
        }
      }
    }

    #endregion

    #region ActiveProfile

    /// <summary>  
    /// Gets or sets the name of the active profile.  
    /// </summary>  
    public string ActiveProfile
    {
      get
      {
        // This is empty when no profile is active, including after -1 was set.
        if (m_ActiveProfileIndex < 0 || m_ActiveProfileIndex >= ListCount)
        {
          return String.Empty;
        }
        else
        {
          // Else return what we think should be taking place.  
          return m_Profiles[m_ActiveProfileIndex];
        }
      }
      set
      {
        bool blnFound = false;
        // Look through the list of profiles to verify it's valid.  
        foreach (String str in m_Profiles)
        {
          // The match ignores case, but the stored spelling is passed on because LoadProfile looks
          // it up case-sensitively.
          if (String.Equals(str, value, StringComparison.CurrentCultureIgnoreCase))
          {
            LoadProfile(str);
            blnFound = true;
            break;
          }
        }
        if (!blnFound)
        {
          // This is thrown whenever no stored name matches, including for null.
          throw new ArgumentNullException();
        }
      }
    }
    #endregion  // ActiveProfile  

    #region Initialize

    /// <summary>  
    /// Initializes this instance.  
    /// </summary>  
    public void Initialize()
    {
      // Did we get the Galtarix settings?  
      if (m_ProfileManager.CondorSettings != null)
      {
        // Remove the global profile name.  
        Object objProfile = null;
        m_ProfileManager.CondorSettings.SetSetting(Galtarix.CondorCentral.eCondor_SettingID.SETTING_VRSMainSettings_Profile_Global_Settings_Profile_Name, ref objProfile, c_Update, 0);

        // Load the profiles.  
        InitializeProfiles();
      }
    }
    #endregion

    #region Refresh

    /// <summary>  
    /// Refreshes this instance.  
    /// </summary>  
    public void Refresh()
    {
      // Reload the profiles.  
      InitializeProfiles();

      // Call the settings update method in main form to sync the user control.  
      if (m_ProfileManager.SettingsUpdateMethod != null)
      {
        // This runs after the reload so the main form syncs against the new list.
        m_ProfileManager.SettingsUpdateMethod();
      }
    }

    #endregion

    #region GetProfile

    /// <summary>  
    /// Gets the profile from the given index.  
    /// </summary>  
    /// <param name="index">The index of the profile.</param>  
    /// <returns>The profile.</returns>  
    public string GetProfile(int index)
    {
      // Out-of-range indexes return null rather than throw. A shared "Sales" comes back as "Sales
      // <S>".
      if ((index >= 0) && (index < ListCount))
      {
        // Get the profile.  
        String strProf = m_Profiles[index];

        // Is this profile shared?  
        if (m_SharedProfile[index])
        {
          // Add the shared tag.
          strProf = strProf + c_Shared;
        }

        return strProf;
      }
      return null;
    }

    /// <summary>  
    /// Removes the shared tag.  
    /// </summary>  
    /// <param name="profile">The profile name.</param>  
    /// <returns>The profile without shared tag.</returns>  
    public string RemoveSharedTag(string profile)
    {
      // This removes the first " <S>" wherever it occurs, not only at the end, so "Sales <S>"
      // becomes "Sales". A null name throws.
      int idx = profile.IndexOf(c_Shared);
      if (idx >= 0)
      {
        return profile.Remove(idx, c_Shared.Length);
      }
      else
      {
        return profile;
      }
    }

    #endregion

    #region Private/Protected Methods

    /// <summary>  
    /// Determines whether the specified profile is existing profile.  
    /// </summary>  
    /// <param name="profile">The profile.</param>  
    /// <returns>  
    ///   <c>true</c> if the specified profile is existing profile; otherwise, <c>false</c>.  
    /// </returns>  
    public bool IsExistingProfile(string profile)
    {
      // The settings are read directly rather than the cached list, so entries not yet refreshed
      // are seen. Column 1 is compared, which InitializeProfiles reads as the profile path, and
      // the scan stops at the first null or empty entry.
      Int32 idx = 0;
      Int32 param = 1;
      profile = RemoveSharedTag(profile);
      String strProf;

      // Loop through the profiles in the list.  
      while (!String.IsNullOrEmpty(strProf = (String)(m_ProfileManager.CondorSettings.GetSetting(
        Galtarix.CondorCentral.eCondor_SettingID.SETTING_VRSMainSettings_Profile_List, idx++, param))))
      {
        // Did we find the profile?  
        if (String.Equals(strProf, profile, StringComparison.CurrentCultureIgnoreCase))
        {
          return true;
        }
      }

      // We didn't find the profile.  
      return false;
    }

    /// <summary>  
    /// Returns the profile name without its profile tag.  
    /// </summary>  
    /// <param name="profile">Profile name using tag.</param>  
    /// <returns>The profile name without profile tag. Empty when there is no profile found.</returns>  
    public string GetProfileToPublish(string profile)
    {
      // Column 0 is matched exactly and case-sensitively against the untagged name, and column 1
      // of that row is returned.
      Int32 i = 0;     // Loop counter.  
      Int32 j = 0;     // Profile name column.  
      Int32 k = 1;     // Profile to publish column.  
      String strName;

      // Loop through the list of profiles.  
      while (!String.IsNullOrEmpty(strName =
        (String)(m_ProfileManager.CondorSettings.GetSetting(
          Galtarix.CondorCentral.eCondor_SettingID.SETTING_VRSMainSettings_Profile_List, i, j))))
      {

        // See if this is the profile.  
        if (strName.Equals(RemoveSharedTag(profile)))
        {
          // We found it. Get the profile name to publish.  
          return (String)(m_ProfileManager.CondorSettings.GetSetting(
            Galtarix.CondorCentral.eCondor_SettingID.SETTING_VRSMainSettings_Profile_List, i, k));
        }

        // Move to the next one.  
        i++;
      }
      // No match gives empty; a matching row with an empty column 1 also comes back empty or null.
      return String.Empty;
    }

    /// <summary>  
    /// Determines whether the specified profile is default profile.  
    /// </summary>  
    /// <param name="profile">The profile.</param>  
    /// <returns>  
    ///   <c>true</c> if the specified profile is default profile; otherwise, <c>false</c>.  
    /// </returns>  
    public bool IsDefaultProfile(string profile)
    {
      // The shared tag is removed before the dash test so a tagged default still matches.
      profile = RemoveSharedTag(profile);

      // Is it the default settings?  
      int idx = profile.IndexOf(c_Dash);
      if (idx < 0)
      {
        return String.Equals(profile, c_DefaultSettings, StringComparison.InvariantCultureIgnoreCase);
      }
      else
      {
        // This skips the first dash and one character after it: "F1 - Default settings" has its
        // dash at 3, leaving "Default settings".
        return idx + 2 <= profile.Length && String.Equals(profile.Substring(idx + 2), c_DefaultSettings, StringComparison.InvariantCultureIgnoreCase);
      }
    }

    /// <summary>  
    /// Adds the profile.  
    /// </summary>  
    /// <param name="profile">The profile.</param>  
    /// <returns>Whether the profile has been added.</returns>  
    public bool AddProfile(string profile)
    {
      // If this is an existing profile, return false.  
      if (IsExistingProfile(profile))
      {
        // Existence is checked against the settings, so a duplicate is refused even before the
        // cached list is refreshed.
        return false;
      }

      // Adding a new profile.  
      Object objProfile = profile;
      // The name is added, selected and serialized before Refresh, so the reloaded list already
      // contains it.
      m_ProfileManager.CondorSettings.SetSetting(Galtarix.CondorCentral.eCondor_SettingID.SETTING_VRSMainSettings_Profile_Global_Settings_Profile_Name, ref objProfile, c_Add, 0);

      // Select it as the current profile.  
      m_ProfileManager.CondorSettings.SetSetting(Galtarix.CondorCentral.eCondor_SettingID.SETTING_VRSMainSettings_Profile_Name,
                                        ref objProfile,
                                        (Int16)0,
                                        (Int16)0);

      // Now serialize it.  
      m_ProfileManager.CondorSettings.Serialize((short)0);

      // Refresh the settings and all user controls.  
      Refresh();

      return true;
    }

    /// <summary>  
    /// Replaces the profile.  
    /// </summary>  
    /// <param name="profile">The profile.</param>  
    /// <returns>Whether the profile has been replaced.</returns>  
    public bool ReplaceProfile(string profile)
    {
      // If the selcted profile is not an existing profile, return false.  
      if (!IsExistingProfile(profile))
      {
        // Unknown names are refused so a replace never creates a new profile.
        return false;
      }

      // Select it as the current profile.  
      Object objProfile = profile;
      // Unlike AddProfile, no new list entry is written; only the selection changes before
      // serializing.
      m_ProfileManager.CondorSettings.SetSetting(Galtarix.CondorCentral.eCondor_SettingID.SETTING_VRSMainSettings_Profile_Name,
                                        ref objProfile,
                                        (Int16)0,
                                        (Int16)0);

      // Now serialize it.  
      m_ProfileManager.CondorSettings.Serialize((short)0);

      // Refresh the settings and all user controls.  
      Refresh();

      return true;
    }

    /// <summary>  
    /// Loads the profile.  
    /// The processing sequence is:  
    /// Lookup the profile in the list.  
    /// If found, mark this instance as the active profile.  
    /// Select and serialize it, then call the settings update method.  
    /// </summary>  
    /// <param name="profileToLoad">The profile to load.</param> 
    public void LoadProfile(string profileToLoad)
    {
      // Mark no profile as active.  
      m_ActiveProfileIndex = -1;

      // Remove the shared tag.  
      profileToLoad = RemoveSharedTag(profileToLoad);

      // This is an exact, case-sensitive lookup in the cached list; an unknown name leaves the
      // index at -1 and loads nothing.
      if (m_Profiles.Contains(profileToLoad))
      {
        m_ActiveProfileIndex = m_Profiles.IndexOf(profileToLoad);

        // Load the profile.  
        CommonLoadProfile(profileToLoad);
      }
    }

    /// <summary>  
    /// Runs a profile based on the function key.  
    /// The function key is one of F1 - F12.  
    /// </summary>  
    /// <param name="functionKey">The function key (F1 - F12).</param>  
    public void LoadProfileByKey(string functionKey)
    {
      // The trailing " -" keeps "F1" from matching "F10 - Sales".
      String search = functionKey + " -";

      // Mark no profile as active.  
      m_ActiveProfileIndex = -1;

      // Search for the profile with the matching hotkey.  
      foreach (String prof in m_Profiles)
      {
        if (prof.StartsWith(search))
        {
          // IndexOf returns the first equal entry, which is this one unless a name repeats.
          m_ActiveProfileIndex = m_Profiles.IndexOf(prof);

          // Load the profile.  
          CommonLoadProfile(prof);
          break;
        }
      }
    }

    /// <summary>Tries to set profile to default.</summary>
    /// <returns>true if it succeeds, false if it fails.</returns>
    public bool TryToSetProfileToDefault()
    {
      // The first default-like entry wins, with or without a hotkey prefix; false leaves the
      // active profile unchanged.
      foreach (String prof in m_Profiles)
      {
        if (IsDefaultProfile(prof))
        {
          ActiveProfile = prof;
          return true;
        }
      }
      return false;
    }

    /// <summary>  
    /// Common routines that are shared by LoadProfile and LoadProfileByKey.  
    /// </summary>  
    /// <param name="profile">The profile.</param>  
    private void CommonLoadProfile(string profile)
    {
      // Select it as the current profile.  
      Object objProfile = profile;
      // The list is not reloaded here; only the selection is written and the main form notified.
      m_ProfileManager.CondorSettings.SetSetting(Galtarix.CondorCentral.eCondor_SettingID.SETTING_VRSMainSettings_Profile_Name,
                                        ref objProfile,
                                        (Int16)0,
                                        (Int16)0);

      // Now serialize it.  
      m_ProfileManager.CondorSettings.Serialize((short)1);

      // Call the settings update method in main form to sync the user control.  
      if (m_ProfileManager.SettingsUpdateMethod != null)
      {
        m_ProfileManager.SettingsUpdateMethod();
      }
    }

    /// <summary>  
    /// Initializes the profiles.  
    /// </summary>  
    private void InitializeProfiles()
    {
      // Did we get the Galtarix settings?  
      if (m_ProfileManager.CondorSettings != null)
      {
        // Both lists are cleared and filled together so an index means the same profile in each,
        // which GetProfile relies on.
        m_Profiles.Clear();

        // Clear the shared profile map.
        m_SharedProfile.Clear();

        // Get the name of the current profile.  
        String strCurrProfile = (String)(m_ProfileManager.CondorSettings.GetSetting(
          Galtarix.CondorCentral.eCondor_SettingID.SETTING_VRSMainSettings_Profile_Name, (Int16)0, 1));

        // Clear the index.  
        m_ActiveProfileIndex = -1;

        // Rows are read until the first null or empty name, so a gap ends the list.
        Int32 i = 0;    // Loop counter.  
        String strProfile = (String)(m_ProfileManager.CondorSettings.GetSetting(
          Galtarix.CondorCentral.eCondor_SettingID.SETTING_VRSMainSettings_Profile_List, i, 0));

        // Process every profile.  
        while (!String.IsNullOrEmpty(strProfile))
        {
          // Store the profile.  
          m_Profiles.Add(strProfile);

          // Get the folder path of the profile.  
          String strProfilePath = (String)(m_ProfileManager.CondorSettings.GetSetting(
              Galtarix.CondorCentral.eCondor_SettingID.SETTING_VRSMainSettings_Profile_List, i, 1));

          // Compose the path of a marker file *.shared.  
          String strSharedFile = Path.Combine(Commons.ProfilesFolder, (strProfilePath + ".shared"));

          // Check whether the marker file exists.  
          m_SharedProfile.Add(File.Exists(strSharedFile));

          // See if this is the current one.  
          if (String.Equals(strProfilePath, strCurrProfile, StringComparison.CurrentCultureIgnoreCase))
          {
            // If several paths match, the last one sets the index.
            m_ActiveProfileIndex = i;
          }

          // Move to the next one.  
          strProfile = (String)(m_ProfileManager.CondorSettings.GetSetting(
            Galtarix.CondorCentral.eCondor_SettingID.SETTING_VRSMainSettings_Profile_List, ++i, 0));
        }
      }
    }
    #endregion
  }
}
