/*
 * Produces the W-2C backer variant with one form per page, from an embedded PDF template. The
 * pages come back as an in-memory PDF stream or are sent through saved files to a renderer. Input
 * objects are narrowed to IW_2C items and turned into field lists. FillFormsData groups the lists
 * into pages, and the pages are applied in order to a single Generate instance. Fields whose names
 * contain "#" receive the slot number, which is always 1 here.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using RalriTo;
using RalriTo.Forms2021;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;

namespace LanviLor.Forms2021
{
    [FormType("W-2C")]
    [FormYear(2021)]
    [Print("5315-LW2CD1-2021-Backer-FrVwing.pdf")]
    public class Print_5315_LW2CD1_2021_Backer_FrVwing : IPrint
    {
        /// <summary>
        /// Name of the embedded template resource read by both public methods.
        /// </summary>
        public const string RESOURCE_NAME = "62702751-3b3a-4c68-891a-254b447ae0d5";
        /// <summary>
        /// One slot per page.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// The result keeps the input order of the matching items.
        /// </summary>
        public List<IW_2C> ExtractOperableItems(List<object> objects)
        {
            Type t = typeof(IW_2C);
            return objects.Where(q => t.IsAssignableFrom(q.GetType())).Select(q => (IW_2C)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            if (operableForms.Count == 0)
            {
                // Empty or unmatched input ends here, before any resource is read.
                throw new Exception("No printable forms found");
            }

            var data = new List<List<FieldData>>();
            foreach (var form in operableForms)
            {
                var q = form as W_2C;
                data.Add(q.ToFieldData());
            }
            // Passes true only when FormKind is YES. That branch copies each form into every slot
            // of its page.
            var filledFormsData = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.YES);

            var x = Assembly.GetExecutingAssembly();
            var strm = x.GetManifestResourceStream(RESOURCE_NAME);

            // Receives the draft flag and whether the background is printed.
            var generator = new Generate(strm, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.With_Background);
            foreach (var fillForm in filledFormsData)
            {
                generator.ApplyDataToPage(fillForm);
            }

            // The temporary file exists only while its bytes are copied into memory.
            var outputTemp = Path.GetTempFileName();
            generator.Save(outputTemp);
            var output = new MemoryStream(File.ReadAllBytes(outputTemp));
            output.Position = 0;
            File.Delete(outputTemp);
            return output;
        }

        /// <summary>
        /// Uses the same page building as PrintToPDF. Output goes to files that Render handles with
        /// the pre-printed offsets.
        /// </summary>
        public void Print(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            if (operableForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            var data = new List<List<FieldData>>();
            foreach (var form in operableForms)
            {
                var q = form as W_2C;
                data.Add(q.ToFieldData());
            }
            var filledFormsData = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.YES);

            var x = Assembly.GetExecutingAssembly();
            var strm = x.GetManifestResourceStream(RESOURCE_NAME);
            var generator = new Generate(strm, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.With_Background);
            foreach (var fillForm in filledFormsData)
            {
                generator.ApplyDataToPage(fillForm);
            }
            var outputFiles = generator.SaveToFiles();
            var render = new Render(outputFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }

        /// <summary>
        /// Returns one list per page. Each field is a clone, so renaming does not touch the lists
        /// from ToFieldData.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var totalData = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var pageData in data)
                {
                    var pageDataToAdd = new List<FieldData>();
                    // For n=1 each page holds one copy of its form, with "Amt#" renamed "Amt#1".
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var singleFieldData in pageData)
                        {
                            var singleField = singleFieldData.Clone();
                            if (singleField.Name.Contains("#"))
                            {
                                singleField.Name = singleField.Name + i;
                            }
                            pageDataToAdd.Add(singleField);
                        }
                    }
                    totalData.Add(pageDataToAdd);
                }
            }
            else
            {
                // Slot number that the current form will receive.
                int counter = 1;
                List<FieldData> pageDataToAdd = new List<FieldData>();
                foreach (var pageData in data)
                {
                    foreach (var singleFieldData in pageData)
                    {
                        var singleField = singleFieldData.Clone();
                        if (singleField.Name.Contains("#"))
                        {
                            singleField.Name = singleField.Name + counter;
                        }
                        pageDataToAdd.Add(singleField);
                    }
                    // When the page reaches n forms, it is stored and a new one is started.
                    // Resetting to 0 lets the increment set the next slot to 1.
                    if (counter >= numberOfFormsPerPage)
                    {
                        totalData.Add(pageDataToAdd);
                        counter = 0;
                        pageDataToAdd = new List<FieldData>();
                    }

                    counter++;
                }

                // Catches a part-filled final page, for example 2 of 3 slots. With n=1 it never
                // holds fields.
                if (pageDataToAdd.Count > 0)
                {
                    totalData.Add(pageDataToAdd);
                }
            }


            return totalData;
        }
    }
}
