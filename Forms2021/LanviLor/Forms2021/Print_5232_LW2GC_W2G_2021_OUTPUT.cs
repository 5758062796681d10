/*
 * Fills the 2021 W-2G template embedded in this assembly with up to two recipients per page, then
 * returns the PDF or prints it. ExtractOperableItems selects IW_2G items, and W_2G.ToFieldData
 * gives each its fields. FillFormsData either pairs recipients onto pages or, for corrections,
 * repeats one recipient in both slots. Each resulting list fills one page of a Generate built on
 * the template stream, and no state outlives a call.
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
    /// Loading goes through RESOURCE_NAME; the Print attribute's file name plays no part in this
    /// code.
    /// </summary>
    [FormType("W-2G"),FormYear(2021), Print("5232_LW2GC-W2G-2021-OUTPUT.pdf")]
    public class Print_5232_LW2GC_W2G_2021_OUTPUT : IPrint
    {
        /// <summary>
        /// GetManifestResourceStream returns null unless an embedded resource has exactly this
        /// name.
        /// </summary>
        public const string RESOURCE_NAME = "860ed780-7ccb-415a-8b70-d57b2af2ceca";
        /// <summary>
        /// Two slots per page; "#" field names get 1 or 2 to say which slot they fill.
        /// </summary>
        public const int FORMS_PER_PAGE = 2;

        /// <summary>
        /// Keeps order and skips non-IW_2G items; a null entry throws NullReferenceException at
        /// q.GetType().
        /// </summary>
        public List<FireFormInterfaces.Forms2021.IW_2G> ExtractOperableItems(List<object> objects)
        {
            Type t = typeof(FireFormInterfaces.Forms2021.IW_2G);
            return (from q in objects where t.IsAssignableFrom(q.GetType()) select (FireFormInterfaces.Forms2021.IW_2G)q).ToList();
        }
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            List<FireFormInterfaces.Forms2021.IW_2G> actual_form = ExtractOperableItems(forms);
            // Stops before the template is touched if nothing printable was passed.
            if (actual_form.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> formData = new List<List<FieldData>>();
            foreach (FireFormInterfaces.Forms2021.IW_2G formTOPrint in actual_form)
            {
                // Yields null for an IW_2G implementation that is not a RalriTo W_2G.
                RalriTo.Forms2021.W_2G formPrint = formTOPrint as RalriTo.Forms2021.W_2G;
                formData.Add(formPrint.ToFieldData());
            }

            // Corrections put each recipient alone on a page in both slots. Other kinds pack
            // recipients two to a page in order.
            List<List<FieldData>> preparedFormsData = FillFormsData(formData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.CORRECTION);

            var assembly = Assembly.GetExecutingAssembly();
            Stream stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            FireFormCode.Generate gen = new FireFormCode.Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Normal);
            foreach (List<FieldData> form_data in preparedFormsData)
            {
                gen.ApplyDataToPage(form_data);
            }

            // The PDF is saved to a temp file, read into memory and deleted; the returned stream
            // belongs to the caller.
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

            // The pages are saved as files and sent to Render with the pre-printed position and
            // size offsets.
            List<string> files = gen.SaveToFiles();

            FireFormCode.Render render = new FireFormCode.Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }

        /// <summary>
        /// Maps per-recipient field lists to per-page lists, cloning every field before any rename.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> fd = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> recipient_form in data)
                {
                    List<FieldData> page_form = new List<FieldData>();
                    // Copies the recipient's fields into both slots, e.g. "Amt#" becomes "Amt#1"
                    // and "Amt#2"; names without "#" appear twice unchanged.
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
                // The slot, 1 or 2, that the next recipient fills.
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
                    // With recipients A, B and C, A takes slot 1 and B takes slot 2, which flushes
                    // the page; counter then resets to 0 and the ++ makes it 1, so C takes slot 1.
                    if ( counter >= numberOfFormsPerPage)
                    {
                        fd.Add(page_form);
                        counter = 0;
                        page_form = new List<FieldData>();
                    }
                    counter++;
                }
                // Stores C's half-filled page in that example; an odd recipient count always
                // leaves one such page.
                if (page_form.Count > 0)
                {
                    fd.Add(page_form);
                }
            }            
            return fd;
        }

    }
}
