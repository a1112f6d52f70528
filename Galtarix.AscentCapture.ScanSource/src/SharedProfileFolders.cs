/*
 * Keeps an XML-serializable record of shared profile folders: a list of live folder entries, each
 * with a modification and a transfer timestamp, a list of removed entries, and an integer flag
 * written as a root attribute. Every lookup scans the live list in order and matches names by
 * ordinal case-insensitive comparison, so the first match wins. SetDateTime creates an entry when
 * none matches, but SetTransferDateTime only updates an existing one, so a folder needs a
 * modification time stored before its transfer time can be kept. Names with no entry read back as
 * the FILETIME epoch in UTC.
 */
namespace Galtarix.AscentCapture.ScanSource
{
   using System;
   using System.Collections;
   using System.Xml;
   using System.Xml.Serialization;

   [Serializable()]
   [XmlRoot(ElementName="GaltarixCaptureSharedProfiles")]
   public class SharedProfileFolders
   {
      /// <summary>
      /// Expected to hold only SharedFolderElement items, since Remove casts each item to that
      /// type.
      /// </summary>
      private ArrayList m_oFolderElementList;
      private ArrayList m_oDeletedFolderList;
      private int m_nDisableSharingProfiles;

      /// <summary>
      /// Each item is written as its own repeated SharedProfileFolder element directly under the
      /// root, with no wrapping container element.
      /// </summary>
      [XmlElement(typeof(SharedFolderElement), ElementName="SharedProfileFolder")]
      public ArrayList FolderElements
      {
         get
         {
            return m_oFolderElementList;
         }
         set
         {
            m_oFolderElementList = value;
         }
      }
      
      [XmlElement(typeof(SharedFolderElement), ElementName="DeletedProfileFolder")]
      public ArrayList DeletedFolders
      {
         get
         {
            return m_oDeletedFolderList;
         }
         set
         {
            m_oDeletedFolderList = value;
         }
      }

      [XmlAttribute(AttributeName="DisableSharingProfiles")]
      public int DisableSharingProfiles
      {
         get
         {
            return m_nDisableSharingProfiles;
         }
         set
         {
            m_nDisableSharingProfiles = value;
         }
      }

      /// <summary>
      /// Names differing only in case update the same entry, which keeps the spelling it was first
      /// stored with.
      /// </summary>
      public void SetDateTime(string strFolderName, DateTime dt)
      {
         foreach(SharedFolderElement oElem in this.FolderElements)
         {
            if (String.Compare(oElem.Name, strFolderName, StringComparison.OrdinalIgnoreCase) == 0)
            {
               // Found it!
               oElem.FolderModDateTime = dt;
               return;
            }
         }

         SharedFolderElement newSFE = new SharedFolderElement();
         newSFE.Name = strFolderName;
         newSFE.FolderModDateTime = dt;
         this.FolderElements.Add(newSFE);
      }

      public DateTime GetDateTime(string strFolderName)
      {
         foreach (SharedFolderElement oElem in this.FolderElements)
         {
            if (String.Compare(oElem.Name, strFolderName, StringComparison.OrdinalIgnoreCase) == 0)
            {
               // Found it!
               return(oElem.FolderModDateTime);
            }
         }

         // The FILETIME epoch is the earliest file time, so any real timestamp compares later than
         // this default.
         return(DateTime.FromFileTimeUtc(0));
      }

      public bool Exists(string strFolderName)
      {
         // Null or empty names return false without scanning the list.
         if (false == String.IsNullOrEmpty(strFolderName))
         {
            foreach (SharedFolderElement oElem in this.FolderElements)
            {
               if (String.Compare(oElem.Name, strFolderName, StringComparison.OrdinalIgnoreCase) == 0)
               {
                  // Found it!
                  return(true);
               }
            }
         }
         return(false);
      }

      /// <summary>
      /// Only the first matching entry is removed, and an absent name leaves both lists unchanged.
      /// With bRetainHistory, the copy added to DeletedFolders keeps the entry's stored name and
      /// modification time but not its transfer time.
      /// </summary>
      public void Remove(string strFolderName, bool bRetainHistory)
      {
         int nPosition = -1;
         SharedFolderElement oTargetFolder = null;
         SharedFolderElement NewDeletedFolder = null;

         for (int i=0; i<this.FolderElements.Count; i++)
         {
            oTargetFolder = (SharedFolderElement) this.FolderElements[i];

            if (String.Compare(oTargetFolder.Name, strFolderName, StringComparison.OrdinalIgnoreCase) == 0)
            {
               // Found it!
               nPosition = i;
               break;
            }
         }

         // When nothing matched, nPosition stays -1 while oTargetFolder holds the last element
         // scanned, so the target is only read inside this check.
         if (nPosition >= 0)
         {
            if (bRetainHistory)
            {
               NewDeletedFolder = new SharedFolderElement();
               NewDeletedFolder.Name = oTargetFolder.Name;
               NewDeletedFolder.FolderModDateTime = oTargetFolder.FolderModDateTime;
               this.DeletedFolders.Add(NewDeletedFolder);
            }
            this.FolderElements.RemoveAt(nPosition);
         }
      }

      public void SetTransferDateTime(string strFolderName, DateTime dt)
      {
         // An unknown name is ignored here and no entry is created.
         foreach(SharedFolderElement oElem in this.FolderElements)
         {
            if (String.Compare(oElem.Name, strFolderName, StringComparison.OrdinalIgnoreCase) == 0)
            {
               // Found it!
               oElem.FolderTransferDateTime = dt;
               return;
            }
         }
      }

      public DateTime GetTransferDateTime(string strFolderName)
      {
         foreach (SharedFolderElement oElem in this.FolderElements)
         {
            if (String.Compare(oElem.Name, strFolderName, StringComparison.OrdinalIgnoreCase) == 0)
            {
               // Found it!
               return(oElem.FolderTransferDateTime);
            }
         }

         return(DateTime.FromFileTimeUtc(0));
      }

      /// <summary>
      /// Both lists start empty rather than null, so the lookup and add methods can run on a new
      /// object.
      /// </summary>
      public SharedProfileFolders()
      {
         this.m_oFolderElementList = new ArrayList();
         this.m_oDeletedFolderList = new ArrayList();
         this.m_nDisableSharingProfiles = 0;
      }
   }

   [Serializable()]
   public class SharedFolderElement
   {
      private string m_strName = "";
      /// <summary>
      /// Unset timestamps default to the same epoch the Get methods return for unknown folders, so
      /// the two cases compare equal.
      /// </summary>
      private DateTime m_dtFolderMod = DateTime.FromFileTimeUtc(0);
      private DateTime m_dtFolderXfer = DateTime.FromFileTimeUtc(0);

      public string Name
      {
         get
         {
            return m_strName;
         }
         set
         {
            m_strName = value;
         }
      }

      public DateTime FolderModDateTime
      {
         get
         {
            // A value of Local or Unspecified kind is treated as local time and shifted to UTC; a
            // value already of Utc kind is returned unchanged.
            return m_dtFolderMod.ToUniversalTime();
         }
         set
         {
            m_dtFolderMod = value;
         }
      }

      public DateTime FolderTransferDateTime
      {
         get
         {
            return m_dtFolderXfer.ToUniversalTime();
         }
         set
         {
            m_dtFolderXfer = value;
         }
      }
   }
}
