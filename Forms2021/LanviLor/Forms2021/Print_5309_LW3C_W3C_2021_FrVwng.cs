/*
 * Fills an embedded W-3C PDF template with field data from each W-3C object it is given.
 * PrintToPDF returns the result as an in-memory stream, and Print sends the generated files to a
 * printer renderer. Both run the same way: ExtractOperableItems filters the input, ToFieldData
 * yields each form's named fields, FillFormsData groups them into pages, and Generate writes each
 * page onto the template.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using RalriTo.Forms2021;
using FireFormInterfaces;
using FireFormInterfaces.Data;
using FireFormInterfaces.Forms2021;
using LanviLor;

namespace LanviLor.Forms2021
{
    [FormYear(2021)]
    [FormType("W-3C")]
    [Print("5309_LW3C_W3C-2021_FrVwng.pdf")]
    public class Print_5309_LW3C_W3C_2021_FrVwng : IPrint
    {
        /// <summary>
        /// Name passed to GetManifestResourceStream to load the blank template; it must match a
        /// resource embedded in this assembly.
        /// </summary>
        public const String RESOURCE_NAME = "9cc385e0-dc00-4de6-b739-dc46cfe62ec3";
        /// <summary>
        /// With one form per page, FillFormsData gives one page per form in either mode, and every
        /// "#" field gets the suffix 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;
        /// <summary>
        /// Keeps, in input order, only objects whose runtime type is assignable to IW_3C; anything
        /// else is dropped without error.
        /// </summary>
        public List<IW_3C> ExtractOperableItems(List<Object> objects)
        {
            Type wanted = typeof(IW_3C);
            return objects.Where(q => wanted.IsAssignableFrom(q.GetType())).Select(q => (IW_3C)q).ToList();
        }
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            List<IW_3C> formsToPrint = ExtractOperableItems(forms);
            if (formsToPrint.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            List<List<FieldData>> dataForAllForms = new List<List<FieldData>>();
            foreach (IW_3C form in formsToPrint )
            {
                W_3C w3COOOO = form as W_3C;
                dataForAllForms.Add(w3COOOO.ToFieldData());
            }
            // A Single form kind repeats each form across every slot of its own page; any other
            // kind fills the slots with successive forms.
            List<List<FieldData>> dataForPages = FillFormsData(dataForAllForms, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Single);
            System.Reflection.Assembly a = System.Reflection.Assembly.GetExecutingAssembly();
            Stream fileStream = a.GetManifestResourceStream(RESOURCE_NAME);
            Generate pdfGenerator = new Generate(fileStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Voidn);
            foreach (List<FieldData> dataForPage in dataForPages)
            {
                pdfGenerator.ApplyDataToPage(dataForPage);
            }
            // Generate saves to a path, so the PDF goes to a temp file and is read back whole, and
            // the file is deleted once its bytes are in memory.
            string tempPath = Path.GetTempFileName();
            pdfGenerator.Save(tempPath);
            MemoryStream memStream = new MemoryStream(File.ReadAllBytes(tempPath));

            memStream.Position = 0;
            File.Delete(tempPath);
            return memStream;
        }
        public void Print(List<object> forms, PrintParameters parameters)
        {

            List<IW_3C> formsToPrint = ExtractOperableItems(forms);
            if (formsToPrint.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            List<List<FieldData>> dataForAllForms = new List<List<FieldData>>();
            foreach (IW_3C form in formsToPrint)
            {
                W_3C w3COOOO = form as W_3C;
                dataForAllForms.Add(w3COOOO.ToFieldData());
            }
            List<List<FieldData>> dataForPages = FillFormsData(dataForAllForms, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Single);
            System.Reflection.Assembly a = System.Reflection.Assembly.GetExecutingAssembly();
            Stream fileStream = a.GetManifestResourceStream(RESOURCE_NAME);
            Generate pdfGenerator = new Generate(fileStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Voidn);
            foreach (List<FieldData> dataForPage in dataForPages)
            {
                pdfGenerator.ApplyDataToPage(dataForPage);
            }
            // SaveToFiles returns the paths of the generated PDFs, which Render prints shifted by
            // the preprinted-paper offsets.
            List<String> pdfs = pdfGenerator.SaveToFiles();

            Render pdfRenderer = new Render(pdfs, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            pdfRenderer.PrintPdf();
        }

        /// <summary>
        /// Turns per-form field lists into per-page lists, cloning each field so that renaming
        /// never touches the caller's data; empty input gives an empty list.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> outString = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> form in data)
                {
                    List<FieldData> current = new List<FieldData>();
                    // With 2 slots, a field "Box#" would appear as "Box#1" and "Box#2" on the same
                    // page.
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (FieldData field in form)
                        {
                            FieldData nf = field.Clone();
                            if (nf.Name.Contains("#"))
                            {
                                nf.Name = nf.Name + i;
                            }
                            current.Add(nf);
                        }
                    }

                    outString.Add(current);
                }
            }
            else
            {
                int page = 1;
                List<FieldData> current = new List<FieldData>();
                foreach (List<FieldData> form in data)
                {
                    foreach (FieldData field in form)
                    {
                        FieldData nf = field.Clone();
                        if (nf.Name.Contains("#"))
                        {
                            nf.Name = nf.Name + page;
                        }
                        current.Add(nf);
                    }
                    // Once the last slot is filled the page is stored, and page is reset to 0 so
                    // the increment below makes it 1. With 2 slots and 3 forms this gives [form1
                    // as #1, form2 as #2], then [form3 as #1].
                    if (page >= numberOfFormsPerPage)
                    {
                        outString.Add(current);
                        page = 0;
                        current = new List<FieldData>();
                    }
                    page++;
                }
                // Stores a part-filled last page; this is skipped when the forms fill whole pages.
                if (current.Count > 0)
                {
                    outString.Add(current);
                }
            }
            return outString;
        }
    }
}
