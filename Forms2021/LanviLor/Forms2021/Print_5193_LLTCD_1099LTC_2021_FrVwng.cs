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
    /// Print template for the one-per-page layout. The attributes tie this class to form type, year
    /// and template file name.
    /// </summary>
    [FormType("1099-LTC")]
    [FormYear(2021)]
    [Print("5193_LLTCD-1099LTC-2021-FrVwng.pdf")]
    public class Print_5193_LLTCD_1099LTC_2021_FrVwng : IPrint
    {
        /// <summary>
        /// Manifest resource name of the embedded PDF template. It must match the embedded resource
        /// exactly.
        /// </summary>
        public const string RESOURCE_NAME = "3f08414e-b3d0-4cb8-b779-3b157d9d6cff";
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Keeps only the inputs whose runtime type implements ILongTermCareForm, in their original
        /// order. Elements must be non-null because GetType is called on each one.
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

            // An input with no matching records throws before any template or temp file is
            // touched.
            if (operable_forms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> data = new List<List<FieldData>>();

            foreach (ILongTermCareForm form in operable_forms)
            {
                // The field list comes from the concrete Form1099LTC type.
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

            // Generate writes only to a path, so the output goes through a temp file.
            res.Save(tempFile);

            //Because we need to return a stream  then we proceed to read it and return the Stream
            Stream stream = new MemoryStream(File.ReadAllBytes(tempFile));
            stream.Position = 0;
            // The temp file is deleted once its bytes are in memory. The returned stream does not
            // depend on it.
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

            // The saved files are passed to Render and are not deleted here.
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
        /// With FORMS_PER_PAGE at 1, both modes give one page per record and every "#" field gets
        /// suffix 1. For example, "A#" becomes "A#1".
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
                            // Clone so the suffix does not change the caller's field objects.
                            FieldData _tempField = _field.Clone();

                            //In case the form data is still unprepared for addition into separate tables
                            if (_tempField.Name.Contains("#"))
                            {
                                // TEXTBOX44p1
                                _tempField.Name += i;
                            }
                            tempSet.Add(_tempField);
                        }
                    }
                    formDatasets.Add(tempSet);
                }
            }
            else
            {
                // The slot number starts at 1. After each full page it is reset to 0 and then
                // incremented back to 1.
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
                    // At 1 per page this is true for every record, so every record closes its own
                    // page.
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
                    // This handles a page that was left partly filled. At 1 per page the list is
                    // always empty by this point.
                    formDatasets.Add(tempSet);
                }
            }
            return formDatasets;

        }
    }
}
