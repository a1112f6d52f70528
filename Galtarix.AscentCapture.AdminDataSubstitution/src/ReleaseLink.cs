using System;
using System.Collections.Generic;
using System.Linq;

namespace Galtarix.AscentCapture.AdminDataSubstitution
{
    public class ReleaseLink
    {
        /// <summary>
        /// This enum defines the release script for a given link
        /// The release linke is defined as follows
        /// LSB -  TYPE_DORVOLIN_REL_INDEXFIELD
        /// LSB +  1  TYPE_DORVOLIN_REL_TEXTCONSTANT
        /// LSB +  2  TYPE_DORVOLIN_REL_VARIABLE
        /// LSB +  3  TYPE_DORVOLIN_REL_BATCHFIELD
        /// </summary>
        public enum SourceTypeEnum
        {
            DORVOLIN_REL_INDEXFIELD,
            DORVOLIN_REL_TEXTCONSTANT,
            DORVOLIN_REL_VARIABLE,
            DORVOLIN_REL_BATCHFIELD,
            DORVOLIN_REL_UNDEFINED_LINK
        };
        /// <summary>
        /// The display format is used to format the source value as defined by the 
        /// source type
        /// </summary>
        public const string c_strDisplayFormatDocumentField = "{{@{0}}}";
        public const string c_strDisplayFormatBatchField = "{{${0}}}";
        public const string c_strDisplayFormatKCValue = "{{{0}}}";

        /// <summary>
        /// These strings are used to test the source type based on
        /// the start of the displayed text
        /// </summary>

        public const string c_strReleaseLinkDocumentFieldStart = "{@";
        public const string c_strReleaseLinkBatchFieldStart = "{$";
        /// <summary>
        /// This prefix also matches the document field and batch field prefixes, so it must be
        /// tested after them.
        /// </summary>
        public const string c_strReleaseLinkKCValueStart = "{";

        /// <summary>
        /// These are used with the deistination source to indicate that a storage folder 
        /// is the destination
        /// </summary>
        public const string c_strIMG_STORAGE_FOLDER = "IMG Storage Folder";
        public const string c_strOCR_STORAGE_FOLDER = "OCR Storage Folder";
        public const string c_strPDF_STORAGE_FOLDER = "PDF Storage Folder";
        public const string c_strDEFAULT_STORAGE_FOLDER = "Default Storage Folder";
        public const string c_strINDEX_STORAGE_FOLDER = "Index Custom Storage Folder";
        public const string c_strDEFAULT_FILE_NAME = "Default File Name";
        public const string c_strReleaseLinkFieldEnd = "}";


        private string m_strSourceName;
        private string m_strValue;
        private SourceTypeEnum m_oSourceType = SourceTypeEnum.DORVOLIN_REL_UNDEFINED_LINK;
        private int m_nIndex = 0;
        private string m_strDestination;
        public enum StorageFolderType { IMAGE, PDF, OCR, DEFAULT, INDEX, DEFAULT_FILE_NAME, UNKOWN };
        private StorageFolderType m_eType = StorageFolderType.UNKOWN;

