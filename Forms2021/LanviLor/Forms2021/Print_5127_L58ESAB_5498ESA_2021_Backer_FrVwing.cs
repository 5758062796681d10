/*
 * Turns 5498-ESA form objects into PDF output: PrintToPDF returns it as an in-memory stream, and
 * Print hands it to Render. Both follow one pipeline. ExtractOperableItems filters the input, each
 * form becomes a FieldData list, FillFormsData groups the lists into pages, and a Generate built
 * on the embedded resource applies each page list. With one form per page, each page carries one
 * form.
 */
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

using System.Linq;
using FireFormCode;
using RalriTo.Forms2021;

namespace LanviLor.Forms2021
{
  [FormType("5498-ESA")]
  [FormYear(2021)]
  [Print("5127_L58ESAB-5498ESA-2021-Backer-FrVwing.pdf")]
  public class Print_5127_L58ESAB_5498ESA_2021_Backer_FrVwing : IPrint
  {
    public const string RESOURCE_NAME = "567a7ad7-daa5-45ee-afa1-575f442d63f5";
    /// <summary>
    /// Slot count per page. At 1, both FillFormsData modes yield one page list per form, and every
    /// "#" field gets the suffix 1.
    /// </summary>
    public const int FORMS_PER_PAGE = 1;

    /// <summary>
    /// Keeps, in input order, only objects whose runtime type implements I_5498_ESA, and casts
    /// them; anything else is dropped without error.
    /// </summary>
    public List<I_5498_ESA> ExtractOperableItems(List<object> objects)
    {
      var myType = typeof(I_5498_ESA);
      var filtereditems = objects.Where(q => myType.IsAssignableFrom(q.GetType()));
      var results = filtereditems.Select(q => (I_5498_ESA)q).ToList();

      return results;
    }

    public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
    {
      var safeItems = ExtractOperableItems(forms);
      if (safeItems.Count == 0)
      {
        throw new Exception("No printable forms found");
      }

      List<List<FieldData>> data = new List<List<FieldData>>();

      foreach (var item in safeItems)
      {
        // ToFieldData is called on the concrete RalriTo class, so each item is expected to be that
        // class and not just any interface implementation.
        RalriTo.Forms2021._5498_ESA frm = item as RalriTo.Forms2021._5498_ESA;
        data.Add(frm.ToFieldData());
      }

      var dataWithAddedInfo = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Multiple);


      var assembly = Assembly.GetExecutingAssembly();
      var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);

      Generate generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Normal);
      foreach (var item in dataWithAddedInfo)
      {
        generator.ApplyDataToPage(item);
      }
      // Generate saves to a path, so output goes through a temp file. Its bytes are copied into a
      // MemoryStream that is rewound to 0, then the file is deleted, leaving the caller a stream
      // that no longer depends on it.
      var tempFileName = Path.GetTempFileName();
      generator.Save(tempFileName);


      var outputStream = new MemoryStream(File.ReadAllBytes(tempFileName));
      outputStream.Position = 0;

      File.Delete(tempFileName);

      return outputStream;
    }

    public void Print(List<object> forms, PrintParameters parameters)
    {
      var safeItems = ExtractOperableItems(forms);
      if (safeItems.Count == 0)
      {
        throw new Exception("No printable forms found");
      }

      List<List<FieldData>> data = new List<List<FieldData>>();

      foreach (var item in safeItems)
      {
        RalriTo.Forms2021._5498_ESA frm = item as RalriTo.Forms2021._5498_ESA;
        data.Add(frm.ToFieldData());
      }

      var dataWithAddedInfo = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Multiple);


      var assembly = Assembly.GetExecutingAssembly();
      var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);

      Generate generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Normal);
      foreach (var item in dataWithAddedInfo)
      {
        generator.ApplyDataToPage(item);
      }
      var pdfList = generator.SaveToFiles();

      // The files from SaveToFiles go to Render with the pre-printed offset and size offset from
      // the parameters.
      Render renderer = new Render(pdfList, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
      renderer.PrintPdf();
    }

    private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
    {
      List<List<FieldData>> result = new List<List<FieldData>>();

      // Repeat mode: each form gets its own page list holding numberOfFormsPerPage copies of its
      // fields, with the slot number appended to every name containing "#".
      if (sameRecipientPerPage == true)
      {
        foreach (var item in data)
        {
          List<FieldData> tmp = new List<FieldData>();

          for (int pos = 1; pos <= numberOfFormsPerPage; pos++)
          {
            foreach (var fld in item)
            {
              FieldData fl = fld.Clone();
              if (fl.Name.Contains("#"))
              {
                fl.Name = fl.Name + pos;
              }
              tmp.Add(fl);
            }
          }
          result.Add(tmp);
        }
      }
      else
      {
        // Pack mode: cr is the 1-based slot the next form takes. When it reaches
        // numberOfFormsPerPage the page is closed, and cr restarts at 1 after the increment.
        int cr = 1;
        List<FieldData> tmp = new List<FieldData>();
        foreach (var item in data)
        {
          foreach (var fld in item)
          {
            FieldData fl = fld.Clone();
            if (fl.Name.Contains("#"))
            {
              fl.Name = fl.Name + cr;
            }
            tmp.Add(fl);
          }
          if (cr >= numberOfFormsPerPage)
          {
            result.Add(tmp);
            cr = 0;
            tmp = new List<FieldData>();
          }
          cr++;
        }
        if (tmp.Count > 0)
        {
          result.Add(tmp);
        }
      }


      return result;
    }

  }
}
