/*
 * Fills 5498 pages from a template embedded in this assembly, one form per page, then returns them
 * as an in-memory PDF or sends them to a printer. Both public methods share a pipeline.
 * ExtractOperableItems filters the input, each form becomes a field list, and FillFormsData groups
 * the lists into pages. Generate then fills the template page by page. No instance state is kept,
 * so calls are independent.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;

using FireFormCode;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using RalriTo.Forms2021;

namespace LanviLor.Forms2021
{
    [FormType("5498")]
    [FormYear(2021)]
    [Print("5172_L58C-5498-2021-Backer-FrVwng.pdf")]
    public class Print_5172_L58C_5498_2021_Backer_FrVwng : IPrint
    {
        public const string RESOURCE_NAME = "c6411458-f8e5-4d1a-97cb-0f6e951a89ff";
        /// <summary>
        /// One slot per page. With 1, both FillFormsData branches give the same result: each form
        /// is its own page with its '#' names suffixed 1. For example, 3 forms give 3 pages.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        public List<IForm5498> ExtractOperableItems(List<object> objects)
        {
            //Extracting Forms and ignoring the rest
            Type sampleType = typeof(IForm5498);
            // Keeps items whose runtime type implements IForm5498, in input order. A null entry
            // makes q.GetType() throw NullReferenceException.
            List<IForm5498> result = objects.Where(q => sampleType.IsAssignableFrom(q.GetType())).Select(q => (IForm5498)q).ToList();
            return result;
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            List<IForm5498> printable = ExtractOperableItems(forms);

            // Input with no IForm5498 items stops here, before the template is opened.
            if (printable.Count == 0)
                throw new Exception("No printable forms found");

            //Generating data to be inserted
            List<List<FieldData>> dataForPages = new List<List<FieldData>>();
            foreach (IForm5498 i in printable)
            {
                // Each form must be a Form5498Data. Any other IForm5498 leaves fd null, and
                // ToFieldData then throws.
                Form5498Data fd = i as Form5498Data;
                dataForPages.Add(fd.ToFieldData());
            }

            // The Copy kind selects the branch that repeats one form across a page's slots.
            List<List<FieldData>> formsData = FillFormsData(dataForPages, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Copy);

            Assembly assembly = Assembly.GetExecutingAssembly();
            // GetManifestResourceStream returns null when no resource has this name, so Generate
            // would then receive null.
            Stream resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            Generate generatedForms = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Ink);

            foreach(List<FieldData> page in formsData)
            {
                generatedForms.ApplyDataToPage(page);
            }
            // Save takes a path, so output passes through a temp file. GetTempFileName creates an
            // empty file and Save fills it. The bytes are copied into memory, and the file is
            // deleted before the stream is returned.
            string path = System.IO.Path.GetTempFileName();
            generatedForms.Save(path);
            MemoryStream finalStream = new MemoryStream(File.ReadAllBytes(path));
            finalStream.Position = 0;
            File.Delete(path);

            return finalStream;
        }

        /// <summary>
        /// Same steps as PrintToPDF up to filling the template, then prints the pages instead of
        /// returning a stream.
        /// </summary>
        public void Print(List<object> forms, PrintParameters parameters)
        {
            //Extracting Forms and ignoring the rest
            List<IForm5498> printable = ExtractOperableItems(forms);
            
            if (printable.Count == 0)
                throw new Exception("No printable forms found");
            
            //Generating data to be inserted
            List<List<FieldData>> dataForPages = new List<List<FieldData>>(); 
            foreach(IForm5498 i in printable)
            {
                Form5498Data fd = i as Form5498Data;
                dataForPages.Add(fd.ToFieldData());
            }

            List<List<FieldData>> formsData = FillFormsData(dataForPages, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Copy );

            Assembly assembly = Assembly.GetExecutingAssembly();
            Stream resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
                        
            Generate generatedForms = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Ink);
            
            foreach (List<FieldData> page in formsData)
            {
                generatedForms.ApplyDataToPage(page);
            }
            List<string> files = generatedForms.SaveToFiles(); // Each page is saved as a separate file

            // Render gets the page files together with the pre-printed stock offsets from the
            // parameters.
            Render render = new Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);

            render.PrintPdf();
        }

        /// <summary>
        /// Turns one field list per form into one field list per page. Fields whose name contains
        /// '#' get the slot number appended to their clone: with 'Amt#', slot 1 gives 'Amt#1'.
        /// Other names are copied unchanged.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> result = new List<List<FieldData>>();

            if(sameRecipientPerPage)
            {
                foreach (List<FieldData> page in data)
                {
                    List<FieldData> fillLine = new List<FieldData>();
                    // Repeats the same form in slots 1..numberOfFormsPerPage, giving one page per
                    // form.
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (FieldData fd in page)
                        {
                            FieldData newfd = fd.Clone();
                            if (newfd.Name.Contains("#"))
                                newfd.Name += i;
                            fillLine.Add(newfd);
                        }
                    }
                    result.Add(fillLine);
                }
            }
            else
            {
                // refI is the 1-based slot the next form fills on the page being built.
                int refI = 1;
                List<FieldData> fillLine = new List<FieldData>();
                foreach (List<FieldData> page in data)
                {
                    foreach (FieldData fd in page)
                    {
                        FieldData newfd = fd.Clone();
                        if (newfd.Name.Contains("#"))
                            newfd.Name += refI;
                        fillLine.Add(newfd);
                    }

                    // The page is full once refI reaches the slot count. Setting refI to 0 and
                    // then adding 1 starts the next page at slot 1.
                    if (refI >= numberOfFormsPerPage)
                    {
                        result.Add(fillLine);
                        refI = 0;
                        fillLine = new List<FieldData>();
                    }

                    refI = refI + 1;
                }
                // Emits a final partial page. Trailing forms that produced no fields add nothing,
                // so no page is emitted for them.
                if (fillLine.Count > 0)
                    result.Add(fillLine);
            }

            return result;
        }
    }
}
