/*
 * Fills the embedded 1099-Q template with each form's field data, and either returns the PDF as a
 * memory stream or saves it to files and hands their paths to Render for printing. Both paths run
 * the same steps: filter to I_1099_Q, convert each form to FieldData, group the lists into pages
 * in FillFormsData, then apply every page to the generator.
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
	[Print("5196_LQC-1099Q-2021-Backer.pdf")]
	public  class Print_5196_LQC_1099Q_2021_Backer : IPrint
	{
		public const string RESOURCE_NAME = "957753d1-3e59-4b9d-a4f9-e9cc3ede035b";

		/// <summary>
		/// With 0 slots, the EachPerPage mode of FillFormsData never enters its slot loop, so it
		/// yields one empty field list per form. The other mode puts each form on its own page with
		/// the slot suffix 1.
		/// </summary>
		public const int FORMS_PER_PAGE = 0;

		/// <summary>
		/// Keeps the objects whose runtime type implements I_1099_Q, in input order; a null element
		/// throws at GetType.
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
			if (formsToPrint.Count == 0)
			{
				throw new Exception("No printable forms found");
			}

			List<List<FieldData>> formsData = new List<List<FieldData>>();
			foreach (var formToPrint in formsToPrint)
			{
				// The as cast gives null for an I_1099_Q implementation that is not _1099_Q.
				var formData = formToPrint as RalriTo.Forms2021._1099_Q;
				formsData.Add(formData.ToFieldData());
			}

			List<List<FieldData>> formsDataPerPages = FillFormsData(formsData, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.EachPerPage);

			var assembly = Assembly.GetExecutingAssembly();
			// GetManifestResourceStream returns null when no embedded resource has exactly this
			// name.
			var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			var generator = new FireFormCode.Generate(stream, parameters.IsDraft,
				parameters.PrintType == PrintParameters.PrintTypeEnum.Landscape);
			foreach (var formDataPerPages in formsDataPerPages)
			{
				generator.ApplyDataToPage(formDataPerPages);
			}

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

			// Print leaves the output on disk and passes the file paths, along with the
			// pre-printed position and size offsets, to Render.
			Render action = new Render(generatedPaths, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
			action.PrintPdf();
		}

		/// <summary>
		/// Copies each form's fields by cloning them, and appends the current slot number to any
		/// name that contains "#". The first branch gives every form its own page and repeats its
		/// fields once per slot. The second branch fills slots across forms and starts a new page
		/// when the slot counter reaches numberOfFormsPerPage.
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
						times = 0;
						newLstFormData = new List<FieldData>();
					}

					times++;
				}

				if (newLstFormData.Count > 0)
				{
					result.Add(newLstFormData);
				}
			}

			return result;
		}

	}
}
