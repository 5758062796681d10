/*
 * Fills an embedded document with data from 3921 records and either returns the result as a PDF
 * stream or sends it to print. PrintToPDF and Print share one path. ExtractOperableItems filters
 * the inputs, each record becomes a field list, FillFormsData groups those lists into pages, and
 * every page is applied in order to a single Generate instance. PrintToPDF then saves through a
 * temporary file into a MemoryStream, while Print saves with SaveToFiles and passes the files to
 * Render.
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
    [Print("3921B_2021-CopyB-FrVwng.pdf")]
    public class Print_3921B_2021_CopyB_FrVwng : IPrint
    {
        public const string RESOURCE_NAME = "2e1983ac-42dd-4b0b-be44-4f1e3d466c6a";
        /// <summary>
        /// Form slots per page. With 1, both branches of FillFormsData put each record alone on a
        /// page and suffix its '#' fields with 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Keeps, in input order, only objects whose runtime type implements IForm3921Record; a
        /// null entry throws NullReferenceException at GetType.
        /// </summary>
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
            // The foreach casts each record to StockOptionTransferForm, so a record of another
            // IForm3921Record type throws InvalidCastException.
            foreach (StockOptionTransferForm form in data) {
                f_data.Add(form.ToFieldData());
            }
            // A Recipient kind repeats each record in every slot of its page; other kinds fill
            // consecutive slots with consecutive records.
            f_data = FillFormsData(f_data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);
            var assembly = Assembly.GetExecutingAssembly();
            var resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            
            Generate _3921B_2021_CopyB_FrVwng = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Pdf);
            foreach (List<FieldData> page in f_data) { 
                 _3921B_2021_CopyB_FrVwng.ApplyDataToPage(page);
            }
            string tempPdfPath = Path.GetTempFileName();
            _3921B_2021_CopyB_FrVwng.Save(tempPdfPath);

            // The whole file is read into memory before it is deleted, so the returned stream
            // stays usable after the temporary file is gone.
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

            Generate _3921B_2021_CopyB_FrVwng = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Pdf);
            foreach (List<FieldData> page in f_data) { 
                 _3921B_2021_CopyB_FrVwng.ApplyDataToPage(page);
            }
            var temporaryFiles = _3921B_2021_CopyB_FrVwng.SaveToFiles();
            // Print alone uses the pre-printed offsets, passing them to Render together with the
            // saved files.
            var PrintPDF = new Render(temporaryFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            PrintPDF.PrintPdf();
        }

        /// <summary>
        /// Returns one field list per page. Names containing '#' get the slot number appended, so
        /// the same field can appear once per slot on a page.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage) {
            List<List<FieldData>> filledData = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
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
                        if (f.Name.Contains("#"))
                            f.Name = f.Name + c;
                        row_data.Add(f);
                    }
                    // The page is stored once its last slot is filled, and c drops to 0 so the c++
                    // below starts the next page at slot 1.
                    if (c >= numberOfFormsPerPage)
                    {
                        filledData.Add(row_data);
                        c = 0;
                        row_data = new List<FieldData>();
                    }
                    c++;
                }
                // Only needed when the record count is not a multiple of numberOfFormsPerPage;
                // with 1 the list is already empty here.
                if (row_data.Count > 0)
                    filledData.Add(row_data);
            }
            return filledData;
        }
    }
}
