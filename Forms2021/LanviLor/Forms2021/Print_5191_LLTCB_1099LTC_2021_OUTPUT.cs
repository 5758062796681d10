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
    [FormType("1099-LTC"), FormYear(2021), Print("5191_LLTCB-1099LTC-2021-OUTPUT.pdf")]
    public class Print_5191_LLTCB_1099LTC_2021_OUTPUT : IPrint {
        /// <summary>
        /// The PDF resource name
        /// </summary>
        public const string RESOURCE_NAME = @"338aaf12-5299-4d8e-8e6d-04b7c86bcd9b";

        /// <summary>
        /// The number of forms that FireForm will attempt to 
        /// put on each page of output.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;

        /// <summary>
        /// Keeps only objects that implement ILongTermCareForm and drops everything else without
        /// error, so a mixed list can be passed in. A null element in the list throws here, because
        /// GetType is called on it.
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
                // Nothing matched the interface, so an empty template would otherwise be produced.
                throw new Exception("No printable forms found");
            }

            //The field data elements that will be applied to the form
            var printData = new List<List<FieldData>>();

            // The items must be Form1099LTC instances. The "as" cast gives null for any other
            // ILongTermCareForm, and ToFieldData then throws.
            foreach (var item in items) {
                //Get the form data item
                var form = item as Form1099LTC;
                //Add it to the form data
                printData.Add(form.ToFieldData());
            }

            // With FORMS_PER_PAGE = 3, recipient output repeats each record three times on its own
            // page. Other output packs three different records onto each page.
            var fillRequests = FillFormsData(printData, Print_5191_LLTCB_1099LTC_2021_OUTPUT.FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);

            //Generate the PDF we'll write to
            var assembly = Assembly.GetExecutingAssembly();
            // GetManifestResourceStream returns null when no embedded resource has exactly this
            // name.
            var resourceStream = assembly.GetManifestResourceStream(Print_5191_LLTCB_1099LTC_2021_OUTPUT.RESOURCE_NAME);
            Generate generator = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PrePrinted);

            foreach (var fillRequest in fillRequests) {
                generator.ApplyDataToPage(fillRequest);
            }

            // GetTempFileName creates an empty file, and Save is expected to write the PDF over
            // it.
            var tempPath = Path.GetTempFileName();
            generator.Save(tempPath);

            // The bytes are copied into memory so the temp file can be deleted before the stream
            // is returned. Position 0 makes the caller read from the start.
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

            var fillRequests = FillFormsData(printData, Print_5191_LLTCB_1099LTC_2021_OUTPUT.FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);

            //Generate the PDF we'll write to
            var assembly = Assembly.GetExecutingAssembly();
            var resourceStream = assembly.GetManifestResourceStream(Print_5191_LLTCB_1099LTC_2021_OUTPUT.RESOURCE_NAME);
            Generate generator = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PrePrinted);

            foreach (var fillRequest in fillRequests) {
                generator.ApplyDataToPage(fillRequest);
            }

            // Unlike PrintToPDF, this keeps the output as files and hands their paths to the
            // renderer.
            var paths = generator.SaveToFiles();

            // The offsets shift and scale the output to line up with pre-printed stock.
            Render render = new Render(paths, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }


        /// <summary>
        /// This provider is used to construct a 2-dimensional collection of field data that contains
        /// data that's been populated for multiple forms per page.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage) {

            var output = new List<List<FieldData>>();

            // Recipient mode gives one page per record, and that record fills every slot on the
            // page. Fields whose name contains "#" get the slot number appended, so with 3 slots
            // "Name#" becomes "Name#1", "Name#2" and "Name#3". Fields without "#" are added once
            // per slot under the same name.
            if (sameRecipientPerPage) {
                foreach (var copy in data) {

                    var pageData = new List<FieldData>();

                    for (int i = 1; i <= numberOfFormsPerPage; i++) {

                        foreach (var field in copy) {
                            // Each field is cloned so that renaming it never changes the caller's
                            // field data.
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

                    // Once a page holds numberOfFormsPerPage records, it is closed. recordNo is
                    // reset to 0 because the increment below brings it back to 1. For example, 7
                    // records give pages of 3, 3 and 1.
                    if (recordNo >= numberOfFormsPerPage) {
                        output.Add(pageData);
                        recordNo = 0;
                        pageData = new List<FieldData>();
                    }

                    recordNo++;

                }

                // A partly filled last page is still output. It is skipped only when it holds no
                // fields.
                if (pageData.Count > 0) {
                    output.Add(pageData);
                }
            }


            return output;
        }

    }
}
