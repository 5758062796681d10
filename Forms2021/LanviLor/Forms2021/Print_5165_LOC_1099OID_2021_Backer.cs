/*
 * Fills an embedded 2021 1099-OID template with each record's fields, then either returns the
 * resulting PDF as a memory stream or hands the generated files to FireFormCode.Render. PrintToPDF
 * and Print differ only after the pages are applied. Before that point, both filter the inputs,
 * convert each record with ToFieldData and group the field lists through FillFormsData. Here
 * FORMS_PER_PAGE is 0, and that value sets how FillFormsData behaves.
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
	[Print("5165_LOC-1099OID-2021-Backer.pdf")]
	public class Print_5165_LOC_1099OID_2021_Backer : IPrint
	{
		public const string RESOURCE_NAME = "7bc32228-be26-413b-bd19-0dddeca1e2e2";
		/// <summary>
		/// With 0, the SameRecipient branch of FillFormsData runs its slot loop zero times and
		/// yields one empty field list per record. The other branch still closes a page after every
		/// record and suffixes '#' names with 1.
		/// </summary>
		public const int FORMS_PER_PAGE = 0;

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
			// Requesting SameRecipient selects the branch that gives each record a page of its
			// own; any other FormKind packs records into pages in sequence.
			var forPrinting = FillFormsData(printData, FORMS_PER_PAGE, keyField: (parameters.FormKind == PrintParameters.FormKindEnum.SameRecipient));

			var assembly = Assembly.GetExecutingAssembly();
			var resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			// The third argument is true only when PrintType is OnlyFillable; IsDraft is passed
			// through unchanged.
			var generator = new FireFormCode.Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.OnlyFillable);
			foreach (var pages in forPrinting)
			{
				generator.ApplyDataToPage(pages);
			}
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
					// Repeats the record's fields once per slot, so every slot on the page shows
					// the same record; with 0 slots nothing is added.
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

                    // Trace with 0: Page starts at 1, and 1 >= 0 closes the page. Page then resets
                    // to 0 and the increment returns it to 1, so the next record again uses suffix
                    // 1.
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
