/*
 * Fills an embedded 1099-G PDF template, page by page, from form data, and either returns the
 * result as a memory stream or prints it through Render. Input objects are filtered to I_1099_G,
 * each form becomes a field list, FillFormsData builds the per-page lists, and Generate applies
 * each list as one page. The page size is zero, which makes FillFormsData take unusual paths, as
 * traced at that method.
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
    [FormType("1099-G"), FormYear(2021), Print("5158_LGC-1099G-2021-Backer.pdf")]
    public class Print_5158_LGC_1099G_2021_Backer : IPrint
    {
        /// <summary>
        /// Name of the manifest resource that supplies the template stream to Generate.
        /// </summary>
        public const string RESOURCE_NAME = "b8f62623-e088-4960-8da3-ceb224298c2a";
        /// <summary>
        /// At 0, a recipient copy gives each form a page entry with no fields, and any other form
        /// kind gives each form its own page with '#' suffix 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 0;

        public List<I_1099_G> ExtractOperableItems(List<object> objects)
        {
            var formsType = typeof(I_1099_G);
            // Matches any runtime type that implements I_1099_G, keeps input order, and drops
            // other objects without error.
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

            // A recipient copy selects the branch that repeats each form per slot; the other kinds
            // pack forms in sequence.
            var fmFormsData1099 = FillFormsData(formsData1099, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.RecipientCopy);

            Assembly asm = Assembly.GetExecutingAssembly();
            var rsrcStrm = asm.GetManifestResourceStream(RESOURCE_NAME);
            var generator = new Generate(rsrcStrm, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Unnecessary);
            foreach (var pgFormData1099 in fmFormsData1099)
            {
                generator.ApplyDataToPage(pgFormData1099);
            }
            // Because Generate saves to a path, the PDF is written to a temporary file, read into
            // memory and deleted before returning.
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
            // Instead of returning a stream, Print passes the saved output and the pre-printed
            // offsets to Render, which prints it.
            var res = generator.SaveToFiles();
            var prt = new Render(res, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            prt.PrintPdf();
        }

        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> fmFormsData1099 = new List<List<FieldData>>();

            if (sameRecipientPerPage)
            {
                foreach (var innerData in data)
                {
                    List<FieldData> filteredData = new List<FieldData>();
                    // With numberOfFormsPerPage at 0 this loop never runs, so each form adds an
                    // empty field list as its page.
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
                // Starts at slot 1. Since 1 >= 0, the check below flushes after every form, so
                // each form is its own page and its '#' fields end in 1.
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
                        forms = 0;
                        filteredData = new List<FieldData>();
                    }
                    forms += 1;
                }
                // At a page size of 0 every form is flushed inside the loop, so this list is empty
                // here and no extra page is added.
                if (filteredData.Count > 0)
                {
                    fmFormsData1099.Add(filteredData);
                }
            }

            return fmFormsData1099;
        }
    }
}
