namespace Galtarix.VRS.Administration.Console.Preferences
{
    /// <summary>
    /// The languages in the order of the language list (Auto first). Eng and ENU both name
    /// English; the other members follow the Tools enum of the same order.
    /// </summary>
    public enum VrsLanguage
    {
        Auto = 0,
        Chn,
        Cht,
        Csy,
        ENU,
        Eng = ENU,
        Fra,
        Deu,
        Ita,
        Jpn,
        Kor,
        PTB,
        Rus,
        ESN
    }

    /// <summary>
    /// The Windows LCID of each language, under the same names as VrsLanguage.
    /// </summary>
    public enum VrsLanguageCultureIdentifier
    {
        Auto = 0x0000,
        Chn = 0x0804,
        Cht = 0x0404,
        Csy = 0x0405,
        ENU = 0x0409,
        Eng = ENU,
        Fra = 0x040C,
        Deu = 0x0407,
        Ita = 0x0410,
        Jpn = 0x0411,
        Kor = 0x0412,
        PTB = 0x0416,
        Rus = 0x0419,
        ESN = 0x0C0A
    }
}
