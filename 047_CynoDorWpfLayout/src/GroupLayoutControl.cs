/*
 * A headered content control with an extra Footer slot; both slots are dependency properties so
 * they can be bound and styled. The static constructor registers them and keys the default style
 * to this class.
 */
namespace CynoDor.Wpf.Layout
{
    using System.Windows;
    using System.Windows.Controls;

    /// <summary>
    /// Group超類。 這個類別由DialogLayoutControl使用
    /// </summary>
    public class GroupLayoutControl : HeaderedContentControl
    {
        /// <summary>
        /// Header相依屬性
        /// </summary>
        public static readonly DependencyProperty HeaderProperty;

        /// <summary>
        /// Footer相依屬性
        /// </summary>
        public static readonly DependencyProperty FooterProperty;

        /// <summary>
        /// 初始化靜態成員 
        /// </summary>
        static GroupLayoutControl()
        {
            // Registers a Header property distinct from HeaderedContentControl.HeaderProperty; the
            // hiding Header accessor below uses this one, so setting Header through a base-typed
            // reference stores a different value.
            HeaderProperty = DependencyProperty.Register("Header", typeof(object), typeof(GroupLayoutControl), new PropertyMetadata(null));
            FooterProperty = DependencyProperty.Register("Footer", typeof(object), typeof(GroupLayoutControl), new PropertyMetadata(null));
            // Makes WPF look up the default style under this type instead of using
            // HeaderedContentControl's.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(GroupLayoutControl), new FrameworkPropertyMetadata(typeof(GroupLayoutControl)));
        }

        /// <summary>
        /// Header
        /// </summary>
        public new object Header
        {
            get
            {
                return this.GetValue(HeaderProperty);
            }
            set
            {
                this.SetValue(HeaderProperty, value);
            }
        }
        /// <summary>
        /// Footer
        /// </summary>
        public object Footer
        {
            get
            {
                return this.GetValue(FooterProperty);
            }
            set
            {
                this.SetValue(FooterProperty, value);
            }
        }
    }
}
