/*
 * Snapshot of the details behind a RECERR code, read from the OmniPage C API when the object is
 * constructed. The return code info and error symbol are always queried. The extended code, error
 * text and user-facing text are queried only when the return code isn't RET_OK.
 */
using Galtarix.OmniPageCSDK.ArgTypes;
using Galtarix.OmniPageCSDK.CAPI;

namespace Galtarix.VrsOmniPageOcr
{
    internal class OmniPageErrorInfo
    {
        private int m_nErrExt;
        private RETCODEINFO m_eRetCodeInfo = RETCODEINFO.RET_UNKNOWN;
        private string m_strErrSym = string.Empty;
        private string m_strErrStr = string.Empty;
        private string m_strErrStrUI = string.Empty;

        public OmniPageErrorInfo(RECERR err)
        {
            string strErrSym = string.Empty;
            int nErrExt = 0;
            string strErrStr = string.Empty;
            string strErrStrUI = string.Empty;

            this.RetCodeInfo = RecAPI.kRecGetErrorInfo(err, out strErrSym);

            // These two calls are skipped for RET_OK, which leaves nErrExt at 0 and both strings
            // empty. The UI text call receives the extended code and error text that were just
            // read.
            if (this.RetCodeInfo != RETCODEINFO.RET_OK)
            {
                RecAPI.kRecGetLastError(out nErrExt, out strErrStr);
                RecAPI.kRecGetErrorUIText(err, nErrExt, strErrStr, out strErrStrUI);
            }

            this.ErrSym = strErrSym;
            this.ErrExt = nErrExt;
            this.ErrStr = strErrStr;
            this.m_strErrStrUI = strErrStrUI;
        }

        public RETCODEINFO RetCodeInfo
        {
            get { return this.m_eRetCodeInfo; }
            set { this.m_eRetCodeInfo = value; }
        }

        public string ErrSym
        {
            get { return this.m_strErrSym; }
            set { this.m_strErrSym = value; }
        }

        public int ErrExt
        {
            get { return this.m_nErrExt; }
            set { this.m_nErrExt = value; }
        }

        public string ErrStr
        {
            get { return this.m_strErrStr; }
            set { this.m_strErrStr = value; }
        }

        public string ErrStrUI
        {
            get { return this.m_strErrStrUI; }
            set { this.m_strErrStrUI = value; }
        }
    }
}
