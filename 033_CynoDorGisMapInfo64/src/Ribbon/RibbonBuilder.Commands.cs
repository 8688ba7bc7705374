/*
 * Turns the requirement flags of one ribbon button into a command whose enable check reads the
 * live MapInfo state of this class. Each branch builds a DelegateCommand from the button's
 * CmdControlInfo, the shared OnButtonClick handler and the calling string, then wraps it with
 * CommandAdapters.ViewToContractAdapter. The branches differ only in the predicate, which combines
 * the shared members TableOpen, HasEditableLayer, EditableLayer, HasSelection, SelectionBaseTable,
 * SelectionEditable, FrontWindowType and TableOpenInFrontMapper. A RequiresTable value of "*"
 * stands for any open table, and any other value names one table alias.
 */
using CynoDor.Gis.MapInfo64.Command;
using CynoDor.Gis.MapInfo64.Serializer;
using MapInfo.Types;
using System.ComponentModel;
using System.Linq;

namespace CynoDor.Gis.MapInfo64.Ribbon
{
  /// <summary>
  /// Klasse für die Erzeugung der individuellen Ribbon-Umgebung
  /// </summary>
  public partial class RibbonBuilder
  {
    #region private methods

    /// <summary>
    /// Liefert eine Instanz der <see cref="ContractDelegateCommand"/>-Klasse zurück
    /// </summary>
    /// <param name="control">Die Metainformation über den Ribbon-Button</param>
    /// <returns>Eine Instanz der <see cref="ContractDelegateCommand"/>-Klasse</returns>
    private ICommandContract GetDelegateCommand(Control control, string calling)
    {
      // The switch compares the whole flag value, so a combination enables a predicate only if
      // exactly that combination has a case; for example, Mappable | Selection | Table is not
      // listed and falls through to default.
      switch (control.RequireFlags)
      {
        #region Kein Ereigniss erforderlich

        // No predicate is passed here, so this branch uses the three-argument DelegateCommand
        // constructor, the same one as the default branch.
        case Control.RequireFlagsEnum.None:
        {
            // CmdControlInfo.FromControl carries the button's metadata into the command, and
            // OnButtonClick is the single execute handler shared by every button this method
            // builds.
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, calling));
        }

        #endregion

        #region Mindestens 1 Layer in TableOpen ist "mappable"

