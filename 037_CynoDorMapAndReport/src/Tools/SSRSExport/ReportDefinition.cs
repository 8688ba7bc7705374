/*
 * Loads a report template, walks its items and rewrites them before saving the result. Load
 * upgrades and deserializes the template into Definition, which every item-walking member reads,
 * so it must run before any of them. Image and textbox lookups descend through tablix cells and
 * rectangles. Keyword handling finds prompts, map properties and dynamic tablixes in text runs.
 * ParseKeywords then writes processed text back into those runs, and ReplaceItem swaps rebuilt
 * items in by name.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using CynoDor.MapAndReport.Tools.SSRSExport.Keyword;
using Microsoft.ReportingServices.RdlObjectModel;
using Microsoft.ReportingServices.RdlObjectModel.Serialization;
using Microsoft.ReportingServices.ReportProcessing;
using CynoDor.MapAndReport.Tools.MapInfoExport;

namespace CynoDor.MapAndReport.Tools.SSRSExport
{
  class ReportDefinition
  {
    #region Properties

    /// <summary>
    /// Path given to the last Load call, kept as given.
    /// </summary>
    public string TemplatePath { get; private set; }

    /// <summary>
    /// Filled only by ParseDynamicTablixes and resized in place by ResizeDynamicTablixes.
    /// </summary>
    public List<DynamicTablix> DynamicTablixes { get; }

    public List<DataTable> DataTables { get; }

    public Report Definition { get; private set; }

    /// <summary>
    /// Both lists are created here, so the path constructor chains to this one before Load runs.
    /// </summary>
    public ReportDefinition()
    {
      this.DynamicTablixes = new List<DynamicTablix>();
      this.DataTables = new List<DataTable>();
    }

    public ReportDefinition(string templatePath) : this()
    {
      this.Load(templatePath);
    }

    /// <summary>
    /// Collects images nested inside a Tablix or Rectangle, recursing through cells and children of
    /// either type. Types are compared exactly, so subclasses of Image, Tablix or Rectangle are
    /// neither collected nor descended into. Any other item type yields an empty list.
    /// </summary>
    private List<Image> GetImagesFromItem(ReportItem item)
    {
      List<Image> images = new List<Image>();
      if (item.GetType() == typeof(Tablix))
      {
        foreach (var tablixCell in ((Tablix) item).TablixBody.TablixRows.SelectMany(tablixRow => tablixRow.TablixCells))
        {
          // Empty cells have no contents or no report item and are skipped.
          if (tablixCell.CellContents?.ReportItem == null)
          {
            continue;
          }
          if (tablixCell.CellContents.ReportItem.GetType() == typeof(Image))
          {
            images.Add((Image) tablixCell.CellContents.ReportItem);
          }
          else if (tablixCell.CellContents.ReportItem.GetType() == typeof(Tablix) ||
              tablixCell.CellContents.ReportItem.GetType() == typeof(Rectangle))
          {
            images.AddRange(this.GetImagesFromItem(tablixCell.CellContents.ReportItem));
          }
        }
      }
      else if (item.GetType() == typeof(Rectangle))
      {
        foreach (var reportItem in ((Rectangle) item).ReportItems)
        {
          if (reportItem.GetType() == typeof(Image))
          {
            images.Add((Image) reportItem);
          }
          else if (reportItem.GetType() == typeof(Tablix) || reportItem.GetType() == typeof(Rectangle))
          {
            images.AddRange(this.GetImagesFromItem(reportItem));
          }
        }
      }

      return images;
    }

    /// <summary>
    /// Builds a new list on each read: top-level body images first, then nested ones. Images in the
    /// page header or footer are not included.
    /// </summary>
    public IEnumerable<Image> Images
    {
      get
      {
        List<Image> images = new List<Image>();
        images.AddRange(
          this.Definition.Body.ReportItems.Where(item => item.GetType() == typeof(Image)).Cast<Image>().ToList());
        foreach (var item in this.Definition.Body.ReportItems.Where(
        item => item.GetType() == typeof(Tablix) || item.GetType() == typeof(Rectangle)))
        {
          images.AddRange(this.GetImagesFromItem(item));
        }

        return images;
      }
    }

    public List<Image> ExternalImagesWithoutValue
    {
      // Selects external images whose value text is empty, such as placeholders still waiting for
      // a path from UpdateImagePaths.
      get { return this.Images.Where(i => i.Source == SourceType.External && string.IsNullOrEmpty(i.Value.ToString())).ToList(); }
    }

    private List<Textbox> GetTextboxesFromItem(ReportItem item)
    {
      List<Textbox> textboxes = new List<Textbox>();
      if (item.GetType() == typeof(Tablix))
      {
        foreach (var tablixCell in ((Tablix) item).TablixBody.TablixRows.SelectMany(tablixRow => tablixRow.TablixCells))
        {
          if (tablixCell.CellContents?.ReportItem == null)
          {
            continue;
          }
          if (tablixCell.CellContents.ReportItem.GetType() == typeof(Textbox))
          {
            textboxes.Add((Textbox) tablixCell.CellContents.ReportItem);
          }
          else if (tablixCell.CellContents.ReportItem.GetType() == typeof(Tablix) ||
              tablixCell.CellContents.ReportItem.GetType() == typeof(Rectangle))
          {
            textboxes.AddRange(this.GetTextboxesFromItem(tablixCell.CellContents.ReportItem));
          }
        }
      }
      else if (item.GetType() == typeof(Rectangle))
      {
        foreach (var reportItem in ((Rectangle) item).ReportItems)
        {
          if (reportItem.GetType() == typeof(Textbox))
          {
            textboxes.Add((Textbox) reportItem);
          }
          else if (reportItem.GetType() == typeof(Tablix) || reportItem.GetType() == typeof(Rectangle))
          {
            textboxes.AddRange(this.GetTextboxesFromItem(reportItem));
          }
        }
      }

      return textboxes;
    }

    /// <summary>
    /// Order is body-level textboxes, then header, then footer, then textboxes nested in body
    /// tablixes and rectangles. Header and footer are searched only at their top level.
    /// </summary>
    private IEnumerable<Textbox> Textboxes
    {
      get
      {
        List<Textbox> textboxes = new List<Textbox>();
        textboxes.AddRange(this.SingleTextboxes);
        textboxes.AddRange(this.HeaderTextboxes);
        textboxes.AddRange(this.FooterTextboxes);
        foreach (var item in this.Definition.Body.ReportItems.Where(
          item => item.GetType() == typeof(Tablix) || item.GetType() == typeof(Rectangle)))
        {
          textboxes.AddRange(this.GetTextboxesFromItem(item));
        }

        return textboxes;
      }
    }

    private IEnumerable<Textbox> SingleTextboxes
    {
      get { return this.Definition.Body.ReportItems.Where(item => item.GetType() == typeof(Textbox)).Cast<Textbox>().ToList(); }
    }

    private IEnumerable<Textbox> HeaderTextboxes
    {
      get
      {
        // A page without a header yields an empty list instead of failing.
        if (this.Definition.Page.PageHeader != null)
        {
          return this.Definition.Page.PageHeader.ReportItems.Where(item => item.GetType() == typeof(Textbox))
                     .Cast<Textbox>()
                     .ToList();
        }
        
        return new List<Textbox>();
      }
    }

    private IEnumerable<Textbox> FooterTextboxes
    {
      get
      {
        if (this.Definition.Page.PageFooter != null)
        {
          return this.Definition.Page.PageFooter.ReportItems.Where(item => item.GetType() == typeof(Textbox))
                     .Cast<Textbox>()
                     .ToList();
        }

        return new List<Textbox>();
      }
    }

    #endregion

    #region Methods

    public void Load(string templatePath)
    {
      this.TemplatePath = templatePath;
      // The file is opened read-only and is only held until deserialization finishes.
      // UpgradeToCurrent converts the template to the current RDL schema first, so templates in
      // older schema versions can still be deserialized.
      using (var stream = new FileStream(templatePath, FileMode.Open, FileAccess.Read))
      {
        var upgradedReport = RDLUpgrader.UpgradeToCurrent(stream);
        this.Definition = new RdlSerializer().Deserialize(upgradedReport);
      }
    }

    public void Save(string templatePath)
    {
      // Creates the parent folder when missing. An existing file at the path is overwritten by
      // StreamWriter.
      if (!Directory.Exists(Directory.GetParent(templatePath).ToString()))
      {
        Directory.CreateDirectory(Directory.GetParent(templatePath).ToString());
      }

      using (var textWriter = new StreamWriter(templatePath))
      {
        new RdlSerializer().Serialize(textWriter, this.Definition);
      }
    }

    public void UpdateImagePaths(List<string> imagePaths, bool uri = true)
    {
      foreach (var image in this.Images)
      {
        foreach (string imagePath in imagePaths.Where(imagePath => image.Name == Path.GetFileNameWithoutExtension(imagePath)))
        {
          image.Value = uri ? new Uri(imagePath).AbsoluteUri : imagePath;
          break;
        }
      }
    }

    /// <summary>
    /// Replacement matches on Name, not reference, so item2 can be a rebuilt copy of item1.
    /// Searching starts at the body's top-level items.
    /// </summary>
    public void ReplaceItem(ReportItem item1, ReportItem item2)
    {
      this.ReplaceItem(this.Definition.Body.ReportItems, item1, item2);
    }

    private void ReplaceItem(ReportItem parent, ReportItem item1, ReportItem item2)
    {
      if (parent.GetType() == typeof(Rectangle))
      {
        this.ReplaceItem(((Rectangle) parent).ReportItems, item1, item2);
      }

      if (parent.GetType() == typeof(Tablix))
      {
        // Within a row, the first cell whose item has item1's name gets item2 and the rest of that
        // row is skipped. Other rows are still scanned.
        foreach (var tablixRow in ((Tablix) parent).TablixBody.TablixRows)
        {
          foreach (var tablixCell in tablixRow.TablixCells)
          {
            if (tablixCell.CellContents?.ReportItem == null)
            {
              continue;
            }
            if (tablixCell.CellContents.ReportItem.Name == item1.Name)
            {
              tablixCell.CellContents.ReportItem = item2;
              break;
            }
            if (tablixCell.CellContents.ReportItem.GetType() == typeof(Rectangle) ||
                tablixCell.CellContents.ReportItem.GetType() == typeof(Tablix))
            {
              this.ReplaceItem(tablixCell.CellContents.ReportItem, item1, item2);
            }
          }
        }
      }
    }

    /// <summary>
    /// Nested containers are searched only up to the first direct match. The matched item is then
    /// removed and item2 appended, so it moves to the end of the collection.
    /// </summary>
    private void ReplaceItem(ICollection<ReportItem> itemList, ReportItem item1, ReportItem item2)
    {
      ReportItem remove = null;
      foreach (var reportItem in itemList)
      {
        if (reportItem.Name == item1.Name)
        {
          remove = reportItem;
          break;
        }
        if (reportItem.GetType() == typeof(Rectangle) || reportItem.GetType() == typeof(Tablix))
        {
          this.ReplaceItem(reportItem, item1, item2);
        }
      }
      if (remove == null)
      {
        return;
      }
      itemList.Remove(remove);
      itemList.Add(item2);
    }

    private void CreateDataSource(string name, string provider)
    {
      // A data source with the same name is reused, so repeated calls add nothing.
      if (this.Definition.DataSources.Any(dataSource => dataSource.Name == name))
      {
        return;
      }
      DataSource dataSource = new DataSource
      {
        Name = name,
        ConnectionProperties = new ConnectionProperties
        {
          DataProvider = provider,
          ConnectString = "/* Local Connection */"
        },
        SecurityType = SecurityTypeEnum.None
      };
      this.Definition.DataSources.Add(dataSource);
    }

    /// <summary>
    /// A dataset named after the table makes this a no-op. A table "Parcels" gets data source
    /// "Parcels_SOURCE" with the given provider and one field per column.
    /// </summary>
    public void CreateDataSet(string query, DataTable dataTable, string provider = "MAPINFO")
    {
      if (this.Definition.DataSets.Any(ds => ds.Name == dataTable.TableName))
      {
        return;
      }
      string dataSource = $"{dataTable.TableName}_SOURCE";
      this.CreateDataSource(dataSource, provider);
      var dataset = new Microsoft.ReportingServices.RdlObjectModel.DataSet
      {
        Name = dataTable.TableName,
        Query = new Query
        {
          DataSourceName = dataSource,
          CommandText = query
        }
      };
      foreach (DataColumn column in dataTable.Columns)
      {
        var field = new Field
        {
          Name = column.Caption.IsEmpty() ? column.ColumnName : column.Caption,
          DataField = column.ColumnName,
          TypeName = column.DataType.ToString()
        };
        dataset.Fields.Add(field);  
      }
      this.Definition.DataSets.Add(dataset);
    }

    /// <summary>
    /// Prompts are read lazily from every text run; enumerating twice scans the textboxes again.
    /// Each report parameter is a prompt too (ReportExporter passes its value on).
    /// </summary>
    public IEnumerable<Prompt> GetPrompts()
    {
      // Prompts from text runs come first, in Textboxes order, followed by one PromptTextBox per
      // report parameter.
      return
        this.Textboxes.SelectMany(textbox => textbox.Paragraphs,
          (textbox, paragraph) => new {textbox, paragraph})
          .SelectMany(e => e.paragraph.TextRuns,
            (e, textRun) => new {e, textRun})
          .SelectMany(e =>
            Keywords.GetPrompts(e.textRun.Value.ToString()),
            (e, prompt) => prompt)
          .Concat(this.Definition.ReportParameters.Select(parameter => new PromptTextBox(parameter.Name)));
    }

    /// <summary>
    /// Each text run is parsed against the supplied prompts. It reads the live text, so calling it
    /// after ParseKeywords sees the replaced values.
    /// </summary>
    public IEnumerable<MapProperties> GetMapProperties(List<Prompt> prompts)
    {
      return
        this.Textboxes.SelectMany(textbox => textbox.Paragraphs,
          (textbox, paragraph) => new {textbox, paragraph})
          .SelectMany(e => e.paragraph.TextRuns,
            (e, textRun) => new {e, textRun})
          .SelectMany(e => Keywords.GetScales(e.textRun.Value.ToString(), prompts),
            (e, mapProperties) => mapProperties);
    }

    public void ParseDynamicTablixes(MapInfoExporter mapInfoExporter)
    {
      foreach (Textbox textbox in this.Textboxes)
      {
        // Only the first run of the first paragraph is tested for a query. Matching textboxes are
        // handed to Keywords to build a DynamicTablix.
        if (textbox.Paragraphs.First().TextRuns.First().Value.ToString().HasQuery())
        {
          this.DynamicTablixes.Add(Keywords.CreateTablixFromTextbox(this, mapInfoExporter, textbox));
        }
      }
    }

    /// <summary>
    /// After each tablix recomputes its size, its report item is replaced by name with itself. That
    /// puts the current ItemOnReport object back into the definition where the old item stood.
    /// </summary>
    public void ResizeDynamicTablixes()
    {
      foreach (var tablix in this.DynamicTablixes)
      {
        tablix.AdjustSize();
        this.ReplaceItem(tablix.ItemOnReport, tablix.ItemOnReport);
      }
    }

    public void ParseKeywords(MapInfoExporter mapInfoExporter, List<Prompt> prompts, string reportPath)
    {
      foreach (Textbox textbox in this.Textboxes)
      {
        foreach (Paragraph paragraph in textbox.Paragraphs)
        {
          foreach (TextRun textRun in paragraph.TextRuns)
          {
            // Column keywords are resolved before replacement strings, so the second step works on
            // text that already has its columns expanded. The result overwrites the run's value.
            string value = textRun.Value.ToString();
            value = Keywords.ParseColumns(this, mapInfoExporter, value);
            value = Keywords.ReplacementString(this, mapInfoExporter, value, prompts, reportPath);
            textRun.Value = value;
          }
        }
      }
    }
    #endregion
  }
}
