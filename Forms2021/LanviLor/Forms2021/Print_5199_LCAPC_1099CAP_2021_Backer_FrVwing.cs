/*
 * Produces the backer page of a 1099-CAP from 2021 form data, filling an embedded PDF template
 * that holds one form per page. The result is either returned as a stream or printed. PrintToPDF
 * and Print both filter the input to I_1099_CAP objects, convert each to FieldData, and page them
 * with FillFormsData. Each page is then applied to a Generate over the template. Because there is
 * one slot, each page holds one form's fields in both the recipient and the packed layouts.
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
    /// These attributes mark this class as the 2021 1099-CAP printer for the named backer layout.
    /// </summary>
    [FormType("1099-CAP")]
    [FormYear(2021)]
    [Print("5199_LCAPC-1099CAP-2021-Backer-FrVwing.pdf")]
    public class Print_5199_LCAPC_1099CAP_2021_Backer_FrVwing : IPrint
    {
        /// <summary>
        /// Manifest resource name that GetManifestResourceStream must match exactly to load the
        /// template.
        /// </summary>
        public const string RESOURCE_NAME = "ad1da156-77c7-45f2-8f65-99de15e8f5f8";
        /// <summary>
        /// One slot per page, so every '#' field ends up with suffix 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Filters to objects implementing I_1099_CAP, keeping order; other objects are ignored.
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
            // If nothing printable remains after filtering, the call fails before the template is
            // touched.
            if (operable.Count == 0)
                throw new Exception("No printable forms found");

            var printable = new List<List<FieldData>>();


            foreach (var f in operable)
            {
                // Fields for one form are read through the concrete _1099_CAP class.
                var frm = (f as RalriTo.Forms2021._1099_CAP);
                printable.Add(frm.ToFieldData());
            }


            // Recipient kind repeats a form across its page's slots; other kinds fill slots with
            // consecutive forms, which with one slot gives the same pages.
            var data = FillFormsData(printable, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);

            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            var mystream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            // The draft flag and single-file choice configure the generator.
            Generate generator = new Generate(mystream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.AllInOne);

            foreach (var pageData in data)
            {
                generator.ApplyDataToPage(pageData);
            }
            // The PDF goes to a temporary file, is loaded into memory, and the file is deleted so
            // only the stream remains.
            var tmpfile = System.IO.Path.GetTempFileName();
            generator.Save(tmpfile);
            var resultStream = new System.IO.MemoryStream(File.ReadAllBytes(tmpfile));
            resultStream.Position = 0;
            File.Delete(tmpfile);
            return resultStream;
        }

        /// <summary>
        /// Follows the PrintToPDF preparation, then prints the saved files through Render with the
        /// pre-printed offsets applied.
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
        /// Produces one FieldData list per page from cloned fields; a name containing '#' gets its
        /// slot number appended, so "C#" becomes "C#1".
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var output = new List<List<FieldData>>();

            if (sameRecipientPerPage)
            {
                foreach (var d in data)
                {
                    var clones = new List<FieldData>();

                    // Recipient mode gives each form its own page with one copy per slot.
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
                // i tracks the 1-based slot the next form will use.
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

                    // The page closes once all slots are filled, and i drops to 0 so the following
                    // increment resets it to 1.
                    if (i >= numberOfFormsPerPage)
                    {
                        output.Add(clones);
                        i = 0;
                        clones = new List<FieldData>();
                    }

                    i++;
                }

                // Adds any unfinished page; with one slot none is ever left over.
                if (clones.Count > 0)
                    output.Add(clones);
            }


            return output;
        }
    }
}
