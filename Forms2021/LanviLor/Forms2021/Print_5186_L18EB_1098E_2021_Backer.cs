/*
 * Renders 2021 1098-E records onto a PDF template that is embedded in this assembly, then either
 * returns the PDF as a stream or prints it. Both public entry points follow the same path. They
 * filter the input to I_1098_E items, turn each item into a field list with ToFieldData, and group
 * those lists into pages with FillFormsData. Each page is then applied to a Generate built from
 * the embedded resource. PrintToPDF saves a single file and copies it into memory, while Print
 * saves to files that are handed to Render.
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
	[Print("5186_L18EB-1098E-2021-Backer.pdf")]
	public class Print_5186_L18EB_1098E_2021_Backer : IPrint
	{
		/// <summary>
		/// Manifest resource name that is looked up in the executing assembly to load the template.
		/// It must match a resource embedded in this assembly.
		/// </summary>
		public const string RESOURCE_NAME = "fde84940-22b0-4337-87d1-a52ef388a808";
		/// <summary>
		/// Copies of a form per page, read by FillFormsData. At 0, Copy A pages get no fields, and
		/// other kinds put each form alone on a page.
		/// </summary>
		public const int FORMS_PER_PAGE = 0;

		/// <summary>
		/// Keeps only the objects whose runtime type implements I_1098_E, in input order. Any other
		/// object is dropped without an error.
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

			// An input with no 1098-E items is rejected before the template is loaded.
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


			// Copy A repeats one recipient's data on a page. Other kinds pack different recipients
			// together on each page.
			List<List<FieldData>> filledData = FillFormsData(data, FORMS_PER_PAGE, (parameters.FormKind == PrintParameters.FormKindEnum.Copy_A));

			System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
			Stream resourceStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			Generate generate = new Generate(resourceStream, parameters.IsDraft, (parameters.PrintType == PrintParameters.PrintTypeEnum.Print));

			foreach (List<FieldData> items in filledData)
			{
				 generate.ApplyDataToPage(items);
			}

			// The PDF is saved to a temp file, read fully into memory and deleted before
			// returning. Rewinding the stream lets the caller read it from the start.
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

			// The saved page files go to Render along with the pre-printed offsets from the
			// parameters, and Render does the printing.
			List<string> filePaths = generate.SaveToFiles();

			Render render = new Render(filePaths, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
			render.PrintPdf();

		}

		/// <summary>
		/// Builds one field list per page. A field whose name contains '#' gets a slot number
		/// appended, so each copy on a page fills its own template fields; other names are kept as
		/// they are. Every field is cloned first, so renaming never changes the input lists.
		/// </summary>
		private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
		{
			List<List<FieldData>> res = new List<List<FieldData>>();

			if (sameRecipientPerPage)
			{

				foreach (var item in data)
				{
					List<FieldData> list = new List<FieldData>();

					// Copy A path: the recipient's fields are repeated numberOfFormsPerPage times,
					// suffixed 1 to n. With 0, this loop never runs and the page list stays empty.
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

					// A page is flushed once it holds numberOfFormsPerPage forms, and current
					// restarts at 1 after the increment. With 0, this check passes after every
					// form, so each form gets its own page with '#' fields suffixed 1.
					if (current >= numberOfFormsPerPage)
					{
						res.Add(list);
						current = 0;
						list = new List<FieldData>();

					}

					current++;

				}

				// Keeps the last page when it is only partly filled.
				if (list.Count > 0)
				{
					res.Add(list);
				}

			}

			return res;

		}




	}
}
