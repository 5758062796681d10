/*
 * Produces 1099-A output from an embedded PDF template, one form per page, either as a returned
 * PDF stream or as a print job. Each public method filters the input to I_1099_A objects and
 * converts each one to a field list. FillFormsData then splits those lists into pages, which are
 * applied in order to a Generate opened on the embedded resource.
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
    [Print("5148_LAC-1099A-2021-FrVwng.pdf")]
    public class Print_5148_LAC_1099A_2021_FrVwng : IPrint
    {
        public const string RESOURCE_NAME = "23bf0a5e-172f-4561-9986-d469b8bc5537";
        /// <summary>
        /// With a limit of 1, both branches of FillFormsData give the same pages: one page per
        /// form, with '#' names ending in 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Filters by runtime type, keeping any object assignable to I_1099_A in its original
        /// order; other objects are ignored, and a null element throws at GetType.
        /// </summary>
        public List<I_1099_A> ExtractOperableItems(List<object> objects)
        {
            var type = typeof(I_1099_A);
            return objects.Where(q => type.IsAssignableFrom(q.GetType()))
                .Select(q => ((I_1099_A)q))
                .ToList();
        }

        /// <summary>
        /// Returns a MemoryStream holding the whole filled PDF, positioned at its start; the caller
        /// owns it.
        /// </summary>
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operableItems = ExtractOperableItems(forms);
            // An input with no 1099-A objects fails here, before any resource is opened.
            if (operableItems.Count == 0) throw new Exception("No printable forms found");

            var fieldData = new List<List<FieldData>>();

            foreach (var item in operableItems)
            {
                // ToFieldData is called on the concrete _1099_A type, so each item is cast before
                // its fields are read.
                var formData = item as _1099_A;
                fieldData.Add(formData.ToFieldData());
            }

            var data = FillFormsData(fieldData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.ONE_PER_RECIPIENT);

            var thisAssembly = Assembly.GetExecutingAssembly();
            var resourceStream = thisAssembly.GetManifestResourceStream(RESOURCE_NAME);
            // The draft flag, and whether the print type is DETAIL, are fixed when the template is
            // opened, before any page data is applied.
            var pdfDocument = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.DETAIL);
            foreach (var item in data)
            {
                var dataResult = pdfDocument.ApplyDataToPage(item);
            }
            // Generate saves to a path, so the PDF passes through a temporary file that is deleted
            // once its bytes are in memory.
            var tempFile = Path.GetTempFileName();
            pdfDocument.Save(tempFile);
            var memoryStream = new MemoryStream(File.ReadAllBytes(tempFile));
            memoryStream.Position = 0;
            File.Delete(tempFile);

            return memoryStream;
        }

        /// <summary>
        /// Prepares pages exactly as PrintToPDF does, then writes them with SaveToFiles and passes
        /// the files to Render with the pre-printed position and size offsets to print them.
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
        /// Groups per-form field lists into per-page lists. Names containing '#' get the slot
        /// number appended, so X# in slot 1 becomes X#1.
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
                // itemIndex is the slot of the current form on the page, counted from 1.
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
                    if (itemIndex >= numberOfFormsPerPage)
                    {
                        result.Add(fData);
                        itemIndex = 0;
                        fData = new List<FieldData>();
                    }
                    itemIndex++;
                }
                // Adds the last partial page if any forms are left that have not yet been stored
                // as a page.
                if (fData.Count > 0)
                {
                    result.Add(fData);
                }
            }
            return result;
        }
    }
}
