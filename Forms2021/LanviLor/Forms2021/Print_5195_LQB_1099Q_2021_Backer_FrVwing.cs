/*
 * Fills an embedded 1099-Q backer template with one form per page, taking the data from I_1099_Q
 * objects. It returns the PDF as a stream or sends it to a printer. Both entry points filter the
 * input, convert each form to FieldData, and page the data with FillFormsData before applying it
 * to a Generate. With FORMS_PER_PAGE at 1, both grouping modes place each form on its own page,
 * and every '#' name gets the suffix 1.
 */
namespace LanviLor.Forms2021
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using System.Reflection;
	using FireFormInterfaces;
	using FireFormInterfaces.Forms2021;

	[FormType("1099-Q")]
	[FormYear(2021)]
	[Print("5195_LQB-1099Q-2021-Backer-FrVwing.pdf")]
	public class Print_5195_LQB_1099Q_2021_Backer_FrVwing : IPrint
	{
		/// <summary>
		/// Manifest name under which this template is embedded in the executing assembly.
		/// </summary>
		public const string RESOURCE_NAME = "c3ff2182-53ac-4945-82ca-a41df951f1c6";
		/// <summary>
		/// At 1, both branches of FillFormsData give one page per form.
		/// </summary>
		public const int FORMS_PER_PAGE = 1;

		public List<I_1099_Q> ExtractOperableItems(List<Object> objects)
		{
			var type = typeof(I_1099_Q);
			// Objects not implementing I_1099_Q are skipped, not rejected.
			return objects.Where(q => type.IsAssignableFrom(q.GetType())).Select(q => (I_1099_Q)q).ToList();
		}

		public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
		{
			var operableForms = ExtractOperableItems(forms);
			// Throws when no 1099-Q is present, before any template or file work.
			if (operableForms.Count == 0)
			{
				throw new Exception("No printable forms found");
			}

			var _1099Q_s = new List<List<FieldData>>();
			foreach (var item in operableForms)
			{
				var _1099Q = item as RalriTo.Forms2021._1099_Q;
				_1099Q_s.Add(_1099Q.ToFieldData());
			}

			var data = FillFormsData(_1099Q_s, FORMS_PER_PAGE,
				parameters.FormKind == PrintParameters.FormKindEnum.SINGLE_RECIPIENT);
			Assembly assembly;
			Stream pdfTemplate;
			assembly = Assembly.GetExecutingAssembly();
			pdfTemplate = assembly.GetManifestResourceStream(RESOURCE_NAME);

			var generator = new Generate(pdfTemplate,
				parameters.IsDraft,
				parameters.PrintType == PrintParameters.PrintTypeEnum.TEST);

			foreach (var subData in data)
			{
				generator.ApplyDataToPage(subData);
			}

			// The PDF passes through a temporary file. Its bytes are read into memory and the file
			// is removed before returning.
			var filename = Path.GetTempFileName();
			generator.Save(filename);
			var memoryStream = new MemoryStream(File.ReadAllBytes(filename));
			// Rewound so reading starts at the beginning of the PDF.
			memoryStream.Position = 0;
			File.Delete(filename);
			return memoryStream;
		}

		public void Print(List<object> forms, PrintParameters parameters)
		{
			var operableForms = ExtractOperableItems(forms);
			if (operableForms.Count == 0)
			{
				throw new Exception("No printable forms found");
			}

			var _1099Q_s = new List<List<FieldData>>();
			foreach (var item in operableForms)
			{
				var _1099Q = item as RalriTo.Forms2021._1099_Q;
				_1099Q_s.Add(_1099Q.ToFieldData());
			}

			var data = FillFormsData(_1099Q_s, FORMS_PER_PAGE,
				parameters.FormKind == PrintParameters.FormKindEnum.SINGLE_RECIPIENT);
			Assembly assembly;
			Stream pdfTemplate;
			assembly = Assembly.GetExecutingAssembly();
			pdfTemplate = assembly.GetManifestResourceStream(RESOURCE_NAME);

			var generator = new Generate(pdfTemplate,
				parameters.IsDraft,
				parameters.PrintType == PrintParameters.PrintTypeEnum.TEST);

			foreach (var subData in data)
			{
				generator.ApplyDataToPage(subData);
			}

			// The generator writes its own output files, which Render then prints using the
			// pre-printed offsets.
			var files = generator.SaveToFiles();
			var render = new Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
			render.PrintPdf();
		}


		/// <summary>
		/// Groups field lists into page lists, cloning each field and appending the slot number to
		/// any name containing '#'.
		/// </summary>
		private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, Boolean sameRecipientPerPage)
		{
			var outData = new List<List<FieldData>>();

			if (sameRecipientPerPage)
			{
				//fill numberOfForms by the same data and incrementing any array indexes inside name
				foreach (var subData in data)
				{
					var currentSub = new List<FieldData>();
					// With numberOfFormsPerPage at 1, this runs once, so "Box#" becomes "Box#1"
					// and each form appears once on its page.
					for (var i = 1; i <= numberOfFormsPerPage; i++)
					{
						foreach (var field in subData)
						{
							// Cloning keeps the input lists unchanged when names are rewritten.
							var tmp = field.Clone();
							if (tmp.Name.Contains("#"))
							{
								tmp.Name = tmp.Name + i;
							}
							currentSub.Add(tmp);
						}
					}
					outData.Add(currentSub);
				}
			}
			else
			{
				var iteration = 1;
				var currentSub = new List<FieldData>();
				//fill numberOfForms by the different data and incrementing any array indexes inside name
				foreach (var subData in data)
				{
					foreach (var field in subData)
					{
						var tmp = field.Clone();
						if (tmp.Name.Contains("#"))
						{
							tmp.Name = tmp.Name + iteration;
						}
						currentSub.Add(tmp);
					}
					// With 1 per page, this is true after every form, so each page holds exactly
					// one form.
					if (iteration >= numberOfFormsPerPage)
					{
						outData.Add(currentSub);
						// Set to 0 so the increment restores slot 1 for the next form.
						iteration = 0;
						currentSub = new List<FieldData>();
					}
					iteration++;
				}
				// After an exact fill, this list is empty and no extra page is added.
				if (currentSub.Count > 0)
				{
					outData.Add(currentSub);
				}
			}
			return outData;
		}
	}
}
