using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using PdfSharp.Drawing;
using PdfSharp.Pdf;

namespace TemplateMaker
{
    /// <summary>
    /// Writes a plain one-page (US Letter) form template: the title at the top and the slots
    /// below, one above the other. A slot holds one field per name, named as the print classes
    /// fill it: a name holding "#" gets the slot number appended, another name is one field
    /// shared by all slots. Check boxes for the names of bool values, text fields for the rest.
    /// Each field has its name (without the slot number, underscores as spaces) in small type
    /// on its left, so that a filled form can be read.
    /// </summary>
    public static class TemplateWriter
    {
        private const double Width = 612, Height = 792, Margin = 36, Top = 60, Columns = 3;

        public static void Write(string path, string title, List<KeyValuePair<string, bool>> names, int slots)
        {
            var doc = new PdfDocument();
            doc.Options.CompressContentStreams = true;
            doc.Info.Title = title;
            PdfPage page = doc.AddPage();
            page.Width = XUnit.FromPoint(Width);
            page.Height = XUnit.FromPoint(Height);
            XGraphics gfx = XGraphics.FromPdfPage(page);
            gfx.DrawString(title, new XFont(FireFormCode.Generate.FontResolver.Family, 12, XFontStyleEx.Bold), XBrushes.Black, Margin, 40);

            var fields = new PdfArray(doc);
            var annots = new PdfArray(doc);
            page.Elements["/Annots"] = annots;
            double slotHeight = (Height - Top - 20) / Math.Max(slots, 1);
            int rows = (int)Math.Ceiling(names.Count / Columns);
            double rowHeight = Math.Min(14, (slotHeight - 6) / Math.Max(rows, 1));
            double columnWidth = (Width - 2 * Margin) / Columns, labelWidth = columnWidth * 0.4;
            for (int slot = 1; slot <= slots; slot++)
            {
                for (int i = 0; i < names.Count; i++)
                {
                    bool numbered = names[i].Key.Contains("#");
                    if (!numbered && slot > 1)
                        continue;
                    bool check = names[i].Value;
                    double top = Top + (slot - 1) * slotHeight + (i / (int)Columns) * rowHeight;
                    double left = Margin + (i % Columns) * columnWidth;
                    Label(gfx, names[i].Key, left, top + rowHeight / 2 - 1, labelWidth - 2, Math.Min(5, rowHeight / 2));
                    var rect = new XRect(left + labelWidth, Height - top - rowHeight, check ? rowHeight - 2 : columnWidth - labelWidth - 4, rowHeight - 2);
                    PdfDictionary field = Field(doc, page, names[i].Key + (numbered ? slot.ToString() : ""), rect, check);
                    annots.Elements.Add(field.Reference);
                    fields.Elements.Add(field.Reference);
                }
            }
            var form = new PdfDictionary(doc);
            form.Elements["/Fields"] = fields;
            form.Elements["/DA"] = new PdfString("/Helv 0 Tf 0 g");
            form.Elements["/DR"] = new PdfLiteral("<</Font<</Helv<</Type/Font/Subtype/Type1/BaseFont/Helvetica/Encoding/WinAnsiEncoding>>>>>>");
            doc.Internals.Catalog.Elements["/AcroForm"] = form;
            gfx.Dispose();
            doc.Save(path);
        }

        // The field's name, centred on the row's middle (y) before the field ("Federal_tax_withheld_#"
        // is "Federal tax withheld"), made smaller where it would be wider than its room.
        private static void Label(XGraphics gfx, string name, double left, double y, double width, double height)
        {
            string text = name.Replace("#", "").Replace('_', ' ').Trim();
            var font = new XFont(FireFormCode.Generate.FontResolver.Family, height);
            double textWidth = gfx.MeasureString(text, font).Width;
            if (textWidth > width)
                font = new XFont(FireFormCode.Generate.FontResolver.Family, height * width / textWidth);
            gfx.DrawString(text, font, XBrushes.DimGray, left, y, XStringFormats.CenterLeft);
        }

        private static PdfDictionary Field(PdfDocument doc, PdfPage page, string name, XRect rect, bool check)
        {
            var field = new PdfDictionary(doc);
            doc.Internals.AddObject(field);
            field.Elements["/Type"] = new PdfName("/Annot");
            field.Elements["/Subtype"] = new PdfName("/Widget");
            field.Elements["/FT"] = new PdfName(check ? "/Btn" : "/Tx");
            field.Elements["/T"] = new PdfString(name);
            field.Elements["/F"] = new PdfInteger(4);
            field.Elements["/P"] = page.Reference;
            field.Elements["/Rect"] = new PdfRectangle(rect);
            if (check)
            {
                // A check box needs an appearance for each state: a box, and a box with a cross.
                field.Elements["/V"] = new PdfName("/Off");
                field.Elements["/AS"] = new PdfName("/Off");
                var normal = new PdfDictionary(doc);
                normal.Elements["/Yes"] = Box(doc, rect.Height, true).Reference;
                normal.Elements["/Off"] = Box(doc, rect.Height, false).Reference;
                var appearance = new PdfDictionary(doc);
                appearance.Elements["/N"] = normal;
                field.Elements["/AP"] = appearance;
            }
            else
            {
                field.Elements["/DA"] = new PdfString("/Helv " + Math.Max(4, (int)rect.Height - 2) + " Tf 0 g");
            }
            return field;
        }

        private static PdfDictionary Box(PdfDocument doc, double size, bool on)
        {
            var box = new PdfDictionary(doc);
            doc.Internals.AddObject(box);
            box.Elements["/Type"] = new PdfName("/XObject");
            box.Elements["/Subtype"] = new PdfName("/Form");
            box.Elements["/BBox"] = new PdfRectangle(new XRect(0, 0, size, size));
            var content = new StringBuilder();
            content.AppendFormat(CultureInfo.InvariantCulture, "0 G 0.5 w 0.25 0.25 {0} {0} re S", size - 0.5);
            if (on)
                content.AppendFormat(CultureInfo.InvariantCulture, " 1 w 2 2 m {0} {0} l S 2 {0} m {0} 2 l S", size - 2);
            box.CreateStream(Encoding.ASCII.GetBytes(content.ToString()));
            return box;
        }
    }
}
