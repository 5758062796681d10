/*
 * Fills an embedded PDF template with form 5498 data and produces either an in-memory PDF stream
 * or a printed copy. PrintToPDF and Print run through the same stages. Each selects the IForm5498
 * items, gets a field list for each item from ToFieldData, arranges the lists into pages with
 * FillFormsData, and applies those pages in order to a Generate built from the resource. Only the
 * final output differs. Since a page holds one slot, each form gets a page to itself.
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
    /// Attributes bind this layout to form type 5498, year 2021 and a PDF file name; it defines
    /// only constants and keeps no state between calls.
    /// </summary>
    [FormType("5498")]
    [FormYear(2021)]
    [Print("5171_L58B-5498-2021-FrVwng.pdf")]
    public class Print_5171_L58B_5498_2021_FrVwng : IPrint
    {
        /// <summary>
        /// Manifest resource name of the PDF template; GetManifestResourceStream gives null if the
        /// assembly has no such resource.
        /// </summary>
        public const string RESOURCE_NAME = "6728da31-dcc1-4456-b942-3eac21a55c82";
        /// <summary>
        /// A single slot per page means both branches of FillFormsData give each form its own page,
        /// and each name containing "#" is suffixed with 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;


        /// <summary>
        /// Filters to the items whose runtime type is assignable to IForm5498, keeping input order
        /// and silently leaving out the others.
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

            // FormKindEnum.Multiple picks the repeating branch of FillFormsData, which with one
            // slot yields the same pages as the packing branch.
            List<List<FieldData>> formDataListModified = FillFormsData(formDataList, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Multiple);

            Assembly _assembly = Assembly.GetExecutingAssembly();
            Stream resource = _assembly.GetManifestResourceStream(RESOURCE_NAME);

            Generate PDF = new Generate(resource, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PDF);

            foreach (List<FieldData> fields in formDataListModified)
            {
                PDF.ApplyDataToPage(fields);
            }

            // The temporary file is read in full before it is removed, so the returned
            // MemoryStream does not rely on the file.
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

            List<string> temp_files = PDF.SaveToFiles();

            // Render takes the file paths written by SaveToFiles plus the pre-printed position and
            // size offsets.
            Render printer = new Render(temp_files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            printer.PrintPdf();

        }

        /// <summary>
        /// Produces one field list per page, adding the slot number to each field name that
        /// contains "#", so each slot on a page targets its own template fields.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {            
            List<List<FieldData>> maxOneRecipientPerPage = new List<List<FieldData>>();

            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> forms in data)
                {
                    List<FieldData> tmpPage = new List<FieldData>();

                    // A form's fields are copied once for each slot. With one slot the loop runs
                    // only for i equal to 1, so "Amt#" turns into "Amt#1".
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (FieldData f in forms)
                        {
                            // The rename happens on the clone, leaving the source field's name
                            // unchanged.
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

                    // With a single slot, n equals 1 for each form, so a page is closed right
                    // after each form, and nothing is left for the check after the loop.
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
