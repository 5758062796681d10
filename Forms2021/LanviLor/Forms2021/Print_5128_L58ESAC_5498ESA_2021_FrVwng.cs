/*
 * Fills an embedded PDF template with the data of each I_5498_ESA item in a mixed object list, one
 * form per page, and either returns the result as a stream or hands it to a printer. Both public
 * methods run the same pipeline: filter the list, turn each form into a FieldData list, group
 * those lists into pages with FillFormsData, then apply each page to a Generate built from the
 * manifest resource. Only the last step differs, saving to one temporary PDF or to files passed to
 * Render.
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
    [Print("5128_L58ESAC-5498ESA-2021-FrVwng.pdf")]
    public class Print_5128_L58ESAC_5498ESA_2021_FrVwng: IPrint
    {
        /// <summary>
        /// Manifest resource name of the PDF template loaded by both public methods.
        /// </summary>
        public const string RESOURCE_NAME = "0d06a450-b342-496f-802c-06090c8ffe7e";
        /// <summary>
        /// Slots per page; with 1, FillFormsData gives every form its own page and every "#" field
        /// gets the suffix 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Keeps only items whose runtime type implements I_5498_ESA, in input order; other objects
        /// are dropped without error.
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
            // Fails when nothing in the input is a form of this type, so no empty document is
            // produced.
            if (castedForms.Count == 0)
            {
                throw new System.Exception("No printable forms found");
            }

            List<List<FieldData>> data = new List<List<FieldData>>();
            foreach (I_5498_ESA form in castedForms)
            {
                // Field data comes from the concrete RalriTo form class, not from the interface.
                RalriTo.Forms2021._5498_ESA frm = form as RalriTo.Forms2021._5498_ESA;
                data.Add(frm.ToFieldData());
            }
            
            // The FormKind choice picks the grouping mode; any other kind packs forms in sequence.
            List<List<FieldData>> formsData = FillFormsData(data, FORMS_PER_PAGE, (parameters.FormKind == PrintParameters.FormKindEnum.SameInformationPerPage));
            
            Assembly a = Assembly.GetExecutingAssembly();
            Stream str = a.GetManifestResourceStream(RESOURCE_NAME);
            Generate toPdf = new Generate(str, parameters.IsDraft, (parameters.PrintType == PrintParameters.PrintTypeEnum.Txt));
            foreach (List<FieldData> formData in formsData)
            {
                toPdf.ApplyDataToPage(formData);
            }
            // Generate writes to a path, so the PDF is saved to a temporary file, read fully into
            // memory and then deleted.
            string pdfFile = System.IO.Path.GetTempFileName();
            toPdf.Save(pdfFile);

            MemoryStream outStr = new MemoryStream(File.ReadAllBytes(pdfFile));
            // Rewound so the caller reads from the start.
            outStr.Position = 0;
            File.Delete(pdfFile);
            return outStr;
        }
        /// <summary>
        /// Runs the same pipeline as PrintToPDF, but the pages are written to files and sent
        /// through Render with the pre-printed offsets from the parameters.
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
        /// Builds one FieldData list per page; every field is cloned, so the caller's lists are
        /// left unchanged and names can be suffixed.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> ret = new List<List<FieldData>>();

            // Same-information mode: each form fills every slot on its own page.
            if (sameRecipientPerPage)
            {
                foreach (List<FieldData> frm in data)
                {
                    List<FieldData> newData = new List<FieldData>();
                    // Copies the whole form once per slot; a field named "Amount#" becomes
                    // "Amount#1" here, while names without "#" repeat unchanged.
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
                // Sequential mode: pageCount is the slot the next form takes. With one slot per
                // page, each form is closed out at once, pageCount resets to 0 and the increment
                // brings it back to 1.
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
                    if (pageCount >= numberOfFormsPerPage)
                    {
                        ret.Add(newData);
                        pageCount = 0;
                        newData = new List<FieldData>();
                    }

                    pageCount++;
                }

                // Adds a partly filled last page; with one slot per page this list is always empty
                // here.
                if (newData.Count > 0)
                {
                    ret.Add(newData);
                }
            }
            return ret;
        }

    }

}
