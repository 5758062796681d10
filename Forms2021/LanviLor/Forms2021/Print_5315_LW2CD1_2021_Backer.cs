/*
 * Builds W-2C backer pages from an embedded template. The pages are returned as an in-memory PDF
 * or passed through saved files to a renderer. Each public method keeps the IW_2C inputs, turns
 * each into a list of fields, and lets FillFormsData arrange those lists into pages. Every page is
 * then applied to a single Generate instance. The page size here is 0, which makes the two
 * FillFormsData branches behave differently.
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
    /// <summary>
    /// Отпечатати форма 5315_LW2CD1-2021-Backer за подадени данни в подходящ формат.
    /// </summary>
    [FormType("W-2C")]
    [FormYear(2021)]
    [Print("5315_LW2CD1-2021-Backer.pdf")]
    public class Print_5315_LW2CD1_2021_Backer : IPrint
    {
        /// <summary>
        /// Manifest resource name of the backer template.
        /// </summary>
        public const string RESOURCE_NAME = "69167f8c-20db-4c38-9cd2-064ff03e7a62";
        /// <summary>
        /// At 0, the repeat branch of FillFormsData adds no fields, while the packing branch still
        /// gives one form per page.
        /// </summary>
        public const int FORMS_PER_PAGE = 0;

        /// <summary>
        /// Filters by runtime type, so any IW_2C implementer passes, in the original order.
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
                // Thrown when no input item implements IW_2C.
                throw new Exception("No printable forms found");
            }

            var data = new List<List<FieldData>>();
            foreach (var form in operableForms)
            {
                var q = form as W_2C;
                data.Add(q.ToFieldData());
            }
            // FormKind YES picks the repeat branch, which produces an empty page list for each
            // form here.
            var filledFormsData = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.YES);

            var x = Assembly.GetExecutingAssembly();
            // The template is read from resources by name rather than from disk.
            var strm = x.GetManifestResourceStream(RESOURCE_NAME);

            var generator = new Generate(strm, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.With_Background);
            foreach (var fillForm in filledFormsData)
            {
                generator.ApplyDataToPage(fillForm);
            }

            // Saves through a temporary file, copies its bytes into a MemoryStream, and deletes
            // the file before returning.
            var outputTemp = Path.GetTempFileName();
            generator.Save(outputTemp);
            var output = new MemoryStream(File.ReadAllBytes(outputTemp));
            output.Position = 0;
            File.Delete(outputTemp);
            return output;
        }

        /// <summary>
        /// Applies the same page data as PrintToPDF. The generator's saved files go to Render with
        /// the pre-printed position and size offsets.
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
        /// Turns one field list per form into one field list per page. Fields are cloned before "#"
        /// names get a slot number.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var totalData = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var pageData in data)
                {
                    var pageDataToAdd = new List<FieldData>();
                    // With n=0 the condition 1 <= 0 is false, so nothing is added and each page
                    // list stays empty.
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
                // Slot number for the next form, starting at 1.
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
                    // With n=0, 1 >= 0 holds after each form. Each form becomes its own page, and
                    // its "#" names end in "1".
                    if (counter >= numberOfFormsPerPage)
                    {
                        totalData.Add(pageDataToAdd);
                        counter = 0;
                        pageDataToAdd = new List<FieldData>();
                    }

                    counter++;
                }

                // With n=0 every page is stored in the loop, so the list here is empty.
                if (pageDataToAdd.Count > 0)
                {
                    totalData.Add(pageDataToAdd);
                }
            }


            return totalData;
        }
    }
}
