/*
 * Turns 1099-OID records for the 2021 form year into a PDF filled from one embedded template.
 * PrintToPDF returns that PDF as a stream, and Print passes the generated files to
 * FireFormCode.Render. Both entry points follow the same path: filter the inputs, take each
 * record's field list, group the lists into pages with FillFormsData, then apply each page to a
 * Generate object. No state is kept between calls.
 */
using RalriTo.Forms2021;
using FireFormInterfaces;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace LanviLor.Forms2021
{

	[FormType("1099-OID")]
	[FormYear(2021)]
	[Print("5164_LOB-1099OID-2021-FrVwng.pdf")]
	public class Print_5164_LOB_1099OID_2021_FrVwng : IPrint
	{
		public const string RESOURCE_NAME = "60e0bae8-7a99-438a-94d8-cbad5b472f5b";
		/// <summary>
		/// With 1, each record fills its own page in either grouping branch, and every field name
		/// containing '#' gets the suffix 1.
		/// </summary>
		public const int FORMS_PER_PAGE = 1;

		/// <summary>
		/// Keeps only objects whose runtime type implements I_1099_OID, in input order; other
		/// objects are dropped silently, and a null entry fails at GetType.
		/// </summary>
		public List<FireFormInterfaces.Forms2021.I_1099_OID> ExtractOperableItems(List<Object> objects)
		{
			var targetType = typeof(FireFormInterfaces.Forms2021.I_1099_OID);
			return objects
				.Where(q => targetType.IsAssignableFrom(q.GetType()))
				.Select(q => ((FireFormInterfaces.Forms2021.I_1099_OID)q))
				.ToList();
		}

		public Stream PrintToPDF(List<Object> forms, PrintParameters parameters)
        {
			var itemsToPrint = ExtractOperableItems(forms);
			// An input with no 1099-OID objects stops here, before the template is opened.
			if (itemsToPrint.Count == 0) { throw new Exception("No printable forms found"); }
			var printData = new List<List<FieldData>>();
			foreach (var item in itemsToPrint)
			{
				var form = item as _1099_OID;
				printData.Add(form.ToFieldData());
			}
			var forPrinting = FillFormsData(printData, FORMS_PER_PAGE, keyField: (parameters.FormKind == PrintParameters.FormKindEnum.SameRecipient));

			var assembly = Assembly.GetExecutingAssembly();
			var resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			var generator = new FireFormCode.Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.OnlyFillable);
			foreach (var pages in forPrinting)
			{
				generator.ApplyDataToPage(pages);
			}
			// The generator writes to a file, so the PDF passes through a temp file whose bytes
			// are copied into memory before the file is deleted.
			string tempPdfPath = Path.GetTempFileName();
			generator.Save(tempPdfPath);

			var memStream = new System.IO.MemoryStream(System.IO.File.ReadAllBytes(tempPdfPath));
			memStream.Position = 0;
			File.Delete(tempPdfPath);
			return memStream;
		}

		public void Print(List<object> forms, PrintParameters parameters)
		{
			var itemsToPrint = ExtractOperableItems(forms);
			if (itemsToPrint.Count == 0) { throw new Exception("No printable forms found"); }
			var printData = new List<List<FieldData>>();
			foreach (var item in itemsToPrint)
			{
				var form = item as _1099_OID;
				printData.Add(form.ToFieldData());
			}
			var forPrinting = FillFormsData(printData, FORMS_PER_PAGE, keyField: (parameters.FormKind == PrintParameters.FormKindEnum.SameRecipient));

			var assembly = Assembly.GetExecutingAssembly();
			var resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			var generator = new FireFormCode.Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.OnlyFillable);
			foreach (var pages in forPrinting)
			{
				generator.ApplyDataToPage(pages);
			}
			var tmpFiles = generator.SaveToFiles();

			var render = new FireFormCode.Render(tmpFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
			render.PrintPdf();
		}

		private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool keyField)
		{
			List<List<FieldData>> result = new List<List<FieldData>>();
			if(keyField) 
            {
				foreach (var pageGroup in data)
				{
					List<FieldData> pageData = new List<FieldData>();
					for (int i = 1; i <= numberOfFormsPerPage; i++)
					{
						foreach (var fieldData in pageGroup)
						{
							FieldData newFieldData = fieldData.Clone();
							// Only names containing '#' are per-slot fields; the slot number is
							// appended to the whole name, so with one slot per page a name like
							// 'X#' becomes 'X#1'.
							if (newFieldData.Name.Contains("#"))
							{
								newFieldData.Name = newFieldData.Name + i;
							}
							pageData.Add(newFieldData);
						}
					}
					result.Add(pageData);
				}
			} 
            else
            {
				int Page = 1;
				List<FieldData> pData = new List<FieldData>();

				foreach (var pageGroup in data)
				{
					foreach (var fieldData in pageGroup)
					{
						FieldData newFieldData = fieldData.Clone();
						if (newFieldData.Name.Contains("#"))
						{
							newFieldData.Name = newFieldData.Name + Page;
						}
						pData.Add(newFieldData);
					}

                    // Closes a page once it holds numberOfFormsPerPage records; resetting to 0
                    // before the increment below makes the next record slot 1.
                    if (Page >= numberOfFormsPerPage)
                    {
						result.Add(pData);
						Page = 0;
						pData = new List<FieldData>();
                    }
					Page++;
                }
				if (pData.Count > 0)
					result.Add(pData);
			}
			return result;
		}


	}
}
