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
	/// Print template for W-2G, year 2021. Each page holds two copies of the form, and each slot is
	/// addressed by a numeric suffix on its field names.
	/// </summary>
	[FormType(FormTypesString.FormTypes.W_2G)]
	[FormYear(2021)]
	[Print("5232_LW2GC2-2021-Copy2.pdf")]
	public class Print_5232_LW2GC2_2021_Copy2 : IPrint
	{
        /// <summary>
        /// The resource ID from the project.
        /// </summary>
        public const string RESOURCE_NAME = "b0528ae0-5ebf-4eba-a07c-646383938542";

        /// <summary>
        /// The number of forms that fit on a page.
        /// </summary>
        public const int FORMS_PER_PAGE = 2;

        /// <summary>
        /// Hold all details on how to get from extracting all items from an object (<see cref="IW_2G"/>).
        /// </summary>
        public List<IW_2G> ExtractOperableItems(List<object> objects)
        {
			// Objects that do not implement IW_2G are dropped without error, so a mixed list
			// prints only its W-2G items.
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

            // The check runs after filtering, so a list that holds only other form types also
            // throws here.
            if (w2gForms.Count == 0)
                throw new Exception("No printable forms found");

            var data = new List<List<FieldData>>();
            foreach (var item in w2gForms)
            {
                var w2g = item as W_2G;
                data.Add(w2g.ToFieldData());
            }

            // Plain output repeats each form across every slot on its own page. Otherwise,
            // different forms share a page.
            var parted_data = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Plain);

            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);

            var generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Flatten);

            foreach (var form in parted_data)
            {
                generator.ApplyDataToPage(form);
            }

			// The generator writes only to a path. Its bytes are copied into memory before the
			// temp file is deleted, so the returned stream does not depend on the file.
			var tempPath = Path.GetTempFileName();
			generator.Save(tempPath);
			var file = new MemoryStream(File.ReadAllBytes(tempPath));
			// Rewind so callers read from the first byte without seeking.
			file.Position = 0;
			File.Delete(tempPath);

            return file;
        }

        public void Print(List<object> forms, PrintParameters parameters)
        {
            var w2gForms = ExtractOperableItems(forms);
            
			// Same filtering and empty check as PrintToPDF, so both paths reject the same input.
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

            // The files written here go straight to the renderer. The pre-printed offsets shift
            // the output to line up with stock paper.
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
                    // Each copy gets suffixes 1 to n, so with 2 per page a field "Box1#" fills
                    // "Box1#1" and "Box1#2" on the same page.
                    for (var i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var field in item)
                        {
                            var tmp_field = field.Clone();
                            // Only names containing "#" are per-slot. Other fields are shared
                            // page-wide and are added once per copy without a suffix.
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
                // i is the 1-based slot on the current page.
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

                    // Example with 5 forms and 2 per page: pages hold forms [1,2], [3,4], [5].
                    if (i >= numberOfFormsPerPage)
                    {
                        partedData.Add(page);
                        // Reset to 0 because the ++ below brings it back to slot 1.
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
