/*
 * Fills an embedded 1098-E template three forms to a page and delivers the result as a PDF stream
 * or to a printer. The incoming objects are narrowed to 1098-E forms, and each form is converted
 * to its field list. FillFormsData lays the field lists out on pages, numbering the per-slot
 * fields 1 to 3. The pages are then applied in order to a Generate instance opened on the
 * RESOURCE_NAME stream. PrintToPDF returns a MemoryStream read from a temporary file, while Print
 * sends saved page files through Render.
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
    [Print("5186_L18EB-1098E-2021-OUTPUT.pdf")]
    public class Print_5186_L18EB_1098E_2021_OUTPUT : IPrint
    {
        /// <summary>
        /// Embedded template resource name; if no resource has this name, the stream passed to
        /// Generate is null.
        /// </summary>
        public const string RESOURCE_NAME = "a857467c-b70f-40a7-9540-4ade0c509b6c";
        /// <summary>
        /// Three slots per page, giving '#' suffixes 1, 2 and 3.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;
        public List<I_1098_E> ExtractOperableItems(List<object> objects)
        {
            var opType = typeof(I_1098_E);
            // Keeps input order and drops anything not implementing I_1098_E; a null element
            // throws when GetType is called.
            return objects.Where(q => opType.IsAssignableFrom(q.GetType())).Select(q => (I_1098_E)q).ToList();
        }
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            // Without any 1098-E forms, an exception is thrown before any template or file is
            // touched.
            if (operableForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            var allFields = new List<List<FieldData>>();
            foreach (var form in operableForms)
            {
                // ToFieldData belongs to the concrete RalriTo class, so every extracted form is
                // expected to be an instance of it.
                var data = form as RalriTo.Forms2021._1098_E;
                allFields.Add(data.ToFieldData());
            }
            // Copy kind fills every slot on a page with the same form; other kinds fill slots with
            // successive forms.
            var processedFields = FillFormsData(allFields, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Copy);
            var assembly = Assembly.GetExecutingAssembly();
            var myStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            var pdfGenerator = new Generate(myStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.View);
            foreach (var page in processedFields)
            {
                pdfGenerator.ApplyDataToPage(page);
            }
            // The temporary file holds the PDF only long enough to be read into memory, and is
            // deleted before returning.
            var tempFile = Path.GetTempFileName();
            pdfGenerator.Save(tempFile);
            var outStream = new MemoryStream(File.ReadAllBytes(tempFile));
            // Resets the position so the stream reads from the start.
            outStream.Position = 0;
            File.Delete(tempFile);
            return outStream;
        }
        public void Print(List<object> forms, PrintParameters parameters)
        {
            // Preparation is the same as in PrintToPDF; only the output at the end changes.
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
            // Render prints the saved page files, moved by the pre-printed offset and size offset.
            var tempFiles = pdfGenerator.SaveToFiles();
            var render = new Render(tempFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }
        /// <summary>
        /// Builds one field list per page from one field list per form. Clones keep the input
        /// untouched while '#' names get a slot suffix, e.g. 'Name#' in slot 3 becomes 'Name#3'.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var result = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var item in data)
                {
                    var subresult = new List<FieldData>();
                    // Each form is repeated three times on its own page, with suffixes 1, 2 and 3.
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
                // i is the slot the next form will take.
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
                    // Seven forms fill pages of slots 1 to 3, 1 to 3, then 1; after each third
                    // form i drops to 0 and is raised back to 1.
                    if (i >= numberOfFormsPerPage)
                    {
                        result.Add(current);
                        i = 0;
                        current = new List<FieldData>();
                    }
                    i++;
                }
                // A final page holding fewer than three forms, like the seventh above, is still
                // emitted; an empty current adds nothing.
                if (current.Count > 0)
                {
                    result.Add(current);
                }
            }
            return result;
        }
    }
}
