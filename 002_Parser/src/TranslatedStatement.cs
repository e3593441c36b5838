/*
 * One statement a refactoring produced for the target: the object it declares (name and kind, null
 * for a statement that declares none) and its DDL text (written from its callers: the RefactorTo*
 * transforms, QueryTranslator and TempTableRewriter, which join the Ddl of each result).
 */
using Meta;

public sealed class TranslatedStatement
{
    private TranslatedStatement(FullyQualifiedName? name, MetadataObjectType? objectType, string ddl)
    {
        Name = name;
        ObjectType = objectType;
        Ddl = ddl;
    }

    public FullyQualifiedName? Name { get; }

    public MetadataObjectType? ObjectType { get; }

    public string Ddl { get; }

    public static TranslatedStatement Build(FullyQualifiedName? name, MetadataObjectType? objectType, string ddl)
    {
        return new TranslatedStatement(name, objectType, ddl);
    }
}
