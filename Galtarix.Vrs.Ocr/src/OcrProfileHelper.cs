/*
 * Converts OCR language lists between the IOcrLanguage settings form and the
 * OcrProfile.Serialization.OcrLanguage form. Each conversion copies ClassVersion, Name and
 * Description directly, and maps the id from LangID on one side to LID on the other. Both
 * directions return a new list, which is empty when the input is null, and they keep the input's
 * element order.
 */
using System.Collections.Generic;

namespace Galtarix.Vrs.Ocr
{
    internal class OcrProfileHelper
    {

        public OcrProfileHelper()
        {
        }
        /// <summary>
        /// This method accepts list of IOCRLanguages
        /// And converts it to list of OCRLanguages
        /// Because deserialier requires OCRLanguages.
        /// </summary>
        /// <param name="languages"></param>
        /// <returns></returns>
        public IList<OcrProfile.Serialization.OcrLanguage> 
            ConvertToSerializableLanguages(IList<IOcrLanguage> languages)
        {
            IList<OcrProfile.Serialization.OcrLanguage> languageObjects = new List<OcrProfile.Serialization.OcrLanguage>();
                        
            // A null input produces an empty list rather than null.
            if (languages != null)
            {
                foreach (IOcrLanguage ocrLanguage in languages)
                {
                    OcrProfile.Serialization.OcrLanguage languageObject = new OcrProfile.Serialization.OcrLanguage()
                    {
                        ClassVersion = ocrLanguage.ClassVersion,
                        Name = ocrLanguage.Name,
                        LID = ocrLanguage.LangID,
                        Description =  ocrLanguage.Description
                    };
                    // Elements are appended in input order, and duplicates are kept.
                    languageObjects.Add(languageObject);
                }
            }

            return languageObjects;
        }

        /// <summary>
        /// Converts a list of serializable objects to list of language settings objects
        /// </summary>
        /// <param name="arrlanguages">array containing serializable objectss</param>
        /// <returns></returns>
        public IList<IOcrLanguage> ConvertToSettingLanguages(OcrProfile.Serialization.OcrLanguage[] arrlanguages)
        {
            IList<IOcrLanguage> languages = new List<IOcrLanguage>();
            
            if (arrlanguages != null)
            {
                foreach (OcrProfile.Serialization.OcrLanguage ocrLang in arrlanguages)
                {
                    // The result is a concrete OcrLanguage, whose equality and ordering look only
                    // at Name, so two entries with the same name but different ids compare equal
                    // after conversion.
                    IOcrLanguage language = new OcrLanguage()
                    {
                        ClassVersion = ocrLang.ClassVersion,
                        Name = ocrLang.Name,
                        LangID = ocrLang.LID,
                        Description = ocrLang.Description
                    };
                    languages.Add(language);
                }
            }

            return languages;
        }
    }
}
