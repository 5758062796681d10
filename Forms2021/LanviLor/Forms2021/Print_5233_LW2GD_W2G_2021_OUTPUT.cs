/*
 * Writes W-2G 2021 data into an embedded two-copies-per-page PDF template and returns the document
 * in memory or prints it. IW_2G items are extracted from the input and each one is converted to
 * FieldData. FillFormsData lays them out two slots per page, numbering # fields 1 or 2, and
 * Generate fills one page per ApplyDataToPage call. PrintToPDF saves via a temporary file into a
 * MemoryStream; Print saves with SaveToFiles and hands the files to Render along with the
 * pre-printed offsets.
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
    [FireFormInterfaces.Print("5233_LW2GD-W2G-2021-OUTPUT.pdf")]
    public class Print_5233_LW2GD_W2G_2021_OUTPUT : IPrint
    {
        /// <summary>
        /// Template resource name, read from the executing assembly in both entry points.
        /// </summary>
        public const string RESOURCE_NAME = "49e9214d-e6bb-491e-991a-17128ec370b2";
        /// <summary>
        /// Two copy slots per page; this is the page size in FillFormsData and the largest suffix
        /// added to # names.
        /// </summary>
        public const int FORMS_PER_PAGE = 2;
        /// <summary>
        /// Returns the items whose runtime type implements IW_2G, keeping their order; other
        /// objects are dropped, and a null entry throws at q.GetType().
        /// </summary>
        public List<FireFormInterfaces.Forms2021.IW_2G> ExtractOperableItems(List<object> objects)
        {
            var whichType = typeof(FireFormInterfaces.Forms2021.IW_2G);
            return objects.Where(q => whichType.IsAssignableFrom(q.GetType())).Select(q => (FireFormInterfaces.Forms2021.IW_2G)q).ToList();
        }
        public Stream PrintToPDF(List<object> forms, LanviLor.PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            // Empty or non-matching input ends in an exception before the template is read.
            if (operableForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            List<List<FieldData>> formsData = new List<List<FieldData>>();
            foreach (FireFormInterfaces.Forms2021.IW_2G item in operableForms)
            {
                // ToFieldData is called on the W_2G class, so the interface item is cast with as
                // first.
                RalriTo.Forms2021.W_2G form = item as RalriTo.Forms2021.W_2G;
                formsData.Add(form.ToFieldData());
            }
            // OneRecipientPerPage prints the same form in both slots of a page; other FormKind
            // values fill the slots with consecutive forms.
            var transformedData = FillFormsData(formsData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.OneRecipientPerPage);
            Assembly _assembly = Assembly.GetExecutingAssembly();
            Stream templateStream = _assembly.GetManifestResourceStream(RESOURCE_NAME);

            // The third argument is true only when PrintType is AllForms.
            Generate generate = new Generate(templateStream,
                                             parameters.IsDraft,
                                             parameters.PrintType == PrintParameters.PrintTypeEnum.AllForms);
            // Pages are applied in order, one call per page list.
            foreach (var data in transformedData)
            {
                generate.ApplyDataToPage(data);
            }

            // The PDF is saved to a temporary file, read fully into memory, and the file is
            // deleted before returning.
            string tempFile = Path.GetTempFileName();

            generate.Save(tempFile);
            MemoryStream pdf = new MemoryStream(File.ReadAllBytes(tempFile));
            // Position 0 lets the caller read from the start.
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

            // Pages go to files from SaveToFiles, which Render prints with the pre-printed offset
            // and size offset.
            var files = generate.SaveToFiles();

            Render render = new Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }

        /// <summary>
        /// Converts the per-form lists into per-page lists. Names containing # receive the slot
        /// number, and others stay unchanged. Only the Clone result is renamed, so data keeps its
        /// original names. With empty data, the result is empty.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> outList = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var item in data)
                {
                    List<FieldData> pageList = new List<FieldData>();
                    // Example: Box1# appears as Box1#1 and Box1#2 on the same page, and a field
                    // without # is added twice with its own name.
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
                // 1-based slot that the next form takes on the page under construction.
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
                    // Example with size 2 and three forms: slots 1 and 2 fill page one, which is
                    // stored here. The reset to 0 plus the increment gives form three slot 1 on
                    // page two.
                    if (pageCounter >= numberOfFormsPerPage) 
                    {
                        outList.Add(pageList);
                        pageCounter = 0;
                        pageList = new List<FieldData>();
                    }
                    pageCounter++;
                }
                // With an odd number of forms, the last page holds one form and is added here.
                if (pageList.Count > 0)
                {
                    outList.Add(pageList);
                }
            }
            return outList;
        }
    }
}
