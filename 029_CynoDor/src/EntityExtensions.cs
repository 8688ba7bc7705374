/// <summary>
/// Helpers for Entity Framework relationships: running an action over entities, loading a
/// collection or reference only when it is not yet loaded, and copying a sequence into an entity
/// collection. Each is a plain static method that takes its target as an argument.
/// </summary>
[System.Runtime.InteropServices.ComVisible(false)]
public static class EntityExtensions
{

    public static void ForEach<T>(System.Collections.Generic.IEnumerable<T> collection, System.Action<T> action)
        where T : class, System.Data.Objects.DataClasses.IEntityWithRelationships
    {
        foreach (T entity in collection)
            action(entity);
    }

    /// <summary>
    /// Load runs only while IsLoaded is false, so repeated calls do not query again, and the same
    /// collection is returned so the call can be chained.
    /// </summary>
    public static System.Data.Objects.DataClasses.EntityCollection<T> LazyLoad<T>(System.Data.Objects.DataClasses.EntityCollection<T> collection)
        where T : class, System.Data.Objects.DataClasses.IEntityWithRelationships
    {
        if (!collection.IsLoaded)
            collection.Load();
        return collection;
    }

    /// <summary>
    /// Loads the related entity only when it is not yet loaded; nothing is returned.
    /// </summary>
    public static void LazyLoad<T>(System.Data.Objects.DataClasses.EntityReference<T> reference)
        where T : class, System.Data.Objects.DataClasses.IEntityWithRelationships
    {
        if (!reference.IsLoaded)
            reference.Load();
    }

    /// <summary>
    /// Items are added one at a time in enumeration order.
    /// </summary>
    public static void Add<T>(System.Data.Objects.DataClasses.EntityCollection<T> collection, System.Collections.Generic.IEnumerable<T> items)
        where T : class, System.Data.Objects.DataClasses.IEntityWithRelationships
    {
        foreach (T item in items)
            collection.Add(item);
    }

    /// <summary>
    /// Items are copied into a new collection that is not attached to any owning entity.
    /// </summary>
    public static System.Data.Objects.DataClasses.EntityCollection<T> ToEntityCollection<T>(System.Collections.Generic.IEnumerable<T> items)
        where T : class, System.Data.Objects.DataClasses.IEntityWithRelationships
    {
        System.Data.Objects.DataClasses.EntityCollection<T> collection = new System.Data.Objects.DataClasses.EntityCollection<T>();
        foreach (T item in items)
            collection.Add(item);
        return collection;
    }

}
