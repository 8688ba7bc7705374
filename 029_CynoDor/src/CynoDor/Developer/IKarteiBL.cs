/*
 * Defines the business-logic surface that one dialog exposes to plug-in code. It offers getters
 * for the control, dialog and application descriptions and for selection names. Its methods read
 * and change control values, read-only state, visibility, focus and refresh, each keyed by control
 * ID, trigger number or database column. Its events are named for points before and after opening,
 * setting, applying data, deleting and closing. Handlers whose delegate has a ref parameter can
 * answer back: a ref bool can stop a step, and ref strings can replace a value or a name.
 */
using System;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CynoDor.Developer
{
    [ComVisible(false)]
    public interface IKarteiBL
    {
        #region EventHandler

        /// <summary>
        /// A handler answers by setting disable. As with every ref parameter here, when there are
        /// several subscribers each one sees the value left by the one before, so the last writer
        /// wins.
        /// </summary>
        public delegate void DisableNoDialogOpenUpdateEventHandler(ref bool disable);

        public delegate void CheckBoxExecuteEventHandler(IGCFControlInfo ctlInfo, bool value);

        /// <summary>
        /// This pattern is shared by all the cancel delegates: the raiser passes its own bool by
        /// reference, so a handler's true is visible to the raiser after the call.
        /// </summary>
        public delegate void DialogOKEventHandler(ref bool cancel);

        public delegate void AfterDialogDataRefreshedEventHandler();

        public delegate void BeforeDialogOpenEventHandler(ref bool cancel);

        public delegate void AfterDialogOpenEventHandler();

        public delegate void BeforeDialogSetEventHandler();

        public delegate void AfterDialogSetEventHandler();

        public delegate void NewAutoKeyValueSetEventHandler();

        public delegate void NewSubObjectExecuteEventHandler();

        public delegate void BeforeObjectDeleteEventHandler(ref bool cancel);

        /// <summary>
        /// SaveDataEventArgs is a struct, so without ref a handler would change only its own copy.
        /// The ref lets changes to cancel, senderFunction and dataHasChanges reach the raiser.
        /// </summary>
        public delegate void BeforeDataAppliedEventHandler(ref SaveDataEventArgs e);

        public delegate void AfterDataAppliedEventHandler();

        public delegate void BeforeSubDataSelectionsCreatedEventHandler();

        public delegate void AfterSelectionsCreatedEventHandler(ref bool reload);

        /// <summary>
        /// Handlers may rewrite newValue or set cancel; the After counterpart takes the string by
        /// value, so it can only observe the value.
        /// </summary>
        public delegate void BeforeSetDataValueEventHandler(IGCFControlInfo controlInfo, ref string newValue, ref bool cancel);

        public delegate void AfterSetDataValueEventHandler(IGCFControlInfo controlInfo, string newValue);

        public delegate void BeforeSetTableDataValueEventHandler(IGCFControlInfo controlInfo, DataRow valRow, ref bool cancel);

        public delegate void AfterSetTableDataValueEventHandler(IGCFControlInfo controlInfo, DataRow valRow);

        public delegate void AfterDialogClosedEventHandler();

        /// <summary>
        /// AddDataEventArgs is likewise a struct passed by ref, so a changed cancel field reaches
        /// the raiser.
        /// </summary>
        public delegate void AddNewDialogBoxValueEventHandler(IGCFControlInfo controlInfo, string selName, ref AddDataEventArgs e);

        public delegate void SpecialSelectExecuteEventHandler(string specialLink, string selectionName);

        /// <summary>
        /// The table name comes back through the ref string; a handler that leaves it untouched
        /// keeps whatever the raiser passed in.
        /// </summary>
        public delegate void SpecialSelectGetVonTabEventHandler(string specialLink, ref string vonTabName);

        public delegate void SpecialSelectGetNachTabEventHandler(string specialLink, ref string nachTabName);

        public delegate void SpecialButtonGetEnabledEventHandler(IGCFControlInfo ctlInfo, ref bool enabled);

        public delegate void SpecialButtonGetCaptionEventHandler(IGCFControlInfo ctlInfo, ref string caption);

        public delegate void SpecialButtonExecuteEventHandler(IGCFControlInfo ctlInfo);

        #endregion

        #region ReadOnly Properties

        IGCFInfo GetGCF();

        IGCFDialogInfo GetDialogInfo();

        int GetDialogLevel();

        IGCFApplicationInfo GetApplicationInfo();

        string GetSelectionNameMain();

        string GetSelectionNameCurrent();

        string GetSelectionNameGrafik();

        string GetSelectionNameCurrentGrafik();

        /// <summary>
        /// The overloads resolve a control either from its descriptor or from its long ID.
        /// </summary>
        string GetSelectionNameControl(IGCFControlInfo ctlInfo);

        string GetSelectionNameControl(long ctlID);

        string GetSelectionNameFromBaseTable(string baseTableName);

        string GetBaseTableNameFromSelectionName(string selName);

        int DataPosition { get; }

        int DataCount { get; }

        CynoDor.Gis.IGisMain MainGIS { get; }

        CynoDor.Gis.IGisApplication ApplicationGIS { get; }

        CynoDor.Gis.IGisData DataGIS { get; }

        #endregion

        #region Methods

        /// <summary>
        /// exMsg is passed by ref, so a message the implementation assigns is visible to the caller
        /// afterwards. The value is always passed as a string, whatever the control.
        /// </summary>
        void SetControlValueByID(long ctlID, string value, ref string exMsg);

        void SetControlValueByTrigger(int trigger, string value, ref string exMsg);

        void SetControlValueByDBSpalte(string dbSpalte, string value, ref string exMsg);

        string GetControlValueByID(long ctlID);

        string GetControlValueByTrigger(int trigger);

        string GetControlValueByDBSpalte(string dbSpalte);


        void SetControlReadOnlyByID(long ctlID, bool value);

        void SetControlReadOnlyByTrigger(int trigger, bool value);

        /// <summary>
        /// dialogId is an int here, while IGCFDialogInfo.ID and IGCFControlInfo.DialogID are long,
        /// so values taken from those must be converted.
        /// </summary>
        void SetControlReadOnlyByDialogId(int dialogId, bool value);

        void SetControlReadOnlyByDBSpalte(string dbSpalte, bool value);


        void SetControlVisibleByID(long ctlID, bool visible);

        void SetControlVisibleByTrigger(int trigger, bool visible);

        void SetControlVisibleByDBSpalte(string dbSpalte, bool visible);


        void ApplyData();

        void ShowMapBasicAutokartei();

        DataTable GetBackgroundDataTable(string tableName);


        void SetControlFocusByID(long ctlID);

        void SetControlFocusByTrigger(int trigger);

        void SetControlFocusByDBSpalte(string dbSpalte);

        void SetControlRefreshByID(long ctlID);

        void SetControlRefreshByTrigger(int trigger);

        void SetControlRefreshByDBSpalte(string dbSpalte);

        void DialogRefresh();

        void SetDialogTitleByDialogId(int dialogId, string value, bool replace);

        void ExecutePlugInFunction(string functionName);

        #endregion

        #region Struct SenderFunctionEnum and SaveDataEventArgs and AddDataEventArgs

        /// <summary>
        /// Members carry implicit numbers in declaration order, from 0 (None) to 14
        /// (SaveOuterDialog), so inserting a member in the middle shifts every later number.
        /// </summary>
        public enum SenderFunctionEnum
        {
            None,
            OKClicked,
            ApplyClicked,
            DeleteClicked,
            ApplyData,
            FetchRecord,
            FetchFirstRecord,
            FetchNextRecord,
            FetchPrevRecord,
            FetchLastRecord,
            SaveInnerDialog,
            CloseControl,
            LinkBoxDataChanged,
            AddDialogBoxValue,
            SaveOuterDialog
        }

        /// <summary>
        /// The fields are mutable; a default instance has cancel false, senderFunction None and
        /// dataHasChanges false.
        /// </summary>
        public struct SaveDataEventArgs
        {
            public bool cancel;
            public SenderFunctionEnum senderFunction;
            public bool dataHasChanges;
        }

        public struct AddDataEventArgs
        {
            public bool cancel;
            public SenderFunctionEnum senderFunction;
        }

        #endregion

        #region Events

        /// <summary>
        /// Subscribers are invoked in subscription order and all share the raiser's ref arguments.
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


        #endregion

        /// <summary>
        /// Takes the control descriptor, like the other per-control calls, and returns the path as
        /// a string.
        /// </summary>
        string GetDocumentBoxFilePath(IGCFControlInfo ctlInfo);
    }
}
