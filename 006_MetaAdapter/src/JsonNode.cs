/*
 * Holds one JSON element's name, path, value kind, value and children as a mutable class with
 * value equality. Equals and GetHashCode both cover the type from ResolveType plus all five
 * fields, so they stay consistent. Clone goes through the protected copy constructor, and ToString
 * delegates the field text to AppendFields.
 */
#nullable enable

internal sealed class JsonNode : global::System.IEquatable<JsonNode>
{
    private string name;
    private string path;
    private global::System.Text.Json.JsonValueKind valueKind;
    private object value;
    private global::System.Collections.Generic.IEnumerable<JsonNode> children;

    public JsonNode()
    {
    }

    /// <summary>
    /// Copies each field as is, so a clone shares the original's value object and children
    /// sequence.
    /// </summary>
    protected JsonNode(JsonNode original)
    {
        this.name = original.name;
        this.path = original.path;
        this.valueKind = original.valueKind;
        this.value = original.value;
        this.children = original.children;
    }

    /// <summary>
    /// Feeds the type check in Equals and the first term of GetHashCode; it always yields JsonNode
    /// here.
    /// </summary>
    protected global::System.Type ResolveType() =>
        typeof(JsonNode);

    public string GetName()
        => this.name;

    public void SetName(string value)
        => this.name = value;

    public string GetPath()
        => this.path;

    public void SetPath(string value)
        => this.path = value;

    public global::System.Text.Json.JsonValueKind GetValueKind()
        => this.valueKind;

    public void SetValueKind(global::System.Text.Json.JsonValueKind value)
        => this.valueKind = value;

    public object GetValue()
        => this.value;

    public void SetValue(object value)
        => this.value = value;

    public global::System.Collections.Generic.IEnumerable<JsonNode> GetChildren()
        => this.children;

    /// <summary>
    /// Every setter changes a field that feeds GetHashCode, so changing a node while it is a hash
    /// set entry or dictionary key strands it under its old hash.
    /// </summary>
    public void SetChildren(global::System.Collections.Generic.IEnumerable<JsonNode> value)
        => this.children = value;

    public override string ToString()
    {
        global::System.Text.StringBuilder builder = new(StringResolver.GetString(1332471744));
        builder.Append(StringResolver.GetString(1332331534));
        // AppendFields always returns true, so a space always precedes the closing brace.
        if (AppendFields(builder))
            builder.Append(' ');
        builder.Append('}');
        return builder.ToString();
    }

    protected bool AppendFields(global::System.Text.StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException instead of overflowing when the stack is
        // nearly exhausted.
        global::System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(StringResolver.GetString(1332331520));
        builder.Append(GetName());
        builder.Append(StringResolver.GetString(1332471791));
        builder.Append(GetPath());
        builder.Append(StringResolver.GetString(1332326005));
        builder.Append(GetValueKind().ToString());
        builder.Append(StringResolver.GetString(1332333268));
        builder.Append(GetValue());
        builder.Append(StringResolver.GetString(1332471799));
        // The children sequence is written through its own ToString, so node contents appear only
        // if that type formats them.
        builder.Append(GetChildren());
        return true;
    }

    /// <summary>
    /// Two nulls are equal and a null and a node are not; otherwise the instance Equals decides.
    /// </summary>
    public static bool operator ==(JsonNode left, JsonNode right)
        => left is null ? right is null : left.Equals(right);

    public static bool operator !=(JsonNode left, JsonNode right)
        => !(left == right);

    /// <summary>
    /// Combines the type hash and five field hashes by repeated multiply-and-add with one constant,
    /// so equal nodes always hash alike.
    /// </summary>
    public override int GetHashCode()
        => ((((global::System.Collections.Generic.EqualityComparer<global::System.Type>.Default.GetHashCode(ResolveType()) * -1521134295 + global::System.Collections.Generic.EqualityComparer<string>.Default.GetHashCode(name)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<string>.Default.GetHashCode(path)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<global::System.Text.Json.JsonValueKind>.Default.GetHashCode(valueKind)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<object>.Default.GetHashCode(value)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<global::System.Collections.Generic.IEnumerable<JsonNode>>.Default.GetHashCode(children);

    public override bool Equals(object other)
        => Equals(other as JsonNode);

    /// <summary>
    /// Value and children use their own Equals through the default comparer, so boxed numbers
    /// compare by content. Two separate lists holding the same nodes count as different unless
    /// their type overrides Equals.
    /// </summary>
    public bool Equals(JsonNode other)
        => (object)this == (object)other || (other is not null
            && ResolveType() == other.ResolveType()
            && global::System.Collections.Generic.EqualityComparer<string>.Default.Equals(name, other.name)
            && global::System.Collections.Generic.EqualityComparer<string>.Default.Equals(path, other.path)
            && global::System.Collections.Generic.EqualityComparer<global::System.Text.Json.JsonValueKind>.Default.Equals(valueKind, other.valueKind)
            && global::System.Collections.Generic.EqualityComparer<object>.Default.Equals(value, other.value)
            && global::System.Collections.Generic.EqualityComparer<global::System.Collections.Generic.IEnumerable<JsonNode>>.Default.Equals(children, other.children));

    public JsonNode Clone()
        => new(this);
}
