/*
 * Fills another embedded 5498-ESA PDF template and produces either an in-memory PDF stream or
 * printed output, with a page size of zero forms. The input is filtered by ExtractOperableItems,
 * and each form's FieldData list is grouped into pages by FillFormsData. The pages are applied to
 * a Generate instance in order. PrintToPDF passes the saved PDF through a temporary file into
 * memory, while Print sends the generator's files to Render.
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
    [Print("5128_L58ESAC-5498ESA-2021-Backer.pdf")]
    public class Print_5128_L58ESAC_5498ESA_2021_Backer : IPrint
    {
        /// <summary>
        /// Manifest resource holding this class's template; a name that matches no resource makes
        /// GetManifestResourceStream return null.
        /// </summary>
        public const string RESOURCE_NAME = "8ff32e7d-ccac-4fad-8c3c-33576785b43e";

        /// <summary>
        /// With zero slots, the per-recipient branch produces empty page lists. The grouped branch
        /// gives every recipient its own page, with suffix 1 on "#" names.
        /// </summary>
        public const int FORMS_PER_PAGE = 0;

        #region Public Methods

        public List<I_5498_ESA> ExtractOperableItems(List<object> objects)
        {
            var type = typeof(I_5498_ESA);
            // Uses runtime assignability to I_5498_ESA, so derived and implementing types pass;
            // order is kept.
            return objects.Where(q => type.IsAssignableFrom(q.GetType()))
                .Select(q => (I_5498_ESA)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var formsToPrint = ExtractOperableItems(forms);

            // Stops here when filtering leaves nothing, whether the input was empty or held only
            // other types.
            if (formsToPrint.Count == 0) throw new Exception("No printable forms found");

            var listForFormsData = new List<List<FieldData>>();
            foreach (var f in formsToPrint)
            {
                var fd = f as _5498_ESA;
                listForFormsData.Add(fd.ToFieldData());
            }
            
            // Pages are built before the generator exists, and their order becomes the output
            // order.
            var listForPagesData = FillFormsData(listForFormsData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.PrintPerRecipient);
            
            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            // The draft and printer-ready settings given here apply to all pages.
            var generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PrinterReady);
            foreach (var page in listForPagesData)
            {
                generator.ApplyDataToPage(page);
            }
            
            // The temp file exists only between Save and Delete, and the caller gets an
            // independent MemoryStream positioned at 0.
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
            // @RESOURCE_NAME names the same constant; the @ has no effect on the value.
            var stream = assembly.GetManifestResourceStream(@RESOURCE_NAME);

            var generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.PrinterReady);
            foreach (var page in listForPagesData)
            {
                generator.ApplyDataToPage(page);
            }

            // Print saves the output as files and passes them to Render with the pre-printed
            // offsets.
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
            if (sameRecipientPerPage)
            {
                foreach (var recipientData in data)
                {
                    var pageData = new List<FieldData>();
                    // The loop bound is 0, so no clones are added, and the page added below is
                    // empty.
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
                        if (copy.Name.Contains("#"))
                        {
                            // The suffix is the current slot, which is always 1 here because every
                            // page closes after one recipient.
                            copy.Name = $"{copy.Name}{numOfRecipientForms}";
                        }
                        pageDataList.Add(copy);
                    }

                    // 1 >= 0 holds for every recipient, so each one's page is closed immediately
                    // and the counter returns to 1.
                    if (numOfRecipientForms >= numberOfFormsPerPage)
                    {
                        result.Add(pageDataList);
                        numOfRecipientForms = 0;
                        pageDataList = new List<FieldData>();
                    }
                    numOfRecipientForms++;
                }

                // The last page was already closed inside the loop, so this list is empty and is
                // not added.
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
