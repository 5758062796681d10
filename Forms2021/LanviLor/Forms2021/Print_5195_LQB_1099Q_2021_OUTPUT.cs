/*
 * Builds a filled 1099-Q PDF from the I_1099_Q objects in a mixed list, either as a returned
 * stream or as a print job. PrintToPDF and Print share the steps up to output. They filter the
 * input, convert each form through the RalriTo 1099-Q type to FieldData, group three forms per
 * page with FillFormsData, and apply each page list to a Generate on the embedded template. The
 * output step differs: a temporary file read back into memory for PrintToPDF, and generator files
 * passed to Render for Print.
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
    [Print("5195_LQB-1099Q-2021-OUTPUT.pdf")]
    public class Print_5195_LQB_1099Q_2021_OUTPUT : IPrint
    {
        /// <summary>
        /// Must equal the embedded resource's manifest name exactly, or the template cannot be
        /// found.
        /// </summary>
        public const string RESOURCE_NAME = "62439fdf-5234-4727-90a6-7eaa9e4e1099";
        /// <summary>
        /// Forms per template page; it is also the largest suffix appended to '#' field names.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;

        /// <summary>
        /// Selection is by runtime type against I_1099_Q. Order is preserved, and unrelated objects
        /// are dropped quietly.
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
            // Without a single 1099-Q, the method throws rather than producing an empty PDF.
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

            // A single-recipient run repeats each form on its own page; any other kind packs
            // different forms three to a page.
            var data = FillFormsData(_1099Q_s, FORMS_PER_PAGE,
                parameters.FormKind == PrintParameters.FormKindEnum.SINGLE_RECIPIENT);
            Assembly assembly;
            Stream pdfTemplate;
            assembly = Assembly.GetExecutingAssembly();
            pdfTemplate = assembly.GetManifestResourceStream(RESOURCE_NAME);

            // The draft and test settings must be fixed here, since the generator takes them only
            // at construction.
            var generator = new Generate(pdfTemplate,
                parameters.IsDraft,
                parameters.PrintType == PrintParameters.PrintTypeEnum.TEST);

            foreach (var subData in data)
            {
                generator.ApplyDataToPage(subData);
            }

            // The temporary file exists only between Save and the read. It is deleted once its
            // bytes are in the MemoryStream.
            var filename = Path.GetTempFileName();
            generator.Save(filename);
            var memoryStream = new MemoryStream(File.ReadAllBytes(filename));
            // Reset so the returned stream is read from its start; disposing it is left to the
            // caller.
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
        /// Returns the page lists applied by the generator. In single-recipient mode, each form's
        /// fields are cloned once per slot on its own page. Otherwise, forms fill slots 1 to
        /// numberOfFormsPerPage in turn, and a new page starts when the last slot is used. Names
        /// containing '#' get the slot number appended.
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
                            // Each copy is a fresh clone, so renaming one slot's field does not
                            // change another slot or the input list.
                            var tmp = field.Clone();
                            if (tmp.Name.Contains("#"))
                            {
                                // For slot 2, "Name#" becomes "Name#2"; a name without '#' is
                                // repeated unchanged in every slot.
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
                // Current slot on the page, starting at 1.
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

                    // With 3 per page and 5 forms, page one takes forms 1-3 with suffixes 1-3, and
                    // page two takes forms 4 and 5 with suffixes 1 and 2.
                    if (iteration >= numberOfFormsPerPage)
                    {
                        outData.Add(currentSub);
                        // Zeroed so the increment below yields slot 1 for the next page.
                        iteration = 0;
                        currentSub = new List<FieldData>();
                    }

                    iteration++;
                }

                // Keeps the unfinished last page, such as the two-form page in the 5-form case.
                if (currentSub.Count > 0)
                {
                    outData.Add(currentSub);
                }
            }

            return outData;
        }
    }
}
