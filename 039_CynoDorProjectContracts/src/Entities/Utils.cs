using System.ComponentModel;

namespace CynoDor.Project.Contracts.Entities
{
    /// <summary>
    /// The cached event arguments the entity setters raise (one per property name), as the generators of the entity
    /// files keep them: Utils.Args (EF Reverse POCO), Fields and ArgsOfProducts (PropertyChanged.Fody).
    /// </summary>
    internal static class Utils
    {
        public class Args
        {
            public static readonly PropertyChangedEventArgs AddMap = new PropertyChangedEventArgs(nameof(AddMap));
            public static readonly PropertyChangedEventArgs AddressId = new PropertyChangedEventArgs(nameof(AddressId));
            public static readonly PropertyChangedEventArgs Alias = new PropertyChangedEventArgs(nameof(Alias));
            public static readonly PropertyChangedEventArgs Application = new PropertyChangedEventArgs(nameof(Application));
            public static readonly PropertyChangedEventArgs Category = new PropertyChangedEventArgs(nameof(Category));
            public static readonly PropertyChangedEventArgs ChangedBy = new PropertyChangedEventArgs(nameof(ChangedBy));
            public static readonly PropertyChangedEventArgs ChangedDate = new PropertyChangedEventArgs(nameof(ChangedDate));
            public static readonly PropertyChangedEventArgs ChildTableRelation = new PropertyChangedEventArgs(nameof(ChildTableRelation));
            public static readonly PropertyChangedEventArgs ChildTableRelationId = new PropertyChangedEventArgs(nameof(ChildTableRelationId));
            public static readonly PropertyChangedEventArgs Class = new PropertyChangedEventArgs(nameof(Class));
            public static readonly PropertyChangedEventArgs CreatedBy = new PropertyChangedEventArgs(nameof(CreatedBy));
            public static readonly PropertyChangedEventArgs CreatedDate = new PropertyChangedEventArgs(nameof(CreatedDate));
            public static readonly PropertyChangedEventArgs DataFrom = new PropertyChangedEventArgs(nameof(DataFrom));
            public static readonly PropertyChangedEventArgs DataJoin = new PropertyChangedEventArgs(nameof(DataJoin));
            public static readonly PropertyChangedEventArgs DataJoinLocked = new PropertyChangedEventArgs(nameof(DataJoinLocked));
            public static readonly PropertyChangedEventArgs DataLink = new PropertyChangedEventArgs(nameof(DataLink));
            public static readonly PropertyChangedEventArgs DataMax = new PropertyChangedEventArgs(nameof(DataMax));
            public static readonly PropertyChangedEventArgs DataNoNull = new PropertyChangedEventArgs(nameof(DataNoNull));
            public static readonly PropertyChangedEventArgs DataSelect = new PropertyChangedEventArgs(nameof(DataSelect));
            public static readonly PropertyChangedEventArgs DataShow = new PropertyChangedEventArgs(nameof(DataShow));
            public static readonly PropertyChangedEventArgs DataText = new PropertyChangedEventArgs(nameof(DataText));
            public static readonly PropertyChangedEventArgs DataTyp = new PropertyChangedEventArgs(nameof(DataTyp));
            public static readonly PropertyChangedEventArgs DatabasePath = new PropertyChangedEventArgs(nameof(DatabasePath));
            public static readonly PropertyChangedEventArgs DatabasePathId = new PropertyChangedEventArgs(nameof(DatabasePathId));
            public static readonly PropertyChangedEventArgs Date = new PropertyChangedEventArgs(nameof(Date));
            public static readonly PropertyChangedEventArgs Default = new PropertyChangedEventArgs(nameof(Default));
            public static readonly PropertyChangedEventArgs Description = new PropertyChangedEventArgs(nameof(Description));
            public static readonly PropertyChangedEventArgs DisplayName = new PropertyChangedEventArgs(nameof(DisplayName));
            public static readonly PropertyChangedEventArgs FileName = new PropertyChangedEventArgs(nameof(FileName));
            public static readonly PropertyChangedEventArgs FilePath = new PropertyChangedEventArgs(nameof(FilePath));
            public static readonly PropertyChangedEventArgs FilePathId = new PropertyChangedEventArgs(nameof(FilePathId));
            public static readonly PropertyChangedEventArgs Group = new PropertyChangedEventArgs(nameof(Group));
            public static readonly PropertyChangedEventArgs GroupId = new PropertyChangedEventArgs(nameof(GroupId));
            public static readonly PropertyChangedEventArgs Hide = new PropertyChangedEventArgs(nameof(Hide));
            public static readonly PropertyChangedEventArgs Id = new PropertyChangedEventArgs(nameof(Id));
            public static readonly PropertyChangedEventArgs IsDatabase = new PropertyChangedEventArgs(nameof(IsDatabase));
            public static readonly PropertyChangedEventArgs IsHidden = new PropertyChangedEventArgs(nameof(IsHidden));
            public static readonly PropertyChangedEventArgs IsMappable = new PropertyChangedEventArgs(nameof(IsMappable));
            public static readonly PropertyChangedEventArgs IsReadOnly = new PropertyChangedEventArgs(nameof(IsReadOnly));
            public static readonly PropertyChangedEventArgs IsStyleTable = new PropertyChangedEventArgs(nameof(IsStyleTable));
            public static readonly PropertyChangedEventArgs IsSymbolTable = new PropertyChangedEventArgs(nameof(IsSymbolTable));
            public static readonly PropertyChangedEventArgs IsTab = new PropertyChangedEventArgs(nameof(IsTab));
            public static readonly PropertyChangedEventArgs Item = new PropertyChangedEventArgs(nameof(Item));
            public static readonly PropertyChangedEventArgs Key = new PropertyChangedEventArgs(nameof(Key));
            public static readonly PropertyChangedEventArgs MapLayer = new PropertyChangedEventArgs(nameof(MapLayer));
            public static readonly PropertyChangedEventArgs Name = new PropertyChangedEventArgs(nameof(Name));
            public static readonly PropertyChangedEventArgs Order = new PropertyChangedEventArgs(nameof(Order));
            public static readonly PropertyChangedEventArgs OrderGui = new PropertyChangedEventArgs(nameof(OrderGui));
            public static readonly PropertyChangedEventArgs Parent = new PropertyChangedEventArgs(nameof(Parent));
            public static readonly PropertyChangedEventArgs ParentId = new PropertyChangedEventArgs(nameof(ParentId));
            public static readonly PropertyChangedEventArgs ParentTableRelation = new PropertyChangedEventArgs(nameof(ParentTableRelation));
            public static readonly PropertyChangedEventArgs ParentTableRelationId = new PropertyChangedEventArgs(nameof(ParentTableRelationId));
            public static readonly PropertyChangedEventArgs ReadOnly = new PropertyChangedEventArgs(nameof(ReadOnly));
            public static readonly PropertyChangedEventArgs Schema = new PropertyChangedEventArgs(nameof(Schema));
            public static readonly PropertyChangedEventArgs Sort = new PropertyChangedEventArgs(nameof(Sort));
            public static readonly PropertyChangedEventArgs Style = new PropertyChangedEventArgs(nameof(Style));
            public static readonly PropertyChangedEventArgs Table = new PropertyChangedEventArgs(nameof(Table));
            public static readonly PropertyChangedEventArgs TableId = new PropertyChangedEventArgs(nameof(TableId));
            public static readonly PropertyChangedEventArgs Thematic = new PropertyChangedEventArgs(nameof(Thematic));
            public static readonly PropertyChangedEventArgs Type = new PropertyChangedEventArgs(nameof(Type));
            public static readonly PropertyChangedEventArgs User = new PropertyChangedEventArgs(nameof(User));
            public static readonly PropertyChangedEventArgs UserId = new PropertyChangedEventArgs(nameof(UserId));
            public static readonly PropertyChangedEventArgs Username = new PropertyChangedEventArgs(nameof(Username));
            public static readonly PropertyChangedEventArgs Value = new PropertyChangedEventArgs(nameof(Value));
            public static readonly PropertyChangedEventArgs Value2 = new PropertyChangedEventArgs(nameof(Value2));
        }
    }

    internal class Fields : Utils.Args { }

    internal class ArgsOfProducts : Utils.Args { }
}
