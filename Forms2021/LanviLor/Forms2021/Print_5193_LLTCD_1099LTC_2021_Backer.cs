using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using FireFormCode;
using RalriTo.Forms2021;
using System.Linq;

namespace LanviLor.Forms2021 {
    /// <summary>
    /// PDF printer class for 1099-LTC
    /// </summary>
    [FormType("1099-LTC"), FormYear(2021), Print("5193_LLTCD-1099LTC-2021-Backer.pdf")]
    public class Print_5193_LLTCD_1099LTC_2021_Backer : IPrint {
        /// <summary>
        /// The PDF resource name
        /// </summary>
        public const string RESOURCE_NAME = @"5e739b05-984c-4262-ae74-11199e16132e";

        /// <summary>
        /// The number of forms that FireForm will attempt to 
        /// put on each page of output.
        /// </summary>
        public const int FORMS_PER_PAGE = 0;

        public List<ILongTermCareForm> ExtractOperableItems(List<object> objects) {

            //The type of the interface we're looking for
            var typeToFind = typeof(ILongTermCareForm);

            //The items to operate on
            var items = objects
                //Find the data matching this type
                .Where(q => typeToFind.IsAssignableFrom(q.GetType()))
                //Cast them to the desired interface
                .Select(q => (ILongTermCareForm)q)
                .ToList();

            return items;
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters) {

            //Grab the items that are of the type we're looking for
            var items = ExtractOperableItems(forms);

            //Verify that we have items to print
            if (items.Count == 0) {
                // Nothing matched the interface, so there is nothing to fill.
                throw new Exception("No printable forms found");
            }

            //The field data elements that will be applied to the form
            var printData = new List<List<FieldData>>();

            // Each item must be a Form1099LTC. Any other ILongTermCareForm becomes null here, and
            // ToFieldData then throws.
            foreach (var item in items) {
                //Get the form data item
                var form = item as Form1099LTC;
                //Add it to the form data
                printData.Add(form.ToFieldData());
            }

            // FORMS_PER_PAGE is 0 here. In recipient mode the slot loop never runs, so every
            // record gives an empty page. Otherwise each record gets its own page, and its "#"
            // fields end with 1.
            var fillRequests = FillFormsData(printData, Print_5193_LLTCD_1099LTC_2021_Backer.FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);

            //Generate the PDF we'll write to
            var assembly = Assembly.GetExecutingAssembly();
            // GetManifestResourceStream returns null when no embedded resource has this exact
            // name.
            var resourceStream = assembly.GetManifestResourceStream(Print_5193_LLTCD_1099LTC_2021_Backer.RESOURCE_NAME);
            Generate generator = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PrePrinted);

            foreach (var fillRequest in fillRequests) {
                generator.ApplyDataToPage(fillRequest);
            }

            // GetTempFileName creates an empty file, and Save writes the PDF over it.
            var tempPath = Path.GetTempFileName();
            generator.Save(tempPath);

            // The bytes are copied into memory so the file can be deleted before returning.
            // Position 0 makes the caller read from the start.
            var stream = new MemoryStream(File.ReadAllBytes(tempPath));
            stream.Position = 0;
            File.Delete(tempPath);

            return stream;
        }

        public void Print(List<object> forms, PrintParameters parameters) {

            //Grab the items that are of the type we're looking for
            var items = ExtractOperableItems(forms);

            //Verify that we have items to print
            if (items.Count == 0) {
                throw new Exception("No printable forms found");
            }

            //The field data elements that will be applied to the form
            var printData = new List<List<FieldData>>();

            foreach (var item in items) {
                //Get the form data item
                var form = item as Form1099LTC;
                //Add it to the form data
                printData.Add(form.ToFieldData());
            }

            var fillRequests = FillFormsData(printData, Print_5193_LLTCD_1099LTC_2021_Backer.FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);

            //Generate the PDF we'll write to
            var assembly = Assembly.GetExecutingAssembly();
            var resourceStream = assembly.GetManifestResourceStream(Print_5193_LLTCD_1099LTC_2021_Backer.RESOURCE_NAME);
            Generate generator = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PrePrinted);

            foreach (var fillRequest in fillRequests) {
                generator.ApplyDataToPage(fillRequest);
            }

            // Output stays on disk as files, whose paths are handed to the renderer.
            var paths = generator.SaveToFiles();

            // The offsets align and scale the output for pre-printed stock.
            Render render = new Render(paths, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }


        /// <summary>
        /// This provider is used to construct a 2-dimensional collection of field data that contains
        /// data that's been populated for multiple forms per page.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage) {

            var output = new List<List<FieldData>>();

            // Recipient mode gives one page per record, repeated once for each slot. "#" fields
            // get the slot number appended, e.g. "Name#1". Fields without "#" repeat under the
            // same name.
            if (sameRecipientPerPage) {
                foreach (var copy in data) {

                    var pageData = new List<FieldData>();

                    for (int i = 1; i <= numberOfFormsPerPage; i++) {

                        foreach (var field in copy) {
                            // Cloning keeps the renaming from changing the caller's field data.
                            var clone = field.Clone();
                            if (clone.Name.Contains(@"#")) {
                                clone.Name += i;
                            }
                            pageData.Add(clone);
                        }

                    }

                    output.Add(pageData);


                }
            } else {
                int recordNo = 1;
                var pageData = new List<FieldData>();
                foreach (var copy in data) {

                    foreach (var field in copy) {
                        var clone = field.Clone();
                        if (clone.Name.Contains(@"#")) {
                            clone.Name += recordNo;
                        }
                        pageData.Add(clone);
                    }

                    // With a limit of 0 this test is always true, so each record closes its own
                    // page. Resetting to 0 lets the increment below restore 1.
                    if (recordNo >= numberOfFormsPerPage) {
                        output.Add(pageData);
                        recordNo = 0;
                        pageData = new List<FieldData>();
                    }

                    recordNo++;

                }

                // A trailing partial page is output when it holds any fields.
                if (pageData.Count > 0) {
                    output.Add(pageData);
                }
            }


            return output;
        }

    }
}
