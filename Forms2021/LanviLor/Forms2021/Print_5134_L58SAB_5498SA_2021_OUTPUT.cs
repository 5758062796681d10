/*
 * Produces the 5498-SA output of an embedded PDF template with three forms per page, either as a
 * returned PDF stream or as a print job. Input objects are filtered to I_5498_SA, cast to the
 * concrete record class and converted to field lists. FillFormsData then arranges those lists into
 * pages, and each page is applied in order to a Generate created from the template. PrintToPDF
 * copies the saved result into memory, and Print sends the generated files to Render.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Reflection;


namespace LanviLor.Forms2021
{
    [FireFormInterfaces.FormType("5498-SA")]
    [FireFormInterfaces.FormYear(2021)]
    [FireFormInterfaces.Print("5134_L58SAB-5498SA-2021-OUTPUT.pdf")]
    public class Print_5134_L58SAB_5498SA_2021_OUTPUT : IPrint
    {
        public const string RESOURCE_NAME = "c2a2606d-6beb-4e95-b343-01555441126a";
        /// <summary>
        /// Three slots per page; FillFormsData appends the slot number 1 to 3 to each "#" field so
        /// that records fill different parts of a page.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;
        /// <summary>
        /// Filters by runtime type against I_5498_SA and keeps the input order, which decides slot
        /// order later; a null element throws.
        /// </summary>
        public List<FireFormInterfaces.Forms2021.I_5498_SA> ExtractOperableItems(List<object> objects)
        {
            return objects.Where(q => (typeof(FireFormInterfaces.Forms2021.I_5498_SA)).IsAssignableFrom(q.GetType())).Select(q => (FireFormInterfaces.Forms2021.I_5498_SA)q).ToList();
        }
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var formsToPrint = ExtractOperableItems(forms);
            if (formsToPrint.Count == 0)
            {
                // Also thrown when objects were supplied but none implements the interface.
                throw new Exception("No printable forms found");
            }
            var fieldsToPrint = new List<List<FieldData>>();
            foreach (var form in formsToPrint)
            {
                // Only this concrete class is accepted; another I_5498_SA implementation throws
                // InvalidCastException here.
                var frm = (RalriTo.Forms2021._5498_SA)form;
                fieldsToPrint.Add(frm.ToFieldData());
            }
            var data = FillFormsData(fieldsToPrint, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.MultiPerPagePerRecipient);
            var executingAssembly = Assembly.GetExecutingAssembly();
            Stream resource = executingAssembly.GetManifestResourceStream(RESOURCE_NAME);
            // The template stream, draft flag and test-print flag all come from here; the pages
            // are applied in the order FillFormsData produced them.
            Generate gen = new Generate(resource, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.TestPrint);
            foreach (var dt in data)
            {
                gen.ApplyDataToPage(dt);
            }
            // Path.GetTempFileName creates an empty file. It is read fully into the MemoryStream
            // and then deleted.
            var tempFile = Path.GetTempFileName();
            gen.Save(tempFile);

            var memoryStreamToReturn = new MemoryStream(File.ReadAllBytes(tempFile));
            memoryStreamToReturn.Position = 0;
            File.Delete(tempFile);
            return memoryStreamToReturn;

        }
        public void Print(List<object> forms, PrintParameters parameters)
        {
            var formsToPrint = ExtractOperableItems(forms);
            if (formsToPrint.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            var fieldsToPrint = new List<List<FieldData>>();
            foreach (var form in formsToPrint)
            {
                var frm = (RalriTo.Forms2021._5498_SA)form;
                fieldsToPrint.Add(frm.ToFieldData());
            }
            var data = FillFormsData(fieldsToPrint, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.MultiPerPagePerRecipient);
            var executingAssembly = Assembly.GetExecutingAssembly();
            Stream resource = executingAssembly.GetManifestResourceStream(RESOURCE_NAME);
            Generate gen = new Generate(resource, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.TestPrint);
            foreach (var dt in data)
            {
                gen.ApplyDataToPage(dt);
            }
            // Print keeps no copy in memory and hands the generated files straight to Render.
            var filesToPrint = gen.SaveToFiles();

            Render rend = new Render(filesToPrint, parameters.PrePrintedOffset,parameters.PrePrintedSizeOffset);
            rend.PrintPdf();
        }
        /// <summary>
        /// Turns one field list per record into one field list per page, cloning each field and
        /// appending the slot number to names containing "#".
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {

            var outputFormData = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var recipient in data)
                {
                    var fieldSet = new List<FieldData>();
                    // Same-recipient mode, worked with 3 slots: a field named "A#" from one record
                    // becomes "A#1", "A#2" and "A#3" on the same page, giving one page per record.
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var field in recipient)
                        {
                            var newField = field.Clone();
                            if (newField.Name.Contains("#"))
                            {
                                newField.Name += i;
                            }
                            fieldSet.Add(newField);
                        }
                    }
                    outputFormData.Add(fieldSet);
                }

            }
            else
            {
                // Mixed mode, worked with 7 records: the suffixes run 1,2,3,1,2,3,1, and the pages
                // hold 3, 3 and 1 records.
                int currentRecipient = 1;
                var fieldSet = new List<FieldData>();
                foreach (var recipient in data)
                {
                    foreach (var field in recipient)
                    {
                        var newField = field.Clone();
                        if (newField.Name.Contains("#"))
                        {
                            newField.Name += currentRecipient;
                        }
                        fieldSet.Add(newField);
                    }
                    // On the third record the page is full: it is stored and a new set started,
                    // and the counter reset to 0 becomes 1 at the increment.
                    if (currentRecipient >= numberOfFormsPerPage)
                    {
                        outputFormData.Add(fieldSet);
                        currentRecipient = 0;
                        fieldSet = new List<FieldData>();
                    }
                    currentRecipient++;
                }
                // Catches the final page when the record count is not a multiple of three, such as
                // the seventh of seven.
                if (fieldSet.Count > 0)
                {
                    outputFormData.Add(fieldSet);
                }
            }

            return outputFormData;
        }
    }
}
