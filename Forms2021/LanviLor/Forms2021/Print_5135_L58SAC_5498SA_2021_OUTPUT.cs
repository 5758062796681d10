/*
 * Fills an embedded three-slot 5498-SA PDF template from form objects and either returns the PDF
 * as a memory stream or sends it to print. Both public entry points filter the input to I_5498_SA
 * items, turn each into a FieldData list, and let FillFormsData group those lists into pages
 * before a Generate built from the resource stream receives one ApplyDataToPage call per page.
 * Whether a page holds three different forms or three copies of one form depends on the form kind
 * in PrintParameters.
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
	/// The attributes name the form type, the year and the PDF file; the template itself is read by
	/// RESOURCE_NAME.
	/// </summary>
	[FormType("5498-SA")]
	[FormYear(2021)]
	[Print("5135_L58SAC-5498SA-2021-OUTPUT.pdf")]
	public class Print_5135_L58SAC_5498SA_2021_OUTPUT : IPrint
	{
		/// <summary>
		/// This must equal an embedded manifest resource name, or GetManifestResourceStream yields
		/// null.
		/// </summary>
		public const string RESOURCE_NAME = "fbc74986-67b6-4b46-a653-853676b91a83";
        /// <summary>
        /// There are three slots per page, and "#" fields get suffixes 1, 2 or 3.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;
        /// <summary>
        /// The filter is by runtime type, so objects not implementing I_5498_SA are dropped without
        /// error and order is kept.
        /// </summary>
        public List<I_5498_SA> ExtractOperableItems(List<object> objects)
        {
            Type myPrintedFormType = typeof(I_5498_SA);

            return objects.Where(q => myPrintedFormType.IsAssignableFrom(q.GetType())).Select(q => (I_5498_SA)q).ToList();
        }

        public System.IO.Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var submittedForms = ExtractOperableItems(forms);
            // An input with no matching form throws here rather than producing an empty document.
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

            // True for the Recipient kind, so each form then fills all three slots of its own
            // page.
            List<List<FieldData>> dataRendering = this.FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);

            System.Reflection.Assembly asm = System.Reflection.Assembly.GetExecutingAssembly();

            System.IO.Stream formResource = asm.GetManifestResourceStream(RESOURCE_NAME);
            // Draft mode and Overlap printing are passed in at construction, before page data.
            LanviLor.Generate generator = new Generate(formResource, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Overlap);

            foreach (var renderPage in dataRendering)
                generator.ApplyDataToPage(renderPage);

            // Generate can only save to a path, so the bytes pass through a temp file that is
            // removed once copied into the returned stream.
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

            // This path saves to files and passes their names, with the pre-printed position and
            // size offsets, to Render instead of returning a stream.
            List<string> renderFileNames = generator.SaveToFiles();
            LanviLor.Render renderer = new Render(renderFileNames, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);

            renderer.PrintPdf();
        }


        /// <summary>
        /// Groups per-form field lists into per-page lists. For 2 forms in recipient mode, this
        /// gives 2 pages, each holding one form's fields three times, with "#" names suffixed 1, 2
        /// and 3. Otherwise, 7 forms give pages of forms 1 to 3, 4 to 6, and 7 alone, each suffixed
        /// with its slot.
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
                            // Slot-specific fields are marked by "#" and have the slot number
                            // appended; the others keep their name.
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
                    // Once slot 3 is filled the page is stored, and i is reset to 0 so the
                    // increment below starts the next page at 1.
                    if (i >= numberOfFormsPerPage)
                    {
                        result.Add(renderSinglePageData);
                        i = 0;
                        renderSinglePageData = new List<FieldData>();
                    }
                    i++;
                }
                // Stores a final page with fewer than three forms, such as the seventh form in the
                // example above.
                if (renderSinglePageData.Count > 0)
                {
                    result.Add(renderSinglePageData);
                }

            }
            return result;
        }
	}
}
