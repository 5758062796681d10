/*
 * Fills an embedded 5498-ESA PDF template and returns it as a stream or sends it to a printer,
 * with the page size fixed at zero forms. The steps are shared: ExtractOperableItems filters the
 * input, and each form yields a FieldData list. FillFormsData turns those lists into pages, which
 * Generate receives in order. PrintToPDF round-trips the saved PDF through a temporary file into
 * memory, and Print hands Generate's files to Render.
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
    [Print("5127_L58ESAB-5498ESA-2021-Backer.pdf")]
    public class Print_5127_L58ESAB_5498ESA_2021_Backer : IPrint
    {
        /// <summary>
        /// Name of the embedded template resource; it must match exactly, or
        /// GetManifestResourceStream returns null.
        /// </summary>
        public const string RESOURCE_NAME = "883844d7-7a3f-4c36-bea4-e2927a7d51e8";

        /// <summary>
        /// Zero per page changes FillFormsData's output. In per-recipient mode, the slot loop never
        /// runs, so each recipient yields an empty page list. In the other mode, each recipient
        /// still gets its own page, with "#" names suffixed 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 0;

        #region Public Methods

        public List<I_5498_ESA> ExtractOperableItems(List<object> objects)
        {
            var type = typeof(I_5498_ESA);
            // Only objects assignable to I_5498_ESA pass, in their original order.
            return objects.Where(q => type.IsAssignableFrom(q.GetType()))
                .Select(q => (I_5498_ESA)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var formsToPrint = ExtractOperableItems(forms);

            // Raised when no item in the input passes the filter, including when the list is
            // empty.
            if (formsToPrint.Count == 0) throw new Exception("No printable forms found");

            var listForFormsData = new List<List<FieldData>>();
            foreach (var f in formsToPrint)
            {
                var fd = f as _5498_ESA;
                listForFormsData.Add(fd.ToFieldData());
            }
            
            // FormKind chooses between the two FillFormsData branches, whose results differ here
            // as described for FORMS_PER_PAGE.
            var listForPagesData = FillFormsData(listForFormsData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.PrintPerRecipient);
            
            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            // Generate gets the template stream plus the draft and printer-ready flags, which
            // cover every page.
            var generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PrinterReady);
            foreach (var page in listForPagesData)
            {
                generator.ApplyDataToPage(page);
            }
            
            // The PDF is written to a new temp file, copied into a MemoryStream at position 0, and
            // the file is deleted before returning.
            var tempFile = Path.GetTempFileName();
            generator.Save(tempFile);
            var memoryStream = new MemoryStream(File.ReadAllBytes(tempFile));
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
            // The @ is a verbatim-identifier marker; this reads the same constant as PrintToPDF.
            var stream = assembly.GetManifestResourceStream(@RESOURCE_NAME);

            var generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PrinterReady);
            foreach (var page in listForPagesData)
            {
                generator.ApplyDataToPage(page);
            }

            // Render takes the generator's saved files and the pre-printed offsets, then prints.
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
            var result = new List<List<FieldData>>();
            // With numberOfFormsPerPage at 0, the for loop below runs no iterations, so pageData
            // stays empty and one empty list per recipient is added.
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
                var numOfRecipientForms = 1;
                var pageDataList = new List<FieldData>();
                foreach (var recipientData in data)
                {
                    foreach (var fieldData in recipientData)
                    {
                        var copy = fieldData.Clone();
                        // Only names containing "#" are suffixed, and only on the clone.
                        if (copy.Name.Contains("#"))
                        {
                            copy.Name = $"{copy.Name}{numOfRecipientForms}";
                        }
                        pageDataList.Add(copy);
                    }

                    // Since 1 >= 0, the first recipient closes its page at once, and the reset
                    // plus increment puts the counter back at 1. Every recipient therefore gets
                    // its own page.
                    if (numOfRecipientForms >= numberOfFormsPerPage)
                    {
                        result.Add(pageDataList);
                        numOfRecipientForms = 0;
                        pageDataList = new List<FieldData>();
                    }
                    numOfRecipientForms++;
                }

                // After every recipient has closed its own page, this list is empty, so no page is
                // added.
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
