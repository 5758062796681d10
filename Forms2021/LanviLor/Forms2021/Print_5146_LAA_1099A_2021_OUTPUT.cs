/*
 * Fills an embedded 1099-A PDF template that holds three forms per page, then either returns the
 * result as a stream or prints it. Both public methods follow the same steps. ExtractOperableItems
 * filters the input, and each record becomes a FieldData list. FillFormsData groups those lists
 * into pages, and each page is applied to one Generate built from the RESOURCE_NAME resource. The
 * two methods differ only in how the finished document leaves.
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
    [Print("5146_LAA-1099A-2021-OUTPUT.pdf")]
    [FormYear(2021)]
    [FormType("1099-A")]
    public class Print_5146_LAA_1099A_2021_OUTPUT : IPrint
    {
        public const string RESOURCE_NAME = "495f3961-017f-4537-94d8-7be937cf6987";

        /// <summary>
        /// FillFormsData uses this as the page size and appends suffixes 1 to 3 to field names
        /// containing "#".
        /// </summary>
        public const int FORMS_PER_PAGE = 3;

        /// <summary>
        /// Keeps objects whose runtime type implements I_1099_A, in input order; any other object
        /// is dropped without error.
        /// </summary>
        public List<I_1099_A> ExtractOperableItems(List<object> objects)
        {
            var type = typeof(I_1099_A);
            return objects.Where(q => type.IsAssignableFrom(q.GetType())).Select(q => (I_1099_A)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operableItems = this.ExtractOperableItems(forms);

            // Throws when nothing matched, so an empty or wrong-typed list never produces a
            // document.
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

            // Copy1OnlyPerRecipient gives each recipient its own page, with its data repeated in
            // all three slots; any other kind packs different recipients three to a page.
            var pages = FillFormsData(valuesForFormFields, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Copy1OnlyPerRecipient);
            
            Assembly a = Assembly.GetExecutingAssembly();
            var stream = a.GetManifestResourceStream(RESOURCE_NAME);

            var gen = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PDFOnServer);

            foreach (var page in pages)
            {
                gen.ApplyDataToPage(page);
            }

            // Save takes a file path, so the PDF goes through a temporary file that is read into
            // memory and then deleted; the returned stream is rewound and no longer needs that
            // file.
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

            // Instead of returning a stream, Print passes the files from SaveToFiles to Render
            // together with the pre-printed position and size offsets.
            var render = new Render(tempfiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);

            render.PrintPdf();
        }

        /// <summary>
        /// Each FieldData is cloned before renaming, so the lists from ToFieldData stay untouched
        /// and one source field can be added under several slot names.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>>
            data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> outerFields = new List<List<FieldData>>();

            if (sameRecipientPerPage)
            {
                foreach(List<FieldData> recipient in data) {
                    List<FieldData> newEntries = new List<FieldData>();
                    // With three slots, a field named "X#" becomes "X#1", "X#2" and "X#3" on the
                    // same page; fields without "#" are added three times unchanged.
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
                // pageRecipientCounter is the 1-based slot of the current recipient. With 7
                // recipients, 1–3 fill page one, 4–6 fill page two, and 7 takes slot 1 of a third
                // page.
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
                        // Set to 0 because the increment below brings it back to 1 for the next
                        // page.
                        pageRecipientCounter = 0;
                        newEntries = new List<FieldData>();
                    }

                    pageRecipientCounter++;
                    
                }

                // Adds a partly filled last page; when the recipient count divides evenly by the
                // slot count, the list is empty and no blank page appears.
                if (newEntries.Count > 0)
                {
                    outerFields.Add(newEntries);
                }
            }

            return outerFields;
        }
    }
} 
