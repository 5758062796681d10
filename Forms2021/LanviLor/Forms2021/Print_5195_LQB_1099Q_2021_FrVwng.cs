/*
 * Fills an embedded 1099-Q PDF template with data from each form object, and either returns the
 * result as an in-memory PDF stream or prints it. PrintToPDF and Print both run the same steps.
 * They filter the input to I_1099_Q objects, turn each one into a FieldData list, group those
 * lists into pages with FillFormsData, and apply the pages one by one. They differ only in how the
 * generator's output is saved and delivered.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using FireFormInterfaces;
using RalriTo;
using FireFormCode;
using FireFormInterfaces.Forms2021;

namespace LanviLor.Forms2021
{
    [FormType("1099-Q")]
    [FormYear(2021)]
	[Print("5195_LQB-1099Q-2021-FrVwng.pdf")]
	public  class Print_5195_LQB_1099Q_2021_FrVwng : IPrint
	{
		public const string RESOURCE_NAME = "c639ce14-d93e-48c6-b6b0-1a813015c6a3";

		/// <summary>
		/// With one slot per page, both FillFormsData modes put each form alone on a page, and
		/// every "#" field gets the suffix 1.
		/// </summary>
		public const int FORMS_PER_PAGE = 1;

		public  List<I_1099_Q> ExtractOperableItems(List<object> objects)
		{
		   var interfaceType = typeof(I_1099_Q);
		   var result =
				objects
				 .Where(q => interfaceType.IsAssignableFrom(q.GetType()))
				 .Select(q => (I_1099_Q) q).ToList();
		   return result;
	 }

		public System.IO.Stream PrintToPDF(List<object> forms, PrintParameters parameters)
		{
			List<I_1099_Q> formsToPrint = ExtractOperableItems(forms);
			// An empty input, or one with no 1099-Q objects, throws here instead of producing an
			// empty document.
			if (formsToPrint.Count == 0)
			{
				throw new Exception("No printable forms found");
			}

			List<List<FieldData>> formsData = new List<List<FieldData>>();
			foreach (var formToPrint in formsToPrint)
			{
				var formData = formToPrint as RalriTo.Forms2021._1099_Q;
				formsData.Add(formData.ToFieldData());
			}

			List<List<FieldData>> formsDataPerPages = FillFormsData(formsData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.EachPerPage);

			var assembly = Assembly.GetExecutingAssembly();
			var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			var generator = new FireFormCode.Generate(stream, parameters.IsDraft,
				parameters.PrintType == PrintParameters.PrintTypeEnum.Landscape);
			foreach (var formDataPerPages in formsDataPerPages)
			{
				generator.ApplyDataToPage(formDataPerPages);
			}

			// The generator saves to a temporary file, which is read into memory so it can be
			// deleted before the stream is returned.
			string tempPath = Path.GetTempFileName();
			generator.Save(tempPath);

			var ms = new MemoryStream(File.ReadAllBytes(tempPath));
			ms.Position = 0;
			File.Delete(tempPath);

			return ms;
		}

		public void Print(List<object> forms, PrintParameters parameters)
		{
			List<I_1099_Q> formsToPrint = ExtractOperableItems(forms);
			if (formsToPrint.Count == 0)
			{
				throw new Exception("No printable forms found");
			}

			List<List<FieldData>> formsData = new List<List<FieldData>>();
			foreach (var formToPrint in formsToPrint)
			{
				var formData = formToPrint as RalriTo.Forms2021._1099_Q;
				formsData.Add(formData.ToFieldData());
			}

			List<List<FieldData>> formsDataPerPages = FillFormsData(formsData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.EachPerPage);

			var assembly = Assembly.GetExecutingAssembly();
			var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			var generator = new FireFormCode.Generate(stream, parameters.IsDraft,
				parameters.PrintType == PrintParameters.PrintTypeEnum.Landscape);
			foreach (var formDataPerPages in formsDataPerPages)
			{
				generator.ApplyDataToPage(formDataPerPages);
			}

			List<string> generatedPaths = generator.SaveToFiles();

			Render action = new Render(generatedPaths, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
			action.PrintPdf();
		}

		/// <summary>
		/// Clones every FieldData so the input lists stay unchanged. Any field name containing "#"
		/// gets the slot number appended, so with 2 slots a field A# becomes A#1 and A#2. When
		/// sameRecipientPerPage is true, each form fills every slot of its own page. Otherwise
		/// forms fill slots in input order, and a page closes once all of its slots are used.
		/// </summary>
		private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
		{
			List<List<FieldData>> result = new List<List<FieldData>>();

			if (sameRecipientPerPage)
			{
				foreach (var lstFormData in data)
				{
					List<FieldData> newLstFormData = new List<FieldData>();

					for (int i = 1; i <= numberOfFormsPerPage; i++)
					{
						// Place all forms in one page
						foreach (var formData in lstFormData)
						{
							FieldData newData = formData.Clone();
							if (newData.Name.Contains("#"))
							{
								newData.Name = newData.Name + i;
							}

							newLstFormData.Add(newData);
						}
					}

					result.Add(newLstFormData);
				}
			}
			else
			{
				int times = 1;
				List<FieldData> newLstFormData = new List<FieldData>();

				foreach (var lstFormData in data)
				{
					// Place all forms in one page
					foreach (var formData in lstFormData)
					{
						FieldData newData = formData.Clone();
						if (newData.Name.Contains("#"))
						{
							newData.Name = newData.Name + times;
						}

						newLstFormData.Add(newData);
					}

					if (times >= numberOfFormsPerPage)
					{
						result.Add(newLstFormData);
						// Set to 0 because the increment below follows it, so the next form starts
						// at slot 1.
						times = 0;
						newLstFormData = new List<FieldData>();
					}

					times++;
				}

				// Keeps a partly filled last page; for example, with 2 slots and 3 forms, the
				// third form ends up here alone.
				if (newLstFormData.Count > 0)
				{
					result.Add(newLstFormData);
				}
			}

			return result;
		}

	}
}
