/*
 * Applies 5498-ESA form data to the embedded resource and produces either a PDF stream
 * (PrintToPDF) or files passed to Render (Print). Input objects are filtered by
 * ExtractOperableItems, converted to FieldData lists, and arranged into per-page lists by
 * FillFormsData. Generate then applies them one page at a time. A single form fits per page, so
 * the page count equals the number of matching forms.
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
  [Print("5127_L58ESAB-5498ESA-2021-FrVwng.pdf")]
  public class Print_5127_L58ESAB_5498ESA_2021_FrVwng : IPrint
  {
    /// <summary>
    /// Name of the manifest resource loaded from this assembly as the stream Generate starts from;
    /// it must match an embedded resource name exactly.
    /// </summary>
    public const string RESOURCE_NAME = "7f7a9407-b6bb-4cee-9b33-6b67d15d5e4e";
    public const int FORMS_PER_PAGE = 1;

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
      // Without at least one I_5498_ESA object, both public methods throw a plain Exception and
      // produce no output.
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

      // sameRecipientPerPage is true only for the Multiple form kind. With one slot per page, both
      // modes give the same page lists.
      var dataWithAddedInfo = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Multiple);


      var assembly = Assembly.GetExecutingAssembly();
      var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);

      Generate generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Normal);
      foreach (var item in dataWithAddedInfo)
      {
        generator.ApplyDataToPage(item);
      }
      // The PDF is round-tripped through a temp file: Save writes it, its bytes are read into a
      // rewound MemoryStream, and the file is deleted before return.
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
      // Print saves through SaveToFiles instead of Save and passes the resulting list to Render
      // along with the pre-printed offsets.
      var pdfList = generator.SaveToFiles();

      Render renderer = new Render(pdfList, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
      renderer.PrintPdf();
    }

    /// <summary>
    /// Builds one FieldData list per page. Fields whose names contain "#" get the slot number
    /// appended, so several forms on a page map to distinct names; other names stay as they are.
    /// </summary>
    private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
    {
      List<List<FieldData>> result = new List<List<FieldData>>();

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
          // Closing a full page resets cr to 0 so the increment below starts the next page at slot
          // 1. For example, with 2 slots and 3 forms, pages get slots 1,2 and then 1.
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
