/*
 * Fills the 3921 copy C template, one record per page, and returns the PDF as a stream or prints
 * it. The steps run in a fixed order: filter the objects to IForm3921Record, convert each to
 * FieldData, page the field lists with FillFormsData, then apply the pages to Generate before
 * saving. Because the page size is one, recipient and non-recipient requests give identical pages,
 * each with its "#" fields suffixed 1.
 */
namespace LanviLor.Forms2021
{
    using System.Linq;
    using FireFormInterfaces;

    [FormType("3921")]
    [FormYear(2021)]
    [Print("3921C_2021-CopyC-FrVwng.pdf")]
    public class Print_3921C_2021_CopyC_FrVwng : IPrint
    {
        /// <summary>
        /// Embedded template name passed to GetManifestResourceStream, which returns null if the
        /// assembly holds no such resource.
        /// </summary>
        public const string RESOURCE_NAME = "2b2f9d87-4ea0-476e-a3d0-9ce25879c338";

        /// <summary>
        /// Slots per template page; with 1, every record sits alone on its page.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Selects and casts the objects implementing IForm3921Record, keeping their order; a null
        /// element fails at GetType.
        /// </summary>
        public System.Collections.Generic.List<FireFormInterfaces.Forms2021.IForm3921Record> ExtractOperableItems(System.Collections.Generic.List<object> objects)
        {
            var targetType = typeof(FireFormInterfaces.Forms2021.IForm3921Record);
            var operableItems = objects.Where(q => targetType.IsAssignableFrom(q.GetType())).Select(q => (FireFormInterfaces.Forms2021.IForm3921Record)q).ToList();

            return operableItems;
        }

        public System.IO.Stream PrintToPDF(System.Collections.Generic.List<object> forms, PrintParameters parameters)
        {
            System.Collections.Generic.List<FireFormInterfaces.Forms2021.IForm3921Record> operableItems = ExtractOperableItems(forms);

            // Requires at least one 3921 record; otherwise a plain Exception with a fixed message
            // is thrown.
            if (operableItems.Count == 0)
            {
                throw new System.Exception("No printable forms found");
            }

            System.Collections.Generic.List<System.Collections.Generic.List<FieldData>> data = new System.Collections.Generic.List<System.Collections.Generic.List<FieldData>>();

            foreach (var item in operableItems)
            {
                // Records that implement the interface but are not StockOptionTransferForm become
                // null at this cast.
                var form = item as RalriTo.Forms2021.StockOptionTransferForm;

                data.Add(form.ToFieldData());
            }
            // The recipient flag picks the FillFormsData branch, though at one slot per page both
            // branches produce the same list.
            System.Collections.Generic.List<System.Collections.Generic.List<FieldData>> toPrint = FillFormsData(data, Print_3921C_2021_CopyC_FrVwng.FORMS_PER_PAGE, (parameters.FormKind == PrintParameters.FormKindEnum.Recipient));
            System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            System.IO.Stream stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            Generate generate = new Generate(stream, parameters.IsDraft, (parameters.PrintType == PrintParameters.PrintTypeEnum.Testing));

            for (var index = 0; index < toPrint.Count; index++)
            {
                var page = toPrint[index];
                // Pages are applied one at a time in the order FillFormsData returned them.
                generate.ApplyDataToPage(page);
            }

            // The temporary file exists only until its bytes are copied into the MemoryStream;
            // deleting it afterwards does not affect the stream.
            var resultsPath = System.IO.Path.GetTempFileName();
            generate.Save(resultsPath);

            var pdf = new System.IO.MemoryStream(System.IO.File.ReadAllBytes(resultsPath));
            pdf.Position = 0;
            System.IO.File.Delete(resultsPath);

            return pdf;
        }

        public void Print(System.Collections.Generic.List<object> forms, PrintParameters parameters)
        {
            System.Collections.Generic.List<FireFormInterfaces.Forms2021.IForm3921Record> operableItems = ExtractOperableItems(forms);

            if (operableItems.Count == 0)
            {
                throw new System.Exception("No printable forms found");
            }

            System.Collections.Generic.List<System.Collections.Generic.List<FieldData>> data = new System.Collections.Generic.List<System.Collections.Generic.List<FieldData>>();

            foreach (var item in operableItems)
            {
                var form = item as RalriTo.Forms2021.StockOptionTransferForm;

                data.Add(form.ToFieldData());
            }
            System.Collections.Generic.List<System.Collections.Generic.List<FieldData>> toPrint = FillFormsData(data, Print_3921C_2021_CopyC_FrVwng.FORMS_PER_PAGE, (parameters.FormKind == PrintParameters.FormKindEnum.Recipient));
            System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            System.IO.Stream stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            Generate generate = new Generate(stream, parameters.IsDraft, (parameters.PrintType == PrintParameters.PrintTypeEnum.Testing));

            for (var index = 0; index < toPrint.Count; index++)
            {
                var page = toPrint[index];
                generate.ApplyDataToPage(page);
            }

            // SaveToFiles gives the list of output files, which Render prints with the pre-printed
            // offsets taken from the parameters.
            System.Collections.Generic.List<string> resultsPath = generate.SaveToFiles();
            Render render = new Render(resultsPath, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }
        /// <summary>
        /// Builds one field list per page, cloning fields and appending a slot number to names
        /// containing "#" so repeated slots map to separate template fields.
        /// </summary>
        private System.Collections.Generic.List<System.Collections.Generic.List<FieldData>> FillFormsData(System.Collections.Generic.List<System.Collections.Generic.List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            System.Collections.Generic.List<System.Collections.Generic.List<FieldData>> result = new System.Collections.Generic.List<System.Collections.Generic.List<FieldData>>();

            if (sameRecipientPerPage)
            {
                foreach (var item in data)
                {
                    System.Collections.Generic.List<FieldData> aForm = new System.Collections.Generic.List<FieldData>();
                    // Repeats the record once per slot; at one slot each record is placed once, as
                    // slot 1.
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var itm in item)
                        {
                            // The suffix is added to the value returned by Clone, leaving the
                            // source list's names unchanged.
                            var tmp = itm.Clone();
                            if (tmp.Name.Contains("#"))
                            {
                                tmp.Name += i;
                            }
                            aForm.Add(tmp);
                        }
                    }
                    result.Add(aForm);
                }
            }
            else
            {
                // Next slot number on the current page, starting at 1.
                var counter = 1;
                System.Collections.Generic.List<FieldData> aForm = new System.Collections.Generic.List<FieldData>();
                foreach (var item in data)
                {
                    foreach (var itm in item)
                    {
                        var tmp = itm.Clone();
                        if (tmp.Name.Contains("#"))
                        {
                            tmp.Name += counter;
                        }
                        aForm.Add(tmp);
                    }
                    // With one slot this is true for every record, so each page is closed at once,
                    // and the reset and increment give every record the suffix 1.
                    if (counter >= numberOfFormsPerPage)
                    {
                        result.Add(aForm);
                        counter = 0;
                        aForm = new System.Collections.Generic.List<FieldData>();
                    }
                    counter++;
                }
                // Keeps a trailing page that is not full; with a page size of 1 none remains,
                // since every record already closed its page.
                if (aForm.Count > 0)
                {
                    result.Add(aForm);
                }
            }
            return result;
        }
    }
}
