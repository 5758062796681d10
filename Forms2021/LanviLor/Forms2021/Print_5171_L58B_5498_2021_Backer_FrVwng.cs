/*
 * Fills an embedded PDF template with form 5498 data, then either returns the document as a stream
 * or sends it to a printer. PrintToPDF and Print follow the same steps. Each filters the IForm5498
 * items, converts each item to a field list with ToFieldData, lays the lists out as pages with
 * FillFormsData, and applies each page to a Generate built from the resource. They part only at
 * the output. Because a page here has a single slot, each form ends up on its own page.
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
    /// Attributes link this layout to form type 5498, year 2021 and a PDF file name; the class has
    /// only constants, so calls share no state.
    /// </summary>
    [FormType("5498")]
    [FormYear(2021)]
    [Print("5171_L58B-5498-2021-Backer-FrVwng.pdf")]
    public class Print_5171_L58B_5498_2021_Backer_FrVwng : IPrint
    {
        /// <summary>
        /// Manifest resource name of the template; GetManifestResourceStream returns null when the
        /// assembly contains no resource with this name.
        /// </summary>
        public const string RESOURCE_NAME = "a8f05ffd-59ba-4980-ab71-2bea59e42313";
        /// <summary>
        /// With one slot, FillFormsData puts each form alone on a page in both modes, and each name
        /// containing "#" ends in 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;


        /// <summary>
        /// Returns, in their original order, the items whose runtime type is assignable to
        /// IForm5498; other items are skipped without error.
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

            // The Multiple flag chooses the FillFormsData branch, but with a single slot both
            // branches produce the same pages.
            List<List<FieldData>> formDataListModified = FillFormsData(formDataList, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Multiple);

            Assembly _assembly = Assembly.GetExecutingAssembly();
            Stream resource = _assembly.GetManifestResourceStream(RESOURCE_NAME);

            Generate PDF = new Generate(resource, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PDF);

            foreach (List<FieldData> fields in formDataListModified)
            {
                PDF.ApplyDataToPage(fields);
            }

            // The whole file is copied into memory before it is deleted, so the stream stays
            // readable after the temporary file is gone.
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

            // The paths returned by SaveToFiles go to Render together with the pre-printed
            // position and size offsets.
            Render printer = new Render(temp_files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            printer.PrintPdf();

        }

        /// <summary>
        /// Turns per-form field lists into per-page field lists, appending the slot number to each
        /// field name containing "#" so that each slot addresses its own template fields.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {            
            List<List<FieldData>> maxOneRecipientPerPage = new List<List<FieldData>>();

            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> forms in data)
                {
                    List<FieldData> tmpPage = new List<FieldData>();

                    // Each form's fields are copied once per slot. Here the loop runs once with i
                    // equal to 1, so a field "Amt#" becomes "Amt#1".
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (FieldData f in forms)
                        {
                            // Only the clone is renamed, so the source field keeps its original
                            // name.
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

                    // With one slot, n is 1 for each form, so this closes a page after each form,
                    // and the check after the loop finds tmpPage already empty.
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
