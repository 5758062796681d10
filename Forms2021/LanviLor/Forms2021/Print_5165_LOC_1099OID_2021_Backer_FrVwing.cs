/*
 * Produces 2021 1099-OID output from a single embedded template, either as a PDF memory stream or
 * by rendering generated files through FireFormCode.Render. Each entry point filters its input
 * list to 1099-OID objects and throws if none remain. It then converts each object to field data,
 * lays the data out one record per page via FillFormsData, and applies the pages to a Generate
 * instance in order. Nothing is stored on the instance, so PrintToPDF and Print are independent.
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
	[Print("5165_LOC-1099OID-2021-Backer-FrVwing.pdf")]
	public class Print_5165_LOC_1099OID_2021_Backer_FrVwing : IPrint
	{
		/// <summary>
		/// Manifest resource name of the template; the resource must be embedded in the executing
		/// assembly under exactly this name.
		/// </summary>
		public const string RESOURCE_NAME = "a53392e2-99f0-4d4e-960b-372d599dbb1b";
		public const int FORMS_PER_PAGE = 1;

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
			if (itemsToPrint.Count == 0) { throw new Exception("No printable forms found"); }
			var printData = new List<List<FieldData>>();
			foreach (var item in itemsToPrint)
			{
				var form = item as _1099_OID;
				printData.Add(form.ToFieldData());
			}
			// Pages are applied in the order FillFormsData returns them, which follows the order
			// of the input records.
			var forPrinting = FillFormsData(printData, FORMS_PER_PAGE, keyField: (parameters.FormKind == PrintParameters.FormKindEnum.SameRecipient));

			var assembly = Assembly.GetExecutingAssembly();
			var resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			var generator = new FireFormCode.Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.OnlyFillable);
			foreach (var pages in forPrinting)
			{
				generator.ApplyDataToPage(pages);
			}
			string tempPdfPath = Path.GetTempFileName();
			generator.Save(tempPdfPath);

			// ReadAllBytes loads the whole PDF into memory, so the temp file can be deleted before
			// the stream is returned.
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
			// Unlike PrintToPDF, this path keeps the generator's own output files and passes them,
			// with the pre-printed offsets, to Render.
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
					// Example with 2 slots: a record with fields 'A#' and 'B' becomes 'A#1', 'B',
					// 'A#2', 'B' on one page.
					for (int i = 1; i <= numberOfFormsPerPage; i++)
					{
						foreach (var fieldData in pageGroup)
						{
							FieldData newFieldData = fieldData.Clone();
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

                    if (Page >= numberOfFormsPerPage)
                    {
						result.Add(pData);
						Page = 0;
						pData = new List<FieldData>();
                    }
					Page++;
                }
				// Keeps a partly filled last page; with one slot per page pData is empty here,
				// because every record closes its own page.
				if (pData.Count > 0)
					result.Add(pData);
			}
			return result;
		}


	}
}
