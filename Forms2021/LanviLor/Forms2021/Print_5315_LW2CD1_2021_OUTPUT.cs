/*
 * Generates the W-2C output form from an embedded PDF template, either as a returned PDF stream or
 * by saving files for a renderer. IW_2C items are picked from the input and turned into field
 * lists. FillFormsData arranges the lists one form per page, renaming "#" fields with slot 1. Each
 * page list is applied in order to a single Generate instance.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using RalriTo;
using RalriTo.Forms2021;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;

namespace LanviLor.Forms2021
{
    [FormType("W-2C")]
    [FormYear(2021)]
    [Print("5315_LW2CD1-2021_OUTPUT.pdf")]
    public class Print_5315_LW2CD1_2021_OUTPUT : IPrint
    {
        /// <summary>
        /// Resource name used with GetManifestResourceStream to open the template.
        /// </summary>
        public const string RESOURCE_NAME = "33ad3559-d980-4ffe-8b73-638926acf5aa";
        /// <summary>
        /// Forms per page.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Matches by runtime type against IW_2C. The items are cast and returned in their original
        /// order.
        /// </summary>
        public List<IW_2C> ExtractOperableItems(List<object> objects)
        {
            Type t = typeof(IW_2C);
            return objects.Where(q => t.IsAssignableFrom(q.GetType())).Select(q => (IW_2C)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            if (operableForms.Count == 0)
            {
                // Raised when the input contains no IW_2C items.
                throw new Exception("No printable forms found");
            }

            var data = new List<List<FieldData>>();
            foreach (var form in operableForms)
            {
                var q = form as W_2C;
                data.Add(q.ToFieldData());
            }
            // FormKind YES repeats each form into every slot of its page. Otherwise forms are
            // packed into slots one after another.
            var filledFormsData = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.YES);

            var x = Assembly.GetExecutingAssembly();
            var strm = x.GetManifestResourceStream(RESOURCE_NAME);

            // The generator is built once, and every page list goes through ApplyDataToPage in
            // sequence.
            var generator = new Generate(strm, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.With_Background);
            foreach (var fillForm in filledFormsData)
            {
                generator.ApplyDataToPage(fillForm);
            }

            // The generator writes to a temporary path. The bytes are loaded into a MemoryStream
            // and the file is removed.
            var outputTemp = Path.GetTempFileName();
            generator.Save(outputTemp);
            var output = new MemoryStream(File.ReadAllBytes(outputTemp));
            output.Position = 0;
            File.Delete(outputTemp);
            return output;
        }

        /// <summary>
        /// Same page data as PrintToPDF. The saved files are printed through Render with the
        /// pre-printed position and size offsets.
        /// </summary>
        public void Print(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            if (operableForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            var data = new List<List<FieldData>>();
            foreach (var form in operableForms)
            {
                var q = form as W_2C;
                data.Add(q.ToFieldData());
            }
            var filledFormsData = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.YES);

            var x = Assembly.GetExecutingAssembly();
            var strm = x.GetManifestResourceStream(RESOURCE_NAME);
            var generator = new Generate(strm, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.With_Background);
            foreach (var fillForm in filledFormsData)
            {
                generator.ApplyDataToPage(fillForm);
            }
            var outputFiles = generator.SaveToFiles();
            var render = new Render(outputFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }

        /// <summary>
        /// Cloned fields get the slot number appended when their name contains "#". The source
        /// field lists stay unchanged.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var totalData = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var pageData in data)
                {
                    var pageDataToAdd = new List<FieldData>();
                    // Runs once for n=1, so "Box#" becomes "Box#1".
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var singleFieldData in pageData)
                        {
                            var singleField = singleFieldData.Clone();
                            if (singleField.Name.Contains("#"))
                            {
                                singleField.Name = singleField.Name + i;
                            }
                            pageDataToAdd.Add(singleField);
                        }
                    }
                    totalData.Add(pageDataToAdd);
                }
            }
            else
            {
                // Next slot number, restarted at 1 for each page.
                int counter = 1;
                List<FieldData> pageDataToAdd = new List<FieldData>();
                foreach (var pageData in data)
                {
                    foreach (var singleFieldData in pageData)
                    {
                        var singleField = singleFieldData.Clone();
                        if (singleField.Name.Contains("#"))
                        {
                            singleField.Name = singleField.Name + counter;
                        }
                        pageDataToAdd.Add(singleField);
                    }
                    // True after every form when n=1, so each form becomes its own page.
                    if (counter >= numberOfFormsPerPage)
                    {
                        totalData.Add(pageDataToAdd);
                        counter = 0;
                        pageDataToAdd = new List<FieldData>();
                    }

                    counter++;
                }

                // Adds leftover forms as a final short page. With n=1 nothing is left.
                if (pageDataToAdd.Count > 0)
                {
                    totalData.Add(pageDataToAdd);
                }
            }


            return totalData;
        }
    }
}
