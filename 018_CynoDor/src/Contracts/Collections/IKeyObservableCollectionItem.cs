/*
 * Exposes a key of a caller-chosen type that identifies the item.
 */
namespace CynoDor.Contracts.Collections
{
  public interface IKeyObservableCollectionItem<TKey>
  {
    TKey Key { get; }
  }
}
