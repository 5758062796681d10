/*
 * Fills a PDF template embedded in the assembly with 5498-SA form data, one form record per page,
 * and either returns the PDF as a stream or prints it. PrintToPDF and Print share one path: they
 * keep the I_5498_SA objects, turn each into a FieldData list, group those lists into pages with
 * FillFormsData, then apply each page to a Generate built over the template. PrintToPDF saves
 * through a temporary file, while Print hands saved files to Render. No state is kept between
 * calls.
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
    [Print("5133_L58SAA-5498SA-2021-INPUT.pdf")]
    public class Print_5133_L58SAA_5498SA_2021_INPUT : IPrint
    {
        public const string RESOURCE_NAME = "f4c9035a-1060-471e-82ed-a067d25321ec";
        /// <summary>
        /// Form records per page; with 1, FillFormsData puts every record on its own page with its
        /// "#" fields suffixed 1, whether or not copy mode is chosen.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Keeps, in input order, the objects whose runtime type implements I_5498_SA; other
        /// objects are dropped without error.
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

            // No matching form is an error rather than an empty PDF.
            if (printables.Count == 0)
                throw new Exception("No printable forms found");

            List<List<FieldData>> data = new List<List<FieldData>>();

            foreach (I_5498_SA form in printables)
            {
                _5498_SA form5498_SA = form as _5498_SA;
                data.Add(form5498_SA.ToFieldData());
            }

            // Copy kind selects FillFormsData's same-recipient mode; every other kind packs
            // successive records into page slots.
            List<List<FieldData>> filledFormFields = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Copy);

            var provider = Assembly.GetExecutingAssembly();
            Stream pdf = provider.GetManifestResourceStream(RESOURCE_NAME);
            Generate gen = new Generate(pdf, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Flat);
            foreach (List<FieldData> formData in filledFormFields)
            {
                gen.ApplyDataToPage(formData);
            }
            // The PDF goes through a temporary file that is read fully into memory and then
            // deleted, so the returned stream outlives the file; Position 0 lets the caller read
            // from the start.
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
            // Render gets the saved file paths together with the pre-printed offset and size
            // offset from parameters, and PrintPdf prints them.
            List<string> pdfFiles = gen.SaveToFiles();
            Render render = new Render(pdfFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }

        /// <summary>
        /// Groups per-form field lists into per-page lists. Each field is cloned, so the lists from
        /// ToFieldData stay unchanged, and the slot number is appended to names containing "#" so
        /// that forms sharing a page get distinct names.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> formsFilledData = new List<List<FieldData>>();
            // Same-recipient mode repeats each form numberOfFormsPerPage times on one page; with
            // 1, a form holding "a#" and "b" gives a page with "a#1" and "b".
            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> formData in data)
                {
                    List<FieldData> filledFormsFieldData = new List<FieldData>();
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
                    // When slot i reaches the page size the page is closed; i is set to 0 so the
                    // increment below starts the next page at slot 1.
                    if (i >= numberOfFormsPerPage)
                    {
                        formsFilledData.Add(filledFormsFieldData);
                        i = 0;
                        filledFormsFieldData = new List<FieldData>();
                    }
                    i++;
                }
                // Keeps a final, partly filled page; with one record per page the loop has already
                // closed every page.
                if (filledFormsFieldData.Count > 0)
                {
                    formsFilledData.Add(filledFormsFieldData);
                }
            }

            return formsFilledData;
        }
    }
}
