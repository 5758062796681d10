/*
 * Fills the 1099-CAP template stored under this file's resource name and either returns the PDF as
 * a stream or prints it. Each public method selects the 1099-CAP items, turns each into a field
 * list, groups the lists into pages with FillFormsData, and applies every page to a Generate over
 * the embedded template. PrintToPDF returns the bytes through a temporary file, and Print hands
 * saved files to Render. FORMS_PER_PAGE is 0 here, so in the packed layout every recipient gets a
 * page of its own.
 */
using FireFormInterfaces.Forms2021;
using RalriTo.Forms2021;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace LanviLor.Forms2021
{
    [FireFormInterfaces.FormType("1099-CAP")]
    [FireFormInterfaces.FormYear(2021)]
    [FireFormInterfaces.Print("5198_LCAPB-1099CAP-2021-Backer.pdf")]
    public class Print_5198_LCAPB_1099CAP_2021_Backer : IPrint
    {
        /// <summary>
        /// Manifest resource name of the template; Assembly.GetManifestResourceStream must find it
        /// under this exact string.
        /// </summary>
        public const string RESOURCE_NAME = "f3a985c4-6be9-43b8-b211-023d314281ff";
        /// <summary>
        /// At 0, the check i &gt;= numberOfFormsPerPage in FillFormsData passes for every
        /// recipient, so packed pages never hold more than one.
        /// </summary>
        public const int FORMS_PER_PAGE = 0;

        /// <summary>
        /// Filters by runtime type against I_1099_CAP and keeps the input order.
        /// </summary>
        public List<I_1099_CAP> ExtractOperableItems(List<object> objects)
        {
            var type = typeof(I_1099_CAP);
            return objects.Where(q => type.IsAssignableFrom(q.GetType())).Select(q => q as I_1099_CAP).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var Forms = ExtractOperableItems(forms);
            // Throws when nothing in the input implements I_1099_CAP, including when the list is
            // empty.
            if (Forms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> allRecipients = new List<List<FieldData>>();

            foreach (var form in Forms)
            {
                // Only the concrete _1099_CAP class survives this as-cast. Any other
                // implementation of the interface becomes null.
                var frm = form as RalriTo.Forms2021._1099_CAP;
                allRecipients.Add(frm.ToFieldData());
            }

            // The FormKind test chooses between repeating each recipient across its page and
            // packing recipients together.
            var formData = FillFormsData(allRecipients, FORMS_PER_PAGE,
                parameters.FormKind == PrintParameters.FormKindEnum.RecipientPerPage);
            var executingAssembly = Assembly.GetExecutingAssembly();
            var resource = executingAssembly.GetManifestResourceStream(RESOURCE_NAME);

            Generate gen = new Generate(resource, parameters.IsDraft,
                parameters.PrintType == PrintParameters.PrintTypeEnum.Original);

            foreach (var f in formData)
            {
                gen.ApplyDataToPage(f);
            }

            // The PDF is written to a temp path, read fully into a MemoryStream, and the file is
            // removed. Resetting Position lets the caller read from the first byte.
            string tmpFileName = Path.GetTempFileName();
            gen.Save(tmpFileName);
            MemoryStream ms = new MemoryStream(File.ReadAllBytes(tmpFileName));
            ms.Position = 0;
            File.Delete(tmpFileName);
            return ms;
        }

        public void Print(List<object> forms, PrintParameters parameters)
        {
            var Forms = ExtractOperableItems(forms);
            if (Forms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> allRecipients = new List<List<FieldData>>();

            foreach (var form in Forms)
            {
                var frm = form as RalriTo.Forms2021._1099_CAP;
                allRecipients.Add(frm.ToFieldData());
            }

            var formData = FillFormsData(allRecipients, FORMS_PER_PAGE,
                parameters.FormKind == PrintParameters.FormKindEnum.RecipientPerPage);

            var executingAssembly = Assembly.GetExecutingAssembly();
            var resource = executingAssembly.GetManifestResourceStream(RESOURCE_NAME);

            Generate gen = new Generate(resource, parameters.IsDraft,
                parameters.PrintType == PrintParameters.PrintTypeEnum.Original);
            foreach (var f in formData)
            {
                gen.ApplyDataToPage(f);
            }

            // SaveToFiles output goes to Render, which applies the pre-printed offsets and prints.
            var tmpFiles = gen.SaveToFiles();

            Render rend = new Render(tmpFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            rend.PrintPdf();
        }

        /// <summary>
        /// Returns one field list per page. A name containing "#" has the slot number appended, so
        /// identical template fields in different slots stay apart.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage,
            bool sameRecipientPerPage)
        {
            List<List<FieldData>> formData = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var f in data)
                {
                    List<FieldData> pageFields = new List<FieldData>();
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var fieldData in f)
                        {
                            FieldData cloned = fieldData.Clone();
                            if (cloned.Name.Contains("#")) cloned.Name = cloned.Name + i;
                            pageFields.Add(cloned);
                        }
                    }

                    formData.Add(pageFields);
                }
            }
            else
            {
                int i = 1;
                List<FieldData> pageFields = new List<FieldData>();
                foreach (var f in data)
                {
                    foreach (var fieldData in f)
                    {
                        // Each field is cloned before its name changes, so the lists returned by
                        // ToFieldData stay as they were.
                        FieldData cloned = fieldData.Clone();
                        if (cloned.Name.Contains("#")) cloned.Name = cloned.Name + i;
                        pageFields.Add(cloned);
                    }

                    // With 0 slots, the first recipient already meets this test: it closes a page
                    // with suffix 1. i goes to 0 and then back to 1, so the next recipient repeats
                    // the same steps.
                    if (i >= numberOfFormsPerPage)
                    {
                        formData.Add(pageFields);
                        i = 0;
                        pageFields = new List<FieldData>();
                    }

                    i++;
                }

                // In this layout the list is always empty after the final recipient, so no
                // trailing page is added.
                if (pageFields.Count > 0)
                {
                    formData.Add(pageFields);
                }
            }

            return formData;
        }
    }
}
