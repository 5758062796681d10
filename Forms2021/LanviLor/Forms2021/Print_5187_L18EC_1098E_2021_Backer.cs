/*
 * Applies 1098-E form data to an embedded PDF template configured with zero form slots per page,
 * then returns the result as a stream or prints it. Objects are filtered to 1098-E forms,
 * converted to field lists, and grouped into pages by FillFormsData. With FORMS_PER_PAGE at 0,
 * that grouping behaves differently in each mode, as traced below. The pages go, in order, to a
 * Generate instance on the RESOURCE_NAME template, then out through a temp file as a MemoryStream
 * or through Render to a printer.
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
    [Print("5187_L18EC-1098E-2021-Backer.pdf")]
    public class Print_5187_L18EC_1098E_2021_Backer : IPrint
    {
        /// <summary>
        /// Resource name of the embedded template; GetManifestResourceStream returns null when
        /// nothing is embedded under it.
        /// </summary>
        public const string RESOURCE_NAME = "3ae16925-4178-478a-adf9-c7fc16123d2e";
        /// <summary>
        /// Zero slots: in Copy mode no fields are placed, and in other modes each form still lands
        /// on its own page.
        /// </summary>
        public const int FORMS_PER_PAGE = 0;
        public List<I_1098_E> ExtractOperableItems(List<object> objects)
        {
            var opType = typeof(I_1098_E);
            // Filters by runtime type, keeping order; non-1098-E objects are dropped, and a null
            // entry throws on GetType.
            return objects.Where(q => opType.IsAssignableFrom(q.GetType())).Select(q => (I_1098_E)q).ToList();
        }
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            // An empty selection throws before the template stream is opened.
            if (operableForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            var allFields = new List<List<FieldData>>();
            foreach (var form in operableForms)
            {
                // ToFieldData is defined on the concrete RalriTo class, so each extracted form is
                // expected to be that class.
                var data = form as RalriTo.Forms2021._1098_E;
                allFields.Add(data.ToFieldData());
            }
            // The Copy kind chooses the per-recipient branch, which with zero slots yields empty
            // pages.
            var processedFields = FillFormsData(allFields, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Copy);
            var assembly = Assembly.GetExecutingAssembly();
            var myStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            var pdfGenerator = new Generate(myStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.View);
            foreach (var page in processedFields)
            {
                pdfGenerator.ApplyDataToPage(page);
            }
            // The PDF is written to a temp file, copied into memory and deleted, so the returned
            // stream does not depend on the file.
            var tempFile = Path.GetTempFileName();
            pdfGenerator.Save(tempFile);
            var outStream = new MemoryStream(File.ReadAllBytes(tempFile));
            // Rewinds to the beginning for the caller.
            outStream.Position = 0;
            File.Delete(tempFile);
            return outStream;
        }
        public void Print(List<object> forms, PrintParameters parameters)
        {
            // Mirrors PrintToPDF up to the generator; only the output step differs.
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
            // Page files are handed to Render, which prints them with the pre-printed offsets.
            var tempFiles = pdfGenerator.SaveToFiles();
            var render = new Render(tempFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }
        /// <summary>
        /// Converts per-form field lists to per-page field lists from clones, suffixing names that
        /// contain '#' with the slot number.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var result = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var item in data)
                {
                    var subresult = new List<FieldData>();
                    // With zero slots this loop never runs, so each form adds an empty page list
                    // to the result.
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
                    // With zero slots, 1 >= 0 holds for every form, so each form closes its own
                    // page with '#' fields ending in 1, and i is set back to 1.
                    if (i >= numberOfFormsPerPage)
                    {
                        result.Add(current);
                        i = 0;
                        current = new List<FieldData>();
                    }
                    i++;
                }
                // Every page is closed inside the loop, so current is empty here and no extra page
                // is added.
                if (current.Count > 0)
                {
                    result.Add(current);
                }
            }
            return result;
        }
    }
}
