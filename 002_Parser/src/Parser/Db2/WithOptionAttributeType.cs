namespace Parser.Db2
{
    /// <summary>
    /// The attribute kinds are ReadOnly and Scope, and Invalid is the zero default.
    /// </summary>
    internal enum WithOptionAttributeType
    {
        Invalid,
        ReadOnly,
        Scope
    }
}
