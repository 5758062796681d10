/*
 * Renders 3921 records onto an embedded document with a FORMS_PER_PAGE of 0, returning a PDF
 * stream or printing it. PrintToPDF and Print share the same steps. Records are filtered by
 * ExtractOperableItems, converted to field lists, passed through FillFormsData with a page size of
 * 0, and each resulting page is applied to one Generate instance before saving. PrintToPDF returns
 * the saved bytes in a MemoryStream; Print saves with SaveToFiles and passes the files to Render.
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
    [Print("3921D_2021-Backer.pdf")]
    public class Print_3921D_2021_Backer : IPrint
    {
        /// <summary>
        /// Manifest resource name in the executing assembly; GetManifestResourceStream returns null
        /// when nothing has this name.
        /// </summary>
        public const string RESOURCE_NAME = "8f5bc11a-8232-4f5b-a6da-70f8de2df5b2";
        /// <summary>
        /// Zero slots: a Recipient kind gets one empty field list per record, while other kinds get
        /// one page per record with '#' fields suffixed 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 0;

        public List<IForm3921Record> ExtractOperableItems(List<object> objects)
        {
            var t = typeof(IForm3921Record);
            // Entries are matched on their runtime type, so a null entry throws
            // NullReferenceException at GetType.
            return objects.Where(q => t.IsAssignableFrom(q.GetType())).Select(q => (IForm3921Record)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var data = ExtractOperableItems(forms);
            if (data.Count == 0)
                throw new Exception("No printable forms found");
            var f_data = new List<List<FieldData>>();
            // The loop variable casts each record to StockOptionTransferForm; another
            // IForm3921Record type throws InvalidCastException.
            foreach (StockOptionTransferForm form in data) {
                f_data.Add(form.ToFieldData());
            }
            f_data = FillFormsData(f_data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);
            var assembly = Assembly.GetExecutingAssembly();
            var resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            
            Generate _3921_Backer = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Pdf);
            foreach (List<FieldData> page in f_data) { 
                 _3921_Backer.ApplyDataToPage(page);
            }
            // GetTempFileName creates an empty, uniquely named file that Save writes; its bytes
            // are read into memory before it is deleted.
            string tempPdfPath = Path.GetTempFileName();
            _3921_Backer.Save(tempPdfPath);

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

            Generate _3921_Backer = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Pdf);
            foreach (List<FieldData> page in f_data) { 
                 _3921_Backer.ApplyDataToPage(page);
            }
            var temporaryFiles = _3921_Backer.SaveToFiles();
            // Print alone passes the pre-printed offsets, to Render.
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
                    // With numberOfFormsPerPage of 0 this loop never runs, so row_data stays empty
                    // and an empty page is still added for the record.
                    for(int repeater=1; repeater <= numberOfFormsPerPage; repeater++)
                    {
                        foreach (FieldData field in row)
                        {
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
                    // c starts at 1, and 1 >= 0 holds for every record. Each record's fields are
                    // therefore stored as their own page, and c returns to 1 through the reset to
                    // 0 and the c++.
                    if (c >= numberOfFormsPerPage)
                    {
                        filledData.Add(row_data);
                        c = 0;
                        row_data = new List<FieldData>();
                    }
                    c++;
                }
                // With a page size of 0, row_data is always empty here, so no extra page is added.
                if (row_data.Count > 0)
                    filledData.Add(row_data);
            }
            return filledData;
        }
    }
}
