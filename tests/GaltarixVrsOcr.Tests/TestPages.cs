/*
 * Produces page images for the OCR tests and extracts text from the documents the engine writes.
 * Draw renders one line of black text on a white bitmap; SavePng stores it directly, and SaveTiff
 * writes a multi-page bilevel TIFF by hand, thresholding each drawn page to one bit per pixel.
 * ReadText sends PDFs to the pdftotext tool and reads DOCX, XLSX and PPTX files as zip archives of
 * XML parts.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Xml.Linq;

namespace GaltarixVrsOcr.Tests
{
    /// <summary>
    /// Makes page images with drawn text, and reads the text back out of the documents the engine
    /// writes.
    /// </summary>
    internal static class TestPages
    {
        public static Bitmap Draw(string strText)
        {
            // Every page is 1000 by 200 pixels at 150 dpi, with 36-pixel text placed at (60, 70),
            // well inside the page.
            Bitmap page = new Bitmap(1000, 200);
            page.SetResolution(150, 150);
            using (Graphics graphics = Graphics.FromImage(page))
            using (Font font = new Font(FontFamily.GenericSansSerif, 36, GraphicsUnit.Pixel))
            {
                graphics.Clear(Color.White);
                graphics.DrawString(strText, font, Brushes.Black, 60, 70);
            }
            return page;
        }

        public static string SavePng(string strPath, string strText)
        {
            using (Bitmap page = Draw(strText))
            {
                page.Save(strPath, System.Drawing.Imaging.ImageFormat.Png);
            }
            return strPath;
        }

        /// <summary>
        /// An uncompressed black-and-white TIFF, as scanners write them, with a page per text (Mono's
        /// System.Drawing can't write more than one page).
        /// </summary>
        public static string SaveTiff(string strPath, params string[] arrTexts)
        {
            using (BinaryWriter writer = new BinaryWriter(File.Create(strPath)))
            {
                // Header: II marks little-endian byte order, 42 is the TIFF magic number, and the
                // first directory starts at offset 8, straight after this 8-byte header.
                writer.Write((ushort)0x4949);
                writer.Write((ushort)42);
                writer.Write(8u);
                for (int i = 0; i < arrTexts.Length; ++i)
                {
                    using (Bitmap page = Draw(arrTexts[i]))
                    {
                        // Rows are padded to whole bytes: (1000 + 7) / 8 = 125 bytes a row, so a
                        // page's strip is 125 * 200 = 25000 bytes.
                        int nRowBytes = (page.Width + 7) / 8;
                        // Pixel data follows the directory: 2 bytes of entry count, 8 entries of
                        // 12 bytes and a 4-byte next-directory offset; for the first page at
                        // offset 8 that gives 8 + 2 + 96 + 4 = 110.
                        uint nData = (uint)writer.BaseStream.Position + 2 + 8 * 12 + 4;
                        uint nSize = (uint)(nRowBytes * page.Height);
                        writer.Write((ushort)8);
                        // Width, height, 1 bit, no compression, 1 is black, strip offset, 1 sample,
                        // strip size (a SHORT sits in the first two bytes, as a little-endian LONG
                        // puts it).
                        foreach (uint[] entry in new[]
                        {
                            new uint[] { 256, 4, (uint)page.Width }, new uint[] { 257, 4, (uint)page.Height }, new uint[] { 258, 3, 1 },
                            new uint[] { 259, 3, 1 }, new uint[] { 262, 3, 0 }, new uint[] { 273, 4, nData },
                            new uint[] { 277, 3, 1 }, new uint[] { 279, 4, nSize }
                        })
                        {
                            // Each entry is tag, type (3 for SHORT, 4 for LONG), a count of 1 and
                            // the value written as four bytes.
                            writer.Write((ushort)entry[0]);
                            writer.Write((ushort)entry[1]);
                            writer.Write(1u);
                            writer.Write(entry[2]);
                        }
                        // Links to the next page's directory, which starts right after this page's
                        // data (110 + 25000 = 25110 for the second page), or ends the chain with 0
                        // on the last page.
                        writer.Write(i + 1 < arrTexts.Length ? nData + nSize : 0u);
                        for (int y = 0; y < page.Height; ++y)
                        {
                            byte[] arrRow = new byte[nRowBytes];
                            for (int x = 0; x < page.Width; ++x)
                            {
                                // Dark pixels become set bits, matching photometric value 0, where
                                // 1 is black.
                                if (page.GetPixel(x, y).R < 128)
                                {
                                    // Bits fill from the most significant end: pixel 9 goes into
                                    // byte 1 as 0x40.
                                    arrRow[x / 8] |= (byte)(0x80 >> (x % 8));
                                }
                            }
                            writer.Write(arrRow);
                        }
                    }
                }
            }
            return strPath;
        }

        /// <summary>The text of a PDF (pdftotext), or of the text runs of a DOCX, XLSX or PPTX.</summary>
        public static string ReadText(string strPath)
        {
            if (strPath.EndsWith(".pdf"))
            {
                // The - argument makes pdftotext write to standard output, which is redirected and
                // read here.
                using (Process process = Process.Start(new ProcessStartInfo("pdftotext", "\"" + strPath + "\" -") { UseShellExecute = false, RedirectStandardOutput = true }))
                {
                    // Reading to the end before WaitForExit keeps the child process from blocking
                    // on a full output pipe.
                    string strText = process.StandardOutput.ReadToEnd();
                    process.WaitForExit();
                    return strText;
                }
            }
            using (ZipArchive zip = ZipFile.OpenRead(strPath))
            {
                // Only XML parts under word/, xl/worksheets/ and ppt/slides/ are read, ordered by
                // entry name, and every element whose local name is t adds its text, so the runs
                // of all parts come out joined by line breaks.
                return string.Join("\n", zip.Entries
                    .Where(entry => entry.FullName.EndsWith(".xml") && (entry.FullName.StartsWith("word/") || entry.FullName.StartsWith("xl/worksheets/") || entry.FullName.StartsWith("ppt/slides/")))
                    .OrderBy(entry => entry.FullName)
                    .SelectMany(entry => XDocument.Load(entry.Open()).Descendants().Where(element => element.Name.LocalName == "t"))
                    .Select(element => element.Value));
            }
        }
    }
}
