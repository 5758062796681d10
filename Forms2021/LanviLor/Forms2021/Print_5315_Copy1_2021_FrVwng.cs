/*
 * Fills an embedded W-2C PDF template with data from W_2C objects, either returning the PDF as a
 * stream or passing saved files to a renderer. Both public methods filter the input to IW_2C items
 * and turn each item into a field list. FillFormsData groups those lists into pages, and each page
 * is applied in order to one Generate instance built from the template resource. With one form per
 * page, each form gets its own page, and numbered field names end in "1".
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
    [Print("5315_Copy1-2021-FrVwng.pdf")]
    public class Print_5315_Copy1_2021_FrVwng : IPrint
    {
        /// <summary>
        /// Manifest resource name of the template PDF in this assembly. GetManifestResourceStream
        /// returns null if no resource has this name.
        /// </summary>
        public const string RESOURCE_NAME = "41707482-0e47-4c20-8557-b6246df36112";
        /// <summary>
        /// Page size passed to FillFormsData.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Keeps items whose runtime type implements IW_2C, in input order. A null item throws when
        /// GetType is called on it.
        /// </summary>
        public List<IW_2C> ExtractOperableItems(List<object> objects)
        {
            Type t = typeof(IW_2C);
            return objects.Where(q => t.IsAssignableFrom(q.GetType())).Select(q => (IW_2C)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            // Stops before the template is opened when the input has no IW_2C items.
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
            // FormKind YES repeats each form across every slot of its page. Any other value packs
            // successive forms into slots.
            var filledFormsData = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.YES);

            var x = Assembly.GetExecutingAssembly();
            var strm = x.GetManifestResourceStream(RESOURCE_NAME);

            // Gets the draft flag and the background choice.
            var generator = new Generate(strm, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.With_Background);
            foreach (var fillForm in filledFormsData)
            {
                generator.ApplyDataToPage(fillForm);
            }

            // The PDF is written to a temporary file, read fully into memory, and then the file is
            // deleted.
            var outputTemp = Path.GetTempFileName();
            generator.Save(outputTemp);
            var output = new MemoryStream(File.ReadAllBytes(outputTemp));
            output.Position = 0;
            File.Delete(outputTemp);
            return output;
        }

        /// <summary>
        /// Prepares the pages the same way as PrintToPDF. The output is then saved to files and
        /// handed, with the pre-printed offsets, to Render.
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
        /// Clones each field so the lists from ToFieldData keep their names. Names containing "#"
        /// get the slot number appended.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var totalData = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var pageData in data)
                {
                    var pageDataToAdd = new List<FieldData>();
                    // With n=1 this loop runs once, so "Box#" becomes "Box#1".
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
                    // With n=1 this is true after every form. Counter goes to 0, so the increment
                    // below makes the next slot 1.
                    if (counter >= numberOfFormsPerPage)
                    {
                        totalData.Add(pageDataToAdd);
                        counter = 0;
                        pageDataToAdd = new List<FieldData>();
                    }

                    counter++;
                }

                // Keeps a part-filled last page; for example, n=3 with 5 forms gives pages of 3
                // and 2.
                if (pageDataToAdd.Count > 0)
                {
                    totalData.Add(pageDataToAdd);
                }
            }


            return totalData;
        }
    }
}
