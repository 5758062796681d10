/*
 * Fills an embedded document with data from 3921 records, three form slots per page, and returns
 * it as a PDF stream or prints it. Each call builds its own Generate instance, so no state is
 * shared between calls. The order is fixed: filter the inputs, turn each record into a field list,
 * group the lists into pages with FillFormsData, apply every page to Generate, then save.
 * PrintToPDF saves through a temporary file into a MemoryStream, and Print saves with SaveToFiles
 * and renders the files.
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
    [Print("3921C_2021-CopyC-OUTPUT.pdf")]
    public class Print_3921C_2021_CopyC_OUTPUT : IPrint
    {
        public const string RESOURCE_NAME = "7a59756a-7169-4917-a8e1-0ae4d7830076";
        public const int FORMS_PER_PAGE = 3;

        public List<IForm3921Record> ExtractOperableItems(List<object> objects)
        {
            var t = typeof(IForm3921Record);
            // IsAssignableFrom on the runtime type keeps objects implementing IForm3921Record and
            // drops everything else without error.
            return objects.Where(q => t.IsAssignableFrom(q.GetType())).Select(q => (IForm3921Record)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var data = ExtractOperableItems(forms);
            if (data.Count == 0)
                throw new Exception("No printable forms found");
            var f_data = new List<List<FieldData>>();
            // Each record is cast to StockOptionTransferForm here; one of another IForm3921Record
            // type throws InvalidCastException.
            foreach (StockOptionTransferForm form in data) {
                f_data.Add(form.ToFieldData());
            }
            // A Recipient kind makes every page hold copies of a single record; any other kind
            // packs up to three records per page.
            f_data = FillFormsData(f_data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);
            var assembly = Assembly.GetExecutingAssembly();
            var resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            
            Generate _3921C_2021_CopyC_OUTPUT = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Pdf);
            foreach (List<FieldData> page in f_data) { 
                 _3921C_2021_CopyC_OUTPUT.ApplyDataToPage(page);
            }
            string tempPdfPath = Path.GetTempFileName();
            _3921C_2021_CopyC_OUTPUT.Save(tempPdfPath);

            // Reading all bytes before File.Delete leaves the returned stream independent of the
            // temporary file.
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

            Generate _3921C_2021_CopyC_OUTPUT = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Pdf);
            foreach (List<FieldData> page in f_data) { 
                 _3921C_2021_CopyC_OUTPUT.ApplyDataToPage(page);
            }
            var temporaryFiles = _3921C_2021_CopyC_OUTPUT.SaveToFiles();
            // Only the printing path passes the pre-printed offsets, to Render.
            var PrintPDF = new Render(temporaryFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            PrintPDF.PrintPdf();
        }

        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage) {
            List<List<FieldData>> filledData = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                // With 3 slots, four records yield four pages in this branch, each holding three
                // renamed copies of one record's fields.
                foreach (List<FieldData> row in data)
                {
                    
                    var row_data = new List<FieldData>();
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
                        // A field "Amount#" in the second record on a page becomes "Amount#2".
                        if (f.Name.Contains("#"))
                            f.Name = f.Name + c;
                        row_data.Add(f);
                    }
                    // After the third record the page is stored and c goes to 0, so the c++ below
                    // begins the next page at slot 1.
                    if (c >= numberOfFormsPerPage)
                    {
                        filledData.Add(row_data);
                        c = 0;
                        row_data = new List<FieldData>();
                    }
                    c++;
                }
                // Adds the last page when fewer than three records remain for it.
                if (row_data.Count > 0)
                    filledData.Add(row_data);
            }
            return filledData;
        }
    }
}
