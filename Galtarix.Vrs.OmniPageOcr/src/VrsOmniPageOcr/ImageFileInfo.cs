/*
 * Plain data holder that pairs an image file name with its page count and any engine error text.
 * The constructor sets each value, and its property can change it afterwards.
 */
namespace Galtarix.VrsOmniPageOcr
{
    internal class ImageFileInfo
    {
        private int m_nPageCount;
        private string m_strFileName;
        private string m_strEngineError;

        public int PageCount
        {
            get { return this.m_nPageCount; }
            set { this.m_nPageCount = value; }
        }

        public string FileName
        {
            get { return this.m_strFileName; }
            set { this.m_strFileName = value; }
        }

        public string EngineError
        {
            get { return this.m_strEngineError; }
            set { this.m_strEngineError = value; }
        }

        /// <summary>
        /// No argument is checked, so null names or errors are stored as given.
        /// </summary>
        public ImageFileInfo(string strFileName, int nPageCount, string strEngineError)
        {
            this.FileName = strFileName;
            this.PageCount = nPageCount;
            this.EngineError = strEngineError;
        }
    }
}
