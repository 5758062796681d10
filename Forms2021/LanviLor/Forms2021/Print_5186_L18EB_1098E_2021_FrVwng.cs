/*
 * Produces one-form-per-page output for 1098-E data from an embedded PDF template, either as a
 * returned stream or as a print job. ExtractOperableItems selects the 1098-E objects, and each one
 * becomes a field list. FillFormsData splits the lists into pages and renames the slot fields,
 * which with one slot always take the suffix 1. Every page is applied to a Generate object opened
 * on the RESOURCE_NAME template. The result is then either saved through a temp file into a
 * MemoryStream or written to files that Render prints.
 */
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
namespace LanviLor.Forms2021
{
    [FormType("1098-E")]
    [FormYear(2021)]
    [Print("5186_L18EB-1098E-2021-FrVwng.pdf")]
    public class Print_5186_L18EB_1098E_2021_FrVwng : IPrint
    {
        /// <summary>
        /// Name of the embedded template resource; a missing resource makes
        /// GetManifestResourceStream return null.
        /// </summary>
        public const string RESOURCE_NAME = "cab958db-91e2-4b76-9faf-ed837e6aa5ae";
        /// <summary>
        /// A single slot per page, so every '#' field in this layout ends in 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;
        public List<I_1098_E> ExtractOperableItems(List<object> objects)
        {
            var opType = typeof(I_1098_E);
            // Filters by runtime type while keeping order; objects of other types are dropped
            // silently, and a null element throws on GetType.
            return objects.Where(q => opType.IsAssignableFrom(q.GetType())).Select(q => (I_1098_E)q).ToList();
        }
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            // Fails before any resource or file work when nothing in the list is a 1098-E.
            if (operableForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            var allFields = new List<List<FieldData>>();
            foreach (var form in operableForms)
            {
                // The as-cast targets the concrete RalriTo class that supplies ToFieldData, so
                // each extracted form is expected to be of that class.
                var data = form as RalriTo.Forms2021._1098_E;
                allFields.Add(data.ToFieldData());
            }
            // Copy kind versus any other kind picks the grouping mode, though with one slot both
            // give the same pages.
            var processedFields = FillFormsData(allFields, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Copy);
            var assembly = Assembly.GetExecutingAssembly();
            var myStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            var pdfGenerator = new Generate(myStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.View);
            foreach (var page in processedFields)
            {
                pdfGenerator.ApplyDataToPage(page);
            }
            // The PDF goes through a temporary file that is read back whole and deleted, leaving
            // only the in-memory copy.
            var tempFile = Path.GetTempFileName();
            pdfGenerator.Save(tempFile);
            var outStream = new MemoryStream(File.ReadAllBytes(tempFile));
            // Position 0 lets the caller read the stream without seeking.
            outStream.Position = 0;
            File.Delete(tempFile);
            return outStream;
        }
        public void Print(List<object> forms, PrintParameters parameters)
        {
            // Same preparation as PrintToPDF up to the generator; only the output path differs.
            var operableForms = ExtractOperableItems(forms);
            if (operableForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            var allFields = new List<List<FieldData>>();
            foreach (var form in operableForms)
            {
                var data = form as RalriTo.Forms2021._1098_E;
                allFields.Add(data.ToFieldData());
            }
            var processedFields = FillFormsData(allFields, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Copy);
            var assembly = Assembly.GetExecutingAssembly();
            var myStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            var pdfGenerator = new Generate(myStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.View);
            foreach (var page in processedFields)
            {
                pdfGenerator.ApplyDataToPage(page);
            }
            // SaveToFiles and Render take over output, with the pre-printed offsets from the
            // parameters.
            var tempFiles = pdfGenerator.SaveToFiles();
            var render = new Render(tempFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }
        /// <summary>
        /// Maps per-form field lists to per-page field lists, cloning each field so the input lists
        /// keep their names. Names containing '#' get the slot number appended and all other fields
        /// pass through as clones.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var result = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var item in data)
                {
                    var subresult = new List<FieldData>();
                    // With one slot this loop runs once, so each form gives one page whose '#'
                    // fields end in 1.
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var field in item)
                        {
                            var newField = field.Clone();
                            if (newField.Name.Contains("#"))
                            {
                                newField.Name = newField.Name + i;
                            }
                            subresult.Add(newField);
                        }
                    }
                    result.Add(subresult);
                }
            }
            else
            {
                int i = 1;
                var current = new List<FieldData>();
                foreach (var item in data)
                {
                    foreach (var field in item)
                    {
                        var newField = field.Clone();
                        if (newField.Name.Contains("#"))
                        {
                            newField.Name = newField.Name + i;
                        }
                        current.Add(newField);
                    }
                    // With one slot the test is true for every form, so each form closes its own
                    // page straight away and i returns to 1 for the next.
                    if (i >= numberOfFormsPerPage)
                    {
                        result.Add(current);
                        i = 0;
                        current = new List<FieldData>();
                    }
                    i++;
                }
                // The last form always closes its page inside the loop, so current is empty here
                // and nothing more is added.
                if (current.Count > 0)
                {
                    result.Add(current);
                }
            }
            return result;
        }
    }
}
