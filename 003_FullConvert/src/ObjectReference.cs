/*
 * Holds a reference to a database object as a qualified name, a schema string and an optional
 * alias, and gives it value semantics. Equality, hashing, cloning, deconstruction and the text
 * form all read the same three fields. Name and schema can be changed after construction through
 * their setters, while the alias is fixed once the constructor or an object initializer sets it.
 */
#nullable enable
public sealed class ObjectReference : global::System.IEquatable<ObjectReference>
{
    private global::MetaAdapter.Base.Model.QualifiedNameModel qualifiedName;

    private string schema;

    private readonly string? alias;

    public ObjectReference(global::MetaAdapter.Base.Model.QualifiedNameModel a, string b, string? c = null)
    {
        qualifiedName = a;
        schema = b;
        alias = c;
    }

    /// <summary>
    /// Used only by Clone; it copies the three fields as they stand, so the clone equals the source
    /// until either one is changed through a setter.
    /// </summary>
    private ObjectReference(ObjectReference a)
    {
        qualifiedName = a.qualifiedName;
        schema = a.schema;
        alias = a.alias;
    }

    /// <summary>
    /// Equals compares this value on both sides; because the class is sealed, it is always
    /// ObjectReference.
    /// </summary>
    private global::System.Type GetRuntimeType()
    {
        return typeof(ObjectReference);
    }

    public global::MetaAdapter.Base.Model.QualifiedNameModel GetQualifiedName()
    {
        return qualifiedName;
    }

    public void SetQualifiedName(global::MetaAdapter.Base.Model.QualifiedNameModel a)
    {
        qualifiedName = a;
    }

    public string GetSchema()
    {
        return schema;
    }

    public void SetSchema(string a)
    {
        schema = a;
    }

    public string? Alias
    {
        get
        {
            return alias;
        }

        init
        {
            alias = value;
        }
    }

    public override string ToString()
    {
        var a = new System.Text.StringBuilder(4);
        a.Append(StringResources.GetString(-1029183610));
        a.Append(StringResources.GetString(-1029270013));
        // AppendFields always returns true, so a space always comes before the closing brace.
        if (AppendFields(a))
        {
            a.Append(' ');
        }

        a.Append('}');
        return a.ToString();
    }

    private bool AppendFields(global::System.Text.StringBuilder a)
    {
        // Throws InsufficientExecutionStackException instead of overflowing the stack if
        // formatting nests too deeply.
        global::System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
        a.Append(StringResources.GetString(-1029289563));
        a.Append(GetQualifiedName());
        a.Append(StringResources.GetString(-1029183580));
        a.Append(GetSchema());
        a.Append(StringResources.GetString(-1029183541));
        a.Append(Alias);
        return true;
    }

    public static bool operator !=(ObjectReference a, ObjectReference b)
    {
        return !(a == b);
    }

    public static bool operator ==(ObjectReference a, ObjectReference b)
    {
        // If both sides are null, the reference check returns true; if only the left is null, the
        // result is false without calling Equals; if the left is non-null, Equals handles a null
        // right side.
        return (object)a == b || (object)a != null && a.Equals(b);
    }

    public override int GetHashCode()
    {
        // Starts from the type's hash, then for each field multiplies the running value by
        // -1521134295 and adds that field's hash; overflow wraps because arithmetic is unchecked
        // by default. It uses the same fields as Equals, so equal objects hash equally, but
        // changing the name or schema while the object is a dictionary key or set member makes it
        // unfindable.
        return ((((global::System.Collections.Generic.EqualityComparer<global::System.Type>.Default.GetHashCode(GetRuntimeType()) * -1521134295) + global::System.Collections.Generic.EqualityComparer<global::MetaAdapter.Base.Model.QualifiedNameModel>.Default.GetHashCode(qualifiedName)) * -1521134295) + global::System.Collections.Generic.EqualityComparer<string>.Default.GetHashCode(schema)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<string?>.Default.GetHashCode(alias);
    }

    public override bool Equals(object? a)
    {
        return Equals(a as ObjectReference);
    }

    public bool Equals(ObjectReference? a)
    {
        // Equal when the references match, or when the other object is non-null with the same type
        // and equal name, schema and alias.
        return (object)this == a || (object)a != null && GetRuntimeType() == a.GetRuntimeType() && global::System.Collections.Generic.EqualityComparer<global::MetaAdapter.Base.Model.QualifiedNameModel>.Default.Equals(qualifiedName, a.qualifiedName) && global::System.Collections.Generic.EqualityComparer<string>.Default.Equals(schema, a.schema) && global::System.Collections.Generic.EqualityComparer<string?>.Default.Equals(alias, a.alias);
    }

    public ObjectReference Clone()
    {
        return new ObjectReference(this);
    }

    public void Deconstruct(out global::MetaAdapter.Base.Model.QualifiedNameModel a, out string b, out string? c)
    {
        a = GetQualifiedName();
        b = GetSchema();
        c = Alias;
    }
}
