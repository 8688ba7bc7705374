/*
 * An autocomplete combo box that raises Search when the user presses Enter, picks an item with the
 * mouse, or closes the drop-down after the text changed. It records in the SearchStatus dependency
 * property whether the current text has been searched. The template's SearchButton acts as a
 * toggle: when the status is None it searches, and when it is Searched it raises Clear and empties
 * the text. Any edit in the template's editable text box resets the status to None, which switches
 * the button back to searching. Two boolean dependency properties, both defaulting to true, turn
 * the Enter and selection triggers on or off.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using CynoDor.Project.Management.Shared;
using CynoDor.Project.Management.Shared.Types.Search;
using CynoDor.SharedUI.AutoComplete.Controls;
using CynoDor.SharedUI.AutoComplete.Core;

namespace CynoDor.ProjectX.Search.Controls
{
	public class SearchInputControl : AutoCompleteComboBox
	{
		#region Types

		public delegate void SearchEventHandler();

		public delegate void ClearEventHandler();
		#endregion

		#region Dependencies

		/// <summary>
		/// Registered under the name "SearchStatus" although the field is SearchedProperty;
		/// bindings and styles refer to the registered name, which matches the CLR property below.
		/// </summary>
		public static readonly DependencyProperty SearchedProperty = DependencyProperty.Register(
			"SearchStatus",
			typeof(SearchStatus),
			typeof(SearchInputControl),
			new FrameworkPropertyMetadata(SearchStatus.None)
		);
    
		public static readonly DependencyProperty SearchButtonVisibleProperty = DependencyProperty.Register(
			"SearchButtonVisible",
			typeof(bool),
			typeof(SearchInputControl),
			new FrameworkPropertyMetadata(true)
		);
    
		public static readonly DependencyProperty SearchOnSelectProperty = DependencyProperty.Register(
			"SearchOnSelect",
			typeof(bool),
			typeof(SearchInputControl),
			new FrameworkPropertyMetadata(true)
		);
    
		public static readonly DependencyProperty SearchOnEnterProperty = DependencyProperty.Register(
			"SearchOnEnter",
			typeof(bool),
			typeof(SearchInputControl),
			new FrameworkPropertyMetadata(true)
		);
		#endregion
    
		#region Events

		public event SearchEventHandler Search;

		public event ClearEventHandler Clear;
		#endregion

		#region Controls

		private Button SearchButton
		{
			get;
			set;
		}

		#endregion

		#region Properties

		private TextBox InputTextBox
		{
			get;
			set;
		}

    private bool HasContent
    {
      get => Text.IsNotEmpty();
    }

		public SearchStatus SearchStatus
		{
			get => (SearchStatus)GetValue(SearchedProperty);
		  set => SetValue(SearchedProperty, value);
		}

		public bool SearchButtonVisible
		{
			get => Convert.ToBoolean(GetValue(SearchButtonVisibleProperty));
		set => SetValue(SearchButtonVisibleProperty, value);
		}

		public bool SearchOnSelect
		{
			get => Convert.ToBoolean(GetValue(SearchOnSelectProperty));
		  set => SetValue(SearchOnSelectProperty, value);
		}

		public bool SearchOnEnter
		{
			get => Convert.ToBoolean(GetValue(SearchOnEnterProperty));
		  set => SetValue(SearchOnEnterProperty, value);
		}
		#endregion

		#region Initalize the Dependency Properties

		/// <summary>
		/// Both template parts are looked up by name and may be absent; without them the button
		/// click and text-change hooks are simply not attached.
		/// </summary>
		public override void OnApplyTemplate()
		{
			base.OnApplyTemplate();
			SearchButton = GetTemplateChild("SearchButton") as Button;
			InputTextBox = GetTemplateChild("PART_EditableTextBox") as TextBox;

			if (SearchButton != null) SearchButton.Click += (i, j) => SearchExecute();
			if (InputTextBox != null) InputTextBox.TextChanged += TextBoxTextChanged;
		}
		#endregion
    
    #region Control States

    /// <summary>
    /// Does nothing on empty text, then toggles. Example: type "abc" and click, so Search is raised
    /// and the status becomes Searched; click again, so Clear is raised, the text becomes "" and
    /// the status returns to None.
    /// </summary>
    private void SearchExecute()
    {
      if (!HasContent) return;
		  switch (SearchStatus)
		  {
		    case SearchStatus.None:
		      Search?.Invoke();
		      SearchStatus = SearchStatus.Searched;
		      break;
		    case SearchStatus.Searched:
		      Clear?.Invoke();
		      // Emptying the text also fires TextBoxTextChanged, which already sets None; the
		      // assignment below keeps the result independent of that handler.
		      Text = "";
		      SearchStatus = SearchStatus.None;
		      break;
		  }
		}

		/// <summary>
		/// Shared by Enter, drop-down close and mouse selection; unlike the button, it runs even
		/// when the text is empty and never clears.
		/// </summary>
		private void DoSearch()
		{
			Search?.Invoke();
			SearchStatus = SearchStatus.Searched;
		}

		private void DoClearSearch()
		{
			Clear?.Invoke();
			Text = "";
			SearchStatus = SearchStatus.None;
		}
		#endregion

		#region Constructors

		public SearchInputControl()
		{
			KeyUp += SearchInputControl_KeyUp;
		}
		#endregion



		#region Events

		/// <summary>
		/// Exceptions thrown by Search handlers are caught here and passed to
		/// Globals.InfoDev.Message.Show, so they do not escape the key event.
		/// </summary>
		private void SearchInputControl_KeyUp(object sender, KeyEventArgs e)
		{
			try
			{
				if (SearchOnEnter && e.Key == Key.Return) DoSearch();
			}
			catch (Exception ex)
			{
				Globals.InfoDev.Message.Show(ex);
			}
		}

		private void TextBoxTextChanged(object sender, TextChangedEventArgs e)
		{
			SearchStatus = SearchStatus.None;
		}

	  /// <summary>
	  /// Text captured when the drop-down opens and compared on close. Example: open with "Ber",
	  /// pick "Berlin", then close; the texts differ, so a search runs. Closing without a pick
	  /// leaves them equal, and nothing happens.
	  /// </summary>
	  private string _dropText;

		protected override void OnDropDownOpened(EventArgs e)
		{
			base.OnDropDownOpened(e);
			_dropText = Text;
		}

	  protected override void OnDropDownClosed(EventArgs e)
	  {
	    base.OnDropDownClosed(e);
	    if (SearchOnSelect && _dropText != Text)
	    {
	      DoSearch();
	    }
    }

    /// <summary>
    /// Searches on any mouse pick when SearchOnSelect is set, even if the picked text equals the
    /// current one.
    /// </summary>
    protected override void OnAutoCompleteMouseSelected(object sender, ItemSelectedEventArgs args)
    {
      try
      {
        if (SearchOnSelect) DoSearch();
      }
      catch (Exception ex)
      {
        Globals.InfoDev.Message.Show(ex);
      }
    }
    #endregion

    
  }
}
