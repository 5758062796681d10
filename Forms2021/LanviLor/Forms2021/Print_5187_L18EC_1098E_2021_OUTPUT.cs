/*
 * Lays 2021 1098-E records out three to a page on an embedded PDF template, then either returns
 * the result as a stream or prints it. Each public method selects the I_1098_E inputs, converts
 * them with ToFieldData, and groups them into pages with FillFormsData. It then fills a Generate
 * created from the embedded resource, page by page. PrintToPDF collects the output in memory, and
 * Print passes the saved files to Render.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using FireFormCode;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;

namespace LanviLor.Forms2021
{
	[FormType("1098-E")]
	[FormYear(2021)]
	[Print("5187_L18EC-1098E-2021-OUTPUT.pdf")]
	public class Print_5187_L18EC_1098E_2021_OUTPUT : IPrint
	{
		/// <summary>
		/// Name of the embedded template resource, which is read from the executing assembly on
		/// every call.
		/// </summary>
		public const string RESOURCE_NAME = "a0e72b6b-735d-499e-8fcd-bd1c64c8039c";
		/// <summary>
		/// Three form slots per page. FillFormsData numbers the slots 1, 2 and 3 through the '#'
		/// field suffix.
		/// </summary>
		public const int FORMS_PER_PAGE = 3;

		/// <summary>
		/// Returns the inputs whose runtime type implements I_1098_E, in their original order. Any
		/// other object is left out.
		/// </summary>
		public List<I_1098_E> ExtractOperableItems(List<object> objects)
		{
			Type iType = typeof(I_1098_E);

			List<I_1098_E> items = objects.Where(q => iType.IsAssignableFrom(q.GetType())).Select(q => q as I_1098_E).ToList();

			return items;

		}

		public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
		{
			List<I_1098_E> formsToPrint = this.ExtractOperableItems(forms);

			// Throws when no 1098-E item is present, so no template is loaded for an empty job.
			if (formsToPrint.Count == 0)
			{
				throw new Exception("No printable forms found");
			}

			List<List<FieldData>> data = new List<List<FieldData>>();

			foreach (FireFormInterfaces.Forms2021.I_1098_E x in formsToPrint)
			{
				RalriTo.Forms2021._1098_E form = x as RalriTo.Forms2021._1098_E;

				data.Add(form.ToFieldData());
			}


			// Copy A fills all three slots with the same recipient. Other kinds put up to three
			// recipients on each page.
			List<List<FieldData>> filledData = FillFormsData(data, FORMS_PER_PAGE, (parameters.FormKind == PrintParameters.FormKindEnum.Copy_A));

			System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
			Stream resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			Generate generate = new Generate(resourceStream, parameters.IsDraft, (parameters.PrintType == PrintParameters.PrintTypeEnum.Print));

			foreach (List<FieldData> items in filledData)
			{
				 generate.ApplyDataToPage(items);
			}

			// The saved PDF is copied into memory and its temp file removed before the stream is
			// returned. The stream is rewound so reading starts at the beginning.
			string filePath = Path.GetTempFileName();

			generate.Save(filePath);

			MemoryStream pdf = new MemoryStream(File.ReadAllBytes(filePath));
			pdf.Position = 0;

			File.Delete(filePath);

			return pdf;

		}

		public void Print(List<Object> forms, PrintParameters parameters)
		{
			List<I_1098_E> formsToPrint = this.ExtractOperableItems(forms);

			if (formsToPrint.Count == 0)
			{
				throw new Exception("No printable forms found");
			}

			List<List<FieldData>> data = new List<List<FieldData>>();

			foreach (FireFormInterfaces.Forms2021.I_1098_E x in formsToPrint)
			{
				RalriTo.Forms2021._1098_E form = x as RalriTo.Forms2021._1098_E;

				data.Add(form.ToFieldData());
			}


			List<List<FieldData>> filledData = FillFormsData(data, FORMS_PER_PAGE, (parameters.FormKind == PrintParameters.FormKindEnum.Copy_A));

			System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
			Stream resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			Generate generate = new Generate(resourceStream, parameters.IsDraft, (parameters.PrintType == PrintParameters.PrintTypeEnum.Print));

			foreach (List<FieldData> items in filledData)
			{
				 generate.ApplyDataToPage(items);
			}

			// Render prints the saved page files, shifted by the pre-printed offsets in the
			// parameters.
			List<string> filePaths = generate.SaveToFiles();

			Render render = new Render(filePaths, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
			render.PrintPdf();

		}

		/// <summary>
		/// Produces one cloned field list per page. A name containing '#' gets the slot number
		/// appended so each slot fills distinct template fields; cloning keeps the input lists
		/// unchanged.
		/// </summary>
		private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
		{
			List<List<FieldData>> res = new List<List<FieldData>>();

			if (sameRecipientPerPage)
			{

				foreach (var item in data)
				{
					List<FieldData> list = new List<FieldData>();

					// Copy A: each form's fields appear three times, suffixed 1, 2 and 3, all on
					// one page.
					for (int i = 1; i <= numberOfFormsPerPage; i++)
					{
						foreach (var fieldItem in item)
						{
							FieldData field = fieldItem.Clone();

							if (field.Name.Contains("#"))
							{
								field.Name = field.Name + i;
							}

							list.Add(field);
						}
					}
					res.Add(list);
				}

			}
			else
			{
				int current = 1;
				List<FieldData> list = new List<FieldData>();

				foreach (var item in data)
				{
					foreach (var fieldItem in item)
					{
						FieldData field = fieldItem.Clone();

						if (field.Name.Contains("#"))
						{
							field.Name = field.Name + current;
						}

						list.Add(field);
					}

					// Example: forms A, B, C and D become page 1 with A#1, B#2 and C#3, then a new
					// list starts with D#1. Current resets to 0 and the increment below brings it
					// back to 1.
					if (current >= numberOfFormsPerPage)
					{
						res.Add(list);
						current = 0;
						list = new List<FieldData>();

					}

					current++;

				}

				// Adds a final short page, such as the page holding only D from the example above.
				if (list.Count > 0)
				{
					res.Add(list);
				}

			}

			return res;

		}




	}
}
