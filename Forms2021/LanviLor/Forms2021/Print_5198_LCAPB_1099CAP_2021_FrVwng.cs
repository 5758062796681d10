/*
 * Fills an embedded 1099-CAP PDF template with the data of each 2021 1099-CAP form passed in, then
 * either returns the PDF as a stream or prints it. PrintToPDF and Print share one path: they
 * filter the input to I_1099_CAP items, turn each into a FieldData list, group the lists into
 * pages with FillFormsData, and apply each page to a Generate built over the template. With one
 * slot per page, each page carries a single form whatever the form kind.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.IsolatedStorage;
using System.Linq;
using System.Reflection;
using FireFormCode;
using FireFormCode.Base;
using FireFormInterfaces;
using FireFormInterfaces.FormTypes;

namespace LanviLor.Forms2021
{
    /// <summary>
    /// These attributes bind this printer to form type 1099-CAP, year 2021 and the named PDF
    /// layout.
    /// </summary>
    [FormType("1099-CAP")]
    [FormYear(2021)]
    [Print("5198_LCAPB-1099CAP-2021-FrVwng.pdf")]
    public class Print_5198_LCAPB_1099CAP_2021_FrVwng : IPrint
    {
        /// <summary>
        /// Manifest resource name of the template; GetManifestResourceStream needs this exact name
        /// to find the embedded file.
        /// </summary>
        public const string RESOURCE_NAME = "19d36257-0ee4-4d0b-812d-23580564395c";
        /// <summary>
        /// Slots per template page; FillFormsData uses it both to group forms and to number fields
        /// containing '#'.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Keeps, in input order, only objects whose runtime type implements I_1099_CAP; anything
        /// else is dropped without error.
        /// </summary>
        public List<FireFormInterfaces.Forms2021.I_1099_CAP> ExtractOperableItems(List<object> objects)
        {
            Type t = typeof(FireFormInterfaces.Forms2021.I_1099_CAP);
            return objects.Where(q => (t.IsAssignableFrom(q.GetType())))
                .Select(q => (FireFormInterfaces.Forms2021.I_1099_CAP) q).ToList();
        }

        public System.IO.Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operable = ExtractOperableItems(forms);
            // No 1099-CAP items means no template is opened and the call fails here.
            if (operable.Count == 0)
                throw new Exception("No printable forms found");

            var printable = new List<List<FieldData>>();


            foreach (var f in operable)
            {
                // ToFieldData on the concrete _1099_CAP supplies the field names and values for
                // one form.
                var frm = (f as RalriTo.Forms2021._1099_CAP);
                printable.Add(frm.ToFieldData());
            }


            // The Recipient kind repeats one form across every slot of its page; the other kinds
            // fill slots with successive forms.
            var data = FillFormsData(printable, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);

            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            var mystream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            // The generator gets the draft flag and whether output should be one combined file.
            Generate generator = new Generate(mystream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.AllInOne);

            foreach (var pageData in data)
            {
                generator.ApplyDataToPage(pageData);
            }
            // Saving to a temp file and reading it back into memory lets the file be deleted
            // before the stream is returned.
            var tmpfile = System.IO.Path.GetTempFileName();
            generator.Save(tmpfile);
            var resultStream = new System.IO.MemoryStream(File.ReadAllBytes(tmpfile));
            resultStream.Position = 0;
            File.Delete(tmpfile);
            return resultStream;
        }

        /// <summary>
        /// Prepares pages as PrintToPDF does, but writes the output to files and hands them to
        /// Render with the pre-printed position and size offsets.
        /// </summary>
        public void Print(List<object> forms, PrintParameters parameters)
        {
            var operable = ExtractOperableItems(forms);
            if (operable.Count == 0)
                throw new Exception("No printable forms found");

            var printable = new List<List<FieldData>>();


            foreach (var f in operable)
            {
                var frm = (f as RalriTo.Forms2021._1099_CAP);
                printable.Add(frm.ToFieldData());
            }

            var data = FillFormsData(printable, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);

            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            var mystream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            Generate generator = new Generate(mystream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.AllInOne);

            foreach (var pageData in data)
            {
                generator.ApplyDataToPage(pageData);
            }

            var allFormsFilePaths = generator.SaveToFiles();

            Render render = new(allFormsFilePaths, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);

            render.PrintPdf();
        }

        /// <summary>
        /// Returns one FieldData list per page, made of clones of the inputs; any name containing
        /// '#' gets its 1-based slot number appended, so "A#" in slot 1 becomes "A#1".
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var output = new List<List<FieldData>>();

            if (sameRecipientPerPage)
            {
                foreach (var d in data)
                {
                    var clones = new List<FieldData>();

                    // Recipient mode gives each form its own page, with its fields repeated once
                    // per slot; here that is one copy suffixed 1.
                    for (var i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var fieldData in d)
                        {
                            var clone = fieldData.Clone();

                            if (clone.Name.Contains("#"))
                                clone.Name = $"{clone.Name}{i}";

                            clones.Add(clone);
                        }
                    }

                    output.Add(clones);
                }
            }
            else
            {
                // i is the slot the next form takes on the page being built.
                var i = 1;

                var clones = new List<FieldData>();

                foreach (var d in data)
                {

                    foreach (var fieldData in d)
                    {
                        var clone = fieldData.Clone();

                        if (clone.Name.Contains("#"))
                            clone.Name = $"{clone.Name}{i}";

                        clones.Add(clone);
                    }

                    // Filling the last slot closes the page; i goes to 0 so the increment below
                    // restarts it at 1. With one slot, every form closes its own page.
                    if (i >= numberOfFormsPerPage)
                    {
                        output.Add(clones);
                        i = 0;
                        clones = new List<FieldData>();
                    }

                    i++;
                }

                // Adds a last page that is only partly filled.
                if (clones.Count > 0)
                    output.Add(clones);
            }


            return output;
        }
    }
}
