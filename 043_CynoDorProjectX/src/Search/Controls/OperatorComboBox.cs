/*
 * Extends the WPF combo box with two dependency properties: a content margin that defaults to zero
 * thickness and a border flag that defaults to false. The class never reads either value itself,
 * so they only take effect through styles or templates that bind to them.
 */
using System.Windows;
using System.Windows.Controls;

namespace CynoDor.ProjectX.Search.Controls
{
	class OperatorComboBox : ComboBox
	{

		#region ContentMargin Property
		public Thickness ContentMargin
		{
			get => (Thickness)GetValue(ContentMarginProperty);
			set => SetValue(ContentMarginProperty, value);
		}
		/// <summary>
		/// Registered as a dependency property so it can be styled and bound; the CLR wrapper above
		/// only forwards to GetValue and SetValue.
		/// </summary>
		public static readonly DependencyProperty ContentMarginProperty = DependencyProperty.Register(
			"ContentMargin",
			typeof(Thickness),
			typeof(OperatorComboBox),
			new PropertyMetadata(new Thickness())
		);
		#endregion

		#region HasBorder Property

		public bool HasBorder
		{
			get => (bool)GetValue(HasBorderProperty);
			set => SetValue(HasBorderProperty, value);
		}
		public static readonly DependencyProperty HasBorderProperty = DependencyProperty.Register(
			"HasBorder",
			typeof(bool),
			typeof(OperatorComboBox),
			new PropertyMetadata(false)
		);
		#endregion
	}
}
