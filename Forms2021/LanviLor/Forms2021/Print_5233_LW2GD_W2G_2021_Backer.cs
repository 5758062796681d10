/*
 * Loads the 2021 W-2G template embedded in this assembly, fills it with recipient data page by
 * page, and returns the PDF or prints it. ExtractOperableItems picks the IW_2G items,
 * W_2G.ToFieldData gives their fields, and FillFormsData builds the page lists applied to a
 * Generate over the template stream. Because FORMS_PER_PAGE is 0, corrections produce pages with
 * no fields. Other runs place one recipient per page.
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
    /// RESOURCE_NAME, not the Print attribute's file name, is what the code below loads.
    /// </summary>
    [FormType("W-2G"),FormYear(2021), Print("5233_LW2GD-W2G-2021-Backer.pdf")]
    public class Print_5233_LW2GD_W2G_2021_Backer : IPrint
    {
        /// <summary>
        /// Looked up with GetManifestResourceStream, which returns null if no embedded resource
        /// matches.
        /// </summary>
        public const string RESOURCE_NAME = "e209f4cb-662e-41b1-bbce-fab04fbd97ea";
        /// <summary>
        /// The count passed to FillFormsData below.
        /// </summary>
        public const int FORMS_PER_PAGE = 0;

        /// <summary>
        /// Preserves order and drops non-IW_2G items; a null element throws NullReferenceException
        /// at q.GetType().
        /// </summary>
        public List<FireFormInterfaces.Forms2021.IW_2G> ExtractOperableItems(List<object> objects)
        {
            Type t = typeof(FireFormInterfaces.Forms2021.IW_2G);
            return (from q in objects where t.IsAssignableFrom(q.GetType()) select (FireFormInterfaces.Forms2021.IW_2G)q).ToList();
        }
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            List<FireFormInterfaces.Forms2021.IW_2G> actual_form = ExtractOperableItems(forms);
            // No IW_2G items means an exception before the template is opened.
            if (actual_form.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> formData = new List<List<FieldData>>();
            foreach (FireFormInterfaces.Forms2021.IW_2G formTOPrint in actual_form)
            {
                // null results for any IW_2G that is not a RalriTo W_2G.
                RalriTo.Forms2021.W_2G formPrint = formTOPrint as RalriTo.Forms2021.W_2G;
                formData.Add(formPrint.ToFieldData());
            }

            // With a count of 0, CORRECTION makes each recipient's page list empty; any other kind
            // still gives one recipient per page, because counter 1 already meets the limit.
            List<List<FieldData>> preparedFormsData = FillFormsData(formData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.CORRECTION);

            var assembly = Assembly.GetExecutingAssembly();
            Stream stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            FireFormCode.Generate gen = new FireFormCode.Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Normal);
            foreach (List<FieldData> form_data in preparedFormsData)
            {
                gen.ApplyDataToPage(form_data);
            }

            // The saved PDF is read back from a temp file into memory and the file deleted; the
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

            // Same as in PrintToPDF: zero slots leave correction pages empty, while other kinds
            // put one recipient on each page.
            List<List<FieldData>> preparedFormsData = FillFormsData(formData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.CORRECTION);

            var assembly = Assembly.GetExecutingAssembly();
            Stream stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            FireFormCode.Generate gen = new FireFormCode.Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Normal);
            foreach (List<FieldData> form_data in preparedFormsData)
            {
                gen.ApplyDataToPage(form_data);
            }

            // The page files are passed to Render with the pre-printed position and size offsets.
            List<string> files = gen.SaveToFiles();

            FireFormCode.Render render = new FireFormCode.Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }

        /// <summary>
        /// Builds one field list per page from one list per recipient, cloning every field before a
        /// "#" name is suffixed.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> fd = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> recipient_form in data)
                {
                    List<FieldData> page_form = new List<FieldData>();
                    // Runs numberOfFormsPerPage times; at 0 it never runs, so an empty list is
                    // added per recipient.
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
                // Slot number, from 1, given to "#" names of the recipient being placed.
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
                    // Flushes when slots are used up. With a limit of 0 this is true after every
                    // recipient, so each one's "#" names end in 1.
                    if ( counter >= numberOfFormsPerPage)
                    {
                        fd.Add(page_form);
                        counter = 0;
                        page_form = new List<FieldData>();
                    }
                    counter++;
                }
                // Catches a part-filled last page, which cannot occur when the limit is 0 or 1.
                if (page_form.Count > 0)
                {
                    fd.Add(page_form);
                }
            }            
            return fd;
        }

    }
}
