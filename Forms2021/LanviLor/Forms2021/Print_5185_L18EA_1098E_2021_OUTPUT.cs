/*
 * Fills an embedded 1098-E PDF template with form data, three forms to a page, and either returns
 * the finished PDF as an in-memory stream or sends it to printing. Both public entry points filter
 * the incoming objects with ExtractOperableItems and turn each form into one field list.
 * FillFormsData then groups those lists into pages and numbers the fields that repeat per slot.
 * Each page is applied, in order, to a Generate instance built from the RESOURCE_NAME stream.
 * PrintToPDF saves through a temporary file, while Print writes page files and hands them to
 * Render with the pre-printed offsets.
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
    [Print("5185_L18EA-1098E-2021-OUTPUT.pdf")]
    public class Print_5185_L18EA_1098E_2021_OUTPUT : IPrint
    {
        /// <summary>
        /// Manifest resource name of the blank template; GetManifestResourceStream returns null
        /// when no embedded resource carries this name.
        /// </summary>
        public const string RESOURCE_NAME = "432a0f18-dce4-401a-a9f8-a9071c1555f8";
        /// <summary>
        /// Slots on one template page; FillFormsData appends 1 to 3 to field names containing '#'.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;
        public List<I_1098_E> ExtractOperableItems(List<object> objects)
        {
            var opType = typeof(I_1098_E);
            // Keeps only objects whose runtime type implements I_1098_E, in input order; a null
            // entry throws here because GetType is called on it.
            return objects.Where(q => opType.IsAssignableFrom(q.GetType())).Select(q => (I_1098_E)q).ToList();
        }
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            // Input with no 1098-E objects stops here, before the template resource is opened.
            if (operableForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            var allFields = new List<List<FieldData>>();
            foreach (var form in operableForms)
            {
                // ToFieldData is called on the concrete RalriTo class, so the as-cast expects each
                // extracted form to be that type.
                var data = form as RalriTo.Forms2021._1098_E;
                allFields.Add(data.ToFieldData());
            }
            // The Copy kind gives each recipient a whole page with every slot filled; any other
            // kind packs different forms into consecutive slots.
            var processedFields = FillFormsData(allFields, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Copy);
            var assembly = Assembly.GetExecutingAssembly();
            var myStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            var pdfGenerator = new Generate(myStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.View);
            foreach (var page in processedFields)
            {
                pdfGenerator.ApplyDataToPage(page);
            }
            // GetTempFileName creates the file, Save writes the PDF into it, and the bytes are
            // read fully into memory before the file is deleted, so the returned stream outlives
            // the file.
            var tempFile = Path.GetTempFileName();
            pdfGenerator.Save(tempFile);
            var outStream = new MemoryStream(File.ReadAllBytes(tempFile));
            // Rewinds so the caller reads from the first byte.
            outStream.Position = 0;
            File.Delete(tempFile);
            return outStream;
        }
        public void Print(List<object> forms, PrintParameters parameters)
        {
            // Filtering, field extraction and page grouping match PrintToPDF; only the output step
            // differs.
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
            // Pages go to files rather than one stream, and Render prints them shifted by the
            // pre-printed position and size offsets.
            var tempFiles = pdfGenerator.SaveToFiles();
            var render = new Render(tempFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }
        /// <summary>
        /// Turns one field list per form into one field list per page. Every field is cloned, so
        /// renaming never alters the caller's lists. Only names containing '#' get the slot number
        /// appended, e.g. 'Amount#' in slot 2 becomes 'Amount#2'; other fields are copied unchanged
        /// into each slot.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var result = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var item in data)
                {
                    var subresult = new List<FieldData>();
                    // With three slots, a single form yields one page holding its fields three
                    // times, suffixed 1, 2 and 3.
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
                    // Trace with forms A, B, C, D: A, B and C take slots 1, 2 and 3; after C the
                    // page is closed and i is reset to 0, then raised to 1, so D starts a new page
                    // in slot 1.
                    if (i >= numberOfFormsPerPage)
                    {
                        result.Add(current);
                        i = 0;
                        current = new List<FieldData>();
                    }
                    i++;
                }
                // A partly filled last page, such as D alone, is still emitted; when the form
                // count divides evenly by three, current is empty and nothing more is added.
                if (current.Count > 0)
                {
                    result.Add(current);
                }
            }
            return result;
        }
    }
}