        /// <summary>
        /// Constructor used to build release script items
        /// </summary>
        /// <param name="strSourceValue"></param>
        /// <param name="nSourceType"></param>
        /// <param name="strDestination"></param>
        public ReleaseLink(string strSourceValue, int nSourceType, string strDestination)
        {            
            // The cast is not range-checked. Values 0 to 3 follow the order in the enum summary,
            // and any other number falls to the default branch of GetDisplayedText.
            m_oSourceType = (SourceTypeEnum)nSourceType;
            m_strSourceName = strSourceValue;
            m_strDestination = strDestination;
            if ((!string.IsNullOrEmpty(strDestination)) && strDestination.StartsWith(ReleaseLink.c_strOCR_STORAGE_FOLDER))
            {
                m_eType = StorageFolderType.OCR;
                // This expects one separator character after the prefix and reads only the single
                // character after it, so "OCR Storage Folder 2" gives index 2. Only indexes 0 to 9
                // can be read, and if the character is not a digit, TryParse leaves the index at
                // 0.
                if (strDestination.Length > ReleaseLink.c_strOCR_STORAGE_FOLDER.Length + 1) int.TryParse(strDestination.Substring(ReleaseLink.c_strOCR_STORAGE_FOLDER.Length + 1, 1), out m_nIndex);
            }
            else if ((!string.IsNullOrEmpty(strDestination)) && strDestination.StartsWith(ReleaseLink.c_strPDF_STORAGE_FOLDER))
            {
                m_eType = StorageFolderType.PDF;
                if (strDestination.Length > ReleaseLink.c_strPDF_STORAGE_FOLDER.Length + 1) int.TryParse(strDestination.Substring(ReleaseLink.c_strPDF_STORAGE_FOLDER.Length + 1, 1), out m_nIndex);
            }
            else if ((!string.IsNullOrEmpty(strDestination)) && strDestination.StartsWith(ReleaseLink.c_strIMG_STORAGE_FOLDER))
            {
                m_eType = StorageFolderType.IMAGE;
                if (strDestination.Length > ReleaseLink.c_strIMG_STORAGE_FOLDER.Length + 1) int.TryParse(strDestination.Substring(ReleaseLink.c_strIMG_STORAGE_FOLDER.Length + 1, 1), out m_nIndex);
            }
            else if ((!string.IsNullOrEmpty(strDestination)) && strDestination.StartsWith(ReleaseLink.c_strDEFAULT_STORAGE_FOLDER))
            {
                m_eType = StorageFolderType.DEFAULT;
                if (strDestination.Length > ReleaseLink.c_strDEFAULT_STORAGE_FOLDER.Length + 1) int.TryParse(strDestination.Substring(ReleaseLink.c_strDEFAULT_STORAGE_FOLDER.Length + 1, 1), out m_nIndex);
            }
            else if ((!string.IsNullOrEmpty(strDestination)) && strDestination.StartsWith(ReleaseLink.c_strINDEX_STORAGE_FOLDER))
            {
                m_eType = StorageFolderType.INDEX;
                if (strDestination.Length > ReleaseLink.c_strINDEX_STORAGE_FOLDER.Length + 1) int.TryParse(strDestination.Substring(ReleaseLink.c_strINDEX_STORAGE_FOLDER.Length + 1, 1), out m_nIndex);
            }
            else if ((!string.IsNullOrEmpty(strDestination)) && strDestination.StartsWith(ReleaseLink.c_strDEFAULT_FILE_NAME))
            {
                m_eType = StorageFolderType.DEFAULT_FILE_NAME;
                if (strDestination.Length > ReleaseLink.c_strDEFAULT_FILE_NAME.Length + 1) int.TryParse(strDestination.Substring(ReleaseLink.c_strDEFAULT_FILE_NAME.Length + 1, 1), out m_nIndex);
            }
            else
            {
                // An unmatched, null or empty destination keeps the index at its default of 0.
                m_eType = StorageFolderType.UNKOWN;
            }
        }
        /// <summary>
        /// Constructor used to build a release value from the displayed text
        /// </summary>
        /// <param name="strDisplayText"></param>
        public ReleaseLink(string strDisplayText)
        {
            // Determine how the link has been defined
            this.BuildReleaseValueFromDisplayedText(strDisplayText);
        }
        /// <summary>
        /// Returns the source type of the object
        /// </summary>
        public SourceTypeEnum SourceType
        {
            get { return (this.m_oSourceType); }
            set { m_oSourceType = value; }
        }
        /// <summary>
        ///  Returns the value source source items
        /// </summary>
        public string SourceName
        {
            get { return (this.m_strSourceName); }
            set { m_strSourceName = value; }
        }
        /// <summary>
        ///  Returns the destination used by storage folder re[lease script items
        /// </summary>
        public string Destination
        {
            get { return (this.m_strDestination); }
            set { m_strDestination = value; }
        }
        /// <summary>
        ///  Returns the current value
        /// </summary>
        public string Value
        {
            get { return (this.m_strValue); }
            set { m_strValue = value; }
        }
        public StorageFolderType StorageFolder
        {
            get { return this.m_eType; }
        }
        public int Index
        {
            get { return this.m_nIndex; }
        }
        /// <summary>
        /// This function returns the Web Ascent Capture formatted display text
        /// for the release link
        /// </summary>
        /// <returns></returns>
        public string GetDisplayedText()
        {
            // Text constants and undefined links are returned as the bare source name, with no
            // braces.
            string strDisplayedText = string.Empty;
            switch (m_oSourceType)
            {
                case SourceTypeEnum.DORVOLIN_REL_BATCHFIELD:

                    strDisplayedText = String.Format(c_strDisplayFormatBatchField, this.m_strSourceName);
                    break;

                case SourceTypeEnum.DORVOLIN_REL_INDEXFIELD:

                    strDisplayedText = String.Format(c_strDisplayFormatDocumentField, this.m_strSourceName);
                    break;

                case SourceTypeEnum.DORVOLIN_REL_VARIABLE:

                    strDisplayedText = String.Format(c_strDisplayFormatKCValue, this.m_strSourceName);
                    break;

                default:

                    // Casts of numbers outside the enum also land here.
                    strDisplayedText = this.m_strSourceName;
                    break;
            }
            return strDisplayedText;
        }
        /// <summary>
        /// This function is used to build the release link information from the displayed text/
        /// 
        /// Document Fields must start with  {@
        /// Batch Fields must start with     {$
        /// KCValue Fileds start with        {xxxxx}
        /// Everything else is considered a link type
        /// </summary>
        /// <param name="strDisplayedText"></param>
        private void BuildReleaseValueFromDisplayedText(string strDisplayedText)
        {

            // Determine the source type based on the opening items and ending items
            if ((strDisplayedText.StartsWith(c_strReleaseLinkDocumentFieldStart)) &&
                (strDisplayedText.EndsWith(c_strReleaseLinkFieldEnd)) == true)
            {
                m_oSourceType = SourceTypeEnum.DORVOLIN_REL_INDEXFIELD;
                // This drops the two-character prefix and the closing brace, so "{@Amount}"
                // (length 9) gives Substring(2, 6) = "Amount". Text of exactly "{@}" gives an
                // empty name.
                m_strSourceName = strDisplayedText.Substring(2, strDisplayedText.Length - 3);
            }
            else if ((strDisplayedText.StartsWith(c_strReleaseLinkBatchFieldStart)) &&
                (strDisplayedText.EndsWith(c_strReleaseLinkFieldEnd)) == true)
            {
                m_oSourceType = SourceTypeEnum.DORVOLIN_REL_BATCHFIELD;
                m_strSourceName = strDisplayedText.Substring(2, strDisplayedText.Length - 3);
            }
            else if ((strDisplayedText.StartsWith(c_strReleaseLinkKCValueStart)) &&
                (strDisplayedText.EndsWith(c_strReleaseLinkFieldEnd)) == true)
            {
                m_oSourceType = SourceTypeEnum.DORVOLIN_REL_VARIABLE;
                // This strips one brace from each end, so "{BatchName}" gives "BatchName". The
                // two-character text "{}" gives an empty name.
                m_strSourceName = strDisplayedText.Substring(1, strDisplayedText.Length - 2);
            }
            else
            {
                // Anything without both an opening brace prefix and a closing brace, including an
                // empty string, becomes a text constant kept exactly as typed.
                m_oSourceType = SourceTypeEnum.DORVOLIN_REL_TEXTCONSTANT;
                m_strSourceName = strDisplayedText;
            }
        }
    

    }

    /// <summary>
    /// This is a value type, so copies share the same description list reference. A default
    /// instance has a null list, which must be created before items are added.
    /// </summary>
    public struct SubstitutionItem
    {
        public string m_strCurrentItem;
        public string m_strNewItem;
        /// <summary>
        /// This lists each place where the current item is used and will be replaced by the new
        /// item.
        /// </summary>
        public System.Collections.Generic.List<SubstitutionDescription> m_oDescriptionColl;
    }
    public struct SubstitutionDescription
    {
        public string m_strConnectorType;
        public string m_strConnectorName;
        public string m_strProperty;
        public string m_strBatchClass;
        public string m_strDocClass;
        public string m_strType;
    }
}
