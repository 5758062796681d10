/*
 * Fills the 3922 Copy B backer template embedded in the assembly with data from IForm3922 objects,
 * one form per page. PrintToPDF and Print run the same steps: filter the input, turn each form
 * into a FieldData list, group the lists into pages with FillFormsData, and apply each page to a
 * Generate opened on the template. Only the last step differs: one returns a stream, the other
 * passes saved files to Render.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using RalriTo;
using FireFormFlatnPDF;
using RalriTo.Forms2021;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;

namespace LanviLor.Forms2021
{
    [FormType("3922")]
    [FormYear(2021)]
    [Print("3922B_2021-CopyB-Backer-FrVwing.pdf")]
    public class Print_3922B_2021_CopyB_Backer_FrVwing : IPrint
    {
        /// <summary>
        /// Name of the embedded template resource read by both public methods; if it does not match
        /// a manifest resource, the stream passed to Generate is null.
        /// </summary>
        public const string RESOURCE_NAME = "b96938dd-cd92-4748-b0bc-b4e43027ddc4";
    
        /// <summary>
        /// With one slot per page, both FillFormsData branches give the same result: one page per
        /// form, with each '#' field name ending in '1'.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Filters by runtime type, keeping input order and casting each match to IForm3922;
        /// objects of other types are skipped without error.
        /// </summary>
        public List<IForm3922> ExtractOperableItems(List<object> objects)
        {
            var returnType = typeof(IForm3922);
            return objects.Where(q => returnType.IsAssignableFrom(q.GetType())).Select(q => (IForm3922)q).ToList();
        }
    
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            // extract out what we will work with
            var items = ExtractOperableItems(forms);
    
            // if nothing to print, stop now
            if (items.Count == 0)
            {
                // Thrown before the template is read, so empty or unmatched input never opens a
                // Generate or writes a temp file.
                throw new Exception("No printable forms found");
            }
    
            // BUILD DATA
            var formsData = new List<List<FieldData>>();
            foreach (var printAbleForm in items)
            {
                var printableFormTemp = printAbleForm as Form3922;
                formsData.Add(printableFormTemp.ToFieldData());
            }
    
            var pagesData = this.FillFormsData(formsData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Standard);
    
            var assembly = Assembly.GetExecutingAssembly();
            var input = assembly.GetManifestResourceStream(RESOURCE_NAME);
            // The flatten flag is true only for PrintTypeEnum.Flatten; pages are applied in the
            // order FillFormsData returned them.
            var g = new Generate(input, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Flatten);
            foreach (var pageData in pagesData)
            {
                g.ApplyDataToPage(pageData);
            }
    
            // The document goes through a temp file that is deleted once its bytes are in memory;
            // the returned stream starts at position 0.
            var tempFile = Path.GetTempFileName();
            g.Save(tempFile);
            var pdfDocBytes = File.ReadAllBytes(tempFile);
            var pdfMemoryStream = new MemoryStream(pdfDocBytes);
            pdfMemoryStream.Position = 0;
            File.Delete(tempFile);
            return pdfMemoryStream;
        }
    
        public void Print(List<object> forms, PrintParameters parameters)
        {
            // extract out what we will work with
            var items = ExtractOperableItems(forms);
    
            // if nothing to print, stop now
            if (items.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
    
            // BUILD DATA
            var formsData = new List<List<FieldData>>();
            foreach (var printAbleForm in items)
            {
                var printableFormTemp = printAbleForm as Form3922;
                formsData.Add(printableFormTemp.ToFieldData());
            }
    
            var pagesData = this.FillFormsData(formsData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Standard);
    
            var assembly = Assembly.GetExecutingAssembly();
            var input = assembly.GetManifestResourceStream(RESOURCE_NAME);
            var g = new Generate(input, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Flatten);
            foreach (var pageData in pagesData)
            {
                g.ApplyDataToPage(pageData);
            }
    
            // Print sends the files Generate saves, together with the pre-printed offsets, to
            // Render instead of returning them.
            var filenames = g.SaveToFiles();
            var r = new Render(filenames, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            r.PrintPdf();
        }
    
        /// <summary>
        /// Clones every field of every form into page lists, appending the slot number to names
        /// that contain '#'; the input lists keep their original names.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var pagesData = new List<List<FieldData>>();
    
            if (sameRecipientPerPage) {
                foreach (var formData in data)
                {
                    var pageData = new List<FieldData>();
                    // Runs once here, because FORMS_PER_PAGE is 1, so each page holds a single
                    // copy of its form.
                    for (var i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var fieldData in formData)
                        {
                            var cloned = fieldData.Clone();
                            if (cloned.Name.Contains("#")) {
                                cloned.Name = cloned.Name + i;
                            }    
    
                            pageData.Add(cloned);
                        }
                    }
                    pagesData.Add(pageData);
                }
            }
            else
            {
                var i = 1;
                var pageData = new List<FieldData>();
                foreach (var formData in data)
                {
                    foreach (var fieldData in formData)
                    {
                        var cloned = fieldData.Clone();
                        if (cloned.Name.Contains("#"))
                        {
                            cloned.Name = cloned.Name + i;
                        }
                        pageData.Add(cloned);
                    }
     
                    // With a limit of 1 this holds after every form: the page is stored, i drops
                    // to 0, and the increment restores it to 1.
                    if (i >= numberOfFormsPerPage)
                    {
                        pagesData.Add(pageData);
                        i = 0;
                        pageData = new List<FieldData>();
                    }
                    i++;
                }
                // With one form per page, this list is empty when the loop ends, so no extra page
                // is appended.
                if (pageData.Count > 0)
                {
                    pagesData.Add(pageData);
                }
            }
            
            return pagesData;
        }
    }
}
