/*
 * Produces filled 1099-A pages from an embedded PDF template with three forms per page, returning
 * them as a stream or sending them to a printer. Records are selected by ExtractOperableItems and
 * turned into FieldData lists. FillFormsData groups the lists into pages and numbers the slot
 * fields, and the pages are applied in order to one Generate built from the RESOURCE_NAME stream.
 * PrintToPDF and Print differ only after generation.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using FireFormInterfaces;
using System.IO;
using System.Reflection;
using RalriTo;
using RalriTo.Forms2021;
using FireFormInterfaces.Forms2021;


namespace LanviLor.Forms2021
{
    [Print("5147_LAB-1099A-2021-OUTPUT.pdf")]
    [FormYear(2021)]
    [FormType("1099-A")]
    public class Print_5147_LAB_1099A_2021_OUTPUT : IPrint
    {
        /// <summary>
        /// Resource name looked up with GetManifestResourceStream in this same assembly, so the
        /// template must be embedded here under exactly this name.
        /// </summary>
        public const string RESOURCE_NAME = "d44b5dcd-3201-47df-adfc-4337ff7ca1af";

        /// <summary>
        /// Slot count per page; it caps the "#" suffixes FillFormsData appends at 3.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;

        /// <summary>
        /// Only objects whose runtime type implements I_1099_A survive, in their original order.
        /// </summary>
        public List<I_1099_A> ExtractOperableItems(List<object> objects)
        {
            var type = typeof(I_1099_A);
            return objects.Where(q => type.IsAssignableFrom(q.GetType())).Select(q => (I_1099_A)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operableItems = this.ExtractOperableItems(forms);

            // Throws if no I_1099_A object was supplied, so no empty document is produced.
            if (operableItems.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            
            List<List<FieldData>> valuesForFormFields = new List<List<FieldData>>();

            foreach(I_1099_A form in operableItems)
            {
                _1099_A tmp = form as _1099_A;
                valuesForFormFields.Add(tmp.ToFieldData());
            }

            // Copy1OnlyPerRecipient repeats one recipient in all three slots of its own page; any
            // other kind fills slots with consecutive recipients.
            var pages = FillFormsData(valuesForFormFields, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Copy1OnlyPerRecipient);
            
            Assembly a = Assembly.GetExecutingAssembly();
            var stream = a.GetManifestResourceStream(RESOURCE_NAME);

            var gen = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PDFOnServer);

            foreach (var page in pages)
            {
                gen.ApplyDataToPage(page);
            }

            // The document is saved to a temporary file, copied into memory and the file deleted,
            // so the returned stream is independent of the file system.
            string tmpFileName = Path.GetTempFileName();

            gen.Save(tmpFileName);

            MemoryStream ret = new MemoryStream(File.ReadAllBytes(tmpFileName));
            ret.Position = 0;
            File.Delete(tmpFileName);
            return ret;
        }
        

        public void Print(List<object> forms, PrintParameters parameters)
        {
            var operableItems = this.ExtractOperableItems(forms);

            if (operableItems.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            
            List<List<FieldData>> valuesForFormFields = new List<List<FieldData>>();

            foreach(I_1099_A form in operableItems)
            {
                _1099_A tmp = form as _1099_A;
                valuesForFormFields.Add(tmp.ToFieldData());
            }

            var pages = FillFormsData(valuesForFormFields, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Copy1OnlyPerRecipient);
            
            Assembly a = Assembly.GetExecutingAssembly();
            var stream = a.GetManifestResourceStream(RESOURCE_NAME);

            var gen = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PDFOnServer);

            foreach (var page in pages)
            {
                gen.ApplyDataToPage(page);
            }

            var tempfiles = gen.SaveToFiles();

            // Print does not return the document; it passes the saved files to Render with the
            // pre-printed offsets.
            var render = new Render(tempfiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);

            render.PrintPdf();
        }

        /// <summary>
        /// Cloning each FieldData before renaming keeps the ToFieldData lists unchanged and lets
        /// one field appear under several slot names.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>>
            data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> outerFields = new List<List<FieldData>>();

            if (sameRecipientPerPage)
            {
                foreach(List<FieldData> recipient in data) {
                    List<FieldData> newEntries = new List<FieldData>();
                    // For 2 recipients this yields 2 pages, each holding three copies of that
                    // recipient with "#" fields suffixed 1, 2 and 3.
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (FieldData originalData in recipient)
                        {
                            FieldData toAdd = originalData.Clone();

                            if (toAdd.Name.Contains("#"))
                            {
                                toAdd.Name = toAdd.Name + i;
                            }

                            newEntries.Add(toAdd);
                        }
                    }

                    outerFields.Add(newEntries);
                }
            } else
            {
                // Tracks the slot used by the current recipient. With 4 recipients, recipients 1–3
                // take slots 1–3 of page one, and recipient 4 takes slot 1 of page two.
                int pageRecipientCounter = 1;
                List<FieldData> newEntries = new List<FieldData>();

                foreach (List<FieldData> recipient in data)
                {
                    foreach (FieldData originalData in recipient)
                    {                    
                        FieldData toAdd = originalData.Clone();

                        if (toAdd.Name.Contains("#"))
                        {
                            toAdd.Name = toAdd.Name + pageRecipientCounter;
                        }

                        newEntries.Add(toAdd);
                    }

                    if (pageRecipientCounter >= numberOfFormsPerPage)
                    {
                        outerFields.Add(newEntries);
                        // Set to 0 so that the increment below starts the next page at slot 1.
                        pageRecipientCounter = 0;
                        newEntries = new List<FieldData>();
                    }

                    pageRecipientCounter++;
                    
                }

                // Flushes the last partly filled page, such as recipient 4's page; it is skipped
                // when the final page was already full.
                if (newEntries.Count > 0)
                {
                    outerFields.Add(newEntries);
                }
            }

            return outerFields;
        }
    }
} 
