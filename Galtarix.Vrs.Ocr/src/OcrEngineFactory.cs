using System;
using System.Linq;

namespace Galtarix.Vrs.Ocr
{
    /// <summary>
    /// Abstract class of OCR Engine Factory class that each OCR Engine should define from this class. 
    /// </summary>
    public abstract class OCREngineFactory : MarshalByRefObject
    {

        /// <summary>
        /// Initializes engine
        /// </summary>
        /// <returns>it returns true whenever success</returns>
        public abstract bool InitializeEngine();

        /// <summary>
        /// UnInitializes engine
        /// </summary>
        /// <returns>it returns true whenever success</returns>
        public abstract bool UnInitializeEngine();

        /// <summary>
        /// Gets an instance of the engine
        /// </summary>
        /// <returns></returns>
        public abstract IOcrEngine GetEngine();
    }

}
