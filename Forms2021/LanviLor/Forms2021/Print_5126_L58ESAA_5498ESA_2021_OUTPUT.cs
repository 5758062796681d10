/*
 * Fills an embedded PDF template with 5498-ESA form data, up to three forms per page, and either
 * returns the PDF as a stream or prints it. Forms pass through ExtractOperableItems, are turned
 * into FieldData lists, and are grouped into pages by FillFormsData. Those pages are applied to a
 * Generate instance in order. PrintToPDF copies the saved result into memory through a temporary
 * file, whereas Print passes the generator's files to Render with the pre-printed offsets.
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
    [Print("5126_L58ESAA-5498ESA-2021-OUTPUT.pdf")]
    public class Print_5126_L58ESAA_5498ESA_2021_OUTPUT : IPrint
    {
        /// <summary>
        /// Manifest resource name of the template; GetManifestResourceStream returns null if
        /// nothing embedded has exactly this name.
        /// </summary>
        public const string RESOURCE_NAME = "511b056a-860b-4452-99c3-c99c9fa16acd";

        /// <summary>
        /// Three form slots per page. Fields named with "#" receive suffix 1, 2 or 3 depending on
        /// the slot they occupy.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;

        #region Public Methods

        public List<I_5498_ESA> ExtractOperableItems(List<object> objects)
        {
            var type = typeof(I_5498_ESA);
            // Filters by runtime type against I_5498_ESA and keeps the input order; objects of any
            // other type are silently dropped.
            return objects.Where(q => type.IsAssignableFrom(q.GetType()))
                .Select(q => (I_5498_ESA)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var formsToPrint = ExtractOperableItems(forms);

            // This rejects both an empty list and a list without any 5498-ESA items.
            if (formsToPrint.Count == 0) throw new Exception("No printable forms found");

            var listForFormsData = new List<List<FieldData>>();
            foreach (var f in formsToPrint)
            {
                var fd = f as _5498_ESA;
                // One field list per form is built in input order, and that order decides which
                // slot and page each form lands on.
                listForFormsData.Add(fd.ToFieldData());
            }
            
            // In PrintPerRecipient mode, one recipient fills all three slots of its page;
            // otherwise, three different recipients share a page.
            var listForPagesData = FillFormsData(listForFormsData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.PrintPerRecipient);
            
            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            // The draft and printer-ready options are set once and hold for every page applied
            // below.
            var generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PrinterReady);
            foreach (var page in listForPagesData)
            {
                generator.ApplyDataToPage(page);
            }
            
            // Save needs a file path, so the PDF goes through a temporary file. That file is read
            // fully into memory and deleted, and the stream returned starts at position 0.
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
            // @RESOURCE_NAME is the same constant; the @ only marks a verbatim identifier.
            var stream = assembly.GetManifestResourceStream(@RESOURCE_NAME);

            var generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PrinterReady);
            foreach (var page in listForPagesData)
            {
                generator.ApplyDataToPage(page);
            }

            // The generator's output is saved as files for Render, which prints them with the
            // position and size offsets from the parameters.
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
            // Builds the page lists. Every field is cloned before renaming, so the caller's lists
            // are not renamed.
            var result = new List<List<FieldData>>();
            // For recipient A with fields "X#" and "Y", the page holds X#1, Y, X#2, Y, X#3, Y.
            // Names without "#" are repeated unchanged.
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
                // This is the slot, from 1 to 3, that the next recipient takes on the current
                // page.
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

                    // For recipients A to E: A, B and C take slots 1, 2 and 3, and the page closes
                    // at 3. The counter then goes to 0 and is incremented to 1, so D takes slot 1
                    // and E takes slot 2.
                    if (numOfRecipientForms >= numberOfFormsPerPage)
                    {
                        result.Add(pageDataList);
                        numOfRecipientForms = 0;
                        pageDataList = new List<FieldData>();
                    }
                    numOfRecipientForms++;
                }

                // This flushes a page left partly filled, such as the page holding D and E in the
                // example above. It is skipped when the count divided evenly.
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
