/*
 * Holds the attributes of one domain and renders them as a CREATE DOMAIN statement. The
 * constructor fixes the name and type text. The other attributes are write-only and feed only
 * CreateDomainDdl, which leaves out any clause still null, or NOT NULL while false. Default and
 * validation text are inserted verbatim with no keyword added, so they must already be whole
 * clauses, such as a DEFAULT or CHECK clause.
 */
namespace MetaAdapter.Dbs.InterBase;

using System;
using System.Text;

/// <summary>
///     The Interbase Domain is a user-defined data type that serves as the basis for the user-defined
///     fields of a table. Domains represent groups of attribute definitions for table fields. In other
///     words, domains let you create a group of field definition attributes that many tables can use
///     repeatedly. Defining a domain saves you from having to define the field attributes for each table.
///     <para>A domain consists of the following definable attributes:</para>
///     <para>•	Field data type (that is, character, integer, and so on)</para>
///     <para>•	Field length (character, varchar, and so on)</para>
///     <para>•	Field precision (numeric and decimal)</para>
///     <para>•	Optional field scale (for floats and doubles)</para>
///     <para>•	Optional default values</para>
///     <para>•	Optional NULL constraints</para>
/// </summary>
public class InterbaseDomain
{
    /// <summary>
    ///     These values stuff use for when creating Domains and Columns.
    /// </summary>
    public InterbaseDomain(string name, string strType)
    {
        // The type text is emitted after "AS" exactly as given, with no check.
        Name = name;
        strDataType = strType;
    }

    /// <summary>
    ///     Domain name.
    /// </summary>
    public string Name { get; }

    /// <summary>
    ///     String representation of the Data Type of the field in the domain/column.
    /// </summary>
    private readonly string strDataType;

    /// <summary>
    ///     Is the value Not Null.
    /// </summary>
    private bool notNull;

    /// <summary>
    ///     Character set.
    /// </summary>
    private string charset;

    /// <summary>
    ///     Collation.
    /// </summary>
    private string collation;

    /// <summary>
    ///     Validation.
    /// </summary>
    private string validation;

    /// <summary>
    ///     Default.
    /// </summary>
    private string defValue;

    /// <summary>
    ///     NotNull property.
    /// </summary>
    public bool NotNull {
        // None of these setters has a getter, so values cannot be read back; they only shape the
        // DDL.
        set => notNull = value;
    }

    /// <summary>
    ///     Charset property.
    /// </summary>
    public string Charset {
        set => charset = value;
    }

    /// <summary>
    ///     Collation property.
    /// </summary>
    public string Collation {
        set => collation = value;
    }

    /// <summary>
    ///     Validation property.
    /// </summary>
    public string Validation {
        set => validation = value;
    }

    /// <summary>
    ///     Default property.
    /// </summary>
    public string Default {
        set => defValue = value;
    }

    /// <summary>
    ///     DDL for creating the domain in the database.
    /// </summary>
    public string CreateDomainDdl {
        get
        {
            // For example, domain D1 of type VARCHAR(10) with charset UTF8 and NOT NULL renders as
            // the lines "CREATE DOMAIN D1", "   AS VARCHAR(10) CHARACTER SET UTF8", "   NOT NULL"
            // and ";". The clause order is fixed as default, NOT NULL, validation, then collation.
            var sb = new StringBuilder();
            sb.AppendLine($"CREATE DOMAIN {Name}");
            sb.Append($"   AS {strDataType}");
            if (charset != null) {
                sb.Append($" CHARACTER SET {charset}");
            }

            // Ends the type line even when no charset follows, so each later clause starts on its
            // own line.
            sb.Append(Environment.NewLine);
            if (defValue != null) {
                sb.AppendLine(defValue);
            }

            if (notNull) {
                sb.AppendLine("   NOT NULL");
            }

            if (validation != null) {
                sb.AppendLine(validation);
            }

            if (collation != null) {
                sb.AppendLine($"   COLLATE {collation}");
            }

            // Every clause before this ends with a newline, so the semicolon always stands on its
            // own last line.
            sb.Append(';');
            return sb.ToString();
        }
    }
}
