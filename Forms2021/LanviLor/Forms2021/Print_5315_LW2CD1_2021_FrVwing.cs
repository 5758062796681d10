/*
 * Turns W-2C form objects into per-page field lists and fills an embedded PDF template with them.
 * The result is either returned as an in-memory PDF or sent to printing. Both public methods
 * follow the same path: ExtractOperableItems filters the input, each form's ToFieldData supplies
 * its fields, and FillFormsData groups and renames those fields per page. A Generate instance
 * built on the template stream then takes the pages in input order. PrintToPDF saves through a
 * temporary file, while Print passes the files from SaveToFiles to Render.
 */
using FireFormCode;
using RalriTo.Forms2021;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using LanviLor;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace LanviLor.Forms2021
{
    /// <summary>
    /// The attributes tag the class with its form type, year and PDF file name; the template itself
    /// is read from the manifest resource named by RESOURCE_NAME.
    /// </summary>
    [FormType("W-2C")]
    [FormYear(2021)]
    [Print(@"5315-LW2CD1-2021-FrVwing.pdf")]
    public class Print_5315_LW2CD1_2021_FrVwing : IPrint
    {
        public const string RESOURCE_NAME = @"01d4c79f-9b5e-4e54-8c97-c1ed7323dd0f";
        /// <summary>
        /// Slots on one template page; FillFormsData uses it both to repeat a form and to decide
        /// when a page is full.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Matches on the runtime type, so any object implementing IW_2C passes, in input order,
        /// and every other object is dropped without error.
        /// </summary>
        public List<IW_2C> ExtractOperableItems(List<object> objects)
        {
            var type = typeof(IW_2C);
            return objects.Where(q => type.IsAssignableFrom(q.GetType())).Select(q => (IW_2C)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            if (operableForms.Count == 0)
            {
                // Stopping here keeps FillFormsData and the template from running with nothing to
                // fill.
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> fieldDatas = new List<List<FieldData>>();
            foreach (var form in operableForms)
            {
                var w2c = form as W_2C;
                // The field lists keep the input order, which becomes the page order in the
                // output.
                fieldDatas.Add(w2c.ToFieldData());
            }

            var data = FillFormsData(fieldDatas, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.SameRecipientPerPage);

            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            // The embedded template is the base document that every page's data is applied to.
            Stream stream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            var generate = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Flatten);

            foreach (var page in data)
            {
                generate.ApplyDataToPage(page);
            }

            // Generate.Save writes to a path, so the PDF goes through a temporary file and is read
            // fully into memory before that file is deleted.
            var tempPath = Path.GetTempFileName();

            generate.Save(tempPath);

            var ret = new MemoryStream(File.ReadAllBytes(tempPath));

            // Rewinds so the caller reads the PDF from its first byte.
            ret.Position = 0;

            File.Delete(tempPath);

            return ret;
        }

        public void Print(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            if (operableForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> fieldDatas = new List<List<FieldData>>();
            foreach (var form in operableForms)
            {
                var w2c = form as W_2C;
                fieldDatas.Add(w2c.ToFieldData());
            }

            var data = FillFormsData(fieldDatas, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.SameRecipientPerPage);


            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            Stream stream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            var generate = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Flatten);

            foreach (var page in data)
            {
                generate.ApplyDataToPage(page);
            }

            // Printing works from the generator's saved files rather than from a stream; Render
            // also receives the pre-printed position and size offsets.
            var files = generate.SaveToFiles();

            var render = new Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }

        /// <summary>
        /// Returns one field list per output page. With sameRecipientPerPage, each form fills every
        /// slot of its own page; otherwise forms are packed numberOfFormsPerPage to a page.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> toReturn = new List<List<FieldData>>();

            if (sameRecipientPerPage == true)
            {
                foreach (var fielddata in data)
                {
                    List<FieldData> tempData = new List<FieldData>();
                    // Slot numbers run from 1; with FORMS_PER_PAGE of 1, a field "Name#" yields a
                    // single copy named "Name#1".
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var item in fielddata)
                        {
                            // Renaming acts on the result of Clone rather than on the item from
                            // ToFieldData.
                            FieldData newitem = item.Clone();

                            // Only names containing "#" get the slot number appended, so copies on
                            // one page get distinct names while other fields keep a single name.
                            if (newitem.Name.Contains("#"))
                            {
                                newitem.Name = newitem.Name + i;
                            }

                            tempData.Add(newitem);
                        }
                    }

                    toReturn.Add(tempData);
                }
            }
            else
            {
                // num is the slot the current form takes on the page being built.
                int num = 1;
                List<FieldData> tempData = new List<FieldData>();
                foreach (var fielddata in data)
                {
                    foreach (var item in fielddata)
                    {
                        FieldData newitem = item.Clone();

                        if (newitem.Name.Contains("#"))
                        {
                            newitem.Name = newitem.Name + num;
                        }

                        tempData.Add(newitem);
                    }

                    // With 2 per page and forms A, B, C: A takes slot 1 and B slot 2, then the
                    // page closes. num resets and C takes slot 1 on a new page.
                    if (num >= numberOfFormsPerPage)
                    {
                        toReturn.Add(tempData);
                        // Set to 0, not 1, because the num++ below runs right after and brings it
                        // to 1.
                        num = 0;
                        tempData = new List<FieldData>();
                    }
                    num++;
                }

                // Adds a final partly filled page; with FORMS_PER_PAGE of 1 every page closes in
                // the loop, so this list is empty here.
                if (tempData.Count > 0)
                {
                    toReturn.Add(tempData);
                }
            }

            return toReturn;
        }
    }
}
