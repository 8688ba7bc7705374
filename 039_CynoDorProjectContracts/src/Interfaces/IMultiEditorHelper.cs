/*
 * Ribbon contract for multi-editors, in the same add, remove and refresh shape as the macro
 * helper. It also shows table settings for a table id over an owner WPF Window.
 */
using System;
using System.Windows;
using CynoDor.Project.Contracts.Entities;

namespace CynoDor.Project.Contracts.Interfaces
{
    public interface IMultiEditorHelper
    {
        bool AddMultiEditorToRibbon(MultiEditor multiEditor, Group @group);
        bool RemoveMultiEditorFromRibbon(MultiEditor multiEditor);
        bool RefreshMultiEditorInRibbon(MultiEditor multiEditor, Group @group);
        bool RefreshMultiEditors();
        bool ShowTableSettings(Guid tableId, Window owner);
    }
}
