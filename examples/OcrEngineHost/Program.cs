// Example host of the OCR layer: does what a capture application does with it. It loads the OCR
// engine plug-in, OCRs images into one document and prints the progress (after the engine's settings
// dialog, on request), or manages saved profiles.
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using Galtarix.Vrs.Ocr;

namespace OcrEngineHost
{
    class Program
    {
        /// <summary>
        /// Exit codes: 2 for bad arguments, 1 when no engine plug-in is found, and 0 otherwise,
        /// even when engine calls report failure, since their results are only printed.
        /// </summary>
        static int Main(string[] args)
        {
            if (args.Length >= 1 && args[0] == "profile")
            {
                return Profile(args);
            }
            bool bConfigure = args.Length >= 1 && args[0] == "configure";
            if (bConfigure)
            {
                // Dropping "configure" keeps the other arguments at fixed positions: output file,
                // output type, then images.
                args = args.Skip(1).ToArray();
            }
            // At least an output file, a type and one image are needed. For example, "configure
            // out.pdf PDF a.tif" leaves three arguments.
            if (args.Length < 3)
            {
                Console.WriteLine("usage: OcrEngineHost [configure] <output file> <DOCX|PDF|PPTX|XLSX|-1 (image-only PDF)> <image file>...");
                Console.WriteLine("       (configure: first opens the engine's settings dialog for that output type)");
                Console.WriteLine("       OcrEngineHost profile [add|remove <DOCX|PDF|PPTX|XLSX> <name>]");
                return 2;
            }

            OCREngineFactory factory = OcrEngineLoader.GetInstance().GetOCREngineFactory();
            if (factory == null)
            {
                Console.WriteLine("No OCR engine plug-in was found.");
                return 1;
            }
            Console.WriteLine("InitializeEngine: {0}", factory.InitializeEngine());
            IOcrEngine engine = factory.GetEngine();
            // Parsing ignores case and also accepts a numeric string such as "-1". An unknown name
            // throws ArgumentException, which nothing here catches.
            OcrType ocrType = (OcrType)Enum.Parse(typeof(OcrType), args[1], true);
            if (bConfigure)
            {
                // The settings dialog opens with a null owner, before any image is queued, and
                // only for the chosen output type.
                Console.WriteLine("ConfigureEngine: {0}", engine.ConfigureEngine(null, ocrType));
            }
            for (int i = 2; i < args.Length; ++i)
            {
                // Images are queued in argument order as absolute paths resolved against the
                // current directory. Each result is printed but not checked.
                Console.WriteLine("Ocr_Enqueue({0}): {1}", args[i], engine.Ocr_Enqueue(Path.GetFullPath(args[i])));
            }

            BackgroundWorker worker = new BackgroundWorker { WorkerReportsProgress = true };
            // The handler assumes every progress report carries an OcrEventArgs as UserState; any
            // other object makes the cast throw.
            worker.ProgressChanged += (sender, e) =>
            {
                OcrEventArgs ocrArgs = (OcrEventArgs)e.UserState;
                // "{0,3}" right-aligns the percentage in three characters, so 7 prints as "  7%
                // page 1/3" followed by the status.
                Console.WriteLine("{0,3}% page {1}/{2} {3}{4}{5}", e.ProgressPercentage, ocrArgs.CurrentPage, ocrArgs.TotalPage, ocrArgs.CurrentStatus,
                    ocrArgs.Cancelled ? " Cancelled=True" : "", ocrArgs.Completed ? " Completed=True" : "");
            };
            Console.WriteLine("Ocr_Execute: {0}", engine.Ocr_Execute(Path.GetFullPath(args[0]), ocrType, true, worker));
            Console.WriteLine("UnInitializeEngine: {0}", factory.UnInitializeEngine());
            return 0;
        }

        /// <summary>Lists the saved OCR profiles, after adding or removing one.</summary>
        static int Profile(string[] args)
        {
            OcrProfileMgr profiles = new OcrProfileMgr();
            Console.WriteLine("LoadProfiles: {0}", profiles.LoadProfiles());
            // Only exactly four arguments, as in "profile add PDF Name", change anything; two or
            // three arguments just list the profiles.
            if (args.Length == 4)
            {
                ProfileType type = (ProfileType)Enum.Parse(typeof(ProfileType), args[2], true);
                string strName = args[3];
                // Any word other than "add", such as "delete", takes the remove path.
                bool bAdd = args[1] == "add";
                object result;
                switch (type)
                {
                    case ProfileType.Docx: result = bAdd ? (object)profiles.AddDocxOcrProfile(new DocxOcrProfileSettings { Name = strName }) : profiles.RemoveDocxOcrProfile(strName); break;
                    case ProfileType.Pdf: result = bAdd ? (object)profiles.AddPdfOcrProfile(new PdfOcrProfileSettings { Name = strName }) : profiles.RemovePdfOcrProfile(strName); break;
                    case ProfileType.Pptx: result = bAdd ? (object)profiles.AddPptxOcrProfile(new PptxOcrProfileSettings { Name = strName }) : profiles.RemovePptxOcrProfile(strName); break;
                    // The default branch covers Xlsx and any other ProfileType value.
                    default: result = bAdd ? (object)profiles.AddXlsxOcrProfile(new XlsxOcrProfileSettings { Name = strName }) : profiles.RemoveXlsxOcrProfile(strName); break;
                }
                Console.WriteLine("{0} {1} {2}: {3}", args[1], type, strName, result);
                // Profiles are saved only after an add or remove.
                Console.WriteLine("SaveProfiles: {0}", profiles.SaveProfiles());
            }
            // The empty IOcrEngineSettings array fixes the element type so all four profile lists
            // can be chained, and they print in the order DOCX, PDF, PPTX, XLSX.
            foreach (IOcrEngineSettings settings in new IOcrEngineSettings[0].Concat(profiles.GetDocxProfiles()).Concat(profiles.GetPdfProfiles())
                .Concat(profiles.GetPptxProfiles()).Concat(profiles.GetXlsxProfiles()))
            {
                Console.WriteLine("{0}: {1}", settings.ProfileType, settings.Name);
            }
            return 0;
        }
    }
}
