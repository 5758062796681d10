/*
 * Fills an embedded 1099-Q PDF template with data from the I_1099_Q objects in a mixed input list.
 * The result is either returned as an in-memory stream or sent to a printer. PrintToPDF and Print
 * run the same steps up to output. They keep the matching objects, turn each into a FieldData list
 * through the RalriTo 1099-Q type, and group those lists into one list per page with
 * FillFormsData. Each page list is then applied in order to a Generate built on the template. Only
 * the last step differs: PrintToPDF saves and reads back a temporary file, while Print hands the
 * generator's saved files to Render.
 */
namespace LanviLor.Forms2021
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using FireFormInterfaces;
    using FireFormInterfaces.Forms2021;

    [FormType("1099-Q")]
    [FormYear(2021)]
    [Print("5194_LQA-1099Q-2021-OUTPUT.pdf")]
    public class Print_5194_LQA_1099Q_2021_OUTPUT : IPrint
    {
        /// <summary>
        /// Manifest resource name of the embedded template; GetManifestResourceStream matches it
        /// exactly, so a renamed resource no longer loads.
        /// </summary>
        public const string RESOURCE_NAME = "1b6426ef-9ee8-4aa7-beb7-a69f6005961c";
        /// <summary>
        /// Copies laid out per template page; FillFormsData uses it both as the group size and as
        /// the highest '#' suffix.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;

        /// <summary>
        /// Tests the runtime type, so any class implementing I_1099_Q passes; every other object is
        /// dropped without error, and input order is kept.
        /// </summary>
        public List<I_1099_Q> ExtractOperableItems(List<Object> objects)
        {
            var type = typeof(I_1099_Q);
            return objects.Where(q => type.IsAssignableFrom(q.GetType())).Select(q => (I_1099_Q) q)
                .ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            // Throws before the template is loaded when the input holds no 1099-Q, rather than
            // producing an empty document.
            if (operableForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            var _1099Q_s = new List<List<FieldData>>();
            foreach (var item in operableForms)
            {
                var _1099Q = item as RalriTo.Forms2021._1099_Q;
                _1099Q_s.Add(_1099Q.ToFieldData());
            }

            // The form kind chooses between repeating one form across a page and packing different
            // forms onto shared pages.
            var data = FillFormsData(_1099Q_s, FORMS_PER_PAGE,
                parameters.FormKind == PrintParameters.FormKindEnum.SINGLE_RECIPIENT);
            Assembly assembly;
            Stream pdfTemplate;
            assembly = Assembly.GetExecutingAssembly();
            pdfTemplate = assembly.GetManifestResourceStream(RESOURCE_NAME);

            // The draft flag and the test flag are given to the generator when it is built, before
            // any page data is applied.
            var generator = new Generate(pdfTemplate,
                parameters.IsDraft,
                parameters.PrintType == PrintParameters.PrintTypeEnum.TEST);

            foreach (var subData in data)
            {
                generator.ApplyDataToPage(subData);
            }

            // GetTempFileName creates an empty, uniquely named file that Save then overwrites. The
            // bytes are copied into memory so the file can be deleted before returning.
            var filename = Path.GetTempFileName();
            generator.Save(filename);
            var memoryStream = new MemoryStream(File.ReadAllBytes(filename));
            // Rewound so the caller reads from the first byte; the caller owns the returned
            // stream.
            memoryStream.Position = 0;
            File.Delete(filename);
            return memoryStream;
        }

        public void Print(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            if (operableForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            var _1099Q_s = new List<List<FieldData>>();
            foreach (var item in operableForms)
            {
                var _1099Q = item as RalriTo.Forms2021._1099_Q;
                _1099Q_s.Add(_1099Q.ToFieldData());
            }

            var data = FillFormsData(_1099Q_s, FORMS_PER_PAGE,
                parameters.FormKind == PrintParameters.FormKindEnum.SINGLE_RECIPIENT);
            Assembly assembly;
            Stream pdfTemplate;
            assembly = Assembly.GetExecutingAssembly();
            pdfTemplate = assembly.GetManifestResourceStream(RESOURCE_NAME);

            var generator = new Generate(pdfTemplate,
                parameters.IsDraft,
                parameters.PrintType == PrintParameters.PrintTypeEnum.TEST);

            foreach (var subData in data)
            {
                generator.ApplyDataToPage(subData);
            }

            var files = generator.SaveToFiles();
            var render = new Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }


        /// <summary>
        /// Returns one field list per page. With sameRecipientPerPage, each form fills a page
        /// alone, and its fields are cloned numberOfFormsPerPage times. Otherwise, forms are packed
        /// numberOfFormsPerPage to a page in input order. A field whose name contains '#' gets the
        /// copy's slot number appended, so each copy on a page has distinct names. Fields without
        /// '#' are added unchanged once per copy.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage,
            Boolean sameRecipientPerPage)
        {
            var outData = new List<List<FieldData>>();

            if (sameRecipientPerPage)
            {
                //fill numberOfForms by the same data and incrementing any array indexes inside name
                foreach (var subData in data)
                {
                    var currentSub = new List<FieldData>();
                    for (var i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var field in subData)
                        {
                            // Cloning leaves the caller's FieldData untouched while names are
                            // rewritten, and gives each copy its own object.
                            var tmp = field.Clone();
                            if (tmp.Name.Contains("#"))
                            {
                                // With 3 per page, "Amount#" becomes "Amount#1", "Amount#2" and
                                // "Amount#3" on the same page.
                                tmp.Name = tmp.Name + i;
                            }

                            currentSub.Add(tmp);
                        }
                    }

                    outData.Add(currentSub);
                }
            }
            else
            {
                // Slot of the current form on the page being built, counting from 1.
                var iteration = 1;
                var currentSub = new List<FieldData>();
                //fill numberOfForms by the different data and incrementing any array indexes inside name
                foreach (var subData in data)
                {
                    foreach (var field in subData)
                    {
                        var tmp = field.Clone();
                        if (tmp.Name.Contains("#"))
                        {
                            tmp.Name = tmp.Name + iteration;
                        }

                        currentSub.Add(tmp);
                    }

                    // With 3 per page and 7 forms, the pages hold forms 1-3, 4-6 and 7, with
                    // suffixes 1,2,3 then 1,2,3 then 1.
                    if (iteration >= numberOfFormsPerPage)
                    {
                        outData.Add(currentSub);
                        // Set to 0 because the increment below brings it back to 1 for the first
                        // slot of the next page.
                        iteration = 0;
                        currentSub = new List<FieldData>();
                    }

                    iteration++;
                }

                // Adds a partly filled last page. When the form count is an exact multiple of the
                // page size, currentSub is empty here, so no blank page is added.
                if (currentSub.Count > 0)
                {
                    outData.Add(currentSub);
                }
            }

            return outData;
        }
    }
}