        // The lambdas read TableOpen and the other members each time they are evaluated, not when
        // the command is built; with no open tables Any returns false.
        case Control.RequireFlagsEnum.Mappable:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo => TableOpen.Any(t => t.IsMappable)
            , calling));
        }

        #endregion

        #region EditableLayer ist nicht "null"

        // Only HasEditableLayer is tested; which table is editable does not matter in this branch.
        case Control.RequireFlagsEnum.Editable:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo => HasEditableLayer
            , calling));
        }

        #endregion

        #region TableOpen ist nicht "Null" oder Leer

        // With a table name, the button needs an open table with that alias; for example,
        // RequiresTable "Parcels" is true only while a table aliased Parcels is in TableOpen. With
        // "*", any open table is enough.
        case Control.RequireFlagsEnum.Table:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo =>
            {
                // control is captured by the lambda, so RequiresTable is read at every evaluation.
                if (!control.RequiresTable.IsEqual("*"))
                  return TableOpen.Any(t => t.Alias.IsEqual(control.RequiresTable));
                else
                  return TableOpen.Count > 0;
            },
            calling));
        }

        #endregion

        #region EditableLayer enthält TableOpen.Alias

        // A named table must both be open and be the current EditableLayer; with "*" the check
        // needs at least one open table plus any editable layer.
        case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Table:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo =>
              {
                  // Both conditions must hold for the same name: an editable layer with a
                  // different alias gives false even if the named table is open.
                  if (!control.RequiresTable.IsEqual("*"))
                      return TableOpen.Any(t => t.Alias.IsEqual(control.RequiresTable)) && EditableLayer.IsEqual(control.RequiresTable);
                  else
                      return (TableOpen.Count > 0) && HasEditableLayer;
              },
              calling));
        }

        #endregion

        #region Mindestens 1 Layer in TableOpen und es ist "mappable" 

        // With a name, alias and mappability are tested on the same table, so an open but
        // non-mappable table of that name gives false.
        case Control.RequireFlagsEnum.Mappable | Control.RequireFlagsEnum.Table:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo =>
              {
                  // With "*" any single mappable open table is enough.
                  if (!control.RequiresTable.IsEqual("*"))
                      return TableOpen.Any(t => t.Alias.IsEqual(control.RequiresTable) &&  t?.IsMappable == true);
                  else
                      return TableOpen.Count > 0 && TableOpen.Any(t => t?.IsMappable == true);
              },
              calling));
        }

        #endregion

        #region Mindestens 1 ReadOnly Layer in TableOpen ist vorhanden

        // Like the mappable branch, but tests IsReadOnly: a named table must be open and
        // read-only, and "*" needs at least one read-only open table.
        case Control.RequireFlagsEnum.ReadOnly | Control.RequireFlagsEnum.Table:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo =>
              {
                if (!control.RequiresTable.IsEqual("*"))
                  return TableOpen.Any(t => t.Alias.IsEqual(control.RequiresTable) && t.IsReadOnly);
                else
                  return TableOpen.Count > 0 && TableOpen.Any(t => t.IsReadOnly);
              },
              calling));
        }

        #endregion

        #region Selection.Alias darf kein NULL sein bzw. es existiert ein Layer mit den Name

        // Only HasSelection is tested; neither table nor window type is checked.
        case Control.RequireFlagsEnum.Selection:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo => HasSelection
            , calling));
        }

        // The selection's base table must match the alias of an open table that is mappable; if
        // SelectionBaseTable matches no open alias the result is false.
        case Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Mappable:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo => TableOpen.Any(t => t.IsMappable && t.Alias.IsEqual(SelectionBaseTable))
            , calling));
        }

        // Same match as above, but the matched table must be read-only instead of mappable.
        case Control.RequireFlagsEnum.ReadOnly | Control.RequireFlagsEnum.Selection:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo => TableOpen.Any(t => t.IsReadOnly && t.Alias.IsEqual(SelectionBaseTable))
            , calling));
        }

        // SelectionEditable alone decides; no table name or window type is involved.
        case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Selection:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo => SelectionEditable
            , calling));
        }

        // Note the inverted test order: "*" is checked first here. A named table is compared with
        // SelectionBaseTable only, without a lookup in TableOpen.
        case Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Table:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo =>
              {
                  // Example: RequiresTable "Roads" with a selection from Roads gives true; a
                  // selection from any other table gives false.
                  if (control.RequiresTable.IsEqual("*"))
                      return TableOpen.Count > 0 && HasSelection;
                  else
                      return HasSelection && SelectionBaseTable.IsEqual(control.RequiresTable);
              },
              calling));
        }

        // Same structure as the selection-and-table branch, with SelectionEditable in place of
        // HasSelection.
        case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Table:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo =>
              {
                  if (control.RequiresTable.IsEqual("*"))
                      return TableOpen.Count > 0 && SelectionEditable;
                  else
                      return SelectionEditable && SelectionBaseTable.IsEqual(control.RequiresTable);
              },
              calling));
        }

        #endregion

        #region FrontWindow == Browser oder Legend

        // The browser flag accepts two window types: a Browser or a LegendWindow in front both
        // count.
        case Control.RequireFlagsEnum.FrontWindowBrowser:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo => FrontWindowType == WindowType.Browser || FrontWindowType == WindowType.LegendWindow
            , calling));
        }

        // Front window must be a browser or legend window, and a selection must exist.
        case Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.FrontWindowBrowser:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo => (FrontWindowType == WindowType.Browser || FrontWindowType == WindowType.LegendWindow) && HasSelection
            , calling));
        }

        // Front window must be a browser or legend window, and the selection must be editable.
        case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.FrontWindowBrowser:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo => (FrontWindowType == WindowType.Browser || FrontWindowType == WindowType.LegendWindow) && SelectionEditable
            , calling));
        }

        // With "*" this needs an open table, a browser or legend window in front and a selection;
        // with a name, the selection's base table must equal RequiresTable.
        case Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Table | Control.RequireFlagsEnum.FrontWindowBrowser:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo =>
              {
                  if (control.RequiresTable.IsEqual("*"))
                      return TableOpen.Count > 0 && (FrontWindowType == WindowType.Browser || FrontWindowType == WindowType.LegendWindow) && HasSelection;
                  else
                      return (FrontWindowType == WindowType.Browser || FrontWindowType == WindowType.LegendWindow) && HasSelection && SelectionBaseTable.IsEqual(control.RequiresTable);
              },
              calling));
        }

        // Same as the previous branch, with SelectionEditable in place of HasSelection.
        case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Table | Control.RequireFlagsEnum.FrontWindowBrowser:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo =>
              {
                  if (control.RequiresTable.IsEqual("*"))
                      return TableOpen.Count > 0 && (FrontWindowType == WindowType.Browser || FrontWindowType == WindowType.LegendWindow) && SelectionEditable;
                  else
                      return (FrontWindowType == WindowType.Browser || FrontWindowType == WindowType.LegendWindow) && SelectionEditable && SelectionBaseTable.IsEqual(control.RequiresTable);
              },
              calling));
        }

        #endregion

        #region FrontWindow == Layout

        // Only the front window type is tested; a Layout window must be in front.
        case Control.RequireFlagsEnum.FrontWindowLayout:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo => FrontWindowType == WindowType.Layout
            , calling));
        }

        // A Layout window in front plus an existing selection.
        case Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.FrontWindowLayout:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo => FrontWindowType == WindowType.Layout && HasSelection
            , calling));
        }

        // A Layout window in front plus an editable selection.
        case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.FrontWindowLayout:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo => FrontWindowType == WindowType.Layout && SelectionEditable
            , calling));
        }

        // The wildcard line relies on precedence: && binds tighter than ?:, so it reads
        // (TableOpen.Count > 0 && front is Layout) ? HasSelection : false, which is true only when
        // all three hold.
        case Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Table | Control.RequireFlagsEnum.FrontWindowLayout:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo =>
              {
                  // Example: two open tables, Layout in front, HasSelection true gives true; with
                  // a Map in front the condition is false and the ternary returns false.
                  if (control.RequiresTable.IsEqual("*"))
                      return TableOpen.Count > 0 && FrontWindowType == WindowType.Layout ? HasSelection : false;
                  else
                      return FrontWindowType == WindowType.Layout && HasSelection && SelectionBaseTable.IsEqual(control.RequiresTable);
              },
              calling));
        }

        // Same precedence pattern as above, with SelectionEditable as the value returned when
        // tables are open and a Layout is in front.
        case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Table | Control.RequireFlagsEnum.FrontWindowLayout:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo =>
              {
                  if (control.RequiresTable.IsEqual("*"))
                      return TableOpen.Count > 0 && FrontWindowType == WindowType.Layout ? SelectionEditable : false;
                  else
                      return FrontWindowType == WindowType.Layout && SelectionEditable && SelectionBaseTable.IsEqual(control.RequiresTable);
              },
              calling));
        }

        #endregion

        #region FrontWindow == MapWindow

        // True only while a Map window is in front.
        case Control.RequireFlagsEnum.FrontWindowMap:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo => FrontWindowType == WindowType.Map
            , calling));
        }

        // Only the front window type is tested here; no open table is checked for mappability.
        case Control.RequireFlagsEnum.Mappable | Control.RequireFlagsEnum.FrontWindowMap:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo => FrontWindowType == WindowType.Map
            , calling));
        }

        // Any front window other than a Map returns false before any table lookup.
        case Control.RequireFlagsEnum.Table | Control.RequireFlagsEnum.FrontWindowMap:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo =>
              {
                  // A named table is looked up in TableOpenInFrontMapper, the names compared with
                  // IsEqual, while "*" only needs any open table in TableOpen, whether or not it
                  // is in the front map.
                  if (FrontWindowType == WindowType.Map)
                  {
                      if (!control.RequiresTable.IsEqual("*"))
                          return TableOpenInFrontMapper.Any(t => t.IsEqual(control.RequiresTable));
                      else
                          return TableOpen.Count > 0;
                  }
                  else
                  {
                      return false;
                  }
              },
              calling));
        }

        // A named table must be the EditableLayer while a Map is in front; TableOpen is not
        // consulted for the named case. With "*" it needs an open table, a Map in front and any
        // editable layer.
        case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Table | Control.RequireFlagsEnum.FrontWindowMap:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo =>
              {
                  // The else-if folds the wildcard and map checks into one test, so "*" without
                  // open tables or without a Map in front falls to the final false.
                  if (!control.RequiresTable.IsEqual("*"))
                      return FrontWindowType == WindowType.Map && EditableLayer.IsEqual(control.RequiresTable);
                  else if (TableOpen.Count > 0 && FrontWindowType == WindowType.Map)
                      return HasEditableLayer;
                  else
                      return false;
              },
              calling));
        }

        // A Map in front plus an existing selection.
        case Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.FrontWindowMap:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo => FrontWindowType == WindowType.Map && HasSelection
            , calling));
        }

        // A Map in front plus an editable selection.
        case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.FrontWindowMap:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo => FrontWindowType == WindowType.Map && SelectionEditable
            , calling));
        }

        // With a name, the selection's base table must equal RequiresTable while a Map is in
        // front; with "*", an open table and a Map in front are required before HasSelection is
        // returned.
        case Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Table | Control.RequireFlagsEnum.FrontWindowMap:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo =>
              {
                  if (!control.RequiresTable.IsEqual("*"))
                      return FrontWindowType == WindowType.Map && HasSelection && SelectionBaseTable.IsEqual(control.RequiresTable);
                  else if (TableOpen.Count > 0 && FrontWindowType == WindowType.Map)
                      return HasSelection;
                  else
                      return false;
              },
              calling));
        }

        // Same layout as the previous branch, with SelectionEditable in place of HasSelection.
        case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Table | Control.RequireFlagsEnum.FrontWindowMap:
        {
            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
              cmdControlInfo =>
              {
                  if (!control.RequiresTable.IsEqual("*"))
                      return FrontWindowType == WindowType.Map && SelectionEditable && SelectionBaseTable.IsEqual(control.RequiresTable);
                  else if (TableOpen.Count > 0 && FrontWindowType == WindowType.Map)
                      return SelectionEditable;
                  else
                      return false;
              },
              calling));
        }

        #endregion

        // Every flag combination without its own case, such as ReadOnly alone, ends here and gets
        // a command without a predicate, built like the None branch.
        default:
        return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, calling));
      }
    }
    #endregion
  }
}
