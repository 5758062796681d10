/*
 * Builds a filled PDF for the 3921 record type from a mixed list of objects, and either returns it
 * as an in-memory stream or sends it to a printer. Both public entry points take the same path.
 * They filter the input to IForm3921Record, turn each record into a FieldData list, group those
 * lists into pages with FillFormsData, and apply every page to a Generate instance loaded from the
 * embedded template. Here a page holds up to three records, or, in recipient mode, three copies of
 * one record.
 */
namespace LanviLor.Forms2021
{
    using System.Linq;
    using FireFormInterfaces;

    [FormType("3921")]
    [FormYear(2021)]
    [Print("3921A_2021-CopyA-OUTPUT.pdf")]
    public class Print_3921A_2021_CopyA_OUTPUT : IPrint
    {
        /// <summary>
        /// Manifest resource name of the template PDF; GetManifestResourceStream returns null if
        /// the assembly embeds no resource under this name.
        /// </summary>
        public const string RESOURCE_NAME = "23c075c7-2bfe-4670-a2f1-06f8bf7efd19";

        /// <summary>
        /// Number of numbered slots on one template page; FillFormsData uses it both as the page
        /// capacity and as the highest suffix added to field names.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;

        /// <summary>
        /// Keeps, in input order, only the elements whose runtime type can be assigned to
        /// IForm3921Record; every element must be non-null because GetType is called on it.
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

            // An input with no 3921 record raises a plain Exception instead of producing an empty
            // document.
            if (operableItems.Count == 0)
            {
                throw new System.Exception("No printable forms found");
            }

            System.Collections.Generic.List<System.Collections.Generic.List<FieldData>> data = new System.Collections.Generic.List<System.Collections.Generic.List<FieldData>>();

            foreach (var item in operableItems)
            {
                // The as cast gives null for any record that is not a StockOptionTransferForm, so
                // only that class is expected to reach this loop.
                var form = item as RalriTo.Forms2021.StockOptionTransferForm;

                data.Add(form.ToFieldData());
            }
            // Recipient kind repeats each record across every slot of its own page; any other kind
            // packs consecutive records into shared pages.
            System.Collections.Generic.List<System.Collections.Generic.List<FieldData>> toPrint = FillFormsData(data, Print_3921A_2021_CopyA_OUTPUT.FORMS_PER_PAGE, (parameters.FormKind == PrintParameters.FormKindEnum.Recipient));
            System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            System.IO.Stream stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            // Generate receives the template stream together with the draft flag and whether the
            // run is a testing print.
            Generate generate = new Generate(stream, parameters.IsDraft, (parameters.PrintType == PrintParameters.PrintTypeEnum.Testing));

            for (var index = 0; index < toPrint.Count; index++)
            {
                var page = toPrint[index];
                generate.ApplyDataToPage(page);
            }

            // The document is written to a temporary file and read back whole before the file is
            // deleted, so the returned stream no longer depends on that file.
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
            System.Collections.Generic.List<System.Collections.Generic.List<FieldData>> toPrint = FillFormsData(data, Print_3921A_2021_CopyA_OUTPUT.FORMS_PER_PAGE, (parameters.FormKind == PrintParameters.FormKindEnum.Recipient));
            System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            System.IO.Stream stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            Generate generate = new Generate(stream, parameters.IsDraft, (parameters.PrintType == PrintParameters.PrintTypeEnum.Testing));

            for (var index = 0; index < toPrint.Count; index++)
            {
                var page = toPrint[index];
                generate.ApplyDataToPage(page);
            }

            // Unlike PrintToPDF, the output stays in the files listed by SaveToFiles, which Render
            // prints using the pre-printed position and size offsets from the parameters.
            System.Collections.Generic.List<string> resultsPath = generate.SaveToFiles();
            Render render = new Render(resultsPath, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }
        /// <summary>
        /// Groups per-record field lists into per-page field lists and renames every field whose
        /// name contains "#" by appending its slot number, so each copy fills a distinct template
        /// field.
        /// </summary>
        private System.Collections.Generic.List<System.Collections.Generic.List<FieldData>> FillFormsData(System.Collections.Generic.List<System.Collections.Generic.List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            System.Collections.Generic.List<System.Collections.Generic.List<FieldData>> result = new System.Collections.Generic.List<System.Collections.Generic.List<FieldData>>();

            // Recipient mode makes one page per record and clones its fields once per slot; with
            // three slots a field "x#" becomes "x#1", "x#2" and "x#3" on the same page.
            if (sameRecipientPerPage)
            {
                foreach (var item in data)
                {
                    System.Collections.Generic.List<FieldData> aForm = new System.Collections.Generic.List<FieldData>();
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var itm in item)
                        {
                            // Renaming is done on the value returned by Clone, not on the record's
                            // own FieldData.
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
                // Counter holds the slot number the next record takes on the current page,
                // starting at 1.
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
                    // When the slot just filled is the last, the page is closed, and the reset to
                    // 0 plus the increment below put the next record in slot 1; seven records with
                    // three slots give pages of 3, 3 and 1 records, numbered 1-3, 1-3 and 1.
                    if (counter >= numberOfFormsPerPage)
                    {
                        result.Add(aForm);
                        counter = 0;
                        aForm = new System.Collections.Generic.List<FieldData>();
                    }
                    counter++;
                }
                // A partly filled last page is kept; the check skips the empty list left when the
                // record count is an exact multiple of the page size.
                if (aForm.Count > 0)
                {
                    result.Add(aForm);
                }
            }
            return result;
        }
    }
}
