/*
 * Models a stored procedure with its qualified name, dates, definition text, mapped definition and
 * its parameters keyed by name. CompareTo orders procedures by the ordinal text of their names.
 * EqualTo decides whether two procedures match by name and trimmed definition. ProcedureParameter
 * is a plain holder for one parameter's type and direction settings.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Meta.Interfaces;

namespace Meta.Model;

public class Procedure : IComparable, IDatabaseObject
{
    public Procedure(QualifiedName pName)
    {
        _name = pName;
    }

    public QualifiedName Name => _name;

    public DateTime CreateDate { get => _createDate; set => _createDate = value; }

    public DateTime ModifyDate { get => _modifyDate; set => _modifyDate = value; }

    public string Definition { get => _definition; set => _definition = value; }

    public string DefinitionMapped { get => _definitionMapped; set => _definitionMapped = value; }


    /// <summary>
    /// Parameter names must be unique, because Dictionary.Add throws ArgumentException for a name
    /// already added. The new parameter is returned so the caller can set its type and flags.
    /// </summary>
    public ProcedureParameter AddParameter(string name)
    {
        ProcedureParameter result = new(name);
        _parameters.Add(name, result);
        return result;
    }

    /// <summary>
    /// Builds a new array on each read, so changing the array does not change the procedure's
    /// parameters.
    /// </summary>
    public ProcedureParameter[] Parameters => _parameters.Values.ToArray();

    public string ToReport()
    {
        return Definition;
    }

    #region IComparable Members

    /// <summary>
    ///     Compares the current instance with another object of the same type and returns an integer that indicates whether
    ///     the current instance precedes, follows, or occurs in the same position in the sort order as the other object
    /// </summary>
    /// <param name="obj">An object to compare with this instance.</param>
    /// <returns>
    ///     Less than zero                          
    ///     This instance precedes obj in the sort order.
    ///     
    ///     Zero
    ///     This instance occurs in the same position in the sort order as obj.
    ///     
    ///     Greater than zero
    ///     This instance follows obj in the sort order.
    /// </returns>
    public int CompareTo(object? obj)
    {
        Procedure? pr = obj as Procedure;
        if (pr == null)
        {
            // A null or non-Procedure argument counts as smaller, so this instance sorts after it.
            return 1;
        }

        // The ordinal compare is case-sensitive and ignores culture, so a name whose text starts
        // with 'B' (66) sorts before one starting with 'a' (97).
        return string.Compare(Name.ToString(), pr.Name.ToString(), StringComparison.Ordinal);
    }

    #endregion

    #region Descriptive Members


    #region Private

    private readonly QualifiedName _name;
    private DateTime _createDate;
    private DateTime _modifyDate;
    private string? _definition;
    private string? _definitionMapped;
    private readonly Dictionary<string, ProcedureParameter> _parameters = new();

    #endregion

    #endregion

    /// <summary>
    /// Only name and definition are compared; dates, the mapped definition and parameters play no
    /// part.
    /// </summary>
    public bool EqualTo(Procedure reference)
    {
        if (Name != reference.Name)
        {
            return false;
        }

        // Trimming ignores only leading and trailing whitespace, so a definition with an extra
        // trailing newline still matches, while a changed inner space does not.
        if (Definition.Trim() != reference.Definition.Trim())
        {
            return false;
        }

        return true;
    }
}

/// <summary>
/// Only the name is fixed at construction; every other setting is assigned afterwards through the
/// properties.
/// </summary>
public class ProcedureParameter
{
    public ProcedureParameter(string name)
    {
        _name = name;
    }

    public string Name => _name;

    public ColumnType Type { get => _type; set => _type = value; }

    public int Precision { get => _precision; set => _precision = value; }

    public int Scale { get => _scale; set => _scale = value; }

    public bool Output { get => _output; set => _output = value; }

    public bool ReturnParameter { get => _returnParameter; set => _returnParameter = value; }

    public string? StrType { get => _strType; set => _strType = value; }
    public string? Charset { get => _charset; set => _charset = value; }


    #region Private

    private readonly string _name;
    private ColumnType _type;
    private int _precision;
    private int _scale;
    private bool _output;
    private bool _returnParameter;
    private string? _strType;
    private string? _charset;

    #endregion
}
