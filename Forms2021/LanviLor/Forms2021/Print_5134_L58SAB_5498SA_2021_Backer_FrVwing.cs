/*
 * Fills an embedded PDF template with 5498-SA records, either returning the result as an in-memory
 * PDF stream or sending it to a printer. Both public methods run the same pipeline:
 * ExtractOperableItems filters the input, each record is turned into field data, FillFormsData
 * groups those fields into pages, and each page is applied to a Generate built from the embedded
 * resource. PrintToPDF saves the output through a temporary file and returns its bytes. Print
 * passes the saved files to Render along with the preprinted offsets. With one form per page, each
 * record gets its own page.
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
    [FireFormInterfaces.Print("5134_L58SAB-5498SA-2021-Backer-FrVwing.pdf")]
    public class Print_5134_L58SAB_5498SA_2021_Backer_FrVwing : IPrint
    {
        /// <summary>
        /// Manifest resource name of the template; GetManifestResourceStream returns null when the
        /// executing assembly embeds no resource with exactly this name.
        /// </summary>
        public const string RESOURCE_NAME = "26c5bca4-25fc-4ba5-a5f1-eb183a1d9c16";
        /// <summary>
        /// Slots per page. With 1, both FillFormsData modes give one page per record, and every "#"
        /// field name ends in 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;
        /// <summary>
        /// Keeps the items whose runtime type implements I_5498_SA, in input order; a null element
        /// throws at GetType.
        /// </summary>
        public List<FireFormInterfaces.Forms2021.I_5498_SA> ExtractOperableItems(List<object> objects)
        {
            return objects.Where(q => (typeof(FireFormInterfaces.Forms2021.I_5498_SA)).IsAssignableFrom(q.GetType())).Select(q => (FireFormInterfaces.Forms2021.I_5498_SA)q).ToList();
        }
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var formsToPrint = ExtractOperableItems(forms);
            // This check runs after filtering, so input that holds only unrelated objects also
            // throws.
            if (formsToPrint.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            var fieldsToPrint = new List<List<FieldData>>();
            foreach (var form in formsToPrint)
            {
                // The filter checks only the interface, so any other implementation of it fails
                // this cast with InvalidCastException.
                var frm = (RalriTo.Forms2021._5498_SA)form;
                fieldsToPrint.Add(frm.ToFieldData());
            }
            // MultiPerPagePerRecipient selects the mode that repeats one record in every slot of a
            // page.
            var data = FillFormsData(fieldsToPrint, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.MultiPerPagePerRecipient);
            var executingAssembly = Assembly.GetExecutingAssembly();
            Stream resource = executingAssembly.GetManifestResourceStream(RESOURCE_NAME);
            Generate gen = new Generate(resource, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.TestPrint);
            foreach (var dt in data)
            {
                gen.ApplyDataToPage(dt);
            }
            // The bytes are copied into memory before the temporary file is deleted, so the
            // returned stream does not depend on that file.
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
            // Instead of returning a stream, the pages are saved to files and handed to Render
            // with the preprinted position and size offsets.
            var filesToPrint = gen.SaveToFiles();

            Render rend = new Render(filesToPrint, parameters.PrePrintedOffset,parameters.PrePrintedSizeOffset);
            rend.PrintPdf();
        }
        /// <summary>
        /// Groups per-record field lists into pages. A field whose name contains "#" gets its slot
        /// number appended so it targets that slot's field; other names are kept as they are. Every
        /// field is cloned, so the input lists stay unchanged.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {

            var outputFormData = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var recipient in data)
                {
                    var fieldSet = new List<FieldData>();
                    // Same-recipient mode adds the record's fields once per slot, so a field
                    // without "#" appears once per slot under the same name.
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
                // The slot counter runs from 1 up to numberOfFormsPerPage. When a record fills the
                // last slot, the page is emitted and the counter goes to 0, then the increment
                // below brings it back to 1.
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
                    if (currentRecipient >= numberOfFormsPerPage)
                    {
                        outputFormData.Add(fieldSet);
                        currentRecipient = 0;
                        fieldSet = new List<FieldData>();
                    }
                    currentRecipient++;
                }
                // Adds a final partial page. A leftover set whose records had no fields is dropped
                // here.
                if (fieldSet.Count > 0)
                {
                    outputFormData.Add(fieldSet);
                }
            }

            return outputFormData;
        }
    }
}
