/*
 * Fills a three-slot 1099-CAP PDF template, embedded as a resource, with 2021 1099-CAP form data,
 * and returns the PDF as a stream or sends it to print. Both public entry points filter the input
 * to I_1099_CAP items and turn each into FieldData. Next, FillFormsData lays the forms out in
 * pages of three, and each page goes to a Generate over the template. Recipient copies put the
 * same form in all three slots; other kinds place three different forms per page.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.IsolatedStorage;
using System.Linq;
using System.Reflection;
using FireFormCode;
using FireFormCode.Base;
using FireFormInterfaces;
using FireFormInterfaces.FormTypes;

namespace LanviLor.Forms2021
{
    /// <summary>
    /// These attributes register this class as the 1099-CAP printer for 2021 with the named layout.
    /// </summary>
    [FormType("1099-CAP")]
    [FormYear(2021)]
    [Print("5198_LCAPB-1099CAP-2021-OUTPUT.pdf")]
    public class Print_5198_LCAPB_1099CAP_2021_OUTPUT : IPrint
    {
        /// <summary>
        /// Must equal the embedded template's manifest resource name, or no template stream is
        /// found.
        /// </summary>
        public const string RESOURCE_NAME = "16f0b021-67cf-46de-b332-02e146eefd3f";
        /// <summary>
        /// Three form slots per page; it drives both the grouping and the 1..3 suffixes on '#'
        /// fields.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;

        /// <summary>
        /// Returns only those objects whose type implements I_1099_CAP, keeping their order and
        /// skipping everything else.
        /// </summary>
        public List<FireFormInterfaces.Forms2021.I_1099_CAP> ExtractOperableItems(List<object> objects)
        {
            Type t = typeof(FireFormInterfaces.Forms2021.I_1099_CAP);
            return objects.Where(q => (t.IsAssignableFrom(q.GetType())))
                .Select(q => (FireFormInterfaces.Forms2021.I_1099_CAP) q).ToList();
        }

        public System.IO.Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operable = ExtractOperableItems(forms);
            // An input with no 1099-CAP objects fails before any PDF work starts.
            if (operable.Count == 0)
                throw new Exception("No printable forms found");

            var printable = new List<List<FieldData>>();


            foreach (var f in operable)
            {
                // Each form's FieldData comes from the concrete _1099_CAP class.
                var frm = (f as RalriTo.Forms2021._1099_CAP);
                printable.Add(frm.ToFieldData());
            }


            // True only for the Recipient form kind, which selects the one-form-per-page layout.
            var data = FillFormsData(printable, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);

            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            var mystream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            // Draft marking and single-file output are passed straight from the parameters.
            Generate generator = new Generate(mystream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.AllInOne);

            foreach (var pageData in data)
            {
                generator.ApplyDataToPage(pageData);
            }
            // The PDF is round-tripped through a temp file into memory, and the file is removed
            // before returning.
            var tmpfile = System.IO.Path.GetTempFileName();
            generator.Save(tmpfile);
            var resultStream = new System.IO.MemoryStream(File.ReadAllBytes(tmpfile));
            resultStream.Position = 0;
            File.Delete(tmpfile);
            return resultStream;
        }

        /// <summary>
        /// Uses the same page preparation as PrintToPDF, then prints the generated files through
        /// Render using the pre-printed offsets.
        /// </summary>
        public void Print(List<object> forms, PrintParameters parameters)
        {
            var operable = ExtractOperableItems(forms);
            if (operable.Count == 0)
                throw new Exception("No printable forms found");

            var printable = new List<List<FieldData>>();


            foreach (var f in operable)
            {
                var frm = (f as RalriTo.Forms2021._1099_CAP);
                printable.Add(frm.ToFieldData());
            }

            var data = FillFormsData(printable, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);

            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            var mystream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            Generate generator = new Generate(mystream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.AllInOne);

            foreach (var pageData in data)
            {
                generator.ApplyDataToPage(pageData);
            }

            var allFormsFilePaths = generator.SaveToFiles();

            Render render = new(allFormsFilePaths, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);

            render.PrintPdf();
        }

        /// <summary>
        /// Builds one FieldData list per page from cloned fields, appending the slot number to any
        /// field name with '#'. With three slots, "B#" becomes "B#1", "B#2" or "B#3" depending on
        /// position.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var output = new List<List<FieldData>>();

            if (sameRecipientPerPage)
            {
                foreach (var d in data)
                {
                    var clones = new List<FieldData>();

                    // Recipient mode: one page per form, its fields cloned three times with
                    // suffixes 1, 2 and 3.
                    for (var i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var fieldData in d)
                        {
                            var clone = fieldData.Clone();

                            if (clone.Name.Contains("#"))
                                clone.Name = $"{clone.Name}{i}";

                            clones.Add(clone);
                        }
                    }

                    output.Add(clones);
                }
            }
            else
            {
                // 1-based slot for the next form on the current page.
                var i = 1;

                var clones = new List<FieldData>();

                foreach (var d in data)
                {
                    
                    foreach (var fieldData in d)
                    {
                        var clone = fieldData.Clone();

                        if (clone.Name.Contains("#"))
                            clone.Name = $"{clone.Name}{i}";

                        clones.Add(clone);
                    }

                    // After the third form the page is emitted, and i is set to 0, which the
                    // increment below makes 1. Five forms give pages [1,2,3] and [4,5].
                    if (i >= numberOfFormsPerPage)
                    {
                        output.Add(clones);
                        i = 0;
                        clones = new List<FieldData>();
                    }

                    i++;
                }

                // Keeps the final page even if fewer than three forms are left, as with forms 4
                // and 5 above.
                if (clones.Count > 0)
                    output.Add(clones);
            }


            return output;
        }
    }
}
