/*
 * Fills the embedded 1099-Q template for each form object, and returns the PDF as a memory stream
 * or prints it. Both public methods filter the input to I_1099_Q objects, convert each to a
 * FieldData list, and let FillFormsData lay the lists out into pages. They then apply every page
 * to the generator, and differ only in how the result is saved and delivered.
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
	[Print("5196_LQC-1099Q-2021-FrVwng.pdf")]
	public  class Print_5196_LQC_1099Q_2021_FrVwng : IPrint
	{
		/// <summary>
		/// Manifest resource name of the PDF template loaded by both public methods.
		/// </summary>
		public const string RESOURCE_NAME = "3181d469-2f9e-4eba-bbde-fd0e4c2e3770";

		public const int FORMS_PER_PAGE = 1;

		/// <summary>
		/// Returns, in input order, only the objects whose runtime type implements I_1099_Q; a null
		/// element throws at GetType.
		/// </summary>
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
			// Throws when the input is empty or holds no 1099-Q objects, so no empty document is
			// generated.
			if (formsToPrint.Count == 0)
			{
				throw new Exception("No printable forms found");
			}

			List<List<FieldData>> formsData = new List<List<FieldData>>();
			foreach (var formToPrint in formsToPrint)
			{
				// The as cast yields null when the I_1099_Q object is not the _1099_Q class.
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

			// Saving goes through a temporary file, whose bytes are copied into the returned
			// MemoryStream before the file is deleted.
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

			// Print keeps the generated files on disk and gives their paths and the pre-printed
			// offsets to Render.
			List<string> generatedPaths = generator.SaveToFiles();

			Render action = new Render(generatedPaths, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
			action.PrintPdf();
		}

		/// <summary>
		/// Clones every field so the input stays unchanged, and appends the slot number to names
		/// containing "#"; with 2 slots, A# becomes A#1 and A#2. In EachPerPage mode, each form
		/// gets its own page with its fields repeated per slot. Otherwise, forms fill slots in
		/// order across pages.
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
						// Reset to 0 because the increment below follows, so the next form starts
						// at slot 1.
						times = 0;
						newLstFormData = new List<FieldData>();
					}

					times++;
				}

				// Adds the last page even when fewer forms than slots remain.
				if (newLstFormData.Count > 0)
				{
					result.Add(newLstFormData);
				}
			}

			return result;
		}

	}
}
