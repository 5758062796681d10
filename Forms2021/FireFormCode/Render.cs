using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.IO;
using System.Runtime.InteropServices;
using Docnet.Core;
using Docnet.Core.Models;
using Docnet.Core.Readers;

namespace FireFormCode
{
    /// <summary>
    /// Prints PDF files on the default printer: every page of every file, in order, as one print
    /// job. Each page is rendered to an image (PDFium, through Docnet.Core) and drawn shifted by
    /// the offset and grown by the size offset (both in hundredths of an inch), so the text lands
    /// on the boxes of pre-printed paper. The files are deleted once printed.
    /// </summary>
    public class Render
    {
        /// <summary>Resolution at which the pages are rendered for the printer.</summary>
        public const int Dpi = 150;

        private readonly List<string> files;
        private readonly Point offset;
        private readonly Size sizeOffset;

        public Render(List<string> files, Point offset, Size sizeOffset)
        {
            this.files = files ?? throw new ArgumentNullException(nameof(files));
            this.offset = offset;
            this.sizeOffset = sizeOffset;
        }

        public void PrintPdf()
        {
            try
            {
                PrintPages();
            }
            finally
            {
                // The page files are temporary (Generate.SaveToFiles); nothing keeps them.
                foreach (string file in files)
                    File.Delete(file);
            }
        }

        private void PrintPages()
        {
            var pages = new List<KeyValuePair<string, int>>();
            foreach (string file in files)
            {
                using (IDocReader reader = Open(file))
                {
                    for (int i = 0; i < reader.GetPageCount(); i++)
                        pages.Add(new KeyValuePair<string, int>(file, i));
                }
            }
            if (pages.Count == 0)
                return;
            int next = 0;
            using (var document = new PrintDocument())
            {
                document.DocumentName = Path.GetFileName(files[0]);
                document.PrintPage += (sender, e) =>
                {
                    using (Bitmap page = RenderPage(pages[next].Key, pages[next].Value))
                    {
                        // Page size in hundredths of an inch, the unit of the printer's graphics.
                        float width = page.Width * 100f / Dpi + sizeOffset.Width;
                        float height = page.Height * 100f / Dpi + sizeOffset.Height;
                        e.Graphics.DrawImage(page, offset.X, offset.Y, width, height);
                    }
                    next++;
                    e.HasMorePages = next < pages.Count;
                };
                document.Print();
            }
        }

        /// <summary>One page (from 0) of a PDF file as an image at Dpi, on white.</summary>
        public static Bitmap RenderPage(string file, int index)
        {
            using (IDocReader reader = Open(file))
            using (IPageReader pageReader = reader.GetPageReader(index))
            {
                int w = pageReader.GetPageWidth(), h = pageReader.GetPageHeight();
                byte[] bgra = pageReader.GetImage(RenderFlags.RenderAnnotations);
                using (var bitmap = new Bitmap(w, h, PixelFormat.Format32bppArgb))
                {
                    BitmapData data = bitmap.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb);
                    for (int y = 0; y < h; y++)
                        Marshal.Copy(bgra, y * w * 4, data.Scan0 + y * data.Stride, w * 4);
                    bitmap.UnlockBits(data);
                    return OnWhite(bitmap);
                }
            }
        }

        private static IDocReader Open(string file)
        {
            return DocLib.Instance.GetDocReader(File.ReadAllBytes(file), new PageDimensions(Dpi / 72.0));
        }

        // PDFium leaves the paper transparent; printers want it white.
        private static Bitmap OnWhite(Bitmap transparent)
        {
            var page = new Bitmap(transparent.Width, transparent.Height, PixelFormat.Format24bppRgb);
            using (Graphics g = Graphics.FromImage(page))
            {
                g.Clear(Color.White);
                g.DrawImage(transparent, 0, 0, transparent.Width, transparent.Height);
            }
            return page;
        }
    }
}

namespace FireFormInterfaces
{
    /// <summary>The printer under the name some print classes use.</summary>
    public class Render : FireFormCode.Render
    {
        public Render(System.Collections.Generic.List<string> files, System.Drawing.Point offset, System.Drawing.Size sizeOffset) : base(files, offset, sizeOffset)
        {
        }
    }
}
