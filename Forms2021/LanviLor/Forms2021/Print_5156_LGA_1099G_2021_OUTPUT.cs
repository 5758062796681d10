/*
 * Fills an embedded PDF template with 1099-G form data, three forms per page, and either returns
 * the PDF as an in-memory stream or sends it to a printer. PrintToPDF and Print share one
 * pipeline: ExtractOperableItems filters the input, each form becomes a field list, FillFormsData
 * regroups those lists into one list per page, and a Generate instance applies each list as a
 * page. The two differ only in the last step, where PrintToPDF saves through a temporary file and
 * Print passes the saved output to Render.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing.Printing;
using System.IO;
using MuPDF;
using FireFormCode;
using RalriTo.Forms2021;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using System.Reflection;

namespace LanviLor.Forms2021
{
    /// <summary>
    /// The attributes register this printer for form type 1099-G, year 2021 and a named PDF, while
    /// the template that is actually read is the manifest resource named by RESOURCE_NAME.
    /// </summary>
    [FormType("1099-G"), FormYear(2021), Print("5156_LGA-1099G-2021-OUTPUT.pdf")]
    public class Print_5156_LGA_1099G_2021_OUTPUT : IPrint
    {
        public const string RESOURCE_NAME = "c469597e-c707-4c69-9223-8c4dac1aa5bd";
        /// <summary>
        /// Slots per page used by FillFormsData, so the suffixes it appends to field names run from
        /// 1 to 3.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;

        public List<I_1099_G> ExtractOperableItems(List<object> objects)
        {
            var formsType = typeof(I_1099_G);
            // Keeps only items whose runtime type implements I_1099_G, in input order, and
            // silently drops everything else; a null item would throw on GetType.
            var relevantForms = objects.Where(q => formsType.IsAssignableFrom(q.GetType())).Select(q => (I_1099_G)q).ToList();

            return relevantForms;
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);

            if (operableForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            var formsData1099 = new List<List<FieldData>>();
            foreach (var form in operableForms)
            {
                _1099_G irsForm = form as _1099_G;
                formsData1099.Add(irsForm.ToFieldData());
            }
            
            // A recipient copy repeats one form across every slot of its own page, while any other
            // form kind packs different forms onto shared pages.
            var fmFormsData1099 = FillFormsData(formsData1099, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.RecipientCopy);

            Assembly asm = Assembly.GetExecutingAssembly();
            var rsrcStrm = asm.GetManifestResourceStream(RESOURCE_NAME);
            var generator = new Generate(rsrcStrm, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Unnecessary);
            foreach (var pgFormData1099 in fmFormsData1099)
            {
                generator.ApplyDataToPage(pgFormData1099);
            }
            // Generate saves to a path, so the PDF is written to a temporary file, read fully into
            // memory and deleted before the stream is returned.
            var tempFile = Path.GetTempFileName();
            generator.Save(tempFile);
            
            MemoryStream ms = new MemoryStream(File.ReadAllBytes(tempFile));
            ms.Position = 0; // reset stream position
            File.Delete(tempFile);
            return ms;
        }

        public void Print(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);

            if (operableForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            var formsData1099 = new List<List<FieldData>>();
            foreach (var form in operableForms)
            {
                _1099_G irsForm = form as _1099_G;
                formsData1099.Add(irsForm.ToFieldData());
            }
            
            var fmFormsData1099 = FillFormsData(formsData1099, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.RecipientCopy);

            Assembly asm = Assembly.GetExecutingAssembly();
            var rsrcStrm = asm.GetManifestResourceStream(RESOURCE_NAME);
            var generator = new Generate(rsrcStrm, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Unnecessary);
            foreach (var pgFormData1099 in fmFormsData1099)
            {
                generator.ApplyDataToPage(pgFormData1099);
            }
            var res = generator.SaveToFiles();
            var prt = new Render(res, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            prt.PrintPdf();
        }

        /// <summary>
        /// Returns one field list per output page. Only fields whose name contains '#' get the slot
        /// number appended, so a field "Box1#" in slot 2 becomes "Box1#2"; all other fields keep
        /// their names and repeat unchanged.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> fmFormsData1099 = new List<List<FieldData>>();

            if (sameRecipientPerPage)
            {
                foreach (var innerData in data)
                {
                    List<FieldData> filteredData = new List<FieldData>();
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var fieldData in innerData)
                        {
                            FieldData newFieldData = fieldData.Clone();
                            if (fieldData.Name.Contains("#"))
                            {
                                newFieldData.Name = fieldData.Name + i;
                            }
                            filteredData.Add(newFieldData);
                        }
                    }
                    fmFormsData1099.Add(filteredData);
                }
            }
            else //Different recipients per page
            {
                // Slot counter for the page being built. With five forms, forms 1 to 3 get
                // suffixes 1, 2 and 3 and are flushed as a page, and forms 4 and 5 get suffixes 1
                // and 2.
                int forms = 1;
                List<FieldData> filteredData = new List<FieldData>();
                foreach (var innerData in data)
                {
                    foreach (var fieldData in innerData)
                    {
                        FieldData newFieldData = fieldData.Clone();
                        if (fieldData.Name.Contains("#"))
                        {
                            newFieldData.Name = fieldData.Name + forms;
                        }
                        filteredData.Add(newFieldData);
                    }

                    if (forms >= numberOfFormsPerPage)
                    {
                        fmFormsData1099.Add(filteredData);
                        // Set to 0 rather than 1 because the increment below runs on every pass,
                        // so the next form starts at slot 1.
                        forms = 0;
                        filteredData = new List<FieldData>();
                    }
                    forms += 1;
                }
                // Adds a partly filled last page; when the form count is a multiple of the page
                // size this list is empty and is skipped.
                if (filteredData.Count > 0)
                {
                    fmFormsData1099.Add(filteredData);
                }
            }

            return fmFormsData1099;
        }
    }
}
