/*
 * Produces 5498-ESA output from the embedded resource, one form per page. PrintToPDF returns a PDF
 * stream, while Print passes saved files to Render and calls PrintPdf. Both methods repeat the
 * same steps in the same order: filter with ExtractOperableItems, convert each form with
 * ToFieldData, group with FillFormsData, then load the resource and apply each page list to a
 * Generate instance.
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
  [Print("5128_L58ESAC-5498ESA-2021-Backer-FrVwing.pdf")]
  public class Print_5128_L58ESAC_5498ESA_2021_Backer_FrVwing : IPrint
  {
    public const string RESOURCE_NAME = "196d6952-1f0d-4d75-902b-e8c90f3a25f7";
    /// <summary>
    /// At one form per page, the two FillFormsData modes agree: N forms give N page lists with "#"
    /// fields ending in 1.
    /// </summary>
    public const int FORMS_PER_PAGE = 1;

    public List<I_5498_ESA> ExtractOperableItems(List<object> objects)
    {
      var myType = typeof(I_5498_ESA);
      // IsAssignableFrom on each object's runtime type accepts any class implementing I_5498_ESA,
      // including subclasses.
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
        // ToFieldData is only reachable through the concrete RalriTo.Forms2021._5498_ESA class, so
        // items are expected to be that class.
        RalriTo.Forms2021._5498_ESA frm = item as RalriTo.Forms2021._5498_ESA;
        data.Add(frm.ToFieldData());
      }

      var dataWithAddedInfo = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Multiple);


      var assembly = Assembly.GetExecutingAssembly();
      var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);

      // Generate receives the resource stream, the draft flag, and whether the print type is
      // Normal; pages are applied in the order FillFormsData produced.
      Generate generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Normal);
      foreach (var item in dataWithAddedInfo)
      {
        generator.ApplyDataToPage(item);
      }
      var tempFileName = Path.GetTempFileName();
      generator.Save(tempFileName);


      // Reading the whole temp file into memory lets the file be deleted right away while the
      // returned stream stays usable from position 0.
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

      // Render gets the files SaveToFiles wrote plus the pre-printed offset and size offset from
      // the parameters, then PrintPdf is called on it.
      Render renderer = new Render(pdfList, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
      renderer.PrintPdf();
    }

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
              // Each copy comes from Clone, so appending the slot number never changes fld's own
              // name, which the next slot's pass reuses.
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
          if (cr >= numberOfFormsPerPage)
          {
            result.Add(tmp);
            // cr becomes 0 and the increment after the if makes it 1, so every new page starts at
            // slot 1.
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
