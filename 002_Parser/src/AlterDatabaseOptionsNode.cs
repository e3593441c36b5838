/*
 * Holds one parsed database option: up to three numeric literals and an on/off value as child
 * nodes, plus a backup preference and a set-option kind kept as plain enum fields. Each child
 * setter stores the node and points its parent link back here. AcceptChildren walks the four
 * children in a fixed order before handing the visitor to the base class.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class AlterDatabaseOptionsNode : AstNode
{
    /// <summary>
    /// The two enum fields are written only through the Assign methods and read through the Get
    /// methods. AcceptChildren does not visit them, so a visitor that needs them must call the
    /// getters.
    /// </summary>
    private AutomatedBackupPreferenceType backupPreference;
    
    private SetOptionSpecType setOption;

    [Child]
    internal NumericLiteral FirstOption
    {
        get => firstOption;
        set
        {
            firstOption = value;
            value?.SetParentNode(this);
        }
    }
    
    private NumericLiteral firstOption;

    [Child]
    internal NumericLiteral SecondOption
    {
        get => secondOption;
        set
        {
            secondOption = value;
            value?.SetParentNode(this);
        }
    }
    
    private NumericLiteral secondOption;

    [Child]
    internal NumericLiteral ThirdOption
    {
        get => thirdOption;
        set
        {
            thirdOption = value;
            value?.SetParentNode(this);
        }
    }
    
    private NumericLiteral thirdOption;

    [Child]
    internal OnOffOptionNode Value
    {
        get => optionValue;
        set
        {
            optionValue = value;
            value?.SetParentNode(this);
        }
    }
    
    private OnOffOptionNode optionValue;

    public AlterDatabaseOptionsNode(TextRange range)
        : base(range)
    {
    }

    internal AutomatedBackupPreferenceType GetBackupPreference()
    {
        return backupPreference;
    }

    internal void AssignBackupPreference(AutomatedBackupPreferenceType value)
    {
        backupPreference = value;
    }

    internal SetOptionSpecType GetSetOption()
    {
        return setOption;
    }

    internal void AssignSetOption(SetOptionSpecType value)
    {
        setOption = value;
    }

    public override string NodeName => StringResolver.GetString(-322562103);

    /// <summary>
    /// Null children are skipped one by one, so a node with only FirstOption set hands the visitor
    /// one literal and then the base class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstOption != null)
            visitor.Visit(FirstOption);
        if (SecondOption != null)
            visitor.Visit(SecondOption);
        if (ThirdOption != null)
            visitor.Visit(ThirdOption);
        if (Value != null)
            visitor.Visit(Value);
        base.AcceptChildren(ref visitor);
    }
}
