/*
 * Fills an embedded PDF template with the data of each I_5498_ESA item in a mixed object list, up
 * to three forms per page, and either returns the PDF as a stream or prints it. PrintToPDF and
 * Print share the steps: filter the list, turn each form into FieldData, group the lists into
 * pages with FillFormsData, and apply each page to a Generate created from the manifest resource.
 * They differ only in output: one in-memory PDF, or files passed to Render.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;

namespace LanviLor.Forms2021
{
    [FormType("5498-ESA")]
    [FormYear(2021)]
    [Print("5128_L58ESAC-5498ESA-2021-OUTPUT.pdf")]
    public class Print_5128_L58ESAC_5498ESA_2021_OUTPUT: IPrint
    {
        /// <summary>
        /// Manifest resource name of the three-slot template used by both public methods.
        /// </summary>
        public const string RESOURCE_NAME = "b8ddb3bc-ff46-498b-8bd2-8a72fff8958c";
        /// <summary>
        /// Number of form slots on one template page; FillFormsData numbers the slots 1 to 3.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;

        /// <summary>
        /// Silently drops any object whose type does not implement I_5498_ESA, keeping the order of
        /// the rest.
        /// </summary>
        public List<I_5498_ESA> ExtractOperableItems(List<object> objects)
        {
            var type = typeof(I_5498_ESA);
            List<I_5498_ESA> forms = objects.Where(q => type.IsAssignableFrom(q.GetType())).Select(q => (I_5498_ESA)q).ToList();
            return forms;
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            List<I_5498_ESA> castedForms = ExtractOperableItems(forms);
            // An input with no matching forms ends in an exception rather than an empty PDF.
            if (castedForms.Count == 0)
            {
                throw new System.Exception("No printable forms found");
            }

            List<List<FieldData>> data = new List<List<FieldData>>();
            foreach (I_5498_ESA form in castedForms)
            {
                RalriTo.Forms2021._5498_ESA frm = form as RalriTo.Forms2021._5498_ESA;
                data.Add(frm.ToFieldData());
            }
            
            // SameInformationPerPage repeats one form in all three slots; any other kind packs
            // different forms into the slots.
            List<List<FieldData>> formsData = FillFormsData(data, FORMS_PER_PAGE, (parameters.FormKind == PrintParameters.FormKindEnum.SameInformationPerPage));
            
            Assembly a = Assembly.GetExecutingAssembly();
            Stream str = a.GetManifestResourceStream(RESOURCE_NAME);
            Generate toPdf = new Generate(str, parameters.IsDraft, (parameters.PrintType == PrintParameters.PrintTypeEnum.Txt));
            foreach (List<FieldData> formData in formsData)
            {
                toPdf.ApplyDataToPage(formData);
            }
            // The PDF goes through a temporary file, which is deleted once its bytes are copied
            // into the returned stream.
            string pdfFile = System.IO.Path.GetTempFileName();
            toPdf.Save(pdfFile);

            MemoryStream outStr = new MemoryStream(File.ReadAllBytes(pdfFile));
            outStr.Position = 0;
            File.Delete(pdfFile);
            return outStr;
        }
        /// <summary>
        /// Same steps as PrintToPDF up to page filling; the pages are then saved to files and
        /// printed by Render with the pre-printed position and size offsets.
        /// </summary>
        public void Print(List<object> forms, PrintParameters parameters)
        {
            List<I_5498_ESA> castedForms = ExtractOperableItems(forms);
            if (castedForms.Count == 0)
            {
                throw new Exception("No printable forms found");
            }
            List<List<FieldData>> data = new List<List<FieldData>>();
            foreach (I_5498_ESA form in castedForms)
            {
                RalriTo.Forms2021._5498_ESA frm = form as RalriTo.Forms2021._5498_ESA;
                data.Add(frm.ToFieldData());
            }
            
            List<List<FieldData>> formsData = FillFormsData(data, FORMS_PER_PAGE, (parameters.FormKind == PrintParameters.FormKindEnum.SameInformationPerPage));
          
            Assembly a = Assembly.GetExecutingAssembly();
            Stream str = a.GetManifestResourceStream(RESOURCE_NAME);
            Generate toPdf = new Generate(str, parameters.IsDraft, (parameters.PrintType == PrintParameters.PrintTypeEnum.Txt));
            foreach (List<FieldData> formData in formsData)
            {
                toPdf.ApplyDataToPage(formData);
            }
            List<string> files = toPdf.SaveToFiles();
           
            Render pdfToPrint = new Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            pdfToPrint.PrintPdf();

        }


        /// <summary>
        /// Returns one list of cloned fields per page, with a slot number appended to every field
        /// name containing "#".
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> ret = new List<List<FieldData>>();

            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> frm in data)
                {
                    List<FieldData> newData = new List<FieldData>();
                    // Each form fills all three slots: "Name#" becomes "Name#1", "Name#2" and
                    // "Name#3" on one page, so four forms give four pages.
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (FieldData field in frm)
                        {
                            var f = field.Clone();
                            if (f.Name.Contains("#"))
                            {
                                f.Name = f.Name + i;
                            }
                            newData.Add(f);
                        }
                    }
                    ret.Add(newData);
                }
            }
            else
            {
                // Packs forms in order: with four forms, forms 1 to 3 get suffixes 1, 2 and 3 on
                // page one, and form 4 gets suffix 1 on page two.
                int pageCount = 1;
                List<FieldData> newData = new List<FieldData>();
                foreach (List<FieldData> frm in data)
                {
                    foreach (FieldData field in frm)
                    {
                        var f = field.Clone();
                        if (f.Name.Contains("#"))
                        {
                            f.Name = f.Name + pageCount;
                        }
                        newData.Add(f);
                    }
                    // When the third slot is filled the page is closed; pageCount is set to 0 so
                    // the increment below makes the next form slot 1.
                    if (pageCount >= numberOfFormsPerPage)
                    {
                        ret.Add(newData);
                        pageCount = 0;
                        newData = new List<FieldData>();
                    }

                    pageCount++;
                }

                // Keeps a partly filled last page, such as the single form on page two of the
                // four-form example.
                if (newData.Count > 0)
                {
                    ret.Add(newData);
                }
            }
            return ret;
        }

    }

}
