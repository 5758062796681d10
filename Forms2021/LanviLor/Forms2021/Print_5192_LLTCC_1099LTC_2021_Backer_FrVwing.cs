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
    [FormType("1099-LTC"), FormYear(2021), Print("5192_LLTCC-1099LTC-2021-Backer-FrVwing.pdf")]
    public class Print_5192_LLTCC_1099LTC_2021_Backer_FrVwing : IPrint {
        /// <summary>
        /// The PDF resource name
        /// </summary>
        public const string RESOURCE_NAME = @"1489f328-8810-4b28-8818-e95f1ca365e5";

        /// <summary>
        /// The number of forms that FireForm will attempt to 
        /// put on each page of output.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Keeps only ILongTermCareForm implementations. A null element throws on GetType.
        /// </summary>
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

            // The items must be Form1099LTC. Another implementation casts to null, and ToFieldData
            // then throws.
            foreach (var item in items) {
                //Get the form data item
                var form = item as Form1099LTC;
                //Add it to the form data
                printData.Add(form.ToFieldData());
            }

            // FORMS_PER_PAGE is 1, so both modes give one page per record, with "#" fields ending
            // in 1.
            var fillRequests = FillFormsData(printData, Print_5192_LLTCC_1099LTC_2021_Backer_FrVwing.FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);

            //Generate the PDF we'll write to
            var assembly = Assembly.GetExecutingAssembly();
            // GetManifestResourceStream returns null when no embedded resource has this exact
            // name.
            var resourceStream = assembly.GetManifestResourceStream(Print_5192_LLTCC_1099LTC_2021_Backer_FrVwing.RESOURCE_NAME);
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

            var fillRequests = FillFormsData(printData, Print_5192_LLTCC_1099LTC_2021_Backer_FrVwing.FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);

            //Generate the PDF we'll write to
            var assembly = Assembly.GetExecutingAssembly();
            var resourceStream = assembly.GetManifestResourceStream(Print_5192_LLTCC_1099LTC_2021_Backer_FrVwing.RESOURCE_NAME);
            Generate generator = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PrePrinted);

            foreach (var fillRequest in fillRequests) {
                generator.ApplyDataToPage(fillRequest);
            }

            // Pages are kept as files and their paths passed to the renderer.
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

            // In recipient mode one record fills every slot of its page. "#" fields get the slot
            // number appended, e.g. "Name#1".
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

                    // With 1 per page, each record closes its own page. Resetting to 0 lets the
                    // increment restore 1.
                    if (recordNo >= numberOfFormsPerPage) {
                        output.Add(pageData);
                        recordNo = 0;
                        pageData = new List<FieldData>();
                    }

                    recordNo++;

                }

                // A trailing page is output only when it holds fields.
                if (pageData.Count > 0) {
                    output.Add(pageData);
                }
            }


            return output;
        }

    }
}
