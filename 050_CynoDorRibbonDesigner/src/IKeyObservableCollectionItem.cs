/*
 * Items implementing this expose one read-only key of generic type TKey.
 */
namespace CynoDor.RibbonDesigner
{
    public interface IKeyObservableCollectionItem<TKey>
    {
        TKey Key { get; }
    }
}
