namespace Galtarix.Vrs.OmniPageOcr
{
    /// <summary>
    /// One choice of a settings combo box: the text shown and the engine value it stands for.
    /// </summary>
    public class EngineSettingItem
    {
        public EngineSettingItem(SettingType eType)
        {
            Type = eType;
        }

        public SettingType Type { get; private set; }

        public string Name { get; set; }

        public int IntValue { get; set; }

        public override string ToString()
        {
            return Name;
        }
    }

    /// <summary>
    /// The page layouts of Word and PowerPoint output; each value is the engine's output level.
    /// </summary>
    public enum OcrOutputMode
    {
        Auto = 0,
        NoFormattedText = 1,
        BestLayout = 2,
        KeepLayout = 3,
        FlowingDocument = 4
    }

    /// <summary>
    /// The resolution of pictures kept in the output, as PictureResolution numbers them.
    /// </summary>
    public enum OcrPicture
    {
        Original = 1,
        PNG_72dpi = 2,
        PNG_100dpi = 3,
        PNG_150dpi = 4,
        PNG_200dpi = 5,
        PNG_300dpi = 6
    }
}
