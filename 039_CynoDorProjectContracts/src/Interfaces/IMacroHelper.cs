/*
 * Contract for running macros, adding, removing and refreshing their ribbon entries, and
 * refreshing the macro assistant through a method and a matching event.
 */
using System;
using CynoDor.Project.Contracts.Entities;

namespace CynoDor.Project.Contracts.Interfaces
{
    public interface IMacroHelper
    {
        void RefreshMacroAssistant();
        event EventHandler RefreshMacroAssistantEvent;
        bool AddMacroToRibbon(Macro macro, Group group);
        bool RemoveMacroFromRibbon(Macro macro);
        bool RefreshMacroInRibbon(Macro macroId, Group group);
        bool RunMacro(Macro macro);

        #region Missing Macro Button
        /// <summary>
        /// Of the getters in this region, only GetMapTheme returns an entity; the others return
        /// strings.
        /// </summary>
        IContentEntity GetMapTheme();
        string GetMapStyle();
        string GetNamedView();
        string GetWindowSet();
        #endregion
    }
}
