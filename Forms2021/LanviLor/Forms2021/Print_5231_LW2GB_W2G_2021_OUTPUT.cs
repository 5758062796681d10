namespace LanviLor.Forms2021
{
	using RalriTo.Forms2021;
	using FireFormFederalLib.Forms2020;
	using FireFormInterfaces;
	using FireFormInterfaces.Forms2021;
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;

	/// <summary>
	/// Print template for W-2G, year 2021, two forms per page. Slots are selected by a number
	/// appended to "#" field names.
	/// </summary>
	[FormType(FormTypesString.FormTypes.W_2G)]
	[FormYear(2021)]
	[Print("5231_LW2GB-W2G-2021-OUTPUT.pdf")]
	public class Print_5231_LW2GB_W2G_2021_OUTPUT : IPrint
	{
        /// <summary>
        /// The resource ID from the project.
        /// </summary>
        public const string RESOURCE_NAME = "af3f5aab-b01e-4e11-93ae-ea35a45cc0fe";

        /// <summary>
        /// The number of forms that fit on a page.
        /// </summary>
        public const int FORMS_PER_PAGE = 2;

        /// <summary>
        /// Hold all details on how to get from extracting all items from an object (<see cref="IW_2G"/>).
        /// </summary>
        public List<IW_2G> ExtractOperableItems(List<object> objects)
        {
			// Anything not implementing IW_2G is filtered out without error.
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

            // An empty list and a list without W-2G items both end here.
            if (w2gForms.Count == 0)
                throw new Exception("No printable forms found");

            var data = new List<List<FieldData>>();
            foreach (var item in w2gForms)
            {
                var w2g = item as W_2G;
                data.Add(w2g.ToFieldData());
            }

            // Plain mode repeats one form into every slot of its page. Otherwise forms fill slots
            // in order.
            var parted_data = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Plain);

            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            var generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Flatten);

            foreach (var form in parted_data)
            {
                generator.ApplyDataToPage(form);
            }

			// Generate saves only to a path. The bytes are read into memory before deletion, so no
			// file is left behind.
			var tempPath = Path.GetTempFileName();
			generator.Save(tempPath);
			var file = new MemoryStream(File.ReadAllBytes(tempPath));
			// Start position 0 spares callers from seeking.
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

            // Saved output goes to the renderer, shifted by the pre-printed offsets for stock
            // paper.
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
                    // With 2 per page, "Amt#" is written as "Amt#1" and "Amt#2" from the same
                    // form.
                    for (var i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var field in item)
                        {
                            var tmp_field = field.Clone();
                            // Fields without "#" are page-wide and are added once per copy,
                            // unsuffixed.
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
                // Tracks the 1-based slot on the page being built.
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

                    // Example with 4 forms: pages [1,2] and [3,4], with no partial page left over.
                    if (i >= numberOfFormsPerPage)
                    {
                        partedData.Add(page);
                        // Set to 0 because the ++ below makes the next slot 1.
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
