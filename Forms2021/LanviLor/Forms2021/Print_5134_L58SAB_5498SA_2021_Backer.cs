/*
 * Fills a PDF template embedded in the assembly with 5498-SA form data and either returns the PDF
 * as a stream or prints it, using a page size of zero form slots. Both public methods keep the
 * I_5498_SA objects, turn each into a FieldData list, let FillFormsData group the lists into
 * pages, and apply the pages in order to a Generate over the template. PrintToPDF returns the
 * saved PDF from memory, while Print hands saved files to Render. No state survives a call.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using RalriTo;
using RalriTo.Forms2021;
using LanviLor.Forms2021;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;

namespace LanviLor.Forms2021
{
    [FormType("5498-SA")]
    [FormYear(2021)]
    [Print("5134_L58SAB-5498SA-2021-Backer.pdf")]
    public class Print_5134_L58SAB_5498SA_2021_Backer : IPrint
    {
        public const string RESOURCE_NAME = "2af37bd6-3884-425b-aae3-62b560fc5137";
        /// <summary>
        /// Zero slots per page: in Copy kind each form's page group gets no fields, and otherwise
        /// each form takes its own page with its "#" fields suffixed 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 0;

        /// <summary>
        /// Keeps only objects whose runtime type implements I_5498_SA, in their input order and
        /// cast to that interface; the rest are skipped quietly.
        /// </summary>
        public List<I_5498_SA> ExtractOperableItems(List<object> objects)
        {
            Type type = typeof(I_5498_SA);
            List<I_5498_SA> results = objects.Where(q => type.IsAssignableFrom(q.GetType())).Select(q => (I_5498_SA)q).ToList();

            return results;
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            List<I_5498_SA> printables = ExtractOperableItems(forms);

            // An input with no matching forms throws rather than yielding an empty PDF.
            if (printables.Count == 0)
                throw new Exception("No printable forms found");

            List<List<FieldData>> data = new List<List<FieldData>>();

            foreach (I_5498_SA form in printables)
            {
                // Each record is cast to the concrete _5498_SA to reach ToFieldData, which gives
                // the field list for one form.
                _5498_SA form5498_SA = form as _5498_SA;
                data.Add(form5498_SA.ToFieldData());
            }

            List<List<FieldData>> filledFormFields = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Copy);

            var provider = Assembly.GetExecutingAssembly();
            Stream pdf = provider.GetManifestResourceStream(RESOURCE_NAME);
            // Generate gets the template stream, the draft flag and whether the print type is
            // Flat; the page groups are then applied one by one, in order.
            Generate gen = new Generate(pdf, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Flat);
            foreach (List<FieldData> formData in filledFormFields)
            {
                gen.ApplyDataToPage(formData);
            }
            // The PDF is saved to a temporary file, read into memory and the file removed, so the
            // caller gets a self-contained stream set to position 0.
            string tempFile = Path.GetTempFileName();
            gen.Save(tempFile);
            MemoryStream ms = new MemoryStream(File.ReadAllBytes(tempFile));
            ms.Position = 0;

            File.Delete(tempFile);

            return ms;
        }

        public void Print(List<object> forms, PrintParameters parameters)
        {
            List<I_5498_SA> printables = ExtractOperableItems(forms);

            if (printables.Count == 0)
                throw new Exception("No printable forms found");

            List<List<FieldData>> data = new List<List<FieldData>>();

            foreach (I_5498_SA form in printables)
            {
                _5498_SA recipient = form as _5498_SA;
                data.Add(recipient.ToFieldData());
            }

            List<List<FieldData>> filledFormFields = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Copy);

            var provider = Assembly.GetExecutingAssembly();
            Stream pdf = provider.GetManifestResourceStream(RESOURCE_NAME);
            Generate gen = new Generate(pdf, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Flat);
            foreach (List<FieldData> formData in filledFormFields)
            {
                gen.ApplyDataToPage(formData);
            }
            // Render takes the saved file paths and both pre-printed offsets from parameters
            // before PrintPdf prints.
            List<string> pdfFiles = gen.SaveToFiles();
            Render render = new Render(pdfFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }

        /// <summary>
        /// Builds page field lists from per-form lists, cloning every field and adding the slot
        /// number to names containing "#"; the returned outer list holds one entry per page.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> formsFilledData = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> formData in data)
                {
                    List<FieldData> filledFormsFieldData = new List<FieldData>();
                    // With numberOfFormsPerPage at 0 this loop never runs, so each form adds an
                    // empty field list, one page group per form.
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (FieldData fieldData in formData)
                        {
                            FieldData newFieldData = fieldData.Clone();
                            if (newFieldData.Name.Contains("#"))
                            {
                                newFieldData.Name = newFieldData.Name + i;
                            }
                            filledFormsFieldData.Add(newFieldData);

                        }
                    }
                    formsFilledData.Add(filledFormsFieldData);
                }
            }

            else
            {
                int i = 1;
                List<FieldData> filledFormsFieldData = new List<FieldData>();
                foreach (List<FieldData> formData in data)
                {
                    foreach (FieldData fieldData in formData)
                    {
                        FieldData newFieldData = fieldData.Clone();
                        if (newFieldData.Name.Contains("#"))
                        {
                            newFieldData.Name = newFieldData.Name + i;
                        }
                        filledFormsFieldData.Add(newFieldData);

                    }
                    // Every value of i here is at least 0, so with a page size of 0 each form
                    // closes its own page right after its fields are added, and i returns to 1.
                    if (i >= numberOfFormsPerPage)
                    {
                        formsFilledData.Add(filledFormsFieldData);
                        i = 0;
                        filledFormsFieldData = new List<FieldData>();
                    }
                    i++;
                }
                // With page size 0 every form has already closed its page inside the loop, so
                // nothing is left over to add here.
                if (filledFormsFieldData.Count > 0)
                {
                    formsFilledData.Add(filledFormsFieldData);
                }
            }

            return formsFilledData;
        }
    }
}
