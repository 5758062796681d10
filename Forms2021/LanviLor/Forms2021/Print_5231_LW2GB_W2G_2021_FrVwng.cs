/*
 * Fills a W-2G 2021 PDF template embedded in the assembly with data from form objects, then either
 * returns the result as an in-memory PDF or sends it to a printer. Both public entry points take
 * the same path. ExtractOperableItems keeps the IW_2G items, and each one becomes a FieldData
 * list. FillFormsData groups those lists into pages and numbers the field names, and a Generate
 * instance takes one page of data per call. PrintToPDF then saves through a temporary file, while
 * Print saves to files and hands them to Render with the offsets from the parameters. With
 * FORMS_PER_PAGE at 1, every page holds exactly one form's fields.
 */
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Reflection;
using System;

namespace LanviLor.Forms2021
{
    [FireFormInterfaces.FormType("W-2G")]
    [FireFormInterfaces.FormYear(2021)]
    [FireFormInterfaces.Print("5231_LW2GB-W2G-2021-FrVwng.pdf")]
    public class Print_5231_LW2GB_W2G_2021_FrVwng : IPrint
    {
        /// <summary>
        /// Manifest resource name of the template PDF; both entry points read it from the executing
        /// assembly with GetManifestResourceStream.
        /// </summary>
        public const string RESOURCE_NAME = "b15cdd1f-1500-4ba7-83a7-6f9cf0f3094a";
        /// <summary>
        /// Number of form copies per template page; FillFormsData uses it as the page size and as
        /// the highest suffix it appends.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;
        /// <summary>
        /// Keeps the items whose runtime type implements IW_2G, in their original order, and casts
        /// them; other objects are dropped without error. A null entry throws at q.GetType().
        /// </summary>
        public List<FireFormInterfaces.Forms2021.IW_2G> ExtractOperableItems(List<object> objects)
        {
            var whichType = typeof(FireFormInterfaces.Forms2021.IW_2G);
            return objects.Where(q => whichType.IsAssignableFrom(q.GetType())).Select(q => (FireFormInterfaces.Forms2021.IW_2G)q).ToList();
        }
        public Stream PrintToPDF(List<object> forms, LanviLor.PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            // An input with no IW_2G items stops here, so FillFormsData and Generate are never
            // given an empty batch.
            if (operableForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            List<List<FieldData>> formsData = new List<List<FieldData>>();
            foreach (FireFormInterfaces.Forms2021.IW_2G item in operableForms)
            {
                // ToFieldData is called on the W_2G class rather than on the interface, so the
                // item is cast with as first.
                RalriTo.Forms2021.W_2G form = item as RalriTo.Forms2021.W_2G;
                formsData.Add(form.ToFieldData());
            }
            // OneRecipientPerPage selects the FillFormsData branch that gives each form its own
            // page; any other FormKind packs forms FORMS_PER_PAGE at a time.
            var transformedData = FillFormsData(formsData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.OneRecipientPerPage);
            Assembly _assembly = Assembly.GetExecutingAssembly();
            Stream templateStream = _assembly.GetManifestResourceStream(RESOURCE_NAME);

            // The third argument is true only when PrintType is AllForms.
            Generate generate = new Generate(templateStream,
                                             parameters.IsDraft,
                                             parameters.PrintType == PrintParameters.PrintTypeEnum.AllForms);
            // Each inner list is one page, and ApplyDataToPage is called once per page in list
            // order.
            foreach (var data in transformedData)
            {
                generate.ApplyDataToPage(data);
            }

            // Generate saves to a path, so the PDF goes through a temporary file that is read
            // fully into memory and deleted before returning.
            string tempFile = Path.GetTempFileName();

            generate.Save(tempFile);
            MemoryStream pdf = new MemoryStream(File.ReadAllBytes(tempFile));
            // Position is set to 0 so the caller reads the PDF from its first byte.
            pdf.Position = 0;
            File.Delete(tempFile);
            return pdf;
        }
        public void Print(List<object> forms, LanviLor.PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            if (operableForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            List<List<FieldData>> formsData = new List<List<FieldData>>();
            foreach (FireFormInterfaces.Forms2021.IW_2G item in operableForms)
            {
                RalriTo.Forms2021.W_2G form = item as RalriTo.Forms2021.W_2G;
                formsData.Add(form.ToFieldData());
            }
            var transformedData = FillFormsData(formsData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.OneRecipientPerPage);
            Assembly _assembly = Assembly.GetExecutingAssembly();
            Stream templateStream = _assembly.GetManifestResourceStream(RESOURCE_NAME);

            Generate generate = new Generate(templateStream,
                                             parameters.IsDraft,
                                             parameters.PrintType == PrintParameters.PrintTypeEnum.AllForms);
            foreach (var data in transformedData)
            {
                generate.ApplyDataToPage(data);
            }

            // Unlike PrintToPDF, the output goes to the files from SaveToFiles, which Render
            // prints using the pre-printed offset and size offset.
            var files = generate.SaveToFiles();

            Render render = new Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }

        /// <summary>
        /// Turns one FieldData list per form into one FieldData list per page. Names containing #
        /// get a copy number appended, so each copy slot on a page has distinct names. Other names
        /// are kept as they are. The suffix is set on the Clone result, never on the entries of
        /// data. An empty data yields an empty result.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> outList = new List<List<FieldData>>();
            // With numberOfFormsPerPage at 1, both branches give the same pages. For example, a
            // field named Box1# is emitted as Box1#1, one form per page.
            if (sameRecipientPerPage)
            {
                foreach (var item in data)
                {
                    List<FieldData> pageList = new List<FieldData>();
                    // Repeats the same form's fields once per copy slot, numbered from 1 to
                    // numberOfFormsPerPage.
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var field in item)
                        {
                            
                            FieldData fd = field.Clone();
                            if (fd.Name.Contains("#"))
                            {
                                fd.Name = fd.Name + i;
                            }
                            pageList.Add(fd);
                        }
                    }
                    outList.Add(pageList);
                }
            }
            else
            {
                // pageCounter is the 1-based copy slot that the next form takes on the current
                // page.
                int pageCounter = 1;
                var pageList = new List<FieldData>();
                foreach (var item in data)
                {
                    foreach (var field in item)
                    {
                        FieldData fd = field.Clone();
                        if (fd.Name.Contains("#"))
                        { 
                            fd.Name = fd.Name + pageCounter; 
                        }
                        pageList.Add(fd);
                    }
                    // When the slot reaches the page size, the page is closed. Resetting to 0 and
                    // the increment below make the next form start at slot 1, so with size 1 every
                    // form closes its page at once.
                    if (pageCounter >= numberOfFormsPerPage) 
                    {
                        outList.Add(pageList);
                        pageCounter = 0;
                        pageList = new List<FieldData>();
                    }
                    pageCounter++;
                }
                // A last page that was only partly filled is still emitted.
                if (pageList.Count > 0)
                {
                    outList.Add(pageList);
                }
            }
            return outList;
        }
    }
}
