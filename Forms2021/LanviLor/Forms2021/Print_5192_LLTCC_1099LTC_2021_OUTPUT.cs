using RalriTo.Forms2021;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace LanviLor.Forms2021
{
    /// <summary>
    /// Print template for the three-per-page output layout. The attributes tie this class to form
    /// type, year and template file name.
    /// </summary>
    [FormType("1099-LTC")]
    [FormYear(2021)]
    [Print("5192_LLTCC-1099LTC-2021-OUTPUT.pdf")]
    public class Print_5192_LLTCC_1099LTC_2021_OUTPUT : IPrint
    {
        /// <summary>
        /// Manifest resource name of the embedded PDF template. It must match the embedded resource
        /// exactly, or no template stream is found.
        /// </summary>
        public const string RESOURCE_NAME = "76a073f6-35ac-493a-b961-2032869d90f2";
        public const int FORMS_PER_PAGE = 3;

        /// <summary>
        /// Keeps only the inputs whose runtime type implements ILongTermCareForm, in their original
        /// order. GetType is called on every element, so the list must not hold nulls.
        /// </summary>
        public List<ILongTermCareForm> ExtractOperableItems(List<object> objects)
        {
            Type _checker = typeof(ILongTermCareForm);
            List<ILongTermCareForm> operables = objects
                .Where(q => _checker.IsAssignableFrom(q.GetType()))
                .Select(q => q as ILongTermCareForm)
                .ToList();
            return operables;
        }


        public Stream PrintToPDF(List<Object> forms, PrintParameters parameters)
        {
            List<ILongTermCareForm> operable_forms = ExtractOperableItems(forms);

            // An input with no matching records fails here, before any template is loaded or any
            // temp file is created.
            if (operable_forms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> data = new List<List<FieldData>>();

            foreach (ILongTermCareForm form in operable_forms)
            {
                // Each record is read as Form1099LTC to get its field list, so callers are
                // expected to pass that concrete type.
                Form1099LTC ___form = form as Form1099LTC;
                data.Add(___form.ToFieldData());
            }

            //Get the forms date sets
            List<List<FieldData>> formDataSets = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Copy);


            //Load pdf formateed document and appy data to it

            Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            Stream resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            //Generater is a generic tool already to load pdfs form resources apply data to it and save it to disk
            Generate res = new Generate(resourceStream, parameters.IsDraft,
                parameters.PrintType == PrintParameters.PrintTypeEnum.BLANK);
            foreach (List<FieldData> formData in formDataSets)
            {
                res.ApplyDataToPage(formData);
            }

            //Using a named tempfile because it cannot stream it outs to disk
            string tempFile = Path.GetTempFileName();

            // Generate saves only to a path, so the document goes through a temp file.
            res.Save(tempFile);

            //Because we need to return a stream  then we proceed to read it and return the Stream
            Stream stream = new MemoryStream(File.ReadAllBytes(tempFile));
            stream.Position = 0;
            // The bytes are already in memory, so the temp file can be removed before the stream
            // is returned.
            File.Delete(tempFile);
            return stream;


        }


        public void Print(List<Object> forms, PrintParameters parameters)
        {
            List<ILongTermCareForm> operable_forms = ExtractOperableItems(forms);

            if (operable_forms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> data = new List<List<FieldData>>();

            foreach (ILongTermCareForm form in operable_forms)
            {
                Form1099LTC ___form = form as Form1099LTC;
                data.Add(___form.ToFieldData());
            }

            //Get the forms date sets
            List<List<FieldData>> formDataSets = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Copy);


            //Load pdf formateed document and appy data to it

            Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            Stream resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            //Generater is a generic tool already to load pdfs form resources apply data to it and save it to disk
            Generate res = new Generate(resourceStream, parameters.IsDraft,
                parameters.PrintType == PrintParameters.PrintTypeEnum.BLANK);
            foreach (List<FieldData> formData in formDataSets)
            {
                res.ApplyDataToPage(formData);
            }

            // These saved files are handed to Render and are left on disk after printing.
            List<string> output_files = res.SaveToFiles();

            //THis class takes care of sending the files toi printer setting the correst settings hthru the app.config
            //the output files do not be deleted since thats the way the windows pdf to print application avaibilbe works
            Render ren = new Render(output_files,
                parameters.PrePrintedOffset,
                parameters.PrePrintedSizeOffset
                );
            ren.PrintPdf();

        }
        /// <summary>
        /// Groups per-record field lists into per-page lists. In copy mode each record fills a
        /// whole page with numberOfFormsPerPage copies. Otherwise records are packed
        /// numberOfFormsPerPage to a page, in order.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> formDatasets = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> set in data)
                {
                    //Tempset contains form data that will be in that one sigle page
                    List<FieldData> tempSet = new List<FieldData>();

                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {

                        foreach (FieldData _field in set)
                        {
                            // Clone before renaming so the caller's field names are not changed by
                            // the slot suffix.
                            FieldData _tempField = _field.Clone();

                            //In case the form data is still unprepared for addition into separate tables
                            if (_tempField.Name.Contains("#"))
                            {
                                // TEXTBOX44p1
                                _tempField.Name += i;
                            }
                            // Copy mode with 3 per page: a field named "A#" becomes "A#1", "A#2"
                            // and "A#3" on the same page. Names without "#" are added once per
                            // slot unchanged.
                            tempSet.Add(_tempField);
                        }
                    }
                    formDatasets.Add(tempSet);
                }
            }
            else
            {
                // The slot number runs from 1 to numberOfFormsPerPage. It is reset to 0 and then
                // incremented, so every new page starts at slot 1.
                int counter = 1;
                List<FieldData> tempSet = new List<FieldData>();
                foreach (List<FieldData> set in data)
                {

                    foreach (FieldData _field in set)
                    {
                        FieldData _tempField = _field.Clone();
                        //In case the form data is still unprepared for addition into separate tables
                        if (_tempField.Name.Contains("#"))
                        {
                            // TEXTBOX44p1
                            _tempField.Name += counter;
                        }
                        tempSet.Add(_tempField);

                    }
                    // With 7 records at 3 per page, the pages hold 3, 3 and 1 records.
                    if (counter >= numberOfFormsPerPage)
                    {
                        formDatasets.Add(tempSet);
                        counter = 0;
                        tempSet = new List<FieldData>();
                    }
                    counter++;
                }
                //If there is any forms that did not compltete the page then Ill add it
                if (tempSet.Count > 0)
                {
                    // A last page with fewer than numberOfFormsPerPage records is still emitted.
                    // Its remaining slots get no data.
                    formDatasets.Add(tempSet);
                }
            }
            return formDatasets;

        }
    }
}
