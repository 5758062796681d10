/*
 * Turns 1099-G form objects into a filled PDF built from a template embedded in this assembly, and
 * either returns it as a stream or sends it to the printer. PrintToPDF and Print run the same
 * steps first: ExtractOperableItems keeps the 1099-G items, each one becomes a field list,
 * FillFormsData groups those lists into one list per page, and a Generate over the template stream
 * gets each page list in order. They differ only at the end: PrintToPDF saves through a temporary
 * file, while Print saves to files that Render prints. With one slot per page, each form gets its
 * own page in both page modes.
 */
using System.Linq;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System;

using FireFormInterfaces.Forms2021;
using RalriTo.Forms2021;

namespace LanviLor.Forms2021
{
    /// <summary>
    /// The attributes tie this printer to 1099-G forms of 2021 and to its template file name; the
    /// class keeps no state between calls.
    /// </summary>
    [FireFormInterfaces.FormTypeAttribute("1099-G")]
    [FireFormInterfaces.FormYearAttribute((short)2021)]
    [FireFormInterfaces.PrintAttribute("5158_LGC-1099G-2021-Backer-FrVwing.pdf")]
    public class Print_5158_LGC_1099G_2021_Backer_FrVwing : IPrint
    {
        /// <summary>
        /// Manifest resource name of the embedded PDF template; it has to match the resource name
        /// in this assembly exactly.
        /// </summary>
        public const string RESOURCE_NAME = "ecdc9cc6-6f4c-4332-9ee6-cd832534a326";

        /// <summary>
        /// One slot per page, so both branches of FillFormsData give the same result: one page per
        /// form, with each '#' field name ending in 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Keeps, in input order, the items whose runtime type implements I_1099_G and drops all
        /// others without error.
        /// </summary>
        public List<I_1099_G> ExtractOperableItems(List<object> objects)
        {
            System.Type type = typeof(I_1099_G);

            return objects.Where(q => type.IsAssignableFrom(q.GetType())).Select(q => (I_1099_G)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            List<I_1099_G> operableForms = ExtractOperableItems(forms);

            // An empty input, or one with no 1099-G item, fails here before the template is
            // opened.
            if (operableForms.Count == 0)
                throw new Exception("No printable forms found");

            List<List<FieldData>> fieldData = new List<List<FieldData>>();

            foreach (I_1099_G form in operableForms)
            {
                RalriTo.Forms2021._1099_G form2 = form as RalriTo.Forms2021._1099_G;

                fieldData.Add(form2.ToFieldData());
            }

            // FormKind AsPages selects the repeat-per-page branch of FillFormsData; every other
            // kind packs forms into the page slots.
            List<List<FieldData>> data = FillFormsData(fieldData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.AsPages);

            System.Reflection.Assembly _assembly = System.Reflection.Assembly.GetExecutingAssembly();
            System.IO.Stream fileStream = _assembly.GetManifestResourceStream(RESOURCE_NAME);

            Generate generator = new Generate(fileStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.OverlayOnPreprintedForm);

            foreach (List<FieldData> list in data)
                generator.ApplyDataToPage(list);

            // The PDF is written to a new temporary file, read back into memory and then deleted,
            // so the caller gets a stream at position 0 and no file is left behind.
            string filePath = Path.GetTempFileName();
            generator.Save(filePath);
            var memory = new MemoryStream(File.ReadAllBytes(filePath));
            memory.Position = 0;
            File.Delete(filePath);
            return memory;
        }

        public void Print(List<object> forms, PrintParameters parameters)
        {
            List<I_1099_G> operableForms = ExtractOperableItems(forms);

            if (operableForms.Count == 0)
                throw new Exception("No printable forms found");

            List<List<FieldData>> fieldData = new List<List<FieldData>>();

            foreach (I_1099_G form in operableForms)
            {
                RalriTo.Forms2021._1099_G form2 = form as RalriTo.Forms2021._1099_G;

                fieldData.Add(form2.ToFieldData());
            }

            List<List<FieldData>> data = FillFormsData(fieldData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.AsPages);

            System.Reflection.Assembly _assembly = System.Reflection.Assembly.GetExecutingAssembly();
            System.IO.Stream fileStream = _assembly.GetManifestResourceStream(RESOURCE_NAME);

            Generate generator = new Generate(fileStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.OverlayOnPreprintedForm);

            foreach (List<FieldData> list in data)
                generator.ApplyDataToPage(list);

            // Unlike PrintToPDF, the generator writes its own files here, and Render prints them
            // with the preprinted position and size offsets from the parameters.
            List<string> filePaths = generator.SaveToFiles();
            new Render(filePaths, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset).PrintPdf();
        }

        /// <summary>
        /// Returns one field list per page. Each field is cloned, so the renaming below never
        /// changes the lists passed in.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> toRet = new List<List<FieldData>>();

            //Repeat All form field per page. Becarefull with this method. It will cause all the same fields have the same values
            //that might not be the case.
            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> entry in data)
                {
                    List<FieldData> entryEntries = new List<FieldData>();

                    // The slot loop runs once for a limit of 1, so a form's fields appear once,
                    // with '#' names ending in 1.
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (FieldData fieldData in entry)
                        {
                            FieldData toAdd = fieldData.Clone();
                            // Only names containing '#' get the slot number appended, so "X#"
                            // becomes "X#1"; other names stay as they are.
                            if (toAdd.Name.Contains("#"))
                                toAdd.Name = toAdd.Name + i;

                            entryEntries.Add(toAdd);
                        }
                    }

                    toRet.Add(entryEntries);
                }
            }
            //Each From Field should only appear on the page one time. Data is fitted to the max numberOfFormsPerPage
            else
            {
                int count = 1;
                List<FieldData> entryEntries = new List<FieldData>();

                foreach (List<FieldData> entry in data)
                {
                    foreach (FieldData fieldData in entry)
                    {
                        FieldData toAdd = fieldData.Clone();
                        if (toAdd.Name.Contains("#"))
                            toAdd.Name = toAdd.Name + count;

                        entryEntries.Add(toAdd);
                    }

                    // With a limit of 1 this holds after every form, so each page holds one form,
                    // and count goes 0 then back to 1 before the next form.
                    if (count >= numberOfFormsPerPage)
                    {
                        toRet.Add(entryEntries);
                        count = 0;
                        entryEntries = new List<FieldData>();
                    }

                    count++;
                }

                //add all that wasn't added. This is the case where numberOfFormsPerPage was never reached
                if (entryEntries.Count > 0)
                    toRet.Add(entryEntries);
            }

            return toRet;
        }
    }
}
