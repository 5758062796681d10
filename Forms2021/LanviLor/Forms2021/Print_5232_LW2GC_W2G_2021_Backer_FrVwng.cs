/*
 * Fills the 2021 W-2G template embedded in this assembly with recipient data, then either returns
 * the PDF or prints it. ExtractOperableItems keeps the IW_2G items. PrintToPDF and Print each turn
 * those items into field lists via W_2G.ToFieldData, let FillFormsData arrange the lists into
 * pages, and apply each page to a Generate built on the template stream. No state is kept between
 * calls.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using FireFormCode;
using FireFormInterfaces;
using RalriTo.Forms2021;
using Forms2021_Interfaces;
using LanviLor;
using FireFormInterfaces.Forms2021;

namespace LanviLor.Forms2021
{
    /// <summary>
    /// The template is loaded through RESOURCE_NAME, not through the file name given in Print.
    /// </summary>
    [FormType("W-2G"),FormYear(2021), Print("5232_LW2GC-W2G-2021-Backer-FrVwng.pdf")]
    public class Print_5232_LW2GC_W2G_2021_Backer_FrVwng : IPrint
    {
        /// <summary>
        /// Manifest resource name of the template; GetManifestResourceStream returns null when no
        /// resource in this assembly matches it.
        /// </summary>
        public const string RESOURCE_NAME = "a248d5c9-306b-45b1-930e-9fedc669eb09";
        /// <summary>
        /// One slot per page, so each recipient gets its own page and every "#" field name ends in
        /// 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Keeps input order and drops items that don't implement IW_2G; a null element makes
        /// q.GetType() throw NullReferenceException.
        /// </summary>
        public List<FireFormInterfaces.Forms2021.IW_2G> ExtractOperableItems(List<object> objects)
        {
            Type t = typeof(FireFormInterfaces.Forms2021.IW_2G);
            return (from q in objects where t.IsAssignableFrom(q.GetType()) select (FireFormInterfaces.Forms2021.IW_2G)q).ToList();
        }
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            List<FireFormInterfaces.Forms2021.IW_2G> actual_form = ExtractOperableItems(forms);
            if (actual_form.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> formData = new List<List<FieldData>>();
            foreach (FireFormInterfaces.Forms2021.IW_2G formTOPrint in actual_form)
            {
                // The as-cast yields null for an IW_2G that is not a RalriTo W_2G.
                RalriTo.Forms2021.W_2G formPrint = formTOPrint as RalriTo.Forms2021.W_2G;
                formData.Add(formPrint.ToFieldData());
            }

            // Correction runs use the per-recipient branch of FillFormsData. With one slot per
            // page, both branches give one page per recipient.
            List<List<FieldData>> preparedFormsData = FillFormsData(formData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.CORRECTION);

            var assembly = Assembly.GetExecutingAssembly();
            Stream stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            FireFormCode.Generate gen = new FireFormCode.Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Normal);
            foreach (List<FieldData> form_data in preparedFormsData)
            {
                gen.ApplyDataToPage(form_data);
            }

            // Generate saves to a path, so the PDF passes through a temp file that is read into
            // memory and then deleted; the caller owns the returned stream.
            string filename = System.IO.Path.GetTempFileName();
            gen.Save(filename);
            MemoryStream fs = new MemoryStream(System.IO.File.ReadAllBytes(filename));
            fs.Position = 0;
            System.IO.File.Delete(filename);

            return fs;
        }
        public void Print(List<object> forms, PrintParameters parameters)
        {
            List<FireFormInterfaces.Forms2021.IW_2G> actual_form = ExtractOperableItems(forms);
            if (actual_form.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> formData = new List<List<FieldData>>();
            foreach (FireFormInterfaces.Forms2021.IW_2G formTOPrint in actual_form)
            {
                RalriTo.Forms2021.W_2G formPrint = formTOPrint as RalriTo.Forms2021.W_2G;
                formData.Add(formPrint.ToFieldData());
            }

            List<List<FieldData>> preparedFormsData = FillFormsData(formData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.CORRECTION);

            var assembly = Assembly.GetExecutingAssembly();
            Stream stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            FireFormCode.Generate gen = new FireFormCode.Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Normal);
            foreach (List<FieldData> form_data in preparedFormsData)
            {
                gen.ApplyDataToPage(form_data);
            }

            // The pages are saved to files and handed to Render with the pre-printed position and
            // size offsets.
            List<string> files = gen.SaveToFiles();

            FireFormCode.Render render = new FireFormCode.Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }

        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> fd = new List<List<FieldData>>();
            // Each recipient gets a page of numberOfFormsPerPage copies of its fields, each field
            // cloned per copy. Names containing "#" take the copy number, e.g. with 2 copies
            // "Amt#" becomes "Amt#1" and "Amt#2"; other names repeat unchanged.
            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> recipient_form in data)
                {
                    List<FieldData> page_form = new List<FieldData>();
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (FieldData form_data in recipient_form)
                        {
                            FieldData newformdata = form_data.Clone();
                            if (newformdata.Name.Contains("#"))
                            {
                                newformdata.Name += i;
                            }
                            page_form.Add(newformdata);
                        }
                    }
                    fd.Add(page_form);
                }
            } else
            {
                // counter is the 1-based slot that the next recipient fills on the current page.
                int counter = 1;
                List<FieldData> page_form = new List<FieldData>();
                foreach (List<FieldData> recipient_form in data)
                {
                    foreach (FieldData form_data in recipient_form)
                    {
                        FieldData newformdata = form_data.Clone();
                        if (newformdata.Name.Contains("#"))
                        {
                            newformdata.Name += counter;
                        }
                        page_form.Add(newformdata);
                    }
                    // A full page is flushed, and counter goes to 0 so the ++ below restarts it at
                    // 1.
                    if ( counter >= numberOfFormsPerPage)
                    {
                        fd.Add(page_form);
                        counter = 0;
                        page_form = new List<FieldData>();
                    }
                    counter++;
                }
                // Adds the trailing part-filled page; empty lists are skipped.
                if (page_form.Count > 0)
                {
                    fd.Add(page_form);
                }
            }            
            return fd;
        }

    }
}
