/*
 * Exposes a dialog to plug-in code: record position and count, GIS and configuration access,
 * selection names, and value, read-only, visibility, focus and refresh operations on controls. A
 * control is found by id, by trigger number or by database column name, so each operation comes in
 * parallel methods. Nested delegates and the events built on them let handlers watch steps of
 * opening, setting data, saving and deleting, and veto or rewrite many of them through ref
 * parameters.
 */
using CynoDor.Contracts.Gis;
using System;
using System.Data;
using System.Runtime.InteropServices;

namespace CynoDor.Contracts.Developer
{
  [CLSCompliant(true), ComVisible(false)]
  public interface IKarteiBl
  {
    /// <summary>
    /// Both counts are get-only; nothing in this interface moves the current record position.
    /// </summary>
    int DataPosition { get; }
    int DataCount { get; }
    IGisMain MainGis { get; }
    IGisApplication ApplicationGis { get; }
    IGisData DataGis { get; }
    IGcfInfo Gcf { get; }
    IGcfDialogInfo GetDialogInfo();
    int GetDialogLevel();
    IGcfFApplicationInfo GetApplicationInfo();
    string GetSelectionNameMain();
    string GetSelectionNameCurrent();
    string GetSelectionNameGrafik();
    string GetSelectionNameCurrentGrafik();
    /// <summary>
    /// Two overloads: one takes the control description, the other just its id, for callers without
    /// an IGcfControlInfo.
    /// </summary>
    string GetSelectionNameControl(IGcfControlInfo ctlInfo);
    string GetSelectionNameControl(long ctlId);
    string GetSelectionNameFromBaseTable(string baseTableName);
    string GetBaseTableNameFromSelectionName(string selName);
    /// <summary>
    /// exMsg is ref, so the callee can put a new string into the caller's variable; C# requires
    /// that variable to be assigned before the call.
    /// </summary>
    void SetControlValueById(long ctlId, string value, ref string exMsg);
    void SetControlValueByTrigger(int trigger, string value, ref string exMsg);
    void SetControlValueByDBSpalte(string dbSpalte, string value, ref string exMsg);
    string GetControlValueById(long ctlId);
    string GetControlValueByTrigger(int trigger);
    string GetControlValueByDbSpalte(string dbSpalte);
    void SetControlReadOnlyById(long ctlId, bool value);
    void SetControlReadOnlyByTrigger(int trigger, bool value);
    /// <summary>
    /// dialogId is an int, while IGcfControlInfo.DialogId and IGcfDialogInfo.Id are long. Passing
    /// those needs an explicit cast, which in an unchecked context wraps values outside the int
    /// range.
    /// </summary>
    void SetControlReadOnlyByDialogId(int dialogId, bool value);
    void SetControlReadOnlyByDbSpalte(string dbSpalte, bool value);
    void SetControlVisibleById(long ctlId, bool visible);
    void SetControlVisibleByTrigger(int trigger, bool visible);
    void SetControlVisibleByDbSpalte(string dbSpalte, bool visible);
    void ApplyData();
    void ShowMapBasicAutokartei();
    DataTable GetBackgroundDataTable(string tableName);
    void SetControlFocusById(long ctlId);
    void SetControlFocusByTrigger(int trigger);
    void SetControlFocusByDbSpalte(string dbSpalte);
    void SetControlRefreshById(long ctlId);
    void SetControlRefreshByTrigger(int trigger);
    void SetControlRefreshByDbSpalte(string dbSpalte);
    void DialogRefresh();
    void SetDialogTitleByDialogId(int dialogId, string value, bool replace);
    void ExecutePlugInFunction(string functionName);

    /// <summary>
    /// This is a struct, so handlers take it by ref. Passed by value, a change to Cancel would land
    /// on a copy and never reach the code that raised the event.
    /// </summary>
    public struct AddDataEventArgs
    {
      public bool Cancel;
      public SenderFunctionEnum SenderFunction;
    }

    /// <summary>
    /// Delegates nested in an interface are named from outside with the interface prefix, as in
    /// IKarteiBl.AddNewDialogBoxValueEventHandler.
    /// </summary>
    public delegate void AddNewDialogBoxValueEventHandler(IGcfControlInfo controlInfo, string selName, ref AddDataEventArgs e);

    public delegate void AfterDataAppliedEventHandler();

    public delegate void AfterDialogClosedEventHandler();

    public delegate void AfterDialogDataRefreshedEventHandler();

    public delegate void AfterDialogOpenEventHandler();

    public delegate void AfterDialogSetEventHandler();

    public delegate void AfterSelectionsCreatedEventHandler(ref bool reload);

    public delegate void AfterSetDataValueEventHandler(IGcfControlInfo controlInfo, string newValue);

    public delegate void AfterSetTableDataValueEventHandler(IGcfControlInfo controlInfo, DataRow valRow);

    public delegate void BeforeDataAppliedEventHandler(ref SaveDataEventArgs e);

    public delegate void BeforeDialogOpenEventHandler(ref bool cancel);

    public delegate void BeforeDialogSetEventHandler();

    public delegate void BeforeObjectDeleteEventHandler(ref bool cancel);

    /// <summary>
    /// newValue and cancel are both ref, so a handler can rewrite the value or veto the change.
    /// With several subscribers, every handler gets the same variables in turn, so a later handler
    /// sees, and can undo, an earlier one's writes.
    /// </summary>
    public delegate void BeforeSetDataValueEventHandler(IGcfControlInfo controlInfo, ref string newValue, ref bool cancel);

