/*
 * Renders 1099-A forms into an embedded three-per-page PDF template, returning the result as a
 * stream or sending it to print. Both public methods share one pipeline: select the I_1099_A
 * inputs, turn each into a field list, group the lists into pages with FillFormsData, and apply
 * each page in order to a Generate opened on the embedded resource. The PrintParameters form kind
 * decides whether a page repeats one form or holds up to three different forms.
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
    [Print("5148_LAC-1099A-2021-OUTPUT.pdf")]
    public class Print_5148_LAC_1099A_2021_OUTPUT : IPrint
    {
        public const string RESOURCE_NAME = "2f140d55-50b5-451a-8806-c865774a248d";
        /// <summary>
        /// Slots per page. In grouped mode, 5 forms yield two pages: forms 1-3 in slots 1-3, then
        /// forms 4-5 in slots 1-2.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;

        /// <summary>
        /// Keeps objects whose runtime type is assignable to I_1099_A, in order; a null element
        /// throws at GetType.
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
            // Failing here keeps an input without 1099-A objects from producing a PDF.
            if (operableItems.Count == 0) throw new Exception("No printable forms found");

            var fieldData = new List<List<FieldData>>();

            foreach (var item in operableItems)
            {
                var formData = item as _1099_A;
                fieldData.Add(formData.ToFieldData());
            }

            // ONE_PER_RECIPIENT repeats each form in all three slots of its own page; otherwise
            // forms are packed three to a page.
            var data = FillFormsData(fieldData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.ONE_PER_RECIPIENT);

            var thisAssembly = Assembly.GetExecutingAssembly();
            var resourceStream = thisAssembly.GetManifestResourceStream(RESOURCE_NAME);
            var pdfDocument = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.DETAIL);
            foreach (var item in data)
            {
                var dataResult = pdfDocument.ApplyDataToPage(item);
            }
            // The saved file is read fully into memory and then removed, so the stream returned to
            // the caller stays usable after the temporary file is gone.
            var tempFile = Path.GetTempFileName();
            pdfDocument.Save(tempFile);
            var memoryStream = new MemoryStream(File.ReadAllBytes(tempFile));
            memoryStream.Position = 0;
            File.Delete(tempFile);

            return memoryStream;
        }

        /// <summary>
        /// Builds pages as PrintToPDF does, then prints them through Render using the files from
        /// SaveToFiles and the pre-printed offsets; nothing is returned.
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

        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var result = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var item in data)
                {
                    var fData = new List<FieldData>();
                    // Each form's fields are added numberOfFormsPerPage times; with 3, a field X#
                    // appears as X#1, X#2 and X#3 on the same page.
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
                // itemIndex is the slot of the current form, running from 1 up to the limit.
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
                    // Third form on the page: store the page and set itemIndex to 0, which the
                    // increment below turns into 1 for the next page.
                    if (itemIndex >= numberOfFormsPerPage)
                    {
                        result.Add(fData);
                        itemIndex = 0;
                        fData = new List<FieldData>();
                    }
                    itemIndex++;
                }
                // Keeps a final page with fewer than three forms, such as forms 4 and 5 of 5;
                // after an exact multiple of three, nothing is pending.
                if (fData.Count > 0)
                {
                    result.Add(fData);
                }
            }
            return result;
        }
    }
}
