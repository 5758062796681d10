/*
 * Fills an embedded 1099-A PDF template, one form per page, and either returns the filled document
 * as a stream or sends it to print. Print and PrintToPDF run the same steps in the same order.
 * ExtractOperableItems selects the forms, each form's ToFieldData supplies its fields, and
 * FillFormsData groups them into pages. Every page is then applied to a Generate built from the
 * embedded resource before the document is saved.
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
    [Print("5148_LAC-1099A-Backer-2021-FrVwng.pdf")]
    public class Print_5148_LAC_1099A_Backer_2021_FrVwng : IPrint
    {
        public const string RESOURCE_NAME = "43d5f061-54e1-4ed8-bdad-38e7fe541a85";
        /// <summary>
        /// With 1 slot per page, both modes yield one page per form, and any name containing '#'
        /// gets 1 appended.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Selects the inputs whose runtime type is assignable to I_1099_A, preserving order;
        /// anything else is skipped without error.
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
            // Zero matching forms throws before the template is read.
            if (operableItems.Count == 0) throw new Exception("No printable forms found");

            var fieldData = new List<List<FieldData>>();

            foreach (var item in operableItems)
            {
                // Items are cast to the concrete _1099_A type to call ToFieldData.
                var formData = item as _1099_A;
                fieldData.Add(formData.ToFieldData());
            }

            // Pages are built once here and then applied to the template in list order.
            var data = FillFormsData(fieldData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.ONE_PER_RECIPIENT);

            var thisAssembly = Assembly.GetExecutingAssembly();
            var resourceStream = thisAssembly.GetManifestResourceStream(RESOURCE_NAME);
            var pdfDocument = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.DETAIL);
            foreach (var item in data)
            {
                var dataResult = pdfDocument.ApplyDataToPage(item);
            }
            // Saving goes through a temporary file. Its bytes are copied into a MemoryStream and
            // the file is deleted, so only the returned stream remains, and the caller owns it.
            var tempFile = Path.GetTempFileName();
            pdfDocument.Save(tempFile);
            var memoryStream = new MemoryStream(File.ReadAllBytes(tempFile));
            memoryStream.Position = 0;
            File.Delete(tempFile);

            return memoryStream;
        }

        /// <summary>
        /// Unlike PrintToPDF, the filled document is written by SaveToFiles and passed to Render
        /// together with the pre-printed position and size offsets, which prints it.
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
        /// Turns per-form field lists into per-page lists, appending the slot number to names
        /// containing '#' so repeated fields on one page stay distinct.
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
                    // When itemIndex reaches the limit, the page is stored and a new one is
                    // started; setting itemIndex to 0 lets the increment below restart it at 1.
                    if (itemIndex >= numberOfFormsPerPage)
                    {
                        result.Add(fData);
                        itemIndex = 0;
                        fData = new List<FieldData>();
                    }
                    itemIndex++;
                }
                // Adds any forms collected after the last full page.
                if (fData.Count > 0)
                {
                    result.Add(fData);
                }
            }
            return result;
        }
    }
}
