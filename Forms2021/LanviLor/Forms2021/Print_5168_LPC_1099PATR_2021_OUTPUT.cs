/*
 * Fills a 1099-PATR template holding three forms per page, then returns the result as a PDF stream
 * or sends it to print. Each public method filters the input to I_1099_PATR objects, turns each
 * into field values, lets FillFormsData group those values into pages, and applies each page to
 * Generate. Whether the Original form kind was requested decides between one recipient per page
 * and packed pages. The template comes from an embedded resource on every call.
 */
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using System;
using System.Collections.Generic;
using System.Linq;

namespace LanviLor.Forms2021
{
    [FormType("1099-PATR")]
    [FormYear(2021)]
    [Print("5168_LPC-1099PATR-2021-OUTPUT.pdf")]
    public class Print_5168_LPC_1099PATR_2021_OUTPUT : IPrint
    {
        /// <summary>
        /// Template resource name. GetManifestResourceStream returns null unless a resource has
        /// exactly this name.
        /// </summary>
        public const string RESOURCE_NAME = "abc44d0d-234c-482b-af49-089b60fc538b";
        /// <summary>
        /// Three copies share a page. Field names containing '#' get the suffix 1, 2 or 3 to reach
        /// each copy.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;
        /// <summary>
        /// Keeps, in input order, the objects whose runtime type implements I_1099_PATR. Without
        /// any matches, both print methods throw.
        /// </summary>
        public List<I_1099_PATR> ExtractOperableItems(List<object> objects)
        {
            Type filterType = typeof(I_1099_PATR);
            var matchingItems = objects.Where(q => { return filterType.IsAssignableFrom(q.GetType()); }).Select(q => { return (I_1099_PATR)q; }).ToList();

            return matchingItems;
        }

        public System.IO.Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var formsToPrint = ExtractOperableItems(forms);
            if (formsToPrint.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            var data = new List<List<FieldData>>();
            foreach (var form in formsToPrint)
            {
                // Field values come from ToFieldData on the concrete RalriTo.Forms2021._1099_PATR
                // type.
                var patrForm = form as RalriTo.Forms2021._1099_PATR;
                data.Add(patrForm.ToFieldData());
            }

            // The Original kind puts three copies of one recipient's form on a page. Any other
            // kind fills pages with up to three different forms.
            var forClient = parameters.FormKind == PrintParameters.FormKindEnum.Original;
            data = FillFormsData(data, FORMS_PER_PAGE, forClient);

            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            // The final flag tells Generate whether the print targets pre-printed stock.
            var generate = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PrePrinted);

            foreach (var item in data)
            {
                generate.ApplyDataToPage(item);
            }

            // Generate writes to a path, so the PDF passes through a temp file whose bytes are
            // copied into memory. The stream is rewound and the file is deleted.
            var path = System.IO.Path.GetTempFileName();
            generate.Save(path);

            System.IO.MemoryStream ms = new System.IO.MemoryStream(System.IO.File.ReadAllBytes(path));
            ms.Position = 0;
            System.IO.File.Delete(path); // we shouldn't be caching anything
            return ms;
        }

        public void Print(List<object> forms, PrintParameters parameters)
        {
            var formsToPrint = ExtractOperableItems(forms);
            if (formsToPrint.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            var data = new List<List<FieldData>>();
            foreach (var form in formsToPrint)
            {
                var patrForm = form as RalriTo.Forms2021._1099_PATR;
                data.Add(patrForm.ToFieldData());
            }

            var forClient = parameters.FormKind == PrintParameters.FormKindEnum.Original;
            data = FillFormsData(data, FORMS_PER_PAGE, forClient);

            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            var generate = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PrePrinted);

            foreach (var item in data)
            {
                generate.ApplyDataToPage(item);
            }
            var documents = generate.SaveToFiles();

            // Render prints the saved documents after applying the pre-printed position and size
            // offsets.
            Render render = new Render(documents, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }

        /// <summary>
        /// Maps one field list per form to one field list per page. Cloned fields let names
        /// containing '#' take a slot suffix without altering the input.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var retVal = new List<List<FieldData>>();
            // Each form fills a whole page. With 3 per page, 'X#' appears as 'X#1', 'X#2' and
            // 'X#3'.
            if (sameRecipientPerPage)
            {
                foreach (var form in data)
                {
                    var itemsForPage = new List<FieldData>();
                    for (int i = 1; i <= numberOfFormsPerPage; ++i)
                    {
                        foreach (var item in form)
                        {
                            var clone = item.Clone();
                            if (clone.Name.Contains("#"))
                            {
                                clone.Name = clone.Name + i;
                            }
                            itemsForPage.Add(clone);
                        }
                    }
                    retVal.Add(itemsForPage);
                }
            }
            else
            {
                // index is the 1-based slot for the next form. For 5 forms, forms 1-3 fill page
                // one, and forms 4 and 5 take slots 1 and 2 of page two.
                var index = 1;
                var innerList = new List<FieldData>();
                foreach (var item in data)
                {
                    foreach (var mm in item)
                    {
                        var clone = mm.Clone();
                        if (clone.Name.Contains("#"))
                        {
                            clone.Name = clone.Name + index;
                        }
                        innerList.Add(clone);
                    }
                    // Slot 3 is filled, so the page is stored. index returns to 0, and the
                    // increment below brings it back to slot 1.
                    if (index >= numberOfFormsPerPage)
                    {
                        retVal.Add(innerList);
                        index = 0;
                        innerList = new List<FieldData>();
                    }
                    index++;
                }
                // Stores any remaining partial page, such as the two-form page in the 5-form
                // example.
                if (innerList.Count > 0)
                {
                    retVal.Add(innerList);
                }
            }
            return retVal;
        }
    }
}
