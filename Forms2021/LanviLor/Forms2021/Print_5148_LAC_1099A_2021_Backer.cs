/*
 * Fills an embedded PDF template with 1099-A data and either returns the result as an in-memory
 * PDF or sends it to print. Both public methods filter the input to I_1099_A objects and turn each
 * object into a field list. They then group those lists into pages with FillFormsData and apply
 * each page, in order, to a Generate built from the embedded resource.
 */
using RalriTo.Forms2021;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using LanviLor;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace LanviLor.Forms2021
{
    [FormType("1099-A")]
    [FormYear(2021)]
    [Print("5148_LAC-1099A-2021-Backer.pdf")]
    public class Print_5148_LAC_1099A_2021_Backer : IPrint
    {
        public const string RESOURCE_NAME = "2ed27ab0-b3cd-4829-8607-b9e0096246c1";
        /// <summary>
        /// With 0, the grouped branch of FillFormsData stores a page after every form, because
        /// itemIndex &gt;= 0 always holds, so each form gets its own page with '#' names ending in
        /// 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 0;

        /// <summary>
        /// Keeps objects whose runtime type is assignable to I_1099_A, in input order; other
        /// objects are dropped silently, and a null element throws at GetType.
        /// </summary>
        public List<I_1099_A> ExtractOperableItems(List<object> objects)
        {
            var type = typeof(I_1099_A);
            return objects.Where(q => type.IsAssignableFrom(q.GetType()))
                .Select(q => ((I_1099_A)q))
                .ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operableItems = ExtractOperableItems(forms);
            // Throws before the template is loaded, so input with no 1099-A objects never produces
            // a PDF.
            if (operableItems.Count == 0) throw new Exception("No printable forms found");

            var fieldData = new List<List<FieldData>>();

            foreach (var item in operableItems)
            {
                var formData = item as _1099_A;
                fieldData.Add(formData.ToFieldData());
            }

            // ONE_PER_RECIPIENT selects the per-form branch of FillFormsData; any other FormKind
            // packs forms onto pages up to FORMS_PER_PAGE.
            var data = FillFormsData(fieldData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.ONE_PER_RECIPIENT);

            var thisAssembly = Assembly.GetExecutingAssembly();
            var resourceStream = thisAssembly.GetManifestResourceStream(RESOURCE_NAME);
            var pdfDocument = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.DETAIL);
            foreach (var item in data)
            {
                var dataResult = pdfDocument.ApplyDataToPage(item);
            }
            // The PDF is saved to a temporary file and its bytes are copied into memory. The file
            // is deleted after reading, so the returned stream does not depend on it, and the
            // caller owns the stream.
            var tempFile = Path.GetTempFileName();
            pdfDocument.Save(tempFile);
            var memoryStream = new MemoryStream(File.ReadAllBytes(tempFile));
            memoryStream.Position = 0;
            File.Delete(tempFile);

            return memoryStream;
        }

        /// <summary>
        /// Same preparation as PrintToPDF, but the pages are written out by SaveToFiles and handed
        /// to Render with the pre-printed offsets instead of being returned.
        /// </summary>
        public void Print(List<object> forms, PrintParameters parameters)
        {
            var operableItems = ExtractOperableItems(forms);
            if (operableItems.Count == 0) throw new Exception("No printable forms found");

            var data = new List<List<FieldData>>();

            foreach (var item in operableItems)
            {
                var formData = item as _1099_A;
                data.Add(formData.ToFieldData());
            }

            var fieldData = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.ONE_PER_RECIPIENT);

            var thisAssembly = System.Reflection.Assembly.GetExecutingAssembly();
            var resourceStream = thisAssembly.GetManifestResourceStream(RESOURCE_NAME);
            var pdfDocument = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.DETAIL);
            foreach (var item in fieldData)
            {
                var dataResult = pdfDocument.ApplyDataToPage(item);
            }
            var filesToPrint = pdfDocument.SaveToFiles();
            var render = new Render(filesToPrint, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }

        /// <summary>
        /// Returns one field list per output page. Names containing '#' get the form's slot number
        /// appended, so a field named X# becomes X#1, X#2 and so on, which keeps repeated fields on
        /// one page distinct.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var result = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var item in data)
                {
                    var fData = new List<FieldData>();
                    for (var i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var field in item)
                        {
                            var newField = field.Clone();
                            if (newField.Name.Contains("#")) newField.Name = $"{newField.Name}{i}";
                            fData.Add(newField);
                        }
                    }
                    result.Add(fData);
                }
            }
            else
            {
                var itemIndex = 1;
                var fData = new List<FieldData>();
                foreach (var item in data)
                {
                    foreach (var field in item)
                    {
                        var newField = field.Clone();
                        if (newField.Name.Contains("#")) newField.Name = $"{newField.Name}{itemIndex}";
                        fData.Add(newField);
                    }
                    // Page full: store it, and set itemIndex to 0 so the increment below makes it
                    // 1 for the next form.
                    if (itemIndex >= numberOfFormsPerPage)
                    {
                        result.Add(fData);
                        itemIndex = 0;
                        fData = new List<FieldData>();
                    }
                    itemIndex++;
                }
                // Adds a last partly filled page; this is skipped when the previous form has just
                // stored a page, so no empty page is added.
                if (fData.Count > 0)
                {
                    result.Add(fData);
                }
            }
            return result;
        }
    }
}