    /// <summary>
    /// DataRow is a class, so handlers can change its fields in place even though the parameter is
    /// not ref.
    /// </summary>
    public delegate void BeforeSetTableDataValueEventHandler(IGcfControlInfo controlInfo, DataRow valRow, ref bool cancel);

    public delegate void BeforeSubDataSelectionsCreatedEventHandler();

    public delegate void CheckBoxExecuteEventHandler(IGcfControlInfo ctlInfo, bool value);

    /// <summary>
    /// Adds DataHasChanges to the AddDataEventArgs fields. BeforeDataAppliedEventHandler also takes
    /// it by ref, for the same reason: changes must not land on a copy.
    /// </summary>
    public struct SaveDataEventArgs
    {
      public bool Cancel;
      public SenderFunctionEnum SenderFunction;
      public bool DataHasChanges;
    }

    public delegate void DialogOKEventHandler(ref bool cancel);

    public delegate void DisableNoDialogOpenUpdateEventHandler(ref bool disable);

    public delegate void NewAutoKeyValueSetEventHandler();

    public delegate void NewSubObjectExecuteEventHandler();

    /// <summary>
    ///   Aufrufendes Formular
    /// </summary>
    public enum SenderFunctionEnum
    {
      /// <summary>
      /// Int-backed and numbered 0 to 14 without gaps, unlike the byte enums elsewhere; None is the
      /// zero default of an unset SenderFunction field.
      /// </summary>
      None = 0,
      OKClicked = 1,
      ApplyClicked = 2,
      DeleteClicked = 3,
      ApplyData = 4,
      FetchRecord = 5,
      FetchFirstRecord = 6,
      FetchNextRecord = 7,
      FetchPrevRecord = 8,
      FetchLastRecord = 9,
      SaveInnerDialog = 10,
      CloseControl = 11,
      LinkBoxDataChanged = 12,
      AddDialogBoxValue = 13,
      SaveOuterDialog = 14
    }

    public delegate void SpecialButtonExecuteEventHandler(IGcfControlInfo ctlInfo);

    /// <summary>
    /// caption and enabled are ref: a handler supplies the value, and a handler that assigns
    /// nothing leaves the caller's value as it was.
    /// </summary>
    public delegate void SpecialButtonGetCaptionEventHandler(IGcfControlInfo ctlInfo, ref string caption);

    public delegate void SpecialButtonGetEnabledEventHandler(IGcfControlInfo ctlInfo, ref bool enabled);

    public delegate void SpecialSelectExecuteEventHandler(string specialLink, string selectionName);

    /// <summary>
    /// The SpecialSelect delegates all take specialLink first; the two table getters hand their
    /// table name back through a ref string.
    /// </summary>
    public delegate void SpecialSelectGetNachTabEventHandler(string specialLink, ref string nachTabName);

    public delegate void SpecialSelectGetVonTabEventHandler(string specialLink, ref string vonTabName);

    #region "Events"

    /// <summary>
    /// The implementing object holds a reference to every subscriber until that subscriber detaches
    /// with -=, which keeps long-lived handlers reachable.
    /// </summary>
    event DisableNoDialogOpenUpdateEventHandler DisableNoDialogOpenUpdate;

    event CheckBoxExecuteEventHandler CheckBoxExecute;

    event DialogOKEventHandler DialogOK;

    event AfterDialogDataRefreshedEventHandler AfterDialogDataRefreshed;

    event BeforeDialogOpenEventHandler BeforeDialogOpen;

    event AfterDialogOpenEventHandler AfterDialogOpen;

    event BeforeDialogSetEventHandler BeforeDialogSet;

    event AfterDialogSetEventHandler AfterDialogSet;

    event NewAutoKeyValueSetEventHandler NewAutoKeyValueSet;

    event NewSubObjectExecuteEventHandler NewSubObjectExecute;

    event BeforeObjectDeleteEventHandler BeforeObjectDelete;

    event BeforeDataAppliedEventHandler BeforeDataApplied;

    event AfterDataAppliedEventHandler AfterDataApplied;

    event BeforeSubDataSelectionsCreatedEventHandler BeforeSubDataSelectionsCreated;

    event AfterSelectionsCreatedEventHandler AfterSelectionsCreated;

    event BeforeSetDataValueEventHandler BeforeSetDataValue;

    event AfterSetDataValueEventHandler AfterSetDataValue;

    event BeforeSetTableDataValueEventHandler BeforeSetTableDataValue;

    event AfterSetTableDataValueEventHandler AfterSetTableDataValue;

    event AfterDialogClosedEventHandler AfterDialogClosed;

    event AddNewDialogBoxValueEventHandler AddNewDialogBoxValue;

    event SpecialSelectExecuteEventHandler SpecialSelectExecute;

    event SpecialSelectGetVonTabEventHandler SpecialSelectGetVonTab;

    event SpecialSelectGetNachTabEventHandler SpecialSelectGetNachTab;

    event SpecialButtonGetEnabledEventHandler SpecialButtonGetEnabled;

    event SpecialButtonGetCaptionEventHandler SpecialButtonGetCaption;

    event SpecialButtonExecuteEventHandler SpecialButtonExecute;

    #endregion "Events"
    string GetDocumentBoxFilePath(IGcfControlInfo ctlInfo);
  }
}
