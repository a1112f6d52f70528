// Stand-in for the OCR engine SDK's argument types (Galtarix.OmniPageCSDK.ArgTypes), which can't
// be had here. Only the members the engine plug-in names; the rest of each enum is reached by casts.
namespace Galtarix.OmniPageCSDK.ArgTypes
{
    /// <summary>Result of every engine call; REC_OK is success.</summary>
    public enum RECERR
    {
        REC_OK = 0,
        REC_LICENSE_ERR = 1,
        REC_INVALID_HANDLE_ERR = 2,
        REC_PARAMETER_ERR = 3,
        REC_FILE_ERR = 4,
        REC_NO_MORE_ITEMS = 5,
        REC_OCR_ERR = 6,
        REC_WRITE_ERR = 7
    }

    /// <summary>Kind of a RECERR; RET_OK is 0.</summary>
    public enum RETCODEINFO { RET_OK = 0, RET_WARNING, RET_ERROR, RET_UNKNOWN }

    /// <summary>Whether a language is enabled for recognition.</summary>
    public enum LANG_ENA { LR_NO = 0, LR_YES = 1 }

    /// <summary>
    /// Language IDs, 0 to 123, English first. The engine also enables 124 to 126 (Arabic, Hebrew,
    /// Vietnamese) by number.
    /// </summary>
    public enum LANG_ID
    {
        LANG_ENG = 0, LANG_GER, LANG_FRE, LANG_DUT, LANG_NOR, LANG_SWE, LANG_FIN, LANG_DAN,
        LANG_ICE, LANG_POR, LANG_SPA, LANG_CAT, LANG_GAL, LANG_ITA, LANG_MAL, LANG_GRE,
        LANG_POL, LANG_CZH, LANG_SLK, LANG_HUN, LANG_SLN, LANG_CRO, LANG_ROM, LANG_ALB,
        LANG_TUR, LANG_EST, LANG_LAT, LANG_LIT, LANG_ESP, LANG_SRL, LANG_SRB, LANG_MAC,
        LANG_MOL, LANG_BUL, LANG_BEL, LANG_UKR, LANG_RUS, LANG_CHE, LANG_KAB, LANG_AFR,
        LANG_AYM, LANG_BAS, LANG_BEM, LANG_BLA, LANG_BRE, LANG_BRA, LANG_BUG, LANG_CHA,
        LANG_CHU, LANG_COR, LANG_CRW, LANG_ESK, LANG_FAR, LANG_FIJ, LANG_FRI, LANG_FRU,
        LANG_GLI, LANG_GLS, LANG_GAN, LANG_GUA, LANG_HAN, LANG_HAW, LANG_IDO, LANG_IND,
        LANG_INT, LANG_KAS, LANG_KAW, LANG_KIK, LANG_KON, LANG_KPE, LANG_KUR, LANG_LTN,
        LANG_LUB, LANG_LUX, LANG_MLG, LANG_MLY, LANG_MLN, LANG_MAO, LANG_MAY, LANG_MIA,
        LANG_MIN, LANG_MOH, LANG_NAH, LANG_NYA, LANG_OCC, LANG_OJI, LANG_PAP, LANG_PID,
        LANG_PRO, LANG_QUE, LANG_RHA, LANG_ROY, LANG_RUA, LANG_RUN, LANG_SAM, LANG_SAR,
        LANG_SHO, LANG_SIO, LANG_SMI, LANG_SML, LANG_SMN, LANG_SMS, LANG_SOM, LANG_SOT,
        LANG_SUN, LANG_SWA, LANG_SWZ, LANG_TAG, LANG_TAH, LANG_TIN, LANG_TON, LANG_TUN,
        LANG_VIS, LANG_WEL, LANG_WEN, LANG_WOL, LANG_XHO, LANG_ZAP, LANG_ZUL, LANG_JPN,
        LANG_CHS, LANG_CHT, LANG_KRN, LANG_THA
    }

    /// <summary>How characters are filled in; FM_NO_OCR recognizes nothing.</summary>
    public enum FILLINGMETHOD { FM_NO_OCR = 0, FM_OMNIFONT = 2 }

    public enum OUTPUTLEVEL { OL_SPREADSHEET = 5 }
    public enum IMG_DECOMP { DCM_FAST = 1 }
    public enum PAGEDESCRIPTION { LZ_GRAPHICS_ONE = 1 }
    public enum CHR_FILTER { FILTER_ALL = 0 }
    public enum RECOGNITIONMODULE { RM_OMNIFONT_PLUS3W = 1 }
    public enum RMTRADEOFF { TO_ACCURATE = 0 }

    /// <summary>RETAINCOLOR 0 turns loaded pages to grayscale; any other value keeps their colours.</summary>
    public enum RETAINCOLOR { }
    public enum R2_PAGEBREAKS { }
    public enum R2_PICTURES_DPI { }
    public enum COMPRESSION_TRADEOFF { }
    public enum IMG_DESKEW { }
    public enum IMG_ROTATE { }
    public enum IMG_RESENH { }
    public enum TColorQValues { }
    public enum TPDFSecurityValues { }
    public enum DOCOPENMODE { }
    public enum FILEOPENMODE { }
    public enum IMF_FORMAT { }
    public enum IMAGEINDEX { }

    public static class RecAPIConstants
    {
        /// <summary>Page number for kRecLoadImg: the page after the one loaded last.</summary>
        public const int IMGF_NEXTPAGE = -1;
    }
}
