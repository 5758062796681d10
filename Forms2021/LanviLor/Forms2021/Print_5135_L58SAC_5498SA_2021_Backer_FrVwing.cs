/*
 * Turns 5498-SA form objects into filled pages of an embedded PDF template, returned either as an
 * in-memory stream or sent to print. PrintToPDF and Print follow the same path: keep the I_5498_SA
 * items, turn each into a FieldData list, group those lists into pages with FillFormsData, then
 * apply each page in turn to a Generate built from the manifest resource. With one form per page,
 * each form becomes its own page in both modes, and field names containing "#" gain the suffix 1.
 */
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using System;
using System.Collections.Generic;
using System.Linq;
using LanviLor;
using System.IO;

namespace LanviLor.Forms2021
{
	/// <summary>
	/// The attributes tie the class to form 5498-SA, year 2021 and a PDF name, while the template
	/// stream itself is loaded by RESOURCE_NAME.
	/// </summary>
	[FormType("5498-SA")]
    [FormYear(2021)]
    [Print("5135_L58SAC-5498SA-2021-Backer-FrVwing.pdf")]
	public class Print_5135_L58SAC_5498SA_2021_Backer_FrVwing : IPrint
	{
		/// <summary>
		/// The key passed to GetManifestResourceStream must match an embedded resource name
		/// exactly, or that call returns null instead of a template stream.
		/// </summary>
		public const string RESOURCE_NAME = "28981fbc-b01f-42f6-a1c7-da85b90ef7f2";
        /// <summary>
        /// FillFormsData uses this both as the page-break count and as the highest "#" suffix.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;
        /// <summary>
        /// Keeps, in input order, only the objects whose runtime type implements I_5498_SA and
        /// silently drops the rest; an empty result makes both print methods throw.
        /// </summary>
        public List<I_5498_SA> ExtractOperableItems(List<object> objects)
        {
            Type myPrintedFormType = typeof(I_5498_SA);

            return objects.Where(q => myPrintedFormType.IsAssignableFrom(q.GetType())).Select(q => (I_5498_SA)q).ToList();
        }

        public System.IO.Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var submittedForms = ExtractOperableItems(forms);
            // An empty list, or one with no 5498-SA item, stops here before any template is
            // opened.
            if (submittedForms.Count == 0)
            {
                throw new System.Exception("No printable forms found");
            }
            List<List<FieldData>> data = new List<List<FieldData>>();
            foreach (var form in submittedForms)
            {
                // ToFieldData is called on the concrete RalriTo type, not on the interface.
                RalriTo.Forms2021._5498_SA currentForm = form as RalriTo.Forms2021._5498_SA;

                data.Add(currentForm.ToFieldData());
            }

            // The Recipient kind picks the branch that repeats one form across every slot of its
            // page; any other kind fills the slots with distinct forms in sequence.
            List<List<FieldData>> dataRendering = this.FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);

            System.Reflection.Assembly asm = System.Reflection.Assembly.GetExecutingAssembly();

            System.IO.Stream formResource = asm.GetManifestResourceStream(RESOURCE_NAME);
            // The draft flag and whether the print type is Overlap are fixed on the generator
            // before any page data is applied.
            LanviLor.Generate generator = new Generate(formResource, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Overlap);

            // Pages are applied in list order, so output page order follows input form order.
            foreach (var renderPage in dataRendering)
                generator.ApplyDataToPage(renderPage);

            // Generate saves to a path, so the PDF goes through a temp file that is read fully
            // into memory and deleted before the stream returns; the caller owns the stream.
            string tempFilename = System.IO.Path.GetTempFileName();
            generator.Save(tempFilename);

            MemoryStream ms = new MemoryStream(System.IO.File.ReadAllBytes(tempFilename));
            ms.Position = 0;

            System.IO.File.Delete(tempFilename);
            return ms;
        }

        public void Print(List<object> forms, PrintParameters parameters)
        {
            var submittedForms = ExtractOperableItems(forms);
            if (submittedForms.Count == 0)
            {
                throw new System.Exception("No printable forms found");
            }
            List<List<FieldData>> data = new List<List<FieldData>>();
            foreach (var form in submittedForms)
            {
                RalriTo.Forms2021._5498_SA currentForm = form as RalriTo.Forms2021._5498_SA;

                data.Add(currentForm.ToFieldData());
            }

            List<List<FieldData>> dataRendering = this.FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);

            System.Reflection.Assembly asm = System.Reflection.Assembly.GetExecutingAssembly();

            System.IO.Stream formResource = asm.GetManifestResourceStream(RESOURCE_NAME);
            LanviLor.Generate generator = new Generate(formResource, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Overlap);

            foreach (var renderPage in dataRendering)
                generator.ApplyDataToPage(renderPage);

            // Unlike PrintToPDF, the generator writes its own files and their names go to Render
            // together with the pre-printed position and size offsets.
            List<string> renderFileNames = generator.SaveToFiles();
            LanviLor.Render renderer = new Render(renderFileNames, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);

            renderer.PrintPdf();
        }


        /// <summary>
        /// Builds one FieldData list per output page. In recipient mode each form gets a page of
        /// its own, with its fields added once per slot and "#" names suffixed 1 to
        /// numberOfFormsPerPage. Otherwise forms fill the slots in turn, each suffixed with its
        /// slot number.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            List<List<FieldData>> result = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var dataForm in data)
                {
                    List<FieldData> renderSinglePageDataRecipient = new List<FieldData>();

                    for (int j = 1; j <= numberOfFormsPerPage; j++)
                    {
                        foreach (var field in dataForm)
                        {
                            FieldData fld = field.Clone();
                            // Only names containing "#" are slot-specific; the rest keep their
                            // name, so in recipient mode they appear once per slot under the same
                            // name.
                            if (fld.Name.Contains("#"))
                                fld.Name = fld.Name + j;

                            renderSinglePageDataRecipient.Add(fld);
                        }
                    }
                    result.Add(renderSinglePageDataRecipient);
                }
            }
            else
            {
                int i = 1;
                List<FieldData> renderSinglePageData = new List<FieldData>();

                foreach (var dataForm in data)
                {
                    foreach (var field in dataForm)
                    {
                        FieldData fld = field.Clone();
                        if (fld.Name.Contains("#"))
                            fld.Name = fld.Name + i;

                        renderSinglePageData.Add(fld);
                    }
                    // When the last slot is filled the page is closed, and i is set to 0 so the
                    // increment below starts the next page at slot 1.
                    if (i >= numberOfFormsPerPage)
                    {
                        result.Add(renderSinglePageData);
                        i = 0;
                        renderSinglePageData = new List<FieldData>();
                    }
                    i++;
                }
                // Adds a last page that was only partly filled; with no forms, nothing is added.
                if (renderSinglePageData.Count > 0)
                {
                    result.Add(renderSinglePageData);
                }

            }
            return result;
        }
	}
}
