/*
 * Fills an embedded PDF template with form 5498 data, then either returns the document as a stream
 * or prints it. PrintToPDF and Print take one route. Each keeps the IForm5498 items, builds a
 * field list for each item with ToFieldData, arranges the lists into pages with FillFormsData, and
 * applies each page to a Generate made from the resource. Only the output step differs. The slot
 * count here is 0, which changes what FillFormsData yields in each mode.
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
    /// Attributes associate this layout with form type 5498, year 2021 and a PDF file name; the
    /// class carries only constants.
    /// </summary>
    [FormType("5498")]
    [FormYear(2021)]
    [Print("5172_L58C-5498-2021-Backer.pdf")]
    public class Print_5172_L58C_5498_2021_Backer : IPrint
    {
        /// <summary>
        /// Manifest resource name of the template; GetManifestResourceStream returns null if no
        /// resource has this name.
        /// </summary>
        public const string RESOURCE_NAME = "72671383-eb35-47ed-ac0f-c49e7b97da8a";
        /// <summary>
        /// With 0 slots, the Multiple branch of FillFormsData copies no fields and yields an empty
        /// list per form. The other branch puts each form alone on a page, with each name
        /// containing "#" ending in 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 0;


        /// <summary>
        /// Keeps the items whose runtime type is assignable to IForm5498, in input order, and
        /// discards the rest without error.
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

            // Only FormKindEnum.Multiple selects the repeating branch, which with 0 slots passes
            // empty field lists on to Generate.
            List<List<FieldData>> formDataListModified = FillFormsData(formDataList, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Multiple);

            Assembly _assembly = Assembly.GetExecutingAssembly();
            Stream resource = _assembly.GetManifestResourceStream(RESOURCE_NAME);

            Generate PDF = new Generate(resource, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PDF);

            foreach (List<FieldData> fields in formDataListModified)
            {
                PDF.ApplyDataToPage(fields);
            }

            // The file's bytes are loaded into memory before deletion, so the returned stream
            // outlives the temporary file.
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

            // Render is given the paths from SaveToFiles and the pre-printed position and size
            // offsets.
            Render printer = new Render(temp_files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            printer.PrintPdf();

        }

        /// <summary>
        /// Converts per-form field lists into per-page field lists, appending a slot number to each
        /// field name containing "#" so that each slot fills its own template fields.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {            
            List<List<FieldData>> maxOneRecipientPerPage = new List<List<FieldData>>();

            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> forms in data)
                {
                    List<FieldData> tmpPage = new List<FieldData>();

                    // The loop runs for i from 1 to numberOfFormsPerPage, so with 0 it never runs
                    // and tmpPage is added empty, one per form.
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (FieldData f in forms)
                        {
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
                        // The clone is renamed, not the source field, which keeps its original
                        // name.
                        FieldData g = f.Clone();
                        if (g.Name.Contains("#"))
                        {
                            g.Name += n;
                        }
                        tmpPage.Add(g);
                    }

                    // n >= 0 holds for any n, so with 0 slots each form closes its page right
                    // after its fields are added. The check after the loop then finds tmpPage
                    // empty.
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
