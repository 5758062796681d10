/*
 * Converts 1099-OID form objects into filled pages of one embedded 2021 template. PrintToPDF and
 * Print share one path: ExtractOperableItems filters the input, each form becomes a field list,
 * FillFormsData groups those lists into pages, and each page is applied to a Generate built from
 * the RESOURCE_NAME stream. PrintToPDF returns the result as an in-memory stream, while Print
 * saves files and hands them to Render.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace LanviLor.Forms2021
{
	using RalriTo;
	using RalriTo.Forms2021;
	using FireFormInterfaces;
	using FireFormInterfaces.Forms2021;

	[FormType("1099-OID")]
	[FormYear(2021)]
	[Print("5165_LOC-1099OID-Copy1-2021-Backer-FrVwing.pdf")]
	public class Print_5165_LOC_1099OID_Copy1_2021_Backer_FrVwing : IPrint
	{
		public const string RESOURCE_NAME = "7ed9b897-d09f-4634-86c1-500215dbdf9f";
		/// <summary>
		/// With a value of 1, FillFormsData gives every form its own page.
		/// </summary>
		public const int FORMS_PER_PAGE = 1;

		/// <summary>
		/// Keeps the items whose runtime type implements I_1099_OID, in input order, and drops all
		/// others without error.
		/// </summary>
		public List<I_1099_OID> ExtractOperableItems(List<object> objects)
		{
			var filteredItems = objects.Where(q => typeof(I_1099_OID).IsAssignableFrom(q.GetType()));
			return filteredItems.Select(q => (I_1099_OID)q).ToList();
		}

		public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
		{
			var operationableItems = ExtractOperableItems(forms);
			// Stops before any template is loaded when the input holds no 1099-OID items.
			if (operationableItems.Count == 0)
			{
				throw new Exception("No printable forms found");
			}
			var dataToPrint = new List<List<FieldData>>();
			foreach (var form in operationableItems)
			{
				var data = form as _1099_OID;
				dataToPrint.Add(data.ToFieldData());
			}
			// The Recipient kind repeats each form in every slot of its page, and other kinds pack
			// successive forms into slots.
			var filledData = FillFormsData(dataToPrint, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);
			var assembly = Assembly.GetExecutingAssembly();
			var resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			var generate = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Original);
			foreach (var page in filledData)
			{
				generate.ApplyDataToPage(page);
			}
			var filePath = Path.GetTempFileName();
			generate.Save(filePath);

			// All bytes are read before the delete below, so the returned stream outlives the
			// temporary file.
			var stream = new MemoryStream(File.ReadAllBytes(filePath));
			stream.Position = 0;
			File.Delete(filePath);
			return stream;
		}


		public void Print(List<object> forms, PrintParameters parameters)
		{
			var operationableItems = ExtractOperableItems(forms);
			if (operationableItems.Count == 0)
			{
				throw new Exception("No printable forms found");
			}
			var dataToPrint = new List<List<FieldData>>();
			foreach (var form in operationableItems)
			{
				var data = form as _1099_OID;
				dataToPrint.Add(data.ToFieldData());
			}
			var filledData = FillFormsData(dataToPrint, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Recipient);
			var assembly = Assembly.GetExecutingAssembly();
			var resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			var generate = new Generate(resourceStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Original);
			foreach (var page in filledData)
			{
				generate.ApplyDataToPage(page);
			}
			var files = generate.SaveToFiles();
			var render = new Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
			render.PrintPdf();
		}

		/// <summary>
		/// Clones every field so that renaming leaves the caller's lists untouched. Names
		/// containing "#" get their slot number appended, counting from 1.
		/// </summary>
		private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
		{
			var retVal = new List<List<FieldData>>();
			if (sameRecipientPerPage)
			{
				foreach (var page in data)
				{
					var recipient = new List<FieldData>();
					for (var n = 1; n <= numberOfFormsPerPage; n++)
					{
						foreach (var field in page)
						{
							var clone = field.Clone();
							if (clone.Name.Contains("#"))
							{
								clone.Name += n;
							}
							recipient.Add(clone);
						}

					}
					retVal.Add(recipient);
				}
			}
			else
			{
				var n = 1;
				var formStack = new List<FieldData>();
				foreach (var page in data)
				{
					foreach (var field in page)
					{
						var clone = field.Clone();
						if (clone.Name.Contains("#"))
						{
							clone.Name += n;
						}
						formStack.Add(clone);
					}
					if (n >= numberOfFormsPerPage)
					{
						retVal.Add(formStack);
						// Resetting to 0 lets the increment below restart numbering at 1. With 1
						// per page and three forms, this gives three pages, and every "#" name
						// ends in 1.
						n = 0;
						formStack = new List<FieldData>();
					}
					n++;
				}
				// Keeps a final partial page. With 1 per page, the stack is always empty here.
				if (formStack.Count > 0)
				{
					retVal.Add(formStack);
				}
			}

			return retVal;
		}
	}
}
