/*
 * Syntax-tree node for a function-creating statement in one SQL dialect. Scalar options live in
 * plain fields, read and written through Get/Set pairs with no validation: the table-function
 * flag, method kind, null-input behaviour, determinism, data access, and the secure and inlined
 * flags. Child nodes sit behind properties whose setters make this statement their parent, and
 * Parameters is a lazily created owned list. AcceptChildren walks the single children in
 * declaration order, then each parameter, then the base statement's children.
 */
#pragma warning disable CS1591

using System.Collections.Concurrent;
using System.Collections.Immutable;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class CreateFunctionStatement4 : Parser.Teradata.Ast.Statement
{
    #region Constructors

    /// <summary>Constructor</summary>
    /// <param name="range">Text range</param>
    public CreateFunctionStatement4(TextRange range) : base(range)
    {
    }

    #endregion

    #region Methods

    /// <summary>
    /// Backed by _methodFlag, which stays false until SetIsTableFunction is called.
    /// </summary>
    internal bool GetIsTableFunction()
    {
        return _methodFlag;
    }

    internal void SetIsTableFunction(bool value)
    {
        _methodFlag = value;
    }

    internal MethodKind GetKind()
    {
        return _methodKind;
    }

    internal void SetKind(MethodKind value)
    {
        _methodKind = value;
    }

    /// <summary>
    /// Reads _hasSpecific. Field names in this class do not follow the accessor names, so trace
    /// each pair or property to its field before changing either.
    /// </summary>
    internal bool GetIsCalledOnNullInput()
    {
        return _hasSpecific;
    }

    internal void SetIsCalledOnNullInput(bool value)
    {
        _hasSpecific = value;
    }

    internal Determinism GetDeterminism()
    {
        return _determinism;
    }

    internal void SetDeterminism(Determinism value)
    {
        _determinism = value;
    }

    internal SqlDataAccess GetDataAccess()
    {
        return _sqlDataAccess;
    }

    internal void SetDataAccess(SqlDataAccess value)
    {
        _sqlDataAccess = value;
    }

    /// <summary>
    /// Reads _deterministicKeyword, which is separate from the Determinism value kept in
    /// _determinism; setting one does not update the other.
    /// </summary>
    internal bool GetIsSecure()
    {
        return _deterministicKeyword;
    }

    internal void SetIsSecure(bool value)
    {
        _deterministicKeyword = value;
    }

    /// <summary>
    /// Reads _calledOnNullInputDefined, which is independent of the flag that
    /// GetIsCalledOnNullInput reads.
    /// </summary>
    internal bool GetIsInlined()
    {
        return _calledOnNullInputDefined;
    }

    internal void SetIsInlined(bool value)
    {
        _calledOnNullInputDefined = value;
    }



    #endregion
    #region Properties

    [Child]
    internal QualifiedNameExpression FunctionName
    {
        get
        {
            return _functionName;
        }
        // Stores the new name and makes this statement its parent. Assigning null empties the
        // field, and nothing here changes the parent of the node previously held. Every child
        // setter below follows the same rule.
        set
        {
            this._functionName = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    /// <summary>
    /// ReturnTable and ExternalName are both data type nodes, held in _parameters and _returns
    /// respectively; ReturnTable is visited first.
    /// </summary>
    [Child]
    internal DataTypeNode2 ReturnTable
    {
        get
        {
            return _parameters;
        }
        set
        {
            this._parameters = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Child]
    internal DataTypeNode2 ExternalName
    {
        get
        {
            return _returns;
        }
        set
        {
            this._returns = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Child]
    internal QualifiedNameExpression LanguageName
    {
        get
        {
            return _specificName;
        }
        set
        {
            this._specificName = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Child]
    internal IdentifierNode SqlBody
    {
        get
        {
            return _language;
        }
        set
        {
            this._language = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Child]
    internal IdentifierNode ExternalBody
    {
        get
        {
            return _parameterStyle;
        }
        set
        {
            this._parameterStyle = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Child]
    internal QualifiedNameExpression SpecificName
    {
        get
        {
            return _externalName;
        }
        set
        {
            this._externalName = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Child]
    internal IdentifierNode ReturnsNode
    {
        get
        {
            return _externalSecurity;
        }
        set
        {
            this._externalSecurity = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Child]
    internal StringLiteral2 ReturnType
    {
        get
        {
            return _ssParams;
        }
        set
        {
            this._ssParams = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    /// <summary>
    /// Created on first read with this statement as owner, so the property never returns null. Even
    /// the read inside AcceptChildren allocates an empty list on a node that had none.
    /// </summary>
    [Child]
    internal OwnedList<FlaggedTriple> Parameters
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return _functionBodyOptions ??= new OwnedList<FlaggedTriple>(this);
        }
    }

    /// <inheritdoc/>
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322620769);
        }
    }

    #endregion

    #region Methods



    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Single children are visited in a fixed order: name, the two type nodes, language name,
        // the two identifier bodies, specific name, returns node, return type. Any that are null
        // are skipped, so order-sensitive visitors see only the present ones, in this sequence.
        if (FunctionName != null)
        {
            visitor.Visit(FunctionName);
        }
        if (ReturnTable != null)
        {
            visitor.Visit(ReturnTable);
        }
        if (ExternalName != null)
        {
            visitor.Visit(ExternalName);
        }
        if (LanguageName != null)
        {
            visitor.Visit(LanguageName);
        }
        if (SqlBody != null)
        {
            visitor.Visit(SqlBody);
        }
        if (ExternalBody != null)
        {
            visitor.Visit(ExternalBody);
        }
        if (SpecificName != null)
        {
            visitor.Visit(SpecificName);
        }
        if (ReturnsNode != null)
        {
            visitor.Visit(ReturnsNode);
        }
        if (ReturnType != null)
        {
            visitor.Visit(ReturnType);
        }
        // The getter never yields null, so this check only guards; null entries inside the list
        // are skipped rather than passed to the visitor.
        if (Parameters != null)
        {
            foreach (var child in Parameters)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        // Base statement children are visited last, after all parameters.
        base.AcceptChildren(ref visitor);
    }

    #endregion

    #region Fields

    private bool _methodFlag;

    /// <summary>Method kind</summary>
    private MethodKind _methodKind;

    private bool _hasSpecific;

    /// <summary>Determinism</summary>
    private Determinism _determinism;

    /// <summary>SqlDataAccess</summary>
    private SqlDataAccess _sqlDataAccess;

    private bool _deterministicKeyword;

    private bool _calledOnNullInputDefined;

    /// <summary>Function/method name.</summary>
    private QualifiedNameExpression _functionName;

    private DataTypeNode2 _parameters;

    private DataTypeNode2 _returns;

    private QualifiedNameExpression _specificName;

    private IdentifierNode _language;

    private IdentifierNode _parameterStyle;

    private QualifiedNameExpression _externalName;

    private IdentifierNode _externalSecurity;

    private StringLiteral2 _ssParams;

    /// <summary>
    /// Stays null until Parameters is first read, so code in this class that reads the field
    /// directly can see null.
    /// </summary>
    private OwnedList<FlaggedTriple> _functionBodyOptions;

    #endregion
}
