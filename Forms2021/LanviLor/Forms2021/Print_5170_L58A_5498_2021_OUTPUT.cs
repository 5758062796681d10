/*
 * Fills an embedded PDF template with form 5498 data, then either returns the document as a stream
 * or sends it to a printer. PrintToPDF and Print share one path. Each keeps the IForm5498 items,
 * turns each item into a field list with ToFieldData, groups those lists into pages with
 * FillFormsData, and applies each page to a Generate built from the resource. Only the output step
 * differs between them. Each page here has two form slots.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;

namespace LanviLor.Forms2021
{
    /// <summary>
    /// Attributes tie this layout to form type 5498, year 2021 and a PDF file name; the class holds
    /// only constants, so each call works from its arguments alone.
    /// </summary>
    [FormType("5498")]
    [FormYear(2021)]
    [Print("5170_L58A-5498-2021-OUTPUT.pdf")]
    public class Print_5170_L58A_5498_2021_OUTPUT : IPrint
    {
        /// <summary>
        /// Manifest resource name of the PDF template; GetManifestResourceStream returns null if
        /// the assembly has no resource by this name.
        /// </summary>
        public const string RESOURCE_NAME = "b2c8b3c7-10c7-43ee-879e-c5e839f940a7";
        /// <summary>
        /// Slots per page, which FillFormsData uses both to repeat a form and to tell when a page
        /// is full.
        /// </summary>
        public const int FORMS_PER_PAGE = 2;


        /// <summary>
        /// Keeps, in input order, the items whose runtime type is assignable to IForm5498 and drops
        /// the rest without error, so an empty result means nothing matched.
        /// </summary>
        public List<IForm5498> ExtractOperableItems(List<object> objects)
        {
            Type formType = typeof(IForm5498);
            List<IForm5498> typedForms =  objects.Where(o => formType.IsAssignableFrom(o.GetType())).Select(q=>(IForm5498)q).ToList();
            return typedForms;
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            List<IForm5498> typedForms = ExtractOperableItems(forms);

            if (typedForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> formDataList = new List<List<FieldData>>();
            foreach(IForm5498 typedForm in typedForms)
            {
                RalriTo.Forms2021.Form5498Data raw = ((typedForm as RalriTo.Forms2021.Form5498Data));
                formDataList.Add(raw.ToFieldData());
            }

            // Only FormKindEnum.Multiple gives each form a page of its own, repeated in every
            // slot; any other kind packs consecutive forms into the slots.
            List<List<FieldData>> formDataListModified = FillFormsData(formDataList, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Multiple);

            Assembly _assembly = Assembly.GetExecutingAssembly();
            Stream resource = _assembly.GetManifestResourceStream(RESOURCE_NAME);

            Generate PDF = new Generate(resource, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PDF);

            foreach (List<FieldData> fields in formDataListModified)
            {
                PDF.ApplyDataToPage(fields);
            }

            // The bytes are read fully into memory before the temporary file is deleted, so the
            // returned stream no longer depends on the file.
            string tempFile = Path.GetTempFileName();
            PDF.Save(tempFile);
            MemoryStream ms = new MemoryStream(File.ReadAllBytes(tempFile));
            ms.Position = 0;
            File.Delete(tempFile);

            return ms;

        }

        public void Print(List<object> forms, PrintParameters parameters)
        {
            List<IForm5498> typedForms = ExtractOperableItems(forms);

            if (typedForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> formDataList = new List<List<FieldData>>();
            foreach(IForm5498 typedForm in typedForms)
            {
                RalriTo.Forms2021.Form5498Data raw = ((typedForm as RalriTo.Forms2021.Form5498Data));
                formDataList.Add(raw.ToFieldData());
            }

            List<List<FieldData>> formDataListModified = FillFormsData(formDataList, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Multiple);

            Assembly _assembly = Assembly.GetExecutingAssembly();
            Stream resource = _assembly.GetManifestResourceStream(RESOURCE_NAME);

            Generate PDF = new Generate(resource, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PDF);

            foreach(List<FieldData> fields in formDataListModified)
            {
                PDF.ApplyDataToPage(fields);
            }

            // Render receives the saved file paths together with the pre-printed position and size
            // offsets from the parameters.
            List<string> temp_files = PDF.SaveToFiles();

            Render printer = new Render(temp_files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            printer.PrintPdf();

        }

        /// <summary>
        /// Builds one field list per page and appends the slot number, from 1 up to
        /// numberOfFormsPerPage, to each field name containing "#", so each slot fills its own set
        /// of template fields.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {            
            List<List<FieldData>> maxOneRecipientPerPage = new List<List<FieldData>>();

            // With two slots, a field "Amt#" becomes "Amt#1" and "Amt#2" on that form's page,
            // while a field without "#" is added twice under its unchanged name.
            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> forms in data)
                {
                    List<FieldData> tmpPage = new List<FieldData>();

                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (FieldData f in forms)
                        {
                            // The suffix is added to the clone, so the source field keeps its name
                            // for the next slot's copy.
                            FieldData g = f.Clone();
                            if (g.Name.Contains("#"))
                            {
                                g.Name += i;
                            }
                            tmpPage.Add(g);
                        }
                    }

                    maxOneRecipientPerPage.Add(tmpPage);
                }
            }
            else
            {
                int n = 1;
                List<FieldData> tmpPage = new List<FieldData>();
                foreach(List<FieldData> forms in data)
                {
                    foreach (FieldData f in forms)
                    {
                        FieldData g = f.Clone();
                        if (g.Name.Contains("#"))
                        {
                            g.Name += n;
                        }
                        tmpPage.Add(g);
                    }

                    // A full page is closed here, and n is set to 0 so that the increment below
                    // makes it 1 again. With three forms, forms 1 and 2 fill the first page, and
                    // form 3 starts a second page that the check after the loop adds.
                    if(n >= numberOfFormsPerPage)
                    {
                        maxOneRecipientPerPage.Add(tmpPage);
                        n = 0;
                        tmpPage = new List<FieldData>();
                    }

                    n++;
                    
                }

                // add last page if forms remains
                if (tmpPage.Count > 0)
                {
                    maxOneRecipientPerPage.Add(tmpPage);
                }
            }

            return maxOneRecipientPerPage;
        }
    }
}
