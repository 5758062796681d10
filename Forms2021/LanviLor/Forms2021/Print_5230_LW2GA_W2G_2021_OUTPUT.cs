namespace LanviLor.Forms2021
{
	using RalriTo.Forms2021;
	using FireFormInterfaces;
	using FireFormInterfaces.Forms2021;
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;

	/// <summary>
	/// Print template for W-2G, year 2021, with two forms per page. Per-slot fields are told apart
	/// by a numeric suffix added after "#".
	/// </summary>
	[FormType(FormTypesString.FormTypes.W_2G)]
	[FormYear(2021)]
	[Print("5230_LW2GA-W2G-2021-OUTPUT.pdf")]
	public class Print_5230_LW2GA_W2G_2021_OUTPUT : IPrint
	{
        /// <summary>
        /// The resource ID from the project.
        /// </summary>
        public const string RESOURCE_NAME = "29833c10-66d4-44b7-bb10-7e32751a0447";

        /// <summary>
        /// The number of forms that fit on a page.
        /// </summary>
        public const int FORMS_PER_PAGE = 2;

        /// <summary>
        /// Hold all details on how to get from extracting all items from an object (<see cref="IW_2G"/>).
        /// </summary>
        public List<IW_2G> ExtractOperableItems(List<object> objects)
        {
			// Filters by interface, so other form types passed in the same list are ignored rather
			// than rejected.
			var t = typeof(IW_2G);

            var w2gForms = objects
                    .Where(q => t.IsAssignableFrom(q.GetType()))
                    .Select(q => (IW_2G)q)
                    .ToList();

			return w2gForms;
        }

        /// <summary>
        /// Upon calling this <see cref="PrintToPDF"/>, will generate a <see cref="MemoryStream"/> that can be printed.
        /// One would want to use this over the standard <see cref="Print(List{object}, PrintParameters)"/> if one wanted to process the PDF further, for example to protect the file with a password or add a watermark.
        /// </summary>
        /// <returns>Returns a <seealso cref="Stream"/> once the file is generated with <paramref name="forms"/></returns>
        /// <exception cref="Exception">Thrown when no printable forms are found.</exception>
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var w2gForms = ExtractOperableItems(forms);

            // Throws both for an empty list and for a list with no W-2G objects.
            if (w2gForms.Count == 0)
                throw new Exception("No printable forms found");

            var data = new List<List<FieldData>>();
            foreach (var item in w2gForms)
            {
                var w2g = item as W_2G;
                data.Add(w2g.ToFieldData());
            }

            // Plain mode gives one page per form, repeated in every slot. Other modes pack
            // different forms together.
            var parted_data = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Plain);

            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            var generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Flatten);

            foreach (var form in parted_data)
            {
                generator.ApplyDataToPage(form);
            }

			// Save needs a file path. Reading all bytes before deleting lets the MemoryStream
			// outlive the temp file.
			var tempPath = Path.GetTempFileName();
			generator.Save(tempPath);
			var file = new MemoryStream(File.ReadAllBytes(tempPath));
			// Callers get a stream already positioned at the start.
			file.Position = 0;
			File.Delete(tempPath);

            return file;
        }

        public void Print(List<object> forms, PrintParameters parameters)
        {
            var w2gForms = ExtractOperableItems(forms);
            
			if (w2gForms.Count == 0)
                throw new Exception("No printable forms found");

            var data = new List<List<FieldData>>();
            foreach (var item in w2gForms)
            {
                var w2g = item as W_2G;
                data.Add(w2g.ToFieldData());
            }

            var parted_data = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Plain);
            
			var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            var generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Flatten);
			

			foreach (var form in parted_data)
            {
                generator.ApplyDataToPage(form);
            }

            // The saved files are passed to the renderer. Pre-printed offsets align the fields
            // with preprinted paper.
            var tmp = generator.SaveToFiles();
            var render = new Render(tmp, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            render.PrintPdf();
        }

        /// <summary>
        /// The number of forms per page is set by the PDF form.
        /// The goal is to render the form data onto one PDF page if possible to minimize waste.
        /// </summary>
        /// <param name="data">The data returned by the object from generating from one or more W</param>
        /// <param name="numberOfFormsPerPage">Denotes the number of forms that the PDF can hold.</param>
        /// <param name="sameRecipientPerPage">Repeats each form on its own page instead of grouping different forms.</param>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var partedData = new List<List<FieldData>>();

            if (sameRecipientPerPage)
            {
                // Create one page per form for W_2G.
                // Write each for multiple times
                foreach (var item in data)
                {
                    var page = new List<FieldData>();
                    // Copies 1 to n of the same form. With n = 2, "Name#" becomes "Name#1" and
                    // "Name#2".
                    for (var i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var field in item)
                        {
                            var tmp_field = field.Clone();
                            // Fields without "#" have no slot suffix, so every copy writes the
                            // same page-level name.
                            if (tmp_field.Name.Contains("#"))
                                tmp_field.Name += i;
                            page.Add(tmp_field);
                        }
                    }
                    partedData.Add(page);
                }
            }
            else
            {
                // The slot counter starts at 1, matching the suffixes in the template.
                var i = 1;
                var page = new List<FieldData>();

                foreach (var item in data)
                {
                    foreach (var field in item)
                    {
                        var tmp_field = field.Clone();
                        if (tmp_field.Name.Contains("#"))
                            tmp_field.Name += $"{i}";
                        page.Add(tmp_field);
                    }

                    // With 3 forms and 2 per page, pages are [1,2] and [3]. The last page is added
                    // after the loop.
                    if (i >= numberOfFormsPerPage)
                    {
                        partedData.Add(page);
                        // Set to 0 so the increment below starts the next page at slot 1.
                        i = 0;
                        page = new List<FieldData>();
                    }
                    ++i;
                }
                // Don't forget to add data not denoted by numberOfFormsPerPage
                if (page.Count > 0)
                    partedData.Add(page);
            }
            return partedData;
        }
    }
}
