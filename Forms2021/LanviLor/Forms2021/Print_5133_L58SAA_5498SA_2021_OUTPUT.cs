/*
 * Fills a PDF template embedded in the assembly with 5498-SA form data, three form slots per page,
 * and either returns the PDF as a stream or prints it. Both public methods select the I_5498_SA
 * objects, convert each to a FieldData list, let FillFormsData arrange those lists into pages, and
 * apply each page to a Generate built over the template. PrintToPDF returns the saved PDF in
 * memory, while Print passes saved files to Render. Nothing is kept between calls.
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
    [Print("5133_L58SAA-5498SA-2021-OUTPUT.pdf")]
    public class Print_5133_L58SAA_5498SA_2021_OUTPUT : IPrint
    {
        public const string RESOURCE_NAME = "73c49d0e-c005-4280-bfc5-4a468c50f021";
        /// <summary>
        /// Three form slots share one page, so fields whose names contain "#" get the suffix 1, 2
        /// or 3 according to their slot.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;

        /// <summary>
        /// Filters by runtime type: only objects implementing I_5498_SA pass, and they are kept in
        /// input order and cast; everything else is ignored.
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

            // Throws instead of producing an empty document when nothing matches.
            if (printables.Count == 0)
                throw new Exception("No printable forms found");

            List<List<FieldData>> data = new List<List<FieldData>>();

            foreach (I_5498_SA form in printables)
            {
                _5498_SA form5498_SA = form as _5498_SA;
                data.Add(form5498_SA.ToFieldData());
            }

            // In Copy kind each record fills all three slots of its own page; otherwise up to
            // three different records share a page.
            List<List<FieldData>> filledFormFields = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Copy);

            var provider = Assembly.GetExecutingAssembly();
            Stream pdf = provider.GetManifestResourceStream(RESOURCE_NAME);
            Generate gen = new Generate(pdf, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Flat);
            foreach (List<FieldData> formData in filledFormFields)
            {
                gen.ApplyDataToPage(formData);
            }
            // Saving to a temporary file, reading its bytes into a MemoryStream and deleting the
            // file leaves the caller a stream with no file behind it, positioned at 0 for reading.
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
            // The saved files, plus the pre-printed offset and size offset from parameters, go to
            // Render, whose PrintPdf prints them.
            List<string> pdfFiles = gen.SaveToFiles();
            Render render = new Render(pdfFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }

        /// <summary>
        /// Turns per-form field lists into per-page lists; each field is cloned, so the suffixing
        /// below never alters the lists built by ToFieldData.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> formsFilledData = new List<List<FieldData>>();
            // Same-recipient mode gives one page per form, with the form's fields repeated for
            // slots 1 to numberOfFormsPerPage; 2 forms give 2 pages, each holding three copies
            // such as "a#1", "a#2" and "a#3".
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
                // Forms fill slots in order; with 5 forms, forms 1 to 3 get suffixes 1, 2 and 3 on
                // page one, and forms 4 and 5 get 1 and 2 on page two.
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
                    if (i >= numberOfFormsPerPage)
                    {
                        formsFilledData.Add(filledFormsFieldData);
                        // Resetting to 0 lets the increment below begin the next page at slot 1.
                        i = 0;
                        filledFormsFieldData = new List<FieldData>();
                    }
                    i++;
                }
                // Keeps a partly filled page such as the two-form page in the example above; when
                // the form count is an exact multiple of three, this list is empty here.
                if (filledFormsFieldData.Count > 0)
                {
                    formsFilledData.Add(filledFormsFieldData);
                }
            }

            return formsFilledData;
        }
    }
}
