using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using LanviLor;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;
using PdfSharp.Pdf.AcroForms;
using PdfSharp.Pdf.Advanced;
using PdfSharp.Pdf.IO;

namespace FireFormCode
{
    /// <summary>
    /// Fills a one-page PDF template (AcroForm) once for each page of data and collects the pages
    /// in one document. The fields of page n become the kids of a field named "Page" + n, so pages
    /// keep their own values while every field keeps its template name.
    /// </summary>
    public class Generate
    {
        /// <summary>The one format of dates on the forms.</summary>
        public const string DateFormat = "MM/dd/yyyy";

        private readonly byte[] template;
        private readonly bool isDraft;
        private readonly bool flatten;
        private readonly List<byte[]> pages = new List<byte[]>();

        public Generate(Stream template, bool isDraft, bool flatten)
        {
            if (template == null)
                throw new ArgumentNullException(nameof(template), "The PDF template of this form is missing: no embedded resource has the print class's RESOURCE_NAME.");
            using (var ms = new MemoryStream())
            {
                template.CopyTo(ms);
                this.template = ms.ToArray();
            }
            this.isDraft = isDraft;
            this.flatten = flatten;
            FontResolver.Register();
        }

        /// <summary>
        /// Appends one copy of the template page with the fields of that name filled. Names the
        /// template lacks are skipped. Returns the number of the new page (from 1).
        /// </summary>
        public int ApplyDataToPage(List<FieldData> data)
        {
            int number = pages.Count + 1;
            using (PdfDocument doc = PdfReader.Open(new MemoryStream(template), PdfDocumentOpenMode.Modify))
            {
                PdfAcroForm form = doc.AcroForm;
                if (form != null)
                {
                    foreach (FieldData field in data ?? new List<FieldData>())
                    {
                        PdfAcroField acroField = form.Fields[field.Name];
                        if (acroField is PdfCheckBoxField checkBox)
                            checkBox.Checked = field.ObjectValue is bool b && b;
                        else if (acroField is PdfTextField text)
                            text.Text = Format(field.ObjectValue);
                    }
                }
                if (flatten)
                    Flatten(doc);
                else if (form != null)
                    NestFields(doc, form, "Page" + number);
                if (isDraft)
                    MarkDraft(doc.Pages[0]);
                var page = new MemoryStream();
                doc.Save(page, false);
                pages.Add(page.ToArray());
            }
            return number;
        }

        /// <summary>Saves the whole document (every applied page) to one file.</summary>
        public void Save(string path)
        {
            using (PdfDocument doc = Combine(pages))
                doc.Save(path);
        }

        /// <summary>Saves one file for each page, in page order, and returns their paths.</summary>
        public List<string> SaveToFiles()
        {
            var files = new List<string>();
            foreach (byte[] page in pages)
            {
                string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".pdf");
                using (PdfDocument doc = Combine(new List<byte[]> { page }))
                    doc.Save(path);
                files.Add(path);
            }
            return files;
        }

        /// <summary>Text of a value as the forms show it: decimals with two places, dates in
        /// DateFormat, null empty.</summary>
        public static string Format(object value)
        {
            switch (value)
            {
                case null: return "";
                case decimal d: return d.ToString("0.00", CultureInfo.InvariantCulture);
                case DateTime t: return t.ToString(DateFormat, CultureInfo.InvariantCulture);
                case bool b: return b ? "X" : "";
                default: return Convert.ToString(value, CultureInfo.InvariantCulture);
            }
        }

        private static void MarkDraft(PdfPage page)
        {
            using (XGraphics gfx = XGraphics.FromPdfPage(page, XGraphicsPdfPageOptions.Append))
            {
                var font = new XFont(FontResolver.Family, 72, XFontStyleEx.Bold);
                gfx.TranslateTransform(page.Width.Point / 2, page.Height.Point / 2);
                gfx.RotateTransform(-45);
                gfx.DrawString("DRAFT", font, new XSolidBrush(XColor.FromArgb(96, 200, 0, 0)), 0, 0, XStringFormats.Center);
            }
        }

        /// <summary>
        /// Draws every field's appearance (its value as shown) into the page content and removes
        /// the fields, so nothing is left to edit.
        /// </summary>
        private static void Flatten(PdfDocument doc)
        {
            PdfPage page = doc.Pages[0];
            PdfArray annots = page.Elements.GetArray("/Annots");
            if (annots != null)
            {
                PdfDictionary resources = page.Elements.GetDictionary("/Resources");
                if (resources == null)
                    page.Elements["/Resources"] = resources = new PdfDictionary(doc);
                PdfDictionary xObjects = resources.Elements.GetDictionary("/XObject");
                if (xObjects == null)
                    resources.Elements["/XObject"] = xObjects = new PdfDictionary(doc);
                var content = new StringBuilder("Q\n");
                foreach (PdfItem item in annots.Elements.ToArray())
                {
                    var widget = (item is PdfReference r ? r.Value : item) as PdfDictionary;
                    if (widget == null || widget.Elements.GetName("/Subtype") != "/Widget")
                        continue;
                    annots.Elements.Remove(item);
                    PdfDictionary appearance = Appearance(widget);
                    if (appearance == null || appearance.Reference == null)
                        continue;
                    PdfRectangle rect = widget.Elements.GetRectangle("/Rect");
                    PdfRectangle box = appearance.Elements.GetRectangle("/BBox");
                    string name = "/Field" + xObjects.Elements.Count;
                    xObjects.Elements[name] = appearance.Reference;
                    content.AppendFormat(CultureInfo.InvariantCulture, "q 1 0 0 1 {0} {1} cm {2} Do Q\n", rect.X1 - box.X1, rect.Y1 - box.Y1, name);
                }
                // The template's own content is closed in q ... Q so that it can't move the fields.
                page.Contents.PrependContent().CreateStream(Encoding.ASCII.GetBytes("q\n"));
                page.Contents.AppendContent().CreateStream(Encoding.ASCII.GetBytes(content.ToString()));
            }
            doc.Internals.Catalog.Elements.Remove("/AcroForm");
        }

