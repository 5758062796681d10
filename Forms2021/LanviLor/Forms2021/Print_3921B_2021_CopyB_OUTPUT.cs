/*
 * Lays out 3921 records three to a page on an embedded document, producing either a PDF stream or
 * printed output. Records pass through ExtractOperableItems and become field lists. FillFormsData
 * groups those lists into page field lists, and each page is applied in order to one Generate
 * instance. PrintToPDF and Print differ only at the end: the first saves via a temporary file into
 * a MemoryStream, and the second saves with SaveToFiles and hands the files to Render with the
 * pre-printed offsets.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using RalriTo.Forms2021;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;

namespace LanviLor.Forms2021
{
    [FormType("3921")]
    [FormYear(2021)]
    [Print("3921B_2021-CopyB-OUTPUT.pdf")]
    public class Print_3921B_2021_CopyB_OUTPUT : IPrint
    {
        /// <summary>
        /// Name of the manifest resource read from the executing assembly and handed to Generate;
        /// GetManifestResourceStream returns null if no resource has this name.
        /// </summary>
        public const string RESOURCE_NAME = "d35057bc-3f41-4819-bed5-02f0b0766f3a";
        /// <summary>
        /// Three slots per page, so seven records in a non-Recipient run give pages of 3, 3 and 1
        /// records.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;

        public List<IForm3921Record> ExtractOperableItems(List<object> objects)
        {
            var t = typeof(IForm3921Record);
            return objects.Where(q => t.IsAssignableFrom(q.GetType())).Select(q => (IForm3921Record)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var data = ExtractOperableItems(forms);
            if (data.Count == 0)
                throw new Exception("No printable forms found");
            var f_data = new List<List<FieldData>>();
            foreach (StockOptionTransferForm form in data) {
                f_data.Add(form.ToFieldData());
            }
            f_data = FillFormsData(f_data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);
            var assembly = Assembly.GetExecutingAssembly();
            var resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            
            Generate _3921B_2021_CopyB_OUTPUT = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Pdf);
            foreach (List<FieldData> page in f_data) { 
                 _3921B_2021_CopyB_OUTPUT.ApplyDataToPage(page);
            }
            string tempPdfPath = Path.GetTempFileName();
            _3921B_2021_CopyB_OUTPUT.Save(tempPdfPath);

            MemoryStream memoryStream = new MemoryStream(File.ReadAllBytes(tempPdfPath));
            memoryStream.Position = 0;
            File.Delete(tempPdfPath);
            return memoryStream;
        }

        public void Print(List<object> forms, PrintParameters parameters)
        {


            var data = ExtractOperableItems(forms);
            if (data.Count == 0)
                throw new Exception("No printable forms found");
            var f_data = new List<List<FieldData>>();
            foreach (StockOptionTransferForm form in data) {
                f_data.Add(form.ToFieldData());
            }
            f_data = FillFormsData(f_data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);
            var assembly = Assembly.GetExecutingAssembly();
            var resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            Generate _3921B_2021_CopyB_OUTPUT = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Pdf);
            foreach (List<FieldData> page in f_data) { 
                 _3921B_2021_CopyB_OUTPUT.ApplyDataToPage(page);
            }
            var temporaryFiles = _3921B_2021_CopyB_OUTPUT.SaveToFiles();
            var PrintPDF = new Render(temporaryFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            PrintPDF.PrintPdf();
        }

        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage) {
            List<List<FieldData>> filledData = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> row in data)
                {
                    
                    var row_data = new List<FieldData>();
                    // In the Recipient branch, a field "Amount#" yields "Amount#1", "Amount#2" and
                    // "Amount#3" on the same page, all cloned from the same input field.
                    for(int repeater=1; repeater <= numberOfFormsPerPage; repeater++)
                    {
                        foreach (FieldData field in row)
                        {
                            // The suffix is applied to the value returned by Clone, not to the
                            // field in the input list.
                            FieldData f = field.Clone();
                            if (f.Name.Contains("#"))
                                f.Name = f.Name + repeater;
                            row_data.Add(f);
                        }
                    }
                    filledData.Add(row_data);
                }
            }
            else
            {
                // c is the slot the next record fills on the current page, starting at 1.
                int c = 1;
                List<FieldData> row_data = new List<FieldData>();
                foreach (List<FieldData> row in data)
                {   
                    foreach (FieldData field in row)
                    {
                        FieldData f = field.Clone();
                        if (f.Name.Contains("#"))
                            f.Name = f.Name + c;
                        row_data.Add(f);
                    }
                    // With 3 per page, c reaches 3 on the third record. The page is stored, and c
                    // is reset to 0 so the c++ below makes the next record slot 1.
                    if (c >= numberOfFormsPerPage)
                    {
                        filledData.Add(row_data);
                        c = 0;
                        row_data = new List<FieldData>();
                    }
                    c++;
                }
                // Keeps the leftover page when the record count is not a multiple of
                // numberOfFormsPerPage, such as the single record on the third page for seven
                // records.
                if (row_data.Count > 0)
                    filledData.Add(row_data);
            }
            return filledData;
        }
    }
}
