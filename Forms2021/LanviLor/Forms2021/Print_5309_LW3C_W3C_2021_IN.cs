/*
 * Produces W-3C output by writing each W-3C object's fields onto a PDF template embedded in the
 * assembly. PrintToPDF hands back the finished document as a MemoryStream, and Print renders the
 * generated files to a printer. Each call filters the input to IW_3C objects, turns each one into
 * a field list, splits those lists into pages with FillFormsData, and applies every page to a
 * single Generate instance before saving.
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
    [Print("5309_LW3C_W3C-2021_IN.pdf")]
    public class Print_5309_LW3C_W3C_2021_IN : IPrint
    {
        /// <summary>
        /// Embedded resource name of the blank template that both print paths open; an unmatched
        /// name leaves no template to fill.
        /// </summary>
        public const String RESOURCE_NAME = "70bc551f-8cd8-4e50-930d-26255b2ac31c";
        /// <summary>
        /// At 1, each form becomes its own page and each "#" field name ends in 1, whatever the
        /// form kind.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;
        /// <summary>
        /// Filters by runtime type, so subclasses and implementers of IW_3C pass while other
        /// objects are skipped; the original order is kept.
        /// </summary>
        public List<IW_3C> ExtractOperableItems(List<Object> objects)
        {
            Type wanted = typeof(IW_3C);
            return objects.Where(q => wanted.IsAssignableFrom(q.GetType())).Select(q => (IW_3C)q).ToList();
        }
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            List<IW_3C> formsToPrint = ExtractOperableItems(forms);
            // An input with no W-3C objects raises an exception instead of producing an empty
            // document.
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
            // The last argument is true only for a Single form kind, which fills a page's slots
            // with copies of one form.
            List<List<FieldData>> dataForPages = FillFormsData(dataForAllForms, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Single);
            System.Reflection.Assembly a = System.Reflection.Assembly.GetExecutingAssembly();
            Stream fileStream = a.GetManifestResourceStream(RESOURCE_NAME);
            // The draft flag and the void flag (set for a Voidn print type) are fixed for every
            // page this generator writes.
            Generate pdfGenerator = new Generate(fileStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Voidn);
            foreach (List<FieldData> dataForPage in dataForPages)
            {
                pdfGenerator.ApplyDataToPage(dataForPage);
            }
            // Output is saved to a temp file and copied into memory; the file is removed after
            // ReadAllBytes, so the returned stream does not depend on it.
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
            // Print takes the PDFs as files on disk rather than as a stream; Render applies the
            // preprinted offsets when printing them.
            List<String> pdfs = pdfGenerator.SaveToFiles();

            Render pdfRenderer = new Render(pdfs, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            pdfRenderer.PrintPdf();
        }

        /// <summary>
        /// Builds one field list per page, using cloned fields so that name suffixes are added only
        /// to copies; an empty data list yields no pages.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> outString = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> form in data)
                {
                    List<FieldData> current = new List<FieldData>();
                    // Repeats the same form once per slot, numbering "#" fields by slot: with 3
                    // slots, "Box#" becomes "Box#1", "Box#2" and "Box#3".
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
                // The 1-based slot on the current page that the next form fills.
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
                    // A full page is stored and a fresh one started; resetting to 0 before the
                    // increment puts the next form in slot 1. For 2 slots and 3 forms: two forms
                    // on page one, one on page two.
                    if (page >= numberOfFormsPerPage)
                    {
                        outString.Add(current);
                        page = 0;
                        current = new List<FieldData>();
                    }
                    page++;
                }
                // Adds the last page when it holds fewer forms than slots.
                if (current.Count > 0)
                {
                    outString.Add(current);
                }
            }
            return outString;
        }
    }
}