        // The normal appearance of a widget; for a check box the one of its state (/AS).
        private static PdfDictionary Appearance(PdfDictionary widget)
        {
            PdfDictionary ap = widget.Elements.GetDictionary("/AP");
            PdfItem normal = ap?.Elements["/N"];
            var dictionary = (normal is PdfReference r ? r.Value : normal) as PdfDictionary;
            if (dictionary == null || dictionary.Stream != null)
                return dictionary;
            PdfItem state = dictionary.Elements[widget.Elements.GetName("/AS")];
            return (state is PdfReference s ? s.Value : state) as PdfDictionary;
        }

        /// <summary>Puts every top-level field under one new field of the given name.</summary>
        private static void NestFields(PdfDocument doc, PdfAcroForm form, string parentName)
        {
            PdfArray fields = form.Elements.GetArray(PdfAcroForm.Keys.Fields);
            var parent = new PdfDictionary(doc);
            doc.Internals.AddObject(parent);
            parent.Elements[PdfAcroField.Keys.T] = new PdfString(parentName);
            var kids = new PdfArray(doc);
            foreach (PdfItem item in fields.Elements)
            {
                if (item is PdfReference r && r.Value is PdfDictionary kid)
                {
                    kid.Elements[PdfAcroField.Keys.Parent] = parent.Reference;
                    kids.Elements.Add(r);
                }
            }
            parent.Elements[PdfAcroField.Keys.Kids] = kids;
            fields.Elements.Clear();
            fields.Elements.Add(parent.Reference);
        }

        /// <summary>
        /// One document of the given single-page documents. The form dictionary (defaults and
        /// field list) is rebuilt from the pages' fields.
        /// </summary>
        private PdfDocument Combine(List<byte[]> singlePages)
        {
            var result = new PdfDocument();
            PdfArray fields = null;
            foreach (byte[] bytes in singlePages)
            {
                using (PdfDocument source = PdfReader.Open(new MemoryStream(bytes), PdfDocumentOpenMode.Import))
                {
                    PdfPage page = result.AddPage(source.Pages[0]);
                    if (flatten) continue;
                    if (fields == null)
                        fields = CreateForm(result, source);
                    // The imported widgets point at their (imported) parent field.
                    var annots = page.Elements.GetArray("/Annots");
                    if (annots == null) continue;
                    foreach (PdfItem item in annots.Elements)
                    {
                        if (item is PdfReference r && r.Value is PdfDictionary widget)
                        {
                            widget.Elements["/P"] = page.Reference;
                            PdfReference parent = widget.Elements[PdfAcroField.Keys.Parent] as PdfReference;
                            if (parent != null && !fields.Elements.Contains(parent))
                                fields.Elements.Add(parent);
                        }
                    }
                }
            }
            return result;
        }

        private static PdfArray CreateForm(PdfDocument result, PdfDocument source)
        {
            var form = new PdfDictionary(result);
            var fields = new PdfArray(result);
            form.Elements[PdfAcroForm.Keys.Fields] = fields;
            PdfDictionary sourceForm = source.Internals.Catalog.Elements.GetDictionary("/AcroForm");
            if (sourceForm != null)
            {
                foreach (string key in new[] { "/DA", "/DR" })
                {
                    PdfItem value = sourceForm.Elements[key];
                    if (value is PdfReference r) value = r.Value;
                    if (value is PdfDictionary d)
                        value = ImportDictionary(result, d);
                    if (value != null) form.Elements[key] = value;
                }
            }
            result.Internals.AddObject(form);
            result.Internals.Catalog.Elements["/AcroForm"] = form.Reference;
            return fields;
        }

        // The default resources are plain dictionaries of standard fonts: copied by value.
        private static PdfDictionary ImportDictionary(PdfDocument owner, PdfDictionary source)
        {
            var copy = new PdfDictionary(owner);
            foreach (KeyValuePair<string, PdfItem> pair in source.Elements)
            {
                PdfItem value = pair.Value is PdfReference r ? r.Value : pair.Value;
                if (value is PdfDictionary d && d.Stream == null)
                    copy.Elements[pair.Key] = ImportDictionary(owner, d);
                else if (!(value is PdfObject))
                    copy.Elements[pair.Key] = value;
            }
            return copy;
        }

        /// <summary>
        /// Fonts for PDFsharp where the platform has none it can find (Linux): the fonts that ship
        /// with PDFsharp (PdfSharp.WPFonts).
        /// </summary>
        public class FontResolver : IFontResolver
        {
            public const string Family = "Segoe WP";

            public static void Register()
            {
                if (GlobalFontSettings.FontResolver == null && GlobalFontSettings.FallbackFontResolver == null)
                    GlobalFontSettings.FallbackFontResolver = new FontResolver();
            }

            public FontResolverInfo ResolveTypeface(string familyName, bool bold, bool italic)
            {
                return new FontResolverInfo(bold ? "SegoeWPBold" : "SegoeWP");
            }

            public byte[] GetFont(string faceName)
            {
                return faceName == "SegoeWPBold" ? PdfSharp.WPFonts.FontDataHelper.SegoeWPBold : PdfSharp.WPFonts.FontDataHelper.SegoeWP;
            }
        }
    }
}
