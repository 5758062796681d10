/*
 * Generates 2021 1099-OID forms from an embedded PDF template, one record per page, either as an
 * in-memory PDF or through the FireFormCode.Render print path. Both public methods build the same
 * page list. ExtractOperableItems picks the 1099-OID objects, ToFieldData flattens each one, and
 * FillFormsData numbers the '#' fields by slot and groups them into pages. The Generate instance
 * then receives every page before saving.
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
	[Print("5165_LOC-1099OID-2021-FrVwng.pdf")]
	public class Print_5165_LOC_1099OID_2021_FrVwng : IPrint
	{
		public const string RESOURCE_NAME = "56d91567-9475-46bb-b8ab-8f2ccfd540d9";
		public const int FORMS_PER_PAGE = 1;

		/// <summary>
		/// Uses IsAssignableFrom on each runtime type, so both subclasses and implementers pass;
		/// the order of the input list is kept.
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
			// Throws a plain Exception when the filtered list is empty, including when forms
			// itself is empty.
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
			// GetTempFileName creates an empty file with a unique name, and Save then writes the
			// PDF into it.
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
				// Each record yields its own field list, so printData has one entry per extracted
				// item.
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
				// Page is the 1-based slot of the next record on the current page, and also the
				// suffix given to that record's '#' fields.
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

                    // Example with 3 per page and 4 records: slots 1, 2 and 3 fill the first page,
                    // which closes on the third. The fourth record starts a new page as slot 1 and
                    // is added by the check after the loop.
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
