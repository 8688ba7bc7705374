/*
 * Code-behind for a debug panel whose button handlers take text typed into named controls and pass
 * it to the GIS layer, the MapBasic engine or the MapInfo data provider, usually showing the
 * result in a message box. The handlers are independent of each other and reach shared services
 * only through the static Globals.Info. OpenMdalTable is a static helper that tries a given path
 * first, falls back to a file dialog, and prints the resulting alias on success.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using CynoDor.AddIn.ViewModels;
using static CynoDor.Contracts.Gis.IGisData;
using CynoDor.Extensions;
using CynoDor.Gis;
using MapInfo.Data;
using MapInfo.Engine;
using MapInfo.Types;
using ITable = CynoDor.Contracts.Gis.IGisData.ITable;
using ISelection = CynoDor.Contracts.Gis.IGisData.ISelection;

namespace CynoDor.AddIn.Views
{
    public partial class DebugView
    {
        public const string Name = "DebugView";
        public string DisplayName => "Project Debug Helper";

        public DebugView(IMapInfoPro mapInfoApplication)
        {
            // The view model is assigned before InitializeComponent, so the bindings built from
            // the XAML find their DataContext when they are created.
            var viewModel = new DebugViewModel(mapInfoApplication);
            DataContext = viewModel;
            InitializeComponent();
        }

        private void MiDo_Click(object sender, RoutedEventArgs e)
        {
            // Unlike MiEval below, no return value is shown; any effect of MiDo appears only in
            // MapInfo Pro itself.
            Globals.Info.MiDataGis.MiDo(MiDo.Text);
        }

        private void MiEval_Click(object sender, RoutedEventArgs e)
        {
            MessageBox.Show(Globals.Info.MiDataGis.MiEval(MiEval.Text));
        }

        private void GetRawValue_Click(object sender, RoutedEventArgs e)
        {
            ITable table = Globals.Info.DataGis.Table(Table.Text);
            // Table, column and row all come from text boxes; the row text goes through ConvertTo
            // with 0 as its argument before GetRawValue reads the cell.
            MessageBox.Show(table.GetRawValue(Column.Text, Row.Text.ConvertTo(0)).ToString());
        }


        private void GetSelectionName_Click(object sender, RoutedEventArgs e)
        {
            ISelection selection = Globals.Info.DataGis.Selection;
            MessageBox.Show(selection.Name);
        }

        private void OpenTable_Click(object sender, RoutedEventArgs e)
        {
            var tabfile = Globals.Info.MiPro.OpenTableDialog();
            // A cancelled dialog yields an empty string, so the handler stops before anything is
            // opened.
            if (string.IsNullOrEmpty(tabfile)) return;

            try
            {
                var table = Session.Current.Catalog.OpenTable(tabfile);
                Globals.Info.MiPro.Print($"Table {table.Alias} opened");
                // The alias chosen by the catalog is written back to the TabFile box, so it can be
                // used in later queries.
                TabFile.Text = table.Alias;
            }
            catch (MapBasicException ex)
            {
                // Only MapBasicException is caught here; any other exception leaves the handler.
                MessageBox.Show($"Table {tabfile} not opened: {ex.Message}");
            }
        }
    
   
    private void ExecuteScalar_Click(object sender, RoutedEventArgs e)
    {
        // Each click opens its own connection and runs Query.Text; ExecuteScalar's first value is
        // shown through ToString.
        var connection = new MIConnection();
        MICommand cmd = null;
        try
        {
            connection.Open();
            cmd = connection.CreateCommand();
            cmd.CommandText = Query.Text;
            MessageBox.Show(cmd.ExecuteScalar().ToString());
        }
        catch (Exception exception)
        {
            MessageBox.Show(exception.Message);
        }
        finally
        {
            // cmd is still null if Open or CreateCommand threw, hence the null-conditional; the
            // connection is closed whether the query succeeded or not.
            cmd?.Dispose();
            connection?.Close();
        }
    }

    /// <summary>
    /// Open the table via file dialog if it can't be opened from the referenced path
    /// </summary>
    /// <param name="pro"></param>
    /// <param name="tabPath">Path to existing table</param>
    /// <param name="alias">table alias</param>
    /// <returns></returns>
    public static MapInfo.Data.Table OpenMdalTable(IMapInfoPro pro, string tabPath, string alias = "")
    {
        // A null or empty path returns null at once, without showing the fallback dialog.
        if (string.IsNullOrEmpty(tabPath)) return null;

        MapInfo.Data.Table tab = null;

        try
        {
            // With an empty alias the catalog picks the alias itself; otherwise the given alias is
            // used.
            tab = string.IsNullOrEmpty(alias)
                ? Session.Current.Catalog.OpenTable(tabPath)
                : Session.Current.Catalog.OpenTable(tabPath, alias);
        }
        catch (Exception ex)
        {
            MessageBox.Show($"Table {tabPath} not opened: {ex.Message}");
        }
        // Reached both when OpenTable threw and when it returned null; the dialog then starts at
        // the original path with a prompt naming the file.
        if (tab == null)
            {
                try
                {
                    var fn = System.IO.Path.GetFileName(tabPath);
                    tabPath = pro.OpenTableDialog(tabPath, "Locate " + fn);
                    // Cancelling the dialog leaves tab null, so the method returns null.
                    if (!string.IsNullOrEmpty(tabPath))
                    {
                        tab = string.IsNullOrEmpty(alias)
                            ? Session.Current.Catalog.OpenTable(tabPath)
                            : Session.Current.Catalog.OpenTable(tabPath, alias);
                    }
            }
            catch (Exception ex)
            {
                MessageBox.Show($"Table {tabPath} not opened: {ex.Message}");
            }
        }

        if (tab != null)
        {
           // tabPath here may be the path picked in the dialog rather than the one passed in.
           pro.Print($"Table {tabPath} opened as {tab.Alias}");
        }
            return tab;
    }

        
        private void CreateTempTable(object sender, RoutedEventArgs e) {
            try {
            // Copies the current selection into a temporary table under a fixed name, then reads
            // its row count and data table.
            var tmpTable = Globals.Info.DataGis.CreateTempTableFromSelection("tmpKartei_0_1");
            var i=tmpTable.Rows.Count;
            var dt = tmpTable.GetDataTable();
            // Opens a MapBasic Browse window on every column of the new temporary table.
            Globals.Info.DataGis.Execute($"browse * from {tmpTable.Name}",true);
            }
            catch (Exception exception)
            {
                // The exception is written to the console and then rethrown with its original
                // stack trace.
                Console.WriteLine(exception);
                throw;
            }

        }
    }
    }
