/*
 * Fills an embedded 1099-Q backer template from the I_1099_Q objects in a mixed input list, then
 * returns the PDF as a stream or prints it. Both public methods filter the input, turn each form
 * into a FieldData list, and group those lists into per-page lists with FillFormsData. Each page
 * list is then applied in order to a Generate built on the template. Because FORMS_PER_PAGE is 0,
 * the mixed mode puts each form alone on a page, and the single-recipient mode gives an empty
 * field list for each form.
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
    [Print("5195_LQB-1099Q-2021-Backer.pdf")]
    public class Print_5195_LQB_1099Q_2021_Backer : IPrint
    {
        /// <summary>
        /// Embedded resource name used by both output methods to load this template.
        /// </summary>
        public const string RESOURCE_NAME = "845b3500-5f6e-4ea6-9aea-f691d2d33d9d";
        /// <summary>
        /// A value of 0 is not treated as "no limit". Its traced effect on FillFormsData is noted
        /// at the loop and at the page-size test.
        /// </summary>
        public const int FORMS_PER_PAGE = 0;

        /// <summary>
        /// Keeps, in input order, only objects whose runtime type implements I_1099_Q.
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
            // No matching object means no template load and no output file.
            if (operableForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            // One FieldData list per form, in the same order as operableForms.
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

            // ApplyDataToPage is called once per page list, in the order FillFormsData produced
            // them.
            foreach (var subData in data)
            {
                generator.ApplyDataToPage(subData);
            }

            // The temporary file is only a hand-off. Its contents are copied into a MemoryStream
            // and the file is deleted before the stream is returned.
            var filename = Path.GetTempFileName();
            generator.Save(filename);
            var memoryStream = new MemoryStream(File.ReadAllBytes(filename));
            // Position is reset so the caller can read the whole PDF from the start.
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

            // Print gets a set of files from the generator, not one file. Render receives them
            // with the pre-printed position and size offsets from parameters.
            var files = generator.SaveToFiles();
            var render = new Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }


        /// <summary>
        /// Builds the per-page field lists. In single-recipient mode, there is one list per form
        /// holding numberOfFormsPerPage clones. Otherwise, up to numberOfFormsPerPage forms share a
        /// list. Any '#' in a field name gets the slot number appended.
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
                    // With numberOfFormsPerPage at 0, this loop never runs. Each form still adds
                    // one list, but that list is empty.
                    for (var i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var field in subData)
                        {
                            var tmp = field.Clone();
                            // Only names containing '#' are numbered; a name "Box#" in slot 2
                            // becomes "Box#2".
                            if (tmp.Name.Contains("#"))
                            {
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

                    // With 0 per page, this test is true after every form because iteration is at
                    // least 1. Each form is flushed alone, and all its '#' names end in 1.
                    if (iteration >= numberOfFormsPerPage)
                    {
                        outData.Add(currentSub);
                        // Reset to 0 so the increment below restarts slots at 1 on the next page.
                        iteration = 0;
                        currentSub = new List<FieldData>();
                    }

                    iteration++;
                }

                // A remaining partial page is kept. When every form was already flushed, the list
                // is empty and nothing is added.
                if (currentSub.Count > 0)
                {
                    outData.Add(currentSub);
                }
            }

            return outData;
        }
    }
}
