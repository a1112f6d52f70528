/*
 * Wraps one PDF opened through the Datalogics library so callers can rasterize pages into
 * composite bitmaps, swap a page's images for smaller ones from another PDF, copy text layers,
 * edit page ranges, run the library optimizer and save with PDF/A and PDF/UA repairs. A
 * constructor opens the document and calls Initialize, which strips security when permitted and
 * caches the page count, linearization and the PDF/A and PDF/UA identifiers from XMP. Later calls
 * rely on those cached fields: bounds checks use the page count, every save takes its flags from
 * the linearization state, and the PDF/A part picks compression and repair paths. Page helpers
 * recurse through Container, Group and Form elements.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Datalogics.PDFL;
using Group = Datalogics.PDFL.Group;
using Path = Datalogics.PDFL.Path;

namespace Galtarix.PDFCompression
{

    /// <summary>
    /// Owns a single library Document in m_oDocument and releases it in Dispose. A null m_oDocument
    /// is the only failure signal left by the constructors, so callers must test IsOpened before
    /// relying on any other member; several properties and methods dereference the document without
    /// checking.
    /// </summary>
    internal class DLDocument : IDisposable
    {
        /// <summary>
        /// Opens the PDF at the given path and caches its metadata. Any exception, whether from
        /// opening or from Initialize, is caught and leaves m_oDocument null, so no exception
        /// escapes and IsOpened reports false.
        /// </summary>
        public DLDocument(string strPDFPath)
        {
            try
            {
                m_oDocument = new Document(strPDFPath);
                // The original length is only recorded for a path that exists on disk; otherwise
                // it stays 0, which keeps FlattenDocumentFonts off in CompressWithDatalogicsToFile
                // because 0 never exceeds the size threshold.
                if (File.Exists(strPDFPath))
                {
                    FileInfo oFileInfo = new FileInfo(strPDFPath);
                    m_lOriginalLength = oFileInfo.Length;
                }
                Initialize();
            }
            catch
            {
                m_oDocument = null;
            }
        }

        /// <summary>
        /// Opens the PDF from an in-memory stream; the full stream length becomes the original
        /// length used by the font-flattening threshold. Failures are caught the same way as in the
        /// path constructor and leave IsOpened false.
        /// </summary>
        public DLDocument(MemoryStream oMemStream)
        {
            try
            {
                m_oDocument = new Document(oMemStream);
                m_lOriginalLength = oMemStream.Length;
                Initialize();
            }
            catch
            {
                m_oDocument = null;
            }
        }

        /// <summary>
        /// Closes and then disposes the wrapped document. Errors from either call are ignored, so
        /// Dispose does not throw even when closing fails.
        /// </summary>
        public void Dispose()
        {
            if (m_oDocument != null)
            {
                try
                {
                    m_oDocument.Close();
                    m_oDocument.Dispose();
                }
                catch { }
            }
        }

        #region Public Properties

        /// <summary>
        /// False when either constructor failed; most public operations check this before touching
        /// the document.
        /// </summary>
        public bool IsOpened { get { return m_oDocument != null; } }

        /// <summary>
        /// Set to true by Initialize when the XMP pdfaid:part parses to a value above zero. A
        /// caller may override it, which moves Save(string) and CompressWithDatalogicsToFile onto
        /// their PDF/A paths.
        /// </summary>
        public bool IsPDFA { get { return m_bIsPDFA; } set { m_bIsPDFA = value; } }

        /// <summary>
        /// Cached by Initialize from NumPages. InsertPages and RemovePages do not refresh it, so
        /// after page edits the bounds checks in the composite and replace methods, and the page
        /// loop in CheckAndFixArtifactContent, use the old count unless a caller sets it.
        /// </summary>
        public int PageCount { get { return m_nPageCount; } set { m_nPageCount = value; } }

        /// <summary>
        /// PDF/A part number from XMP; 0 when absent or not a number. Part 1 switches the optimizer
        /// to older codecs, and part 4 changes how custom properties are written.
        /// </summary>
        public int PDFAPart { get { return m_nPart; } set { m_nPart = value; } }

        /// <summary>
        /// Upper-cased first character of the XMP conformance value, so "b" becomes 'B'; stays '\0'
        /// when the value is missing or empty.
        /// </summary>
        public char PDFAConformance { get { return m_chConformance; } set { m_chConformance = value; } }

        /// <summary>
        /// PDF/UA part from XMP; 0 means no PDF/UA identification and makes CheckAndFixPDFUA do
        /// nothing.
        /// </summary>
        public int PDFUAId { get { return m_nPDFUAId; } set { m_nPDFUAId = value; } }

        /// <summary>
        /// Returns 0 both when the attachment collection is null and when it is empty. Reads
        /// m_oDocument directly, so it requires an opened document.
        /// </summary>
        public int AttachmentsCount
        {
            get { return m_oDocument.Attachments != null && m_oDocument.Attachments.Count > 0 ? m_oDocument.Attachments.Count : 0; }
        }

        /// <summary>
        /// Reads straight from the library document and therefore requires IsOpened.
        /// </summary>
        public short MajorVersion { get { return m_oDocument.MajorVersion; } }

        public short MinorVersion { get { return m_oDocument.MinorVersion; } }
        #endregion Public Properties

        #region Public Method
        /// <summary>
        /// Renders one page to a BMP after stripping it down to its raster content. The untouched
        /// page can first be saved as its own PDF; the page is then edited in place in this
        /// document according to nBitmapPagesOnly, its resolution is measured from its images,
        /// capped per axis at nMaxDPI and shrunk so neither bitmap side exceeds nMaxBitmapSize.
        /// Returns true only when a bitmap was written; out-of-range pages, skipped pages, a zero
        /// resolution and any exception all return false.
        /// </summary>
        public bool GenerateCompositeImage(int nPage, Stream outStream, string strOriginalPagePath, string strCompositeImagePath, int nMaxBitmapSize, int nMaxDPI, int nBitmapPagesOnly)
        {
            bool bSucceeded = false;
            try
            {
                // The page index is checked against the cached page count, not a fresh NumPages.
                if (IsOpened && nPage >= 0 && nPage < m_nPageCount)
                {
                    #region Edit Content
                    using (Page oPage = m_oDocument.GetPage(nPage))
                    {
                        using (Content oContent = oPage.Content)
                        {
                            // The one-page copy is saved before any element is removed, because
                            // the later steps edit this same page in the wrapped document; moving
                            // this block after them would save the stripped page instead.
                            if (!string.IsNullOrEmpty(strOriginalPagePath))
                            {
                                using (Document oTempDoc = new Document())
                                {
                                    // The page is copied into the empty temporary document with
                                    // all page attributes, and the minor version is copied so the
                                    // saved file keeps the source's version number.
                                    oTempDoc.InsertPages(-1, m_oDocument, nPage, 1, PageInsertFlags.All);
                                    oTempDoc.MinorVersion = m_oDocument.MinorVersion;
                                    oTempDoc.Save(SaveFlags.Full, strOriginalPagePath);
                                    oTempDoc.Close();
                                }
                            }
                            bool bRenderPage = true;
                            // Mode 1 renders only pages without visible text and leaves their
                            // content untouched; a page whose text runs are all whitespace still
                            // counts as text-free.
                            if (nBitmapPagesOnly == 1)
                            {
                                bRenderPage = !HasTextElement(oContent);
                            }
                            else if (nBitmapPagesOnly == 2)
                            {
                                // Mode 2 renders only pages holding at least one image, after
                                // removing text, paths and other leaf elements so only images
                                // remain in the render.
                                bRenderPage = HasImageElement(oContent);
                                if (bRenderPage)
                                {
                                    RemoveNonImageObjects(oContent, true);
                                    oPage.UpdateContent();
                                }
                            }
                            else
                            {
                                // Any other mode renders every page, keeping images and paths and
                                // removing text and other leaf elements.
                                RemoveNonImageObjects(oContent, false);
                                oPage.UpdateContent();
                            }
                            if (bRenderPage)
                            {
                                // Both flags start true and GetImageParams can only clear them, so
                                // a page with no images or paths stays gray and bitonal and also
                                // keeps a resolution of 0.
                                bool bIsGray = true, bIsBitonal = true;
                                Tuple<int, int> maxDpi = new Tuple<int, int>(0, 0);
                                GetImageParams(oContent, ref maxDpi, ref bIsGray, ref bIsBitonal);
                                // Each axis is capped on its own: measured (600, 300) with nMaxDPI
                                // 300 becomes (300, 300).
                                if (maxDpi.Item1 > nMaxDPI)
                                    maxDpi = new Tuple<int, int>(nMaxDPI, maxDpi.Item2);

                                if (maxDpi.Item2 > nMaxDPI)
                                    maxDpi = new Tuple<int, int>(maxDpi.Item1, nMaxDPI);

                                // CropBox sizes are in points, 72 per inch: a 612 by 792 point
                                // page at 300 DPI gives 2550 by 3300 pixels.
                                int bitmapWidth = (int)(oPage.CropBox.Width / 72.0 * maxDpi.Item1);
                                int bitmapHeight = (int)(oPage.CropBox.Height / 72.0 * maxDpi.Item2);
                                // Both resolutions are divided by the larger overshoot so the
                                // aspect ratio holds. With 2550 by 3300 and a limit of 2000 the
                                // scales are 1.275 and 1.65; 300 / 1.65 gives 181 DPI, about 1538
                                // by 1991 pixels.
                                if (bitmapWidth > nMaxBitmapSize || bitmapHeight > nMaxBitmapSize)
                                {
                                    float fWidthScale = (float)bitmapWidth / nMaxBitmapSize;
                                    float fHeightScale = (float)bitmapHeight / nMaxBitmapSize;
                                    float fMaxOfScale = Math.Max(fWidthScale, fHeightScale);
                                    maxDpi = new Tuple<int, int>((int)(maxDpi.Item1 / fMaxOfScale), (int)(maxDpi.Item2 / fMaxOfScale));
                                }
                                using (PageImageParams imageParams = new PageImageParams())
                                {
                                    imageParams.HorizontalResolution = maxDpi.Item1;
                                    imageParams.VerticalResolution = maxDpi.Item2;
                                    // Gray output is requested whenever the page is gray or
                                    // bitonal; otherwise the library's default color space is
                                    // used.
                                    if (bIsGray || bIsBitonal)
                                        imageParams.ImageColorSpace = ColorSpace.DeviceGray;
                                    // A zero resolution on either axis, as for a page with no
                                    // images or paths, skips rendering and leaves the result
                                    // false.
                                    if (maxDpi.Item1 > 0 && maxDpi.Item2 > 0)
                                    {
                                        using (System.Drawing.Bitmap bitmap = oPage.GetBitmap(oPage.CropBox, imageParams))
                                        {
                                            if (bIsBitonal)
                                            {
                                                System.Drawing.Rectangle rectangle = new System.Drawing.Rectangle(0, 0, bitmap.Width, bitmap.Height);
                                                // Bitonal pages are converted to a 1-bit indexed
                                                // copy before saving, which keeps the BMP small;
                                                // other pages are saved as rendered.
                                                using (System.Drawing.Bitmap bitonalBitmap = bitmap.Clone(rectangle, System.Drawing.Imaging.PixelFormat.Format1bppIndexed))
                                                {
                                                    bitonalBitmap.SetResolution(bitonalBitmap.HorizontalResolution, bitonalBitmap.VerticalResolution);
                                                    bSucceeded = SaveBitmap(outStream, strCompositeImagePath, bitonalBitmap);
                                                }
                                            }
                                            else
                                            {
                                                bSucceeded = SaveBitmap(outStream, strCompositeImagePath, bitmap);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    #endregion Edit Content
                }
            }
            catch { }
            // False unless SaveBitmap reported that a stream or file was written.
            return bSucceeded;
        }

        /// <summary>
        /// Same pipeline as GenerateCompositeImage, but the render uses the caller's nDpiRes on
        /// both axes instead of the measured image resolution. GetImageParams still runs, and only
        /// its gray and bitonal results are used here. The resolution is still shrunk so neither
        /// bitmap side exceeds nMaxBitmapSize, and failures return false.
        /// </summary>
        public bool GenerateCompositeImage2(int nPage, Stream outStream, string strOriginalPagePath, string strCompositeImagePath, int nMaxBitmapSize, int nDpiRes, int nBitmapPagesOnly)
        {
            bool bSucceeded = false;
            try
            {
                if (IsOpened && nPage >= 0 && nPage < m_nPageCount)
                {
                    #region Edit Content
                    using (Page oPage = m_oDocument.GetPage(nPage))
                    {
                        using (Content oContent = oPage.Content)
                        {
                            if (!string.IsNullOrEmpty(strOriginalPagePath))
                            {
                                using (Document oTempDoc = new Document())
                                {
                                    oTempDoc.InsertPages(-1, m_oDocument, nPage, 1, PageInsertFlags.All);
                                    oTempDoc.MinorVersion = m_oDocument.MinorVersion;
                                    oTempDoc.Save(SaveFlags.Full, strOriginalPagePath);
                                    oTempDoc.Close();
                                }
                            }
                            bool bRenderPage = true;
                            if (nBitmapPagesOnly == 1)
                            {
                                bRenderPage = !HasTextElement(oContent);
                            }
                            else if (nBitmapPagesOnly == 2)
                            {
                                bRenderPage = HasImageElement(oContent);
                                if (bRenderPage)
                                {
                                    RemoveNonImageObjects(oContent, true);
                                    oPage.UpdateContent();
                                }
                            }
                            else
                            {
                                RemoveNonImageObjects(oContent, false);
                                oPage.UpdateContent();
                            }
                            if (bRenderPage)
                            {
                                bool bIsGray = true, bIsBitonal = true;
                                // Working copy of the requested resolution; only this copy is
                                // lowered when the page would be too large.
                                int dpiRes = nDpiRes;
                                Tuple<int, int> maxDpi = new Tuple<int, int>(0, 0);
                                GetImageParams(oContent, ref maxDpi, ref bIsGray, ref bIsBitonal);

                                // A 612 by 792 point page at 400 DPI would be 3400 by 4400 pixels;
                                // with a limit of 4000 the larger scale is 1.1, so 400 / 1.1 gives
                                // 363 DPI.
                                int bitmapWidth = (int)(oPage.CropBox.Width / 72.0 * nDpiRes);
                                int bitmapHeight = (int)(oPage.CropBox.Height / 72.0 * nDpiRes);
                                if (bitmapWidth > nMaxBitmapSize || bitmapHeight > nMaxBitmapSize)
                                {
                                    float fWidthScale = (float)bitmapWidth / nMaxBitmapSize;
                                    float fHeightScale = (float)bitmapHeight / nMaxBitmapSize;
                                    float fMaxOfScale = Math.Max(fWidthScale, fHeightScale);
                                    dpiRes = (int)(nDpiRes / fMaxOfScale);
                                }
                                using (PageImageParams imageParams = new PageImageParams())
                                {
                                    imageParams.HorizontalResolution = dpiRes;
                                    imageParams.VerticalResolution = dpiRes;
                                    if (bIsGray || bIsBitonal)
                                        imageParams.ImageColorSpace = ColorSpace.DeviceGray;
                                    // A requested resolution of 0, or one shrunk below 1, skips
                                    // rendering and returns false.
                                    if (dpiRes > 0)
                                    {
                                        using (System.Drawing.Bitmap bitmap = oPage.GetBitmap(oPage.CropBox, imageParams))
                                        {
                                            if (bIsBitonal)
                                            {
                                                System.Drawing.Rectangle rectangle = new System.Drawing.Rectangle(0, 0, bitmap.Width, bitmap.Height);
                                                using (System.Drawing.Bitmap bitonalBitmap = bitmap.Clone(rectangle, System.Drawing.Imaging.PixelFormat.Format1bppIndexed))
                                                {
                                                    bitonalBitmap.SetResolution(bitonalBitmap.HorizontalResolution, bitonalBitmap.VerticalResolution);
                                                    bSucceeded = SaveBitmap(outStream, strCompositeImagePath, bitonalBitmap);
                                                }
                                            }
                                            else
                                            {
                                                bSucceeded = SaveBitmap(outStream, strCompositeImagePath, bitmap);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    #endregion Edit Content
                }
            }
            catch { }
            return bSucceeded;
        }

        /// <summary>
        /// Swaps the images of one page for the content of page 0 of another PDF, but only when
        /// that page's images are smaller in total. Sizes are the summed image stream lengths,
        /// found recursively. When the source is smaller, images and paths are removed from this
        /// page, every element of the source page is added, and the page content is committed.
        /// Unlike the composite methods, exceptions are not caught here and reach the caller.
        /// </summary>
        public bool ReplaceImages(int nPage, Stream sourcePDFStream, bool bTextUnderImage)
        {
            bool bSucceeded = false;
            if (IsOpened && nPage >= 0 && nPage < m_nPageCount)
            {
                using (Page oPage = m_oDocument.GetPage(nPage))
                {
                    using (Content oContent = oPage.Content)
                    {
                        // Measured before anything is removed, so the comparison uses the page's
                        // original images.
                        int nSize = ComputeImagesSize(oContent);
                        using (Document oSourceDoc = new Document(sourcePDFStream))
                        {
                            using (Page sourcePage = oSourceDoc.GetPage(0))
                            {
                                using (Content sourceContent = sourcePage.Content)
                                {
                                    int sourceSize = ComputeImagesSize(sourceContent);
                                    // Strictly smaller: equal sizes leave the page untouched and
                                    // return false.
                                    if (sourceSize < nSize)
                                    {
                                        // Removes images and paths at every nesting level, keeping
                                        // text and other elements for CopyImages to stack against.
                                        RemoveImages(oContent, true);
                                        // Copies every element of the source page, not only its
                                        // images; bTextUnderImage decides whether the kept text is
                                        // drawn below or above them.
                                        CopyImages(sourceContent, oContent, bTextUnderImage);
                                        oPage.UpdateContent();
                                        bSucceeded = true;
                                    }
                                }
                            }
                            oSourceDoc.Close();
                        }
                    }
                }
            }
            return bSucceeded;
        }

        /// <summary>
        /// Copies the minor version and the PDF/A and PDF/UA identification from another instance
        /// so this document is saved and compressed like it. Page count, linearization and original
        /// length are not copied. Both documents must be opened.
        /// </summary>
        public void CopySettings(DLDocument oDLDocument)
        {
            m_oDocument.MinorVersion = oDLDocument.m_oDocument.MinorVersion;
            m_bIsPDFA = oDLDocument.IsPDFA;
            m_chConformance = oDLDocument.m_chConformance;
            m_nPart = oDLDocument.m_nPart;
            m_nPDFUAId = oDLDocument.m_nPDFUAId;
        }

        /// <summary>
        /// Saves the document without a target path, using the flags from GenerateSaveFlags; does
        /// nothing when opening failed.
        /// </summary>
        public void Save()
        {
            if (IsOpened)
                m_oDocument.Save(GenerateSaveFlags());
        }

        /// <summary>
        /// Save to file using current save settings
        /// </summary>
        /// <param name="strPath">The file path to save to.</param>
        internal void Save(string strPath, IPDFSaveSettings oPDFSaveSettings = null, bool bConvertAllPDFAConformance = false, bool bCheckAndFixPDFUA = false)
        {
            if (!IsOpened)
                return;

            try
            {
                // PDF/A documents get their XMP and image-mask repairs before saving; PDF/UA
                // repairs run only on the non-PDF/A branch and only when requested.
                if (IsPDFA)
                {
                    FixXMPCompliance(m_oDocument);
                    FixImageMaskCompliance(m_oDocument);
                    m_oDocument.Save(GenerateSaveFlags(), strPath);
                }
                else
                {
                    if (bCheckAndFixPDFUA)
                        CheckAndFixPDFUA();
                    m_oDocument.Save(GenerateSaveFlags(), strPath);
                }
            }
            catch (Exception)
            {
                // Rethrows the original exception so save failures reach the caller unchanged.
                throw;
            }
        }

        /// <summary>
        /// Save using the current save settings
        /// </summary>
        internal void Save(MemoryStream oMemStream)
        {
            if (IsOpened)
                m_oDocument.Save(GenerateSaveFlags(), oMemStream);
        }

        /// <summary>
        /// Optimizes the document into strOutputPath with image recompression driven by the quality
        /// and object-compression arguments. Monochrome images are always recompressed losslessly;
        /// gray and color images get lossy recompression only with bRecompressAll. For PDF/A
        /// documents the output is reopened, repaired and saved again, after which this instance
        /// wraps the output file instead of the source.
        /// </summary>
        internal void CompressWithDatalogicsToFile(string strOutputPath, bool bRecompressAll = false, DorvolinPdfDLCompressionQuality eDorvolinDLCompressionQuality = DorvolinPdfDLCompressionQuality.Minimum, DorvolinObjectCompressionType eDorvolinObjectCompressionType = DorvolinObjectCompressionType.All)
        {
            if (m_oDocument == null) return;

            // The document is fully saved before the optimizer reads it, so earlier page edits are
            // written first.
            m_oDocument.Save(SaveFlags.Full);
            using (PDFOptimizer oDocOptimizer = new PDFOptimizer())
            {
                // The flatten document fonts option can increase quite largely the time to optimize a file. Usually, only large 
                // documents see their optimization time increase considerably after enabling this option. We enable this option for
                // large PDF files, to spare small PDF files from this performance penalty. For small files, we may not reduce the
                // file size as much as we could with this option, but that is a trade off worth considering.
                oDocOptimizer.SetOption(OptimizerOption.FlattenDocumentFonts, (m_oDocument.NumPages > 10 && m_lOriginalLength > MaxOriginalLengthWithFullContentOptimization));

                // Selection of compression types for images
                CompressionType oLosslessCompressionType = CompressionType.Jbig2;
                // Default codecs: JBIG2 for lossless monochrome, JPEG 2000 for lossy gray and
                // color; PDF/A-1 replaces both below.
                CompressionType oLossyCompressionType = CompressionType.Jpeg2000;

                // Object compression comes from the caller's setting unless the PDF/A-1 branch
                // forces NoChange.
                oDocOptimizer.ObjectCompression = GetObjectCompressionType(eDorvolinObjectCompressionType);
                if (m_bIsPDFA)
                {
                    if (m_nPart == 1)
                    {
                        // For PDFA-1, switch back to old algorithms, because they are less likely to cause PDFA compliation issues.
                        oLosslessCompressionType = CompressionType.Zip;
                        oLossyCompressionType = CompressionType.Jpeg;
                        oDocOptimizer.ObjectCompression = ObjectCompressionType.NoChange;
                    }

                    // Prevent color conversion for PDF/A documents.
                    oDocOptimizer.SetOption(OptimizerOption.ConvertToRelativeColor, false);
                }
                // Monochrome recompression and quality are set in every case, independent of
                // bRecompressAll.
                oDocOptimizer.SetRecompressionType(CompressImageType.Monochrome, oLosslessCompressionType);
                oDocOptimizer.SetCompressionQuality(CompressImageType.Monochrome, GetCompressQuality(eDorvolinDLCompressionQuality));
                // Both branches enable resampling; only the gray and color codec and quality
                // settings depend on bRecompressAll.
                if (bRecompressAll)
                {
                    oDocOptimizer.SetRecompressionType(CompressImageType.Gray, oLossyCompressionType);
                    oDocOptimizer.SetCompressionQuality(CompressImageType.Gray, GetCompressQuality(eDorvolinDLCompressionQuality));
                    oDocOptimizer.SetRecompressionType(CompressImageType.Color, oLossyCompressionType);
                    oDocOptimizer.SetCompressionQuality(CompressImageType.Color, GetCompressQuality(eDorvolinDLCompressionQuality));
                    oDocOptimizer.SetOption(OptimizerOption.ResampleImages, true);
                }
                else
                {
                    oDocOptimizer.SetOption(OptimizerOption.ResampleImages, true);
                }

                // Remaining content optimization options that result in dramatic applicaiton size increase are always turned off
                oDocOptimizer.SetOption(OptimizerOption.CreateObjectStreams, false);
                oDocOptimizer.SetOption(OptimizerOption.GlyphSubsetting, false);
                oDocOptimizer.SetOption(OptimizerOption.ImproveUniversalAccess, false);
                oDocOptimizer.SetOption(OptimizerOption.RemovePDFVersionEntry, false);

                // The optimizer writes to strOutputPath; m_oDocument still refers to the
                // unoptimized document afterwards.
                oDocOptimizer.Optimize(m_oDocument, strOutputPath);
                if (m_bIsPDFA)
                {
                    // The old document is disposed before the output is reopened. Because the
                    // reopened document is saved with a path-less save, the XMP, image-mask and
                    // output-intent repairs land in strOutputPath itself.
                    m_oDocument.Dispose();
                    m_oDocument = new Document(strOutputPath);
                    FixXMPCompliance(m_oDocument);
                    FixImageMaskCompliance(m_oDocument);
                    // Adds an RGB output intent when the optimized file has none; a missing
                    // profile file makes this throw, and nothing here catches it.
                    FixPDDeviceRGB(m_oDocument);
                    m_oDocument.Save(GenerateSaveFlags());
                }
            }
        }

        /// <summary>
        /// Replaces this document's pages with pages of another PDF, pairing the i-th target index
        /// with source page i. Indices beyond the source's page count are skipped. With targets {3,
        /// 7, 9} and a two-page source, page 3 receives source page 0, page 7 receives page 1, and
        /// {3, 7} is returned. An index is listed even when its replacement failed with one of the
        /// errors HandleException ignores; any other library error propagates and ends the loop.
        /// </summary>
        public int[] ReplacePages(int[] oPageIndicesToBeReplaced, string strFilePath)
        {
            List<int> oAffectedList = new List<int>();
            // The file must exist and carry a .pdf extension; otherwise nothing changes and an
            // empty array is returned.
            if (IsOpened && !string.IsNullOrEmpty(strFilePath) && File.Exists(strFilePath) && IsPDF(strFilePath))
            {
                using (Document oDocSource = new Document(strFilePath))
                {
                    for (int i = 0; i < oPageIndicesToBeReplaced.Length; i++)
                    {
                        if (i < oDocSource.NumPages)
                        {
                            try
                            {
                                m_oDocument.ReplacePages(oPageIndicesToBeReplaced[i], oDocSource, i, 1, true);
                            }
                            catch (LibraryException ex)
                            {
                                HandleException(ex);
                            }
                            oAffectedList.Add(oPageIndicesToBeReplaced[i]);
                        }
                    }
                    oDocSource.Close();
                }
            }
            return oAffectedList.ToArray();
        }

        /// <summary>
        /// Inserts pages from another PDF after nInsertAfterPageIndex; nNumPages of 0 means every
        /// source page, and a negative count inserts nothing. The returned count is the requested
        /// number, or the source page count when 0 was given; it is not read back from the
        /// document. The cached PageCount is not updated.
        /// </summary>
        public int InsertPages(int nInsertAfterPageIndex, string strFilePath, int nStartPageIndex, int nNumPages)
        {
            int nNumOfPagesInserted = 0;
            if (IsOpened && !string.IsNullOrEmpty(strFilePath) && File.Exists(strFilePath) && IsPDF(strFilePath) && nNumPages >= 0)
            {
                using (Document oDocSource = new Document(strFilePath))
                {
                    try
                    {
                        m_oDocument.InsertPages(nInsertAfterPageIndex, oDocSource, nStartPageIndex, nNumPages > 0 ? nNumPages : Document.AllPages, PageInsertFlags.All);
                    }
                    catch (LibraryException ex)
                    {
                        HandleException(ex);
                    }
                    nNumOfPagesInserted = nNumPages > 0 ? nNumPages : oDocSource.NumPages;
                    // Each call overwrites this flag with the latest source's linearization, and
                    // GenerateSaveFlags then adds the Linearized flag to all later saves.
                    m_bInsertedLinearizedDocument = oDocSource.IsLinearized;
                    oDocSource.Close();
                }
            }
            return nNumOfPagesInserted;
        }

        /// <summary>
        /// Deletes a run of pages and returns how many were meant to be removed. A count of 0
        /// deletes from nStartPageInt to the last page. The end is clamped to the last index: start
        /// 2 with count 3 on a ten-page document deletes pages 2 to 4 and returns 3; start 2 with
        /// count 0 returns 8. A negative count does nothing and returns 0.
        /// </summary>
        public int RemovePages(int nStartPageInt, int nNumPages)
        {
            int nNumPagesDeleted = 0;
            if (IsOpened && nNumPages >= 0)
            {
                int nLastPageNum = m_oDocument.NumPages - 1;
                int nLastPageIndexToBeRemoved = nNumPages > 0 ? Math.Min(nStartPageInt + nNumPages - 1, nLastPageNum) : nLastPageNum;
                try
                {
                    m_oDocument.DeletePages(nStartPageInt, nLastPageIndexToBeRemoved);
                }
                catch (LibraryException ex)
                {
                    HandleException(ex);
                }
                // Computed from the requested range, so it is returned even when the deletion
                // failed with an ignored library error.
                nNumPagesDeleted = nLastPageIndexToBeRemoved - nStartPageInt + 1;
            }

            return nNumPagesDeleted;
        }

        /// <summary>
        /// Writes a custom Info entry. PDF/A part 4 documents go through the library's SetInfo
        /// call; all others get the value put directly into the Info dictionary as a PDF string
        /// under strKey, replacing any existing entry with that key.
        /// </summary>
        public void AddCustomProperty(string strKey, string strValue)
        {
            if (IsPDFA && m_nPart == 4)
            {
                m_oDocument.SetInfo(strKey, strValue);
                return;
            }
            using (PDFName oPDFKey = new PDFName(strKey, m_oDocument, false))
            {
                using (PDFString oPDFValue = new PDFString(strValue, m_oDocument, false, false))
                {
                    m_oDocument.InfoDict.Put(strKey, oPDFValue);
                }
            }
        }

        /// <summary>
        /// Makes sure a PDFA-4f document has an EmbeddedFiles entry in its Names dictionary.
        /// </summary>
        internal bool CheckAndFixPDFA4f()
        {
            // Only part 4 documents with conformance 'F' are checked; all others return true at
            // once. For checked documents the result is true only when the EmbeddedFiles entry had
            // to be added, so an already complete document returns false.
            if (m_chConformance != 'F' || m_nPart != 4)
                return true;
            else
                return CheckAndFixEmbeddedFilesElement();
        }

        /// <summary>
        /// Returns the number of repairs made. Part 1 documents get link annotation Contents filled
        /// in and then artifact wrapping; other nonzero parts get only the artifact wrapping; 0
        /// does nothing.
        /// </summary>
        internal int CheckAndFixPDFUA()
        {
            int n = 0;
            if (PDFUAId != 0)
            {
                if (PDFUAId == 1)
                    n = CheckAndFixLinkAnnotInPDFUA1();
                n += CheckAndFixArtifactContent();
            }
            return n;
        }

        /// <summary>
        /// Looks for a signature field by following AcroForm, then Fields, then the page dictionary
        /// referenced by the first field's P entry, and returns true when any Widget annotation on
        /// that page has FT equal to Sig. Only that one page is inspected. Missing entries, an
        /// empty Fields array and any exception give false.
        /// </summary>
        internal bool CheckForDigitalSignature()
        {
            try
            {
                using (PDFObject fieldsPDFObj = m_oDocument.Root.Get("AcroForm"))
                {
                    if (fieldsPDFObj != null)
                    {
                        using (PDFDict fieldsDict = fieldsPDFObj as PDFDict)
                        {
                            if (fieldsDict != null)
                            {
                                using (PDFArray annotArr = fieldsDict.Get("Fields") as PDFArray)
                                {
                                    if (annotArr != null)
                                    {
                                        // An empty Fields array means there is no field whose page
                                        // can be checked.
                                        if (annotArr.Length == 0)
                                            return false;
                                        using (PDFObject pObj = annotArr.Get(0))
                                        {
                                            // A first field that is not a dictionary makes the
                                            // next Get throw, which the outer catch turns into
                                            // false.
                                            PDFDict annotDict = pObj as PDFDict;
                                            using (PDFObject pDict = annotDict.Get("P"))
                                            {
                                                if (pDict != null)
                                                {
                                                    using (PDFDict pageDict = pDict as PDFDict)
                                                    {
                                                        if (pageDict != null)
                                                        {
                                                            using (PDFObject annotsArr = pageDict.Get("Annots"))
                                                            {
                                                                if (annotsArr != null)
                                                                {
                                                                    using (PDFArray annotArr1 = annotsArr as PDFArray)
                                                                    {
                                                                        if (annotArr1 != null)
                                                                        {
                                                                            for (int i = 0; i < annotArr1.Length; i++)
                                                                            {
                                                                                using (PDFObject pObj1 = annotArr1.Get(i))
                                                                                {
                                                                                    PDFDict annotDict1 = pObj1 as PDFDict;
                                                                                    if (annotDict1 != null)
                                                                                    {
                                                                                        using (PDFObject pSubtype = annotDict1.Get("Subtype"))
                                                                                        {
                                                                                            if (pSubtype != null)
                                                                                            {
                                                                                                using (PDFName subtypeName = pSubtype as PDFName)
                                                                                                {
                                                                                                    // Only widget annotations carry the field type
                                                                                                    // checked next; other annotation subtypes are passed
                                                                                                    // over.
                                                                                                    if (subtypeName != null && subtypeName.Value == "Widget")
                                                                                                    {
                                                                                                        using (PDFObject ftObj = annotDict1.Get("FT"))
                                                                                                        {
                                                                                                            if (ftObj != null)
                                                                                                            {
                                                                                                                using (PDFName ftName = ftObj as PDFName)
                                                                                                                {
                                                                                                                    if (ftName != null && ftName.Value == "Sig")
                                                                                                                        return true;
                                                                                                                }
                                                                                                            }
                                                                                                        }
                                                                                                    }
                                                                                                }
                                                                                            }
                                                                                        }
                                                                                    }
                                                                                }
                                                                            }
                                                                        }
                                                                    }
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                return false;
            }
            catch
            {
                return false;
            }
        }

        #endregion Public Method

        #region Private Method

        /// <summary>
        /// Caches everything later calls depend on. Security is removed when the library grants the
        /// UnsecureAll request. When XMP exists, the PDF/A conformance letter and part and the
        /// PDF/UA part are read from their identification schemas; a part that does not parse
        /// leaves 0 because TryParse writes 0 on failure. PDF/A is assumed only for parts above
        /// zero. Page count and linearization are read last, whether or not XMP exists.
        /// </summary>
        private void Initialize()
        {
            if (m_oDocument != null)
            {
                bool perms = m_oDocument.PermRequest("", PermissionRequestOperation.UnsecureAll);
                if (perms)
                    m_oDocument.Unsecure();
                if (m_oDocument.XMPMetadata != null)
                {
                    string strSchemaName = "http://www.aiim.org/pdfa/ns/id/";
                    string strConformance = m_oDocument.GetXMPMetadataProperty(strSchemaName, "pdfaid:conformance");
                    if (!string.IsNullOrEmpty(strConformance))
                    {
                        // Only the first character is kept, upper-cased, so "a" and "A" both
                        // become 'A'.
                        m_chConformance = strConformance.ToUpper().FirstOrDefault();
                    }
                    string strPart = m_oDocument.GetXMPMetadataProperty(strSchemaName, "pdfaid:part");
                    if (!string.IsNullOrEmpty(strPart))
                    {
                        int.TryParse(strPart, out m_nPart);
                    }
                    // A conformance letter without a valid part does not mark the document as
                    // PDF/A.
                    if (m_nPart > 0)
                        m_bIsPDFA = true;
                    // PDFUA-id is present
                    string strPDFUAPrt = m_oDocument.GetXMPMetadataProperty("http://www.aiim.org/pdfua/ns/id/", "pdfuaid:part");
                    if (!string.IsNullOrEmpty(strPDFUAPrt))
                    {
                        int.TryParse(strPDFUAPrt, out m_nPDFUAId);
                    }
                }
                m_nPageCount = m_oDocument.NumPages;
                m_bIsLinearized = m_oDocument.IsLinearized;
            }
        }

        /// <summary>
        /// Adds every source element to the destination and decides which set draws on top. Later
        /// elements paint over earlier ones, so with bTextUnderImage the copied elements are
        /// appended over the existing text. Without it the existing elements are lifted out, the
        /// source elements are added, and the saved elements are re-added after them so the text
        /// ends on top.
        /// </summary>
        private void CopyImages(Content srcContent, Content destContent, bool bTextUnderImage)
        {
            List<Element> oExistingElements = new List<Element>();
            if (!bTextUnderImage)
            {
                // Removing index 0 repeatedly drains the content while keeping the saved elements
                // in their original order.
                while (destContent.NumElements > 0)
                {
                    oExistingElements.Add(destContent.GetElement(0));
                    destContent.RemoveElement(0);
                }
            }
            for (int i = 0; i < srcContent.NumElements; i++)
            {
                using (Element element = srcContent.GetElement(i))
                {
                    destContent.AddElement(element);
                }
            }
            foreach (Element element in oExistingElements)
            {
                destContent.AddElement(element);
                element.Dispose();
            }
        }

        /// <summary>
        /// Copies Text elements, and Path elements when bIncludePath is set, from one content tree
        /// to another. Containers, forms and groups are cloned, emptied, refilled recursively with
        /// their own filtered children, and added only if something was copied into them. Other
        /// elements, images included, are dropped.
        /// </summary>
        private void CopyTexts(Content srcContent, Content destContent, bool bIncludePath, bool bTextUnderImage)
        {
            for (int i = bTextUnderImage ? srcContent.NumElements - 1 : 0; bTextUnderImage ? i >= 0 : i < srcContent.NumElements; i += bTextUnderImage ? -1 : 1)
            {
                using (Element element = srcContent.GetElement(i))
                {
                    if (element is Text)
                    {
                        if (bTextUnderImage)
                            destContent.AddElement(element, -1);
                        else
                            destContent.AddElement(element);
                    }
                    else
                    {
                        if (element is Path)
                        {
                            if (bIncludePath)
                            {
                                if (bTextUnderImage)
                                    destContent.AddElement(element, -1);
                                else
                                    destContent.AddElement(element);
                            }
                        }
                        else
                        {
                            if (element is Container)
                            {
                                // The clone keeps the container's own settings while its children
                                // are replaced by the filtered copy; an empty result is discarded
                                // so no empty wrappers are added.
                                using (Container container = (Container)element.Clone())
                                {
                                    while (container.Content.NumElements > 0)
                                    {
                                        container.Content.RemoveElement(0);
                                    }
                                    CopyTexts((element as Container).Content, container.Content, bIncludePath, bTextUnderImage);
                                    if (container.Content.NumElements > 0)
                                    {
                                        if (bTextUnderImage)
                                            destContent.AddElement(container, -1);
                                        else
                                            destContent.AddElement(container);
                                    }
                                }
                            }
                            else
                            {
                                if (element is Form)
                                {
                                    using (Form form = (Form)element.Clone())
                                    {
                                        while (form.Content.NumElements > 0)
                                        {
                                            form.Content.RemoveElement(0);
                                        }
                                        CopyTexts((element as Form).Content, form.Content, bIncludePath, bTextUnderImage);
                                        if (form.Content.NumElements > 0)
                                        {
                                            if (bTextUnderImage)
                                                destContent.AddElement(form, -1);
                                            else
                                                destContent.AddElement(form);
                                        }
                                    }
                                }
                                else
                                {
                                    if (element is Group)
                                    {
                                        using (Group group = (Group)element.Clone())
                                        {
                                            while (group.Content.NumElements > 0)
                                            {
                                                group.Content.RemoveElement(0);
                                            }
                                            CopyTexts((element as Group).Content, group.Content, bIncludePath, bTextUnderImage);
                                            if (group.Content.NumElements > 0)
                                            {
                                                if (bTextUnderImage)
                                                    destContent.AddElement(group, -1);
                                                else
                                                    destContent.AddElement(group);
                                            }
                                        }
                                    }
                                }

                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Copies the text layer of selected pages into another existing PDF, pairing the i-th
        /// index in this document with page i of the other file, then saves that file in full. The
        /// other file needs at least as many pages as indices given. This document's IsOpened state
        /// is not checked.
        /// </summary>
        internal void CopyTextsToFile(int[] oPageIndices, string strPdfFilePath, bool bIncludePath, bool bTextUnderImage)
        {
            using (Document oOtherDoc = new Document(strPdfFilePath))
            {
                for (int nIndex = 0; nIndex < oPageIndices.Length; nIndex++)
                {
                    using (Page srcPage = m_oDocument.GetPage(oPageIndices[nIndex]))
                    {
                        using (Page destPage = oOtherDoc.GetPage(nIndex))
                        {
                            CopyTexts(srcPage.Content, destPage.Content, bIncludePath, bTextUnderImage);
                            destPage.UpdateContent();
                        }
                    }
                }
                oOtherDoc.Save(SaveFlags.Full);
                oOtherDoc.Close();
            }
        }

        /// <summary>
        /// Walks a content tree to find the highest image resolution per axis and whether every
        /// image and path is gray and every image is 1 bit per component. Elements other than
        /// images, paths, containers, groups and forms are skipped and affect nothing. Images at
        /// 300 by 300 and 150 by 600 DPI give a maximum of (300, 600).
        /// </summary>
        private void GetImageParams(Content content, ref Tuple<int, int> maxDpi, ref bool bIsGray, ref bool bIsBitonal)
        {
            Tuple<int, int> dpi = new Tuple<int, int>(0, 0);
            for (int i = 0; i < content.NumElements; i++)
            {
                using (Element element = content.GetElement(i))
                {
                    if (element is Image)
                    {
                        Image imageElement = element as Image;
                        // Any image not in DeviceGray clears the gray flag; any image with other
                        // than 1 bit per component clears the bitonal flag.
                        if (imageElement.ColorSpace.Name != ColorSpace.DeviceGray.Name)
                            bIsGray = false;
                        if (imageElement.BitsPerComponent != 1)
                            bIsBitonal = false;
                        dpi = GetImageDpi(imageElement);
                    }
                    else if (element is Path)
                    {
                        Path pathElement = element as Path;
                        // A path clears the gray flag when either its fill or its stroke color
                        // space is not DeviceGray; paths never clear the bitonal flag.
                        if (pathElement.GraphicState.FillColor.Space.Name != ColorSpace.DeviceGray.Name ||
                            pathElement.GraphicState.StrokeColor.Space.Name != ColorSpace.DeviceGray.Name)
                        {
                            bIsGray = false;
                        }
                        // Paths have no pixel size, so each one contributes 200 DPI on both axes.
                        dpi = new Tuple<int, int>(200, 200);
                    }
                    else if (element is Container)
                    {
                        using (Content containerContent = (element as Container).Content)
                        {
                            // Nested results are folded into dpi, which still holds the previous
                            // element's value, and the merge below then carries the maximum into
                            // maxDpi.
                            GetImageParams(containerContent, ref dpi, ref bIsGray, ref bIsBitonal);
                        }
                    }
                    else if (element is Group)
                    {
                        using (Content groupContent = (element as Group).Content)
                        {
                            GetImageParams(groupContent, ref dpi, ref bIsGray, ref bIsBitonal);
                        }
                    }
                    else if (element is Form)
                    {
                        using (Content formContent = (element as Form).Content)
                        {
                            GetImageParams(formContent, ref dpi, ref bIsGray, ref bIsBitonal);
                        }
                    }
                    else
                        continue;

                    // Per-axis maximum over everything seen so far at this level.
                    maxDpi = new Tuple<int, int>(Math.Max(maxDpi.Item1, dpi.Item1), Math.Max(maxDpi.Item2, dpi.Item2));
                }
            }
        }

        /// <summary>
        /// Effective DPI is pixels divided by placed size in inches. For example, a 2400 px wide
        /// image placed with Matrix.A = 576 points (8 in) gives 2400 * 72 / 576 = 300 DPI. The
        /// length of each matrix axis is used, so flipped and rotated placements are handled.
        /// </summary>
        private Tuple<int, int> GetImageDpi(Image img)
        {
            double inputImgWidth = img.Width * 72.0;
            double inputImgHeight = img.Height * 72.0;
            // For a 90-degree rotation the horizontal length sits in B: with A = 0 and B = 576 the
            // axis is still 576 points long.
            double xDPI = Math.Abs(inputImgWidth / Math.Sqrt(img.Matrix.A * img.Matrix.A + img.Matrix.B * img.Matrix.B));
            double yDPI = Math.Abs(inputImgHeight / Math.Sqrt(img.Matrix.C * img.Matrix.C + img.Matrix.D * img.Matrix.D));
            return new Tuple<int, int>((int)Math.Round(xDPI), (int)Math.Round(yDPI));
        }

        /// <summary>
        /// Keeps images, removes text and other leaf elements at every level, and removes paths
        /// only when bRemovePath is set.
        /// </summary>
        private void RemoveNonImageObjects(Content content, bool bRemovePath)
        {
            RemoveObjects(content, false, bRemovePath);
        }

        /// <summary>
        /// Removes images at every level, plus paths when bRemovePath is set; text and other leaf
        /// elements stay.
        /// </summary>
        private void RemoveImages(Content content, bool bRemovePath)
        {
            RemoveObjects(content, true, bRemovePath);
        }

        /// <summary>
        /// Sums the stream lengths of all images, recursing into containers, groups and forms; two
        /// images of 40000 and 25000 bytes give 65000. The total is an int.
        /// </summary>
        private int ComputeImagesSize(Content oContent)
        {
            int nSize = 0;
            for (int i = 0; i < oContent.NumElements; i++)
            {
                using (Element element = oContent.GetElement(i))
                {
                    if (element is Image)
                    {

                        Image imageElement = element as Image;
                        nSize += imageElement.Stream.Length;
                    }
                    else if (element is Container)
                    {
                        using (Content containerContent = (element as Container).Content)
                        {
                            nSize += ComputeImagesSize(containerContent);
                        }
                    }
                    else if (element is Group)
                    {
                        using (Content groupContent = (element as Group).Content)
                        {
                            nSize += ComputeImagesSize(groupContent);
                        }
                    }
                    else if (element is Form)
                    {
                        using (Content formContent = (element as Form).Content)
                        {
                            nSize += ComputeImagesSize(formContent);
                        }
                    }
                }
            }
            return nSize;
        }
        /// <summary>
        /// Removes leaf elements by kind at every nesting level; with bRemoveImage it removes
        /// images, otherwise every leaf that is neither an image nor a path. Paths go only with
        /// bRemovePath. Container, group and form elements are recursed into but never removed,
        /// even when left empty. Indices are collected first so removal does not disturb the scan.
        /// </summary>
        private void RemoveObjects(Content oContent, bool bRemoveImage, bool bRemovePath)
        {
            List<int> indicesToRemove = new List<int>();
            for (int i = 0; i < oContent.NumElements; i++)
            {
                using (Element element = oContent.GetElement(i))
                {
                    if (element is Image)
                    {
                        if (bRemoveImage)
                            indicesToRemove.Add(i);
                    }
                    else if (element is Path)
                    {
                        if (bRemovePath)
                            indicesToRemove.Add(i);
                    }
                    else if (element is Container)
                    {
                        using (Content containerContent = (element as Container).Content)
                        {
                            RemoveObjects(containerContent, bRemoveImage, bRemovePath);
                        }
                    }
                    else if (element is Group)
                    {
                        using (Content groupContent = (element as Group).Content)
                        {
                            RemoveObjects(groupContent, bRemoveImage, bRemovePath);
                        }
                    }
                    else if (element is Form)
                    {
                        using (Content formContent = (element as Form).Content)
                        {
                            RemoveObjects(formContent, bRemoveImage, bRemovePath);
                        }
                    }
                    else
                    {
                        if (!bRemoveImage)
                            indicesToRemove.Add(i);
                    }
                }
            }
            // The collected list is walked from its end so the highest index is removed first and
            // the lower indices still to be removed keep their positions.
            for (int i = indicesToRemove.Count - 1; i >= 0; i--)
            {
                using (var element = oContent.GetElement(i))
                {
                    oContent.RemoveElement(indicesToRemove[i]);
                }
            }
        }

        /// <summary>
        /// Writes the bitmap as BMP to the stream, the file path, or both. Returns true when the
        /// stream was written or the file exists after saving; with no stream and an empty path it
        /// writes nothing and returns false.
        /// </summary>
        private bool SaveBitmap(Stream outStream, string strCompositeImagePath, System.Drawing.Bitmap bmp)
        {
            var bSucceeded = false;
            if (outStream != null)
            {
                bmp.Save(outStream, System.Drawing.Imaging.ImageFormat.Bmp);
                bSucceeded = true;
            }
            if (!string.IsNullOrEmpty(strCompositeImagePath))
            {
                bmp.Save(strCompositeImagePath, System.Drawing.Imaging.ImageFormat.Bmp);
                if (!bSucceeded && File.Exists(strCompositeImagePath))
                    bSucceeded = true;
            }

            return bSucceeded;
        }

        /// <summary>
        /// Maps the six caller quality levels one to one onto the library's levels; any other value
        /// returns the enum's default value.
        /// </summary>
        private CompressQuality GetCompressQuality(DorvolinPdfDLCompressionQuality eDorvolinDLCompressionQuality)
        {
            CompressQuality oCompressQuality = default(CompressQuality);
            switch (eDorvolinDLCompressionQuality)
            {
                case DorvolinPdfDLCompressionQuality.Minimum:
                    oCompressQuality = CompressQuality.MinimumQuality; break;
                case DorvolinPdfDLCompressionQuality.Low:
                    oCompressQuality = CompressQuality.LowQuality; break;
                case DorvolinPdfDLCompressionQuality.Medium:
                    oCompressQuality = CompressQuality.MediumQuality; break;
                case DorvolinPdfDLCompressionQuality.High:
                    oCompressQuality = CompressQuality.HighQuality; break;
                case DorvolinPdfDLCompressionQuality.Maximum:
                    oCompressQuality = CompressQuality.MaximumQuality; break;
                case DorvolinPdfDLCompressionQuality.Lossless:
                    oCompressQuality = CompressQuality.Lossless; break;
            }
            return oCompressQuality;
        }

        /// <summary>
        /// Returns true as soon as an image is found at any nesting level; the loop condition stops
        /// the scan once a nested content reports one.
        /// </summary>
        private bool HasImageElement(Content content)
        {
            bool bHasImage = false;
            for (int i = 0; i < content.NumElements && !bHasImage; i++)
            {
                using (Element element = content.GetElement(i))
                {
                    if (element is Datalogics.PDFL.Image)
                    {
                        bHasImage = true;
                        break;
                    }
                    else if (element is Datalogics.PDFL.Container)
                    {
                        using (Content containerContent = (element as Container).Content)
                        {
                            bHasImage = HasImageElement(containerContent);
                        }
                    }
                    else if (element is Datalogics.PDFL.Group)
                    {
                        using (Content groupContent = (element as Group).Content)
                        {
                            bHasImage = HasImageElement(groupContent);
                        }
                    }
                    else if (element is Datalogics.PDFL.Form)
                    {
                        using (Content formContent = (element as Form).Content)
                        {
                            bHasImage = HasImageElement(formContent);
                        }
                    }
                }
            }
            return bHasImage;
        }
        /// <summary>
        /// Returns true when any text run, at any nesting level, has a non-whitespace character; a
        /// run of only spaces does not count, so a page with only blank text is treated as having
        /// no text.
        /// </summary>
        private bool HasTextElement(Content content)
        {
            bool bHasTextElement = false;
            for (int i = 0; i < content.NumElements && !bHasTextElement; i++)
            {
                using (Element element = content.GetElement(i))
                {
                    if (element is Text)
                    {
                        Text textElement = (Text)element;
                        for (int j = 0; j < textElement.NumberOfRuns; j++)
                        {
                            using (TextRun runElement = textElement.GetRun(j))
                            {
                                bHasTextElement = runElement.Text.Trim().Length > 0;
                            }
                            if (bHasTextElement)
                                break;
                        }
                    }
                    else if (element is Container)
                    {
                        using (Content containerContent = (element as Container).Content)
                        {
                            bHasTextElement = HasTextElement(containerContent);
                        }
                    }
                    else if (element is Group)
                    {
                        using (Content groupContent = (element as Group).Content)
                        {
                            bHasTextElement = HasTextElement(groupContent);
                        }
                    }
                    else if (element is Form)
                    {
                        using (Content formContent = (element as Form).Content)
                        {
                            bHasTextElement = HasTextElement(formContent);
                        }
                    }
                }
            }
            return bHasTextElement;
        }

        /// <summary>
        /// Judges by extension only, ignoring case, so "doc.PDF" passes; the file's content is not
        /// inspected and a path with no extension fails.
        /// </summary>
        private bool IsPDF(string strPath)
        {
            string strExt = System.IO.Path.GetExtension(strPath);
            return string.Compare(strExt.Trim(), ".pdf", true) == 0;
        }

        /// <summary>
        /// Full save always; Linearized is added when the opened document was linearized or the
        /// last InsertPages source was.
        /// </summary>
        private SaveFlags GenerateSaveFlags()
        {
            return m_bIsLinearized || m_bInsertedLinearizedDocument ? SaveFlags.Full | SaveFlags.Linearized : SaveFlags.Full;
        }

        /// <summary>
        /// Two specific library error codes are ignored so page operations continue; every other
        /// library error is rethrown.
        /// </summary>
        private void HandleException(LibraryException ex)
        {
            if (ex.ErrorCode == 1074855937 || ex.ErrorCode == 1074855942)
            {
                return;
            }
            throw ex;
        }

        /// <summary>
        /// Moves pdfx: attributes out of the XMP packet into the Info dictionary. Each match is
        /// removed from the XMP text, including identical repeats, its name and value are recorded,
        /// and the search restarts from the top until nothing matches. pdfx:Job="A1" becomes Info
        /// key Job with string value A1. Any error is ignored.
        /// </summary>
        private void FixXMPCompliance(Datalogics.PDFL.Document oDocument)
        {
            try
            {
                List<Tuple<string, string>> nameValuePairs = new List<Tuple<string, string>>();
                string regex = "pdfx:[A-Za-z0-9]+=\"[^\"]*\"";

                string processedXmpMetadata = oDocument.XMPMetadata;
                Regex re = new Regex(regex);
                Match match = re.Match(processedXmpMetadata);
                while (match.Success)
                {
                    processedXmpMetadata = processedXmpMetadata.Replace(match.Value, "");
                    // The value is the text after the first equals sign with its surrounding
                    // quotes trimmed.
                    string value = match.Value.Substring(match.Value.IndexOf("=") + 1);
                    value = value.Trim(new char[] { '"' });
                    // The name is the match with the pdfx: prefix dropped, cut at the equals sign.
                    string name = match.Value.Replace("pdfx:", "");
                    name = name.Substring(0, name.IndexOf("="));
                    nameValuePairs.Add(new Tuple<string, string>(name, value));
                    match = re.Match(processedXmpMetadata);
                }
                // The cleaned XMP is written back before the Info entries are added.
                oDocument.XMPMetadata = processedXmpMetadata;
                foreach (var pair in nameValuePairs)
                {
                    oDocument.InfoDict.Put(new PDFName(pair.Item1, oDocument, false), new PDFString(pair.Item2, oDocument, false, false));
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Finds every indirect XObject stream flagged ImageMask true through FindImageMaskProc and
        /// removes the ColorSpace entry from each stream dictionary. The search runs over the
        /// wrapped document held in m_oDocument.
        /// </summary>
        private void FixImageMaskCompliance(Datalogics.PDFL.Document oDocument)
        {
            using (FindImageMaskProc oFindImageMaskProc = new FindImageMaskProc())
            {
                m_oDocument.EnumIndirectPDFObjects(oFindImageMaskProc);
                if (oFindImageMaskProc.m_oImageMask.Count > 0)
                {
                    for (int i = 0; i < oFindImageMaskProc.m_oImageMask.Count; i++)
                    {
                        using (PDFStream strmObj = (PDFStream)m_oDocument.FindPDFObjectByID(oFindImageMaskProc.m_oImageMask[i]))
                        {
                            using (PDFDict strmDict = strmObj.Dict)
                            {
                                using (PDFBoolean imgMaskObj = (PDFBoolean)strmDict.Get("ImageMask"))
                                {
                                    if (imgMaskObj != null)
                                    {
                                        if (imgMaskObj.Value)
                                        {
                                            strmDict.Remove("ColorSpace");
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Maps the caller's object-compression setting onto the library's; any unmatched value
        /// falls back to maximum compression.
        /// </summary>
        private ObjectCompressionType GetObjectCompressionType(DorvolinObjectCompressionType eDorvolinObjectCompressionType)
        {
            ObjectCompressionType oObjectCompressionType = ObjectCompressionType.MaximumCompression;
            switch (eDorvolinObjectCompressionType)
            {
                case DorvolinObjectCompressionType.None:
                    oObjectCompressionType = ObjectCompressionType.RemoveCompression;
                    break;
                case DorvolinObjectCompressionType.Structure:
                    oObjectCompressionType = ObjectCompressionType.Compress;
                    break;
                case DorvolinObjectCompressionType.LeaveUnchanged:
                    oObjectCompressionType = ObjectCompressionType.NoChange;
                    break;
                case DorvolinObjectCompressionType.All:
                    oObjectCompressionType = ObjectCompressionType.MaximumCompression;
                    break;
            }
            return oObjectCompressionType;
        }

        /// <summary>
        /// Enumeration callback that records the object IDs of XObject streams whose ImageMask
        /// entry is true; returning true keeps the enumeration going over every indirect object.
        /// </summary>
        private class FindImageMaskProc : PDFObjectEnumProc
        {
            /// <summary>
            /// IDs collected during enumeration, read afterwards by FixImageMaskCompliance.
            /// </summary>
            public List<int> m_oImageMask = new List<int>();

            public override bool Call(PDFObject pdfObject, PDFObject pdfObjectValue)
            {
                using (PDFObject type = pdfObject)
                {
                    if (pdfObject is PDFStream)
                    {
                        PDFStream strmObj = (PDFStream)pdfObject;
                        using (PDFDict strmDict = strmObj.Dict)
                        {
                            using (PDFObject typeObj = strmDict.Get("Type"))
                            {
                                if (typeObj != null && typeObj is PDFName)
                                {
                                    PDFName typeName = (PDFName)typeObj;
                                    if (typeName.Value == "XObject")
                                    {
                                        using (PDFObject imageMaskObj = strmDict.Get("ImageMask"))
                                        {
                                            if (imageMaskObj != null)
                                            {
                                                if (((PDFBoolean)imageMaskObj).Value)
                                                {
                                                    m_oImageMask.Add(pdfObject.ID);
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                return true;
            }

        }

        /// <summary>
        /// Makes sure the catalog has a Names dictionary holding an EmbeddedFiles entry, creating
        /// either as a new indirect dictionary when missing. Returns true only when EmbeddedFiles
        /// was added; false when it already existed or when Names is present but is not a
        /// dictionary.
        /// </summary>
        private bool CheckAndFixEmbeddedFilesElement()
        {
            using(PDFName pdfNameNames = new PDFName("Names", m_oDocument, true))
            {
                var keys = m_oDocument.Root.Keys;
                // Keys are compared as PDF names, so only an exact Names key counts as present.
                if (!keys.Any(k => k.Equals(pdfNameNames)))
                {
                    using (PDFDict namesNewDict = new PDFDict(m_oDocument, true))
                    {
                        m_oDocument.Root.Put(pdfNameNames, namesNewDict);
                    }
                }

                using (PDFDict oNamesDict = m_oDocument.Root.Get(pdfNameNames) as PDFDict)
                {
                    if (oNamesDict != null)
                    {
                        using (PDFName pdfNameEmbbededFiles = new PDFName("EmbeddedFiles", m_oDocument, true))
                        {
                            var nameDictkeys = oNamesDict.Keys;
                            if (!nameDictkeys.Any(k => k.Equals(pdfNameEmbbededFiles)))
                            {
                                using (PDFDict efdict = new PDFDict(m_oDocument, true))
                                {
                                    oNamesDict.Put(pdfNameEmbbededFiles, efdict);
                                }
                                return true;
                            }
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Wraps each top-level image and path on every page in a new container tagged Artifact and
        /// returns how many were wrapped. Elements nested inside containers, groups or forms are
        /// not visited. Pages are bounded by the cached PageCount.
        /// </summary>
        private int CheckAndFixArtifactContent()
        {
            int n = 0;
            for (int i = 0; i < PageCount; i++)
            {
                Page page = m_oDocument.GetPage(i);
                Content content = page.Content;
                // The walk runs from the last element down so each replacement happens at an index
                // that later steps do not revisit.
                for (int j = content.NumElements; j > 0; )
                {
                    --j;
                    Element element = content.GetElement(j);
                    if (element is Image || element is Path)
                    {
                        using (Container c = new Container())
                        {
                            c.MarkedContentTag = "Artifact";
                            using (Content cc = new Content())
                            {
                                cc.AddElement(element);
                                c.Content = cc;
                            }

                            content.RemoveElement(j);
                            // After the removal, adding after index j - 1 places the container in
                            // slot j, where the element was; for j = 0 that is -1, before the
                            // first element.
                            content.AddElement(c, j - 1);
                        }
                        ++n;
                    }
                }
                page.UpdateContent();
            }
            return n;
        }

        /// <summary>
        /// Gives every link annotation with empty Contents a description. A destination link gets
        /// its destination's text form; a URI action link gets its URI string, or the literal "uri"
        /// when no string URI is stored. Links with other actions are left unchanged. Returns the
        /// number of links counted as fixed.
        /// </summary>
        private int CheckAndFixLinkAnnotInPDFUA1()
        {
            int n = 0;
            for (int i = 0; i < m_oDocument.NumPages; i++)
            {
                Page page = m_oDocument.GetPage(i);
                for (int j = 0; j < page.NumAnnotations; j++)
                {
                    Annotation annot = page.GetAnnotation(j);
                    if (annot is LinkAnnotation)
                    {
                        LinkAnnotation linkAnnot = annot as LinkAnnotation;
                        string content = linkAnnot.Contents;
                        if (string.IsNullOrEmpty(content))
                        {
                            if (linkAnnot.Destination != null)
                            {
                                linkAnnot.Contents = linkAnnot.Destination.ToString();
                                ++n;
                            }
                            else if (linkAnnot.Action != null && linkAnnot.Action.Subtype == "URI")
                            {
                                PDFDict dict = linkAnnot.Action.PDFDict;
                                if (dict != null)
                                {
                                    PDFString uri = dict.Get("URI") as PDFString;
                                    linkAnnot.Contents = uri != null ? uri.Value : "uri";
                                }
                                ++n;
                            }
                        }
                    }
                }
            }
            return n;
        }

        /// <summary>
        /// Adds an RGB output intent to the catalog when it has no OutputIntents array. The ICC
        /// profile is read from Color/Profiles under the library's resource directory, or under a
        /// Resources folder beside this assembly when none is set. The intent dictionary has
        /// subtype GTS_PDFA1 and a profile stream with N = 3 components. An existing entry of
        /// another type is replaced, and a missing profile file makes FileStream throw.
        /// </summary>
        private void FixPDDeviceRGB(Document doc)
        {
            PDFDict root = doc.Root;
            PDFArray oi = root.Get("OutputIntents") as PDFArray;
            if (oi == null)
            {
                string resourceDirectory = Library.ResourceDirectory;
                if (string.IsNullOrEmpty((resourceDirectory)))
                {
                    string binPath = System.Reflection.Assembly.GetExecutingAssembly().Location;
                    resourceDirectory = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(binPath), "Resources");
                }

                string profileFile = System.IO.Path.Combine(resourceDirectory, "Color") + System.IO.Path.DirectorySeparatorChar + "Profiles" + System.IO.Path.DirectorySeparatorChar + "AdobeRGB1998.icc";
                using (PDFArray oia = new PDFArray(doc, false))
                {
                    using (FileStream fileStream = new FileStream(profileFile, FileMode.Open, FileAccess.Read, FileShare.Read))
                    {
                        using (PDFStream profileStream = new PDFStream(fileStream, doc, null, null))
                        {
                            using (PDFDict oidict = new PDFDict(doc, false))
                            {
                                using (PDFString outputCondition = new PDFString("Default RGB colour space", doc, false, false))
                                using (PDFString condIdent = new PDFString("sRGB", doc, false, false))
                                using (PDFString regName = new PDFString("http://www.color.org", doc, false, false))
                                using (PDFName sname = new PDFName("GTS_PDFA1", doc, false))
                                using (PDFName oitype = new PDFName("OutputIntent", doc, false))
                                using (PDFInteger intObj = new PDFInteger(3, doc, false))
                                {
                                    profileStream.Dict.Put("N", intObj);
                                    oidict.Put("DestOutputProfile", profileStream);
                                    oidict.Put("OutputCondition", outputCondition);
                                    oidict.Put("OutputConditionIdentifier", condIdent);
                                    oidict.Put("RegistryName", regName);
                                    oidict.Put("S", sname);
                                    oidict.Put("Type", oitype);
                                    // The dictionary is placed in the new array, and the array
                                    // becomes the catalog's OutputIntents entry.
                                    oia.Add(oidict);                                    
                                    doc.Root.Put("OutputIntents", oia);
                                }
                            }
                        }
                    }
                }
            }
        }

        #endregion Private Method

        #region Proteccted members
        /// <summary>
        /// Null after a failed open; CompressWithDatalogicsToFile replaces it with the optimized
        /// output for PDF/A documents.
        /// </summary>
        protected Document m_oDocument;
        #endregion Proteccted members

        #region Private Members
        /// <summary>
        /// Size threshold in bytes for font flattening, combined with a page count above 10: 12
        /// pages at 5000000 bytes enables it, while 12 pages at 3000000 bytes or 8 pages of any
        /// size do not.
        /// </summary>
        private const long MaxOriginalLengthWithFullContentOptimization = 4194304L;
        private bool m_bIsPDFA;
        private char m_chConformance;
        private int m_nPart;
        private int m_nPageCount;
        /// <summary>
        /// Byte length of the source file or stream at open time; 0 when a path did not exist.
        /// </summary>
        private long m_lOriginalLength;
        /// <summary>
        /// Linearization of the document as opened; together with the next field it adds the
        /// Linearized save flag.
        /// </summary>
        private bool m_bIsLinearized;
        /// <summary>
        /// Set by each InsertPages call from its source document, so only the latest insertion
        /// counts.
        /// </summary>
        private bool m_bInsertedLinearizedDocument;
        /// <summary>
        /// PDF/UA part from XMP; 0 when absent or not a number.
        /// </summary>
        private int m_nPDFUAId;
        #endregion Private Members
    }
}
