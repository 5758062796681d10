/*
 * Fills an embedded PDF template with 5498-ESA form data, one form per page, and either returns
 * the finished PDF as a stream or sends it to a printer. Both public methods share one pipeline.
 * ExtractOperableItems filters the input, and each form becomes a FieldData list. FillFormsData
 * groups those lists into pages, and Generate fills the template page by page in that order.
 * PrintToPDF then copies the saved result into memory through a temporary file, while Print hands
 * the generator's saved files to Render.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using RalriTo.Forms2021;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;

namespace LanviLor.Forms2021
{
    [FormType("5498-ESA")]
    [FormYear(2021)]
    [Print("5126_L58ESAA-5498ESA-2021-INPUT.pdf")]
    public class Print_5126_L58ESAA_5498ESA_2021_INPUT : IPrint
    {
        /// <summary>
        /// Manifest resource name of the template loaded by both public methods. It must match the
        /// embedded resource's name exactly, because GetManifestResourceStream returns null when no
        /// resource has that name.
        /// </summary>
        public const string RESOURCE_NAME = "315de2e4-216a-43f6-a2c7-e791e5a63f26";

        /// <summary>
        /// With one form per page, FillFormsData puts every recipient on its own page and appends
        /// suffix 1 to field names containing "#", in either grouping mode.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        #region Public Methods

        public List<I_5498_ESA> ExtractOperableItems(List<object> objects)
        {
            var type = typeof(I_5498_ESA);
            // Keeps only items whose runtime type can be assigned to I_5498_ESA, in input order,
            // so a mixed list of objects can be passed in.
            return objects.Where(q => type.IsAssignableFrom(q.GetType()))
                .Select(q => (I_5498_ESA)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var formsToPrint = ExtractOperableItems(forms);

            // This covers both an empty input list and a list holding no matching forms, so the
            // pipeline below never runs with zero forms.
            if (formsToPrint.Count == 0) throw new Exception("No printable forms found");

            var listForFormsData = new List<List<FieldData>>();
            foreach (var f in formsToPrint)
            {
                var fd = f as _5498_ESA;
                // Field lists are built in input order, and FillFormsData and the page loop keep
                // that order, so output pages follow the order of the input list.
                listForFormsData.Add(fd.ToFieldData());
            }
            
            // PrintPerRecipient selects the branch that fills a page with copies of a single
            // recipient; any other FormKind packs consecutive recipients together.
            var listForPagesData = FillFormsData(listForFormsData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.PrintPerRecipient);
            
            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            // The draft and printer-ready flags are fixed at construction, so they apply to every
            // page this generator fills.
            var generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PrinterReady);
            foreach (var page in listForPagesData)
            {
                generator.ApplyDataToPage(page);
            }
            
            // GetTempFileName creates an empty uniquely named file for Save to write into. The
            // bytes are read into memory so the file can be deleted before the stream is returned.
            var tempFile = Path.GetTempFileName();
            generator.Save(tempFile);
            var memoryStream = new MemoryStream(File.ReadAllBytes(tempFile));
            // A MemoryStream built from a byte array already starts at position 0, so the caller
            // reads from the first byte.
            memoryStream.Position = 0;
            File.Delete(tempFile);

            return memoryStream;
        }

        public void Print(List<object> forms, PrintParameters parameters)
        {
            var formsToPrint = ExtractOperableItems(forms);

            if (formsToPrint.Count == 0) throw new Exception("No printable forms found");
            
            var listForFormsData = new List<List<FieldData>>();
            foreach (var f in formsToPrint)
            {
                var fd = f as _5498_ESA;
                listForFormsData.Add(fd.ToFieldData());
            }

            var listForPagesData = FillFormsData(listForFormsData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.PrintPerRecipient);

            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            // The @ prefix is C# verbatim-identifier syntax, so this is the same RESOURCE_NAME
            // constant that PrintToPDF uses.
            var stream = assembly.GetManifestResourceStream(@RESOURCE_NAME);

            var generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PrinterReady);
            foreach (var page in listForPagesData)
            {
                generator.ApplyDataToPage(page);
            }

            // Print does not build a single in-memory PDF. Instead, the generator's output goes to
            // files that Render prints, using the caller's pre-printed position and size offsets.
            var tempFiles = generator.SaveToFiles();
            
            var render = new Render(tempFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            
            render.PrintPdf();
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Clone data for the second and third form on the same page.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            // Returns one FieldData list per page. Slot numbers are added only to field names
            // containing "#", and each rename is made on a clone, so the lists in data keep their
            // original names.
            var result = new List<List<FieldData>>();
            // In per-recipient mode, each recipient yields exactly one page holding
            // numberOfFormsPerPage copies of its fields, numbered 1 upward; here that is a single
            // copy.
            if (sameRecipientPerPage)
            {
                foreach (var recipientData in data)
                {
                    var pageData = new List<FieldData>();
                    for (var i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var fieldData in recipientData)
                        {
                            var copy = fieldData.Clone();
                            if (copy.Name.Contains("#"))
                            {
                                copy.Name = $"{copy.Name}{i}";
                            }
                            pageData.Add(copy);
                        }
                    }

                    result.Add(pageData);
                }
            }
            else
            {
                // This holds the 1-based slot that the next recipient takes on the page being
                // built.
                var numOfRecipientForms = 1;
                var pageDataList = new List<FieldData>();
                foreach (var recipientData in data)
                {
                    foreach (var fieldData in recipientData)
                    {
                        var copy = fieldData.Clone();
                        if (copy.Name.Contains("#"))
                        {
                            copy.Name = $"{copy.Name}{numOfRecipientForms}";
                        }
                        pageDataList.Add(copy);
                    }

                    // A full page is closed, and the reset to 0 plus the increment below makes the
                    // next slot 1. With one per page, recipient A takes slot 1 and closes its
                    // page, then B starts again at slot 1.
                    if (numOfRecipientForms >= numberOfFormsPerPage)
                    {
                        result.Add(pageDataList);
                        numOfRecipientForms = 0;
                        pageDataList = new List<FieldData>();
                    }
                    numOfRecipientForms++;
                }

                // This adds a last, partly filled page. With one form per page, that list is
                // always empty here, so nothing is added.
                if (pageDataList.Count > 0)
                {
                    result.Add(pageDataList);
                }
            }
            
            return result;
        }
        #endregion

    }
}
