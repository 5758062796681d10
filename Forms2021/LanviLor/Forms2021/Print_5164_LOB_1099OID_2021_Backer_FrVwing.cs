/*
 * Fills an embedded PDF template with 1099-OID data, one form per page, and either returns the
 * result as a stream or prints it. Both public methods filter the input with ExtractOperableItems,
 * turn each form into a field list with ToFieldData, group the lists with FillFormsData and pass
 * the pages in order to a Generate built from the template, the draft flag and the browser flag.
 * They part only at output: PrintToPDF saves to a temporary file and reads it back, while Print
 * saves to files for Render.
 */
using FireFormInterfaces;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using FireFormInterfaces.Forms2021;


namespace LanviLor.Forms2021
{
    [FormType("1099-OID")]
    [PrintAttribute("5164_LOB-1099OID-2021-Backer-FrVwing.pdf")]
    [FormYear(2021)]
    public class Print_5164_LOB_1099OID_2021_Backer_FrVwing : IPrint
    {
        /// <summary>
        /// Manifest resource name of the PDF template; no template is read until filtering has
        /// found at least one form.
        /// </summary>
        public const string RESOURCE_NAME = "c8359fdf-e71a-4577-867d-ce6800a68526";
        /// <summary>
        /// At 1, FillFormsData gives every form its own page and appends 1 to each field name
        /// containing #, in either mode.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Filters by runtime type against I_1099_OID, keeping input order; objects of other types
        /// are left out without error.
        /// </summary>
        public List<I_1099_OID> ExtractOperableItems(List<object> objects)
        {
            Type formType = typeof(I_1099_OID);
            return objects.Where(q => formType.IsAssignableFrom(q.GetType())).Select(q => (I_1099_OID)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            if (operableForms.Count == 0)
                throw new Exception("No printable forms found");


            var data = new List<List<FieldData>>();
            foreach (var form in operableForms)
            {
                var operableForm = form as RalriTo.Forms2021._1099_OID;
                data.Add(operableForm.ToFieldData());
            }

            var dataInPages = FillFormsData(data, FORMS_PER_PAGE,parameters.FormKind == PrintParameters.FormKindEnum.ForCopy);
            var a = Assembly.GetExecutingAssembly();
            var pdfTemplateStream = a.GetManifestResourceStream(RESOURCE_NAME);
            var generator = new Generate(pdfTemplateStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Browser);
            // Load data
            foreach (var page in dataInPages)
            {
                generator.ApplyDataToPage(page);
            }

            // Get PDF (path)

            var resultPath = Path.GetTempFileName();
            // The temp file from GetTempFileName is written by Save, read fully into a
            // MemoryStream and deleted, so the caller holds only memory.
            generator.Save(resultPath);



            var result = new MemoryStream(File.ReadAllBytes(resultPath));
            result.Position = 0;
            File.Delete(resultPath);
            return result;
        }

        /// <summary>
        /// Same preparation as PrintToPDF; the difference is that the generator saves to files
        /// which Render sends to the printer using the pre-printed offsets.
        /// </summary>
        public void Print(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            if (operableForms.Count == 0)
                throw new Exception("No printable forms found");

           

            var data = new List<List<FieldData>>();
            foreach (var form in operableForms)
            {
                var operableForm = form as RalriTo.Forms2021._1099_OID;
                data.Add(operableForm.ToFieldData());
            }

            var dataInPages = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.ForCopy);

            // Load PDF from ResourceManifest
            var a = Assembly.GetExecutingAssembly();
            var pdfTemplateStream = a.GetManifestResourceStream(RESOURCE_NAME);

            // Init generator with PDF template

            var generator = new Generate(pdfTemplateStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Browser);
            // Load data
            foreach (var page in dataInPages)
            {
                generator.ApplyDataToPage(page);
            }

            // Get PDF (path)

            var resultPaths = generator.SaveToFiles();

            // Print PDF

            var render = new Render(resultPaths, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }

        /// <summary>
        /// Builds one field list per page from one list per form; a field whose name contains # is
        /// renamed with its slot number so repeated forms on a page stay distinct.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage,bool sameRecipientPerPage)
        {
            var pages = new List<List<FieldData>>();

            if (sameRecipientPerPage)
            {
                foreach (var formfields in data)
                {
                    List<FieldData> toAdd = new List<FieldData>();
                    // Copy mode repeats a form once per slot on its own page; with 1 slot this is
                    // a single copy whose # names end in 1.
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var fieldName in formfields)
                        {
                            var toAddField = fieldName.Clone();
                            if (toAddField.Name.Contains("#"))
                                toAddField.Name += i;
                            toAdd.Add(toAddField);

                        }
                    }
                    pages.Add(toAdd);
                }
            }else
            {
                var j = 1;
                var toAdd = new List<FieldData>();

                foreach (var formfields in data)
                {
                    foreach (var fieldName in formfields)
                    {
                        var toAddField = fieldName.Clone();
                        if (toAddField.Name.Contains("#"))
                            toAddField.Name += j;
                        toAdd.Add(toAddField);

                    }
                    // Closes the page when its slots are full; j restarts at 0 and the increment
                    // below makes it 1 for the next form.
                    if (j >= numberOfFormsPerPage)
                    {
                        pages.Add(toAdd);
                        j = 0;
                        toAdd = new List<FieldData>();
                    }
                    j++;
                }
                if (toAdd.Count > 0)
                    pages.Add(toAdd);
            }
          return pages;
        }
    }
}
