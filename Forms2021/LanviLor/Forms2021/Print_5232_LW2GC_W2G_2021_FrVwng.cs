/*
 * Produces the 2021 W-2G output from a template embedded in this assembly, either as a returned
 * PDF stream or as a print job. Both public entry points share one path: ExtractOperableItems
 * filters the input to IW_2G items, W_2G.ToFieldData yields each recipient's fields, FillFormsData
 * groups them into per-page lists, and a Generate over the template stream receives one
 * ApplyDataToPage call per list. Each call opens the template afresh.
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
    /// The code loads the template by RESOURCE_NAME; the file name in Print is not used here.
    /// </summary>
    [FormType("W-2G"),FormYear(2021), Print("5232_LW2GC-W2G-2021-FrVwng.pdf")]
    public class Print_5232_LW2GC_W2G_2021_FrVwng : IPrint
    {
        /// <summary>
        /// Must match an embedded manifest resource name exactly, otherwise
        /// GetManifestResourceStream returns null.
        /// </summary>
        public const string RESOURCE_NAME = "243dcb61-4ec1-483c-ade0-44328c5db59a";
        /// <summary>
        /// With one slot per page, every recipient lands on a separate page and "#" names are
        /// suffixed with 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Order is preserved, and non-IW_2G items are dropped; a null entry throws
        /// NullReferenceException at q.GetType().
        /// </summary>
        public List<FireFormInterfaces.Forms2021.IW_2G> ExtractOperableItems(List<object> objects)
        {
            Type t = typeof(FireFormInterfaces.Forms2021.IW_2G);
            return (from q in objects where t.IsAssignableFrom(q.GetType()) select (FireFormInterfaces.Forms2021.IW_2G)q).ToList();
        }
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            List<FireFormInterfaces.Forms2021.IW_2G> actual_form = ExtractOperableItems(forms);
            // An empty input list, or one with no W-2G items, fails here.
            if (actual_form.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> formData = new List<List<FieldData>>();
            foreach (FireFormInterfaces.Forms2021.IW_2G formTOPrint in actual_form)
            {
                // as gives null for any IW_2G implementation other than RalriTo W_2G.
                RalriTo.Forms2021.W_2G formPrint = formTOPrint as RalriTo.Forms2021.W_2G;
                formData.Add(formPrint.ToFieldData());
            }

            // Only the CORRECTION kind selects the per-recipient branch, but at one slot per page
            // the pages come out the same either way.
            List<List<FieldData>> preparedFormsData = FillFormsData(formData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.CORRECTION);

            var assembly = Assembly.GetExecutingAssembly();
            Stream stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            FireFormCode.Generate gen = new FireFormCode.Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Normal);
            foreach (List<FieldData> form_data in preparedFormsData)
            {
                gen.ApplyDataToPage(form_data);
            }

            // The temp file is read fully into a MemoryStream and removed before returning; the
            // caller owns the stream.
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

            // Rather than returning a stream, the pages go to files that Render prints using the
            // pre-printed offsets.
            List<string> files = gen.SaveToFiles();

            FireFormCode.Render render = new FireFormCode.Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }

        /// <summary>
        /// Turns one field list per recipient into one field list per page, cloning each field
        /// before renaming it.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> fd = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> recipient_form in data)
                {
                    List<FieldData> page_form = new List<FieldData>();
                    // Repeats the recipient's fields once per slot, appending the slot number to
                    // "#" names, so 2 slots turn "Amt#" into "Amt#1" and "Amt#2".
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
                // Slot number, from 1, for the recipient being placed on the current page.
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
                    // When the slots run out, the page is stored; resetting to 0 lets the ++ below
                    // bring counter back to 1.
                    if ( counter >= numberOfFormsPerPage)
                    {
                        fd.Add(page_form);
                        counter = 0;
                        page_form = new List<FieldData>();
                    }
                    counter++;
                }
                // Keeps a last page that is only partly filled.
                if (page_form.Count > 0)
                {
                    fd.Add(page_form);
                }
            }            
            return fd;
        }

    }
}
