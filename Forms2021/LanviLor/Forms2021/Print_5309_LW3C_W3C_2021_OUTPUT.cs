/*
 * Renders W-3C objects onto an embedded PDF template, either into a returned in-memory stream or
 * out to a printer. The two public methods share one pipeline: select the IW_3C inputs, get each
 * form's field list, group the lists into pages, and apply each page to one Generate object. The
 * page layout comes from FORMS_PER_PAGE and the form kind, and "#" in a field name marks a field
 * that is numbered by its slot on the page.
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
    [Print("5309_LW3C_W3C-2021_OUTPUT.pdf")]
    public class Print_5309_LW3C_W3C_2021_OUTPUT : IPrint
    {
        /// <summary>
        /// Manifest resource name under which the blank template is embedded; both PrintToPDF and
        /// Print load it by this name.
        /// </summary>
        public const String RESOURCE_NAME = "e6d8d22d-8705-46bd-af0b-8df7d71d55e8";
        /// <summary>
        /// One slot per page means every form gets its own page, and "#" field names always take
        /// the suffix 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;
        /// <summary>
        /// Type test against IW_3C keeps implementers and subclasses in their original order and
        /// drops all other objects.
        /// </summary>
        public List<IW_3C> ExtractOperableItems(List<Object> objects)
        {
            Type wanted = typeof(IW_3C);
            return objects.Where(q => wanted.IsAssignableFrom(q.GetType())).Select(q => (IW_3C)q).ToList();
        }
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            List<IW_3C> formsToPrint = ExtractOperableItems(forms);
            // Fails fast when no W-3C object is present, so nothing is generated or printed.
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
            // Single form kind maps to the mode that copies a form into each slot of its page;
            // other kinds place one form per slot in turn.
            List<List<FieldData>> dataForPages = FillFormsData(dataForAllForms, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Single);
            System.Reflection.Assembly a = System.Reflection.Assembly.GetExecutingAssembly();
            Stream fileStream = a.GetManifestResourceStream(RESOURCE_NAME);
            // Draft and void marking are chosen once, here, for the whole run.
            Generate pdfGenerator = new Generate(fileStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Voidn);
            foreach (List<FieldData> dataForPage in dataForPages)
            {
                pdfGenerator.ApplyDataToPage(dataForPage);
            }
            // The generator can only save to a path, so the bytes travel through a temp file that
            // is deleted once they are held in memory.
            string tempPath = Path.GetTempFileName();
            pdfGenerator.Save(tempPath);
            MemoryStream memStream = new MemoryStream(File.ReadAllBytes(tempPath));

            // Makes the caller read the PDF from its first byte.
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
            // Writes the pages out as files whose paths go to Render, together with the
            // preprinted-paper position and size offsets.
            List<String> pdfs = pdfGenerator.SaveToFiles();

            Render pdfRenderer = new Render(pdfs, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            pdfRenderer.PrintPdf();
        }

        /// <summary>
        /// Returns a list of pages, each a flat list of cloned fields; cloning lets names gain slot
        /// numbers without altering the source lists.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> outString = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> form in data)
                {
                    List<FieldData> current = new List<FieldData>();
                    // Slot numbers run from 1 to numberOfFormsPerPage; every copy of the form
                    // renames its "#" fields with its slot number.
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
                    // When the final slot is used, the page is closed and page goes to 0, so the
                    // increment that follows makes it 1. Example with 2 slots and 3 forms: page
                    // one holds slots 1 and 2, and page two holds slot 1 only.
                    if (page >= numberOfFormsPerPage)
                    {
                        outString.Add(current);
                        page = 0;
                        current = new List<FieldData>();
                    }
                    page++;
                }
                // Keeps the trailing page when the forms do not fill it.
                if (current.Count > 0)
                {
                    outString.Add(current);
                }
            }
            return outString;
        }
    }
}
