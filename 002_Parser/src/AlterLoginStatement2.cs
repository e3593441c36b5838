/*
 * One option of ALTER LOGIN ... WITH, written from the T-SQL parsers that build it (the
 * AlterLoginStatement holds them in Options). The option kind picks the slot: PASSWORD a hashed
 * literal (KeyOption) or a string (Password), OLD_PASSWORD (Amount) and the MUST_CHANGE/UNLOCK
 * password options (Options); DEFAULT_DATABASE (OldName), DEFAULT_LANGUAGE (NewName), NAME
 * (Credential), CHECK_POLICY (EnableOption), CHECK_EXPIRATION (DisableOption), CREDENTIAL
 * (Certificate).
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

/// <summary>
/// Keeps one set option as a kind plus ten child slots, of which ParseAlterLoginSetOption fills
/// only those that option uses, leaving the rest null. Consumers must therefore pick the slot by
/// GetOptionType rather than by which field is set. Every child setter makes this node the parent
/// of a non-null value, and AcceptChildren visits whatever is present.
/// </summary>
internal sealed class AlterLoginStatement2 : Statement
{
    /// <summary>
    /// Set before the value is parsed, so an option whose value fails to parse still carries its
    /// kind; NO CREDENTIAL is recorded by this field alone.
    /// </summary>
    private AlterLoginSetOptionType _optionType;
    /// <summary>
    /// Typed as AstNode so it can hold the NamedNode3 that a hex PASSWORD value is read into;
    /// Password stays null in that case.
    /// </summary>
    private AstNode? _keyOption;
    private QuotedStringLiteral? _password;
    /// <summary>
    /// Holds the OLD_PASSWORD string; only the PASSWORD option fills it, and never together with
    /// Options, since its suffix is one form or the other.
    /// </summary>
    private QuotedStringLiteral? _amount;
    private OwnedList<PasswordOptionNode>? _options;
    private SimpleName? _oldName;
    private SimpleName? _newName;
    private SimpleName? _credential;
    private SimpleName? _certificate;
    private OnOffOptionNode? _enableOption;
    private OnOffOptionNode? _disableOption;

    public AlterLoginStatement2(TextRange textRange) : base(textRange) { }

    internal AlterLoginSetOptionType GetOptionType() => _optionType;
    internal void SetOptionType(AlterLoginSetOptionType value) { _optionType = value; }

    [Child]
    internal AstNode? KeyOption { get => _keyOption; set { _keyOption = value; value?.SetParentNode(this); } }

    [Child]
    internal QuotedStringLiteral? Password { get => _password; set { _password = value; value?.SetParentNode(this); } }

    [Child]
    internal QuotedStringLiteral? Amount { get => _amount; set { _amount = value; value?.SetParentNode(this); } }

    /// <summary>
    /// Created on first read with this node as owner; AcceptChildren reads the field directly, so
    /// visiting an option without MUST_CHANGE or UNLOCK allocates no list.
    /// </summary>
    [Child]
    internal OwnedList<PasswordOptionNode> Options => _options ??= new OwnedList<PasswordOptionNode>(this);

    [Child]
    internal SimpleName? OldName { get => _oldName; set { _oldName = value; value?.SetParentNode(this); } }

    [Child]
    internal SimpleName? NewName { get => _newName; set { _newName = value; value?.SetParentNode(this); } }

    [Child]
    internal SimpleName? Credential { get => _credential; set { _credential = value; value?.SetParentNode(this); } }

    [Child]
    internal SimpleName? Certificate { get => _certificate; set { _certificate = value; value?.SetParentNode(this); } }

    [Child]
    internal OnOffOptionNode? EnableOption { get => _enableOption; set { _enableOption = value; value?.SetParentNode(this); } }

    [Child]
    internal OnOffOptionNode? DisableOption { get => _disableOption; set { _disableOption = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(AlterLoginStatement2);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Children are visited in declaration order, not source order, and unset slots are
        // skipped; the base children come last.
        if (_keyOption is not null) visitor.Visit(_keyOption);
        if (_password is not null) visitor.Visit(_password);
        if (_amount is not null) visitor.Visit(_amount);
        if (_options is not null) foreach (var item in _options) if (item is not null) visitor.Visit(item);
        if (_oldName is not null) visitor.Visit(_oldName);
        if (_newName is not null) visitor.Visit(_newName);
        if (_credential is not null) visitor.Visit(_credential);
        if (_certificate is not null) visitor.Visit(_certificate);
        if (_enableOption is not null) visitor.Visit(_enableOption);
        if (_disableOption is not null) visitor.Visit(_disableOption);

        base.AcceptChildren(ref visitor);
    }
}
