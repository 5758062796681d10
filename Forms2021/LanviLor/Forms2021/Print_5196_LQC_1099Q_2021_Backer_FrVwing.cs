/*
 * Produces the 1099-Q back-side template filled with each form's data, either as an in-memory PDF
 * stream or as printed output via Render. PrintToPDF and Print share their steps up to the
 * generator: filter the input to I_1099_Q, build one FieldData list per form, group the lists into
 * pages with FillFormsData, and apply each page. Only the saving step differs between them.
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
	[Print("5196_LQC-1099Q-2021-Backer-FrVwing.pdf")]
	public  class Print_5196_LQC_1099Q_2021_Backer_FrVwing : IPrint
	{
		/// <summary>
		/// Name of the embedded PDF template; it must match the manifest resource name exactly, or
		/// the loaded stream is null.
		/// </summary>
		public const string RESOURCE_NAME = "7b11175c-560d-4168-872a-e88d2f4a615b";

		/// <summary>
		/// One slot per page, so each form ends up alone on its page with its "#" fields suffixed
		/// by 1, whichever FormKind is chosen.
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
			// The check covers an empty list too, so the generator is only built when at least one
			// 1099-Q is present.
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

			// FormKind EachPerPage selects one page per form; any other value packs forms into
			// pages in input order.
			List<List<FieldData>> formsDataPerPages = FillFormsData(formsData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.EachPerPage);

			var assembly = Assembly.GetExecutingAssembly();
			var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			var generator = new FireFormCode.Generate(stream, parameters.IsDraft,
				parameters.PrintType == PrintParameters.PrintTypeEnum.Landscape);
			foreach (var formDataPerPages in formsDataPerPages)
			{
				generator.ApplyDataToPage(formDataPerPages);
			}

			// GetTempFileName creates an empty, uniquely named file for Save to write. Its bytes
			// are then copied into memory so the file can be removed before returning.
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
		/// Builds page field lists from per-form lists by cloning each field and suffixing "#"
		/// names with a slot number. In EachPerPage mode, each form's fields repeat once per slot
		/// on their own page. In the other mode, consecutive forms share a page until its slots are
		/// full.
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

					// Closes the page when the slot counter reaches the slot count; for example,
					// with 2 slots, the second form closes each page.
					if (times >= numberOfFormsPerPage)
					{
						result.Add(newLstFormData);
						times = 0;
						newLstFormData = new List<FieldData>();
					}

					times++;
				}

				// A partly filled final page is still emitted rather than dropped.
				if (newLstFormData.Count > 0)
				{
					result.Add(newLstFormData);
				}
			}

			return result;
		}

	}
}
