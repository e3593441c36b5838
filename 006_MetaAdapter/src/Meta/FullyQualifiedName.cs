/*
 * Holds a database object name of up to four parts, from outermost Parent3 to innermost Name, with
 * a flag per part telling whether that part was written in delimiters. Parse, ParseDelimited and
 * the Create methods split text into parts and pass them to CreatedFromQuotedParts, which places
 * one to four parts at the rightmost positions. The flags then drive Equals, CompareTo,
 * GetHashCode and the Quoted comparisons: a flagged part compares ordinally, an unflagged one
 * ignores case. Instances never change after construction; every transforming method copies the
 * fields through the private copy constructor and overrides some of them with init setters.
 * Expanded turns a name back into dialect text and delimits parts where needed.
 */
using System.Collections.Frozen;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.Json.Serialization;

namespace Meta;

using Util.Extensions;

/// <summary>
/// The debugger shows the flag code from AQuotedBooleans and then the dotted ToString form, e.g.
/// "NQ: dbo.t".
/// </summary>
[DebuggerDisplay(@"{AQuotedBooleans()}: {this.ToString()}")]
public sealed class FullyQualifiedName : IComparable, IEquatable<FullyQualifiedName>
{
    /// <summary>
    /// One flag per part. True means the part was delimited in its source, so equality and ordering
    /// compare it ordinally and the hash keeps its case. Flags default to false and are set only
    /// through init setters or the copy constructor.
    /// </summary>
    private readonly bool fNameQuoted;
    private readonly bool fParent2Quoted;
    private readonly bool fParent3Quoted;
    private readonly bool fParentQuoted;

    /// <summary>
    /// Parts run from outermost Parent3 to innermost Name. Every public constructor turns a null
    /// argument into an empty string, and an empty part means that level is absent.
    /// </summary>
    private readonly string fParent3 = string.Empty;
    private readonly string fParent2 = string.Empty;
    private readonly string fParent = string.Empty;
    private readonly string fName = string.Empty;

    /// <summary>
    /// Yields the all-empty name, for which IsEmpty is true.
    /// </summary>
    public FullyQualifiedName() { }

    /// <summary>
    /// The constructors chain: this one sets Name and its flag, and each wider overload calls the
    /// next narrower one and then fills its one extra outer part. Every flag except NameQuoted
    /// stays false.
    /// </summary>
    public FullyQualifiedName(string objName, bool objQuoted = false) : this()
    {
        Name = objName ?? string.Empty;
        NameQuoted = objQuoted;
    }

    public FullyQualifiedName(string parentName, string objName) : this(objName)
    {
        Parent = parentName ?? string.Empty;
    }

    public FullyQualifiedName(string gparentName, string parentName, string objName) : this(parentName, objName)
    {
        Parent2 = gparentName ?? string.Empty;
    }

    /// <summary>
    /// Arguments are ordered outermost first, so ("srv", "db", "dbo", "t") gives Parent3 srv,
    /// Parent2 db, Parent dbo and Name t.
    /// </summary>
    public FullyQualifiedName(string ggparentName, string gparentName, string parentName, string objName) : this(gparentName, parentName, objName)
    {
        Parent3 = ggparentName ?? string.Empty;

    }

    /// <summary>
    /// Copies the four texts only; all flags of the result are false.
    /// </summary>
    public FullyQualifiedName(QualifiedName qual) : this(qual.Parent3, qual.Parent2, qual.Parent, qual.Name)
    {
    }

    /// <summary>
    /// Copy constructor behind every transforming method. It copies all eight fields, and the
    /// caller's object initializer then overwrites the fields it changes through the init setters.
    /// </summary>
    private FullyQualifiedName(FullyQualifiedName a)
    {
        this.fParent3 = a.fParent3;
        this.fParent2 = a.fParent2;
        this.fParent = a.fParent;
        this.fName = a.fName;
        this.fParent3Quoted = a.fParent3Quoted;
        this.fParent2Quoted = a.fParent2Quoted;
        this.fParentQuoted = a.fParentQuoted;
        this.fNameQuoted = a.fNameQuoted;
    }

    /// <summary>
    /// One shared empty instance, returned by Empty and by Parse for null or empty input. Sharing
    /// is possible because no member changes an instance after it is built.
    /// </summary>
    private static readonly FullyQualifiedName s_EmptyName = new FullyQualifiedName(string.Empty);

    private System.Type GetItemType() => typeof(FullyQualifiedName);

    /// <summary>
    /// Every part is upper-cased before hashing, quoted or not, since a quoted part can equal an
    /// unquoted one; so "orders" and "ORDERS" hash alike.
    /// </summary>
    public override int GetHashCode()
    {
        return HashCode.Combine(Parent3.ToUpperInvariant(), Parent2.ToUpperInvariant(), Parent.ToUpperInvariant(), Name.ToUpperInvariant());
    }

    public string Parent3 { get => this.fParent3; init => this.fParent3 = value; }

    public string Parent2 { get => this.fParent2; init => this.fParent2 = value; }

    public string Parent { get => this.fParent; init => this.fParent = value; }

    public string Name { get => this.fName; init => this.fName = value; }

    public bool Parent3Quoted { get => this.fParent3Quoted; init => this.fParent3Quoted = value; }

    public bool Parent2Quoted { get => this.fParent2Quoted; init => this.fParent2Quoted = value; }

    public bool ParentQuoted { get => this.fParentQuoted; init => this.fParentQuoted = value; }

    public bool NameQuoted { get => this.fNameQuoted; init => this.fNameQuoted = value; }

    /// <summary>
    /// A null argument, or any object that is not a FullyQualifiedName, returns 1 and so sorts
    /// before this instance.
    /// </summary>
    public int CompareTo(object obj) => obj switch
    {
        null => 1,
        FullyQualifiedName qname => CompareTo(qname),
        _ => 1
    };

    /// <summary>
    /// Orders part by part from Parent3 to Name, and the first part that compares unequal
    /// decides. That part compares ordinally when either side flags it and ignores case otherwise.
    /// Unquoted "dbo.A" against "dbo.b" reaches Name and compares "A" with "b" ignoring case, which
    /// gives a negative result.
    /// </summary>
    public int CompareTo(FullyQualifiedName other)
    {
        if (other == (FullyQualifiedName)null) { return 1; }
        if (this.Parent3 != other.Parent3) { int c = string.Compare(Parent3, other.Parent3, (Parent3Quoted || other.Parent3Quoted) ? (StringComparison.Ordinal) : (StringComparison.OrdinalIgnoreCase)); if (c != 0) { return c; } }
        if (this.Parent2 != other.Parent2) { int c = string.Compare(Parent2, other.Parent2, (Parent2Quoted || other.Parent2Quoted) ? (StringComparison.Ordinal) : (StringComparison.OrdinalIgnoreCase)); if (c != 0) { return c; } }
        if (this.Parent != other.Parent) { int c = string.Compare(Parent, other.Parent, (ParentQuoted || other.ParentQuoted) ? (StringComparison.Ordinal) : (StringComparison.OrdinalIgnoreCase)); if (c != 0) { return c; } }
        return string.Compare(Name, other.Name, (NameQuoted || other.NameQuoted) ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase);
    }

    ///<summary>Returns a string in dotted format (SQLServer Unexpanded)</summary>
    public override string ToString() => $"{Parent3}.{Parent2}.{Parent}.{Name}".TrimStart('.');

    /// <summary>
    /// Moves every text one level outward and puts child in Name. "dbo.t" with child "c" becomes
    /// Parent2 dbo, Parent t and Name c; a four-part name loses its Parent3.
    /// </summary>
    public FullyQualifiedName AddChild(string child)
    {
        FullyQualifiedName newName = new FullyQualifiedName(this)
        {
            Parent3 = Parent2,
            Parent2 = Parent,
            Parent = Name,
            Name = child,
            Parent3Quoted = Parent2Quoted,
            Parent2Quoted = ParentQuoted,
            ParentQuoted = NameQuoted,
            NameQuoted = false
        };
        return newName;
    }

    /// <summary>
    /// Builds the dotted text from Name outward by inserting each part and a dot at the front.
    /// Parent is written whenever Parent2 has content, even if Parent is empty, so Parent2 "db", an
    /// empty Parent and Name "t" give "db..t" and keep the empty middle level.
    /// </summary>
    private string Expanded(char openingDelimiter, char closingDelimiter, FrozenSet<string>? sqlKeywords)
    {
        // A null keyword set means no word forces delimiting.
        sqlKeywords ??= FrozenSet<string>.Empty;

        var stringBuilder = new StringBuilder();

        stringBuilder.Append(getPartExpanded(Name, openingDelimiter, closingDelimiter, sqlKeywords, NameQuoted));
        if (Parent2.HasContent() || Parent.HasContent()) { stringBuilder.Insert(0, getPartExpanded(Parent, openingDelimiter, closingDelimiter, sqlKeywords, ParentQuoted) + '.'); }
        if (Parent2.HasContent()) { stringBuilder.Insert(0, getPartExpanded(Parent2, openingDelimiter, closingDelimiter, sqlKeywords, Parent2Quoted) + '.'); }
        if (Parent3.HasContent()) { stringBuilder.Insert(0, getPartExpanded(Parent3, openingDelimiter, closingDelimiter, sqlKeywords, Parent3Quoted) + '.'); }

        // Removes dots left at the front by parts that expanded to nothing, but never shortens a
        // result below one character.
        while (stringBuilder.Length > 1 && stringBuilder[0] == '.') { stringBuilder.Remove(0, 1); }
        return stringBuilder.ToString();

        // Decides per part. Text that is already delimited passes through unchanged. Flagged
        // parts, parts with a character above 255 and parts containing the opening delimiter are
        // delimited with escaping. Keywords and parts that are not plain identifiers are wrapped
        // without escaping. Everything else, including "*", is written bare.
        static string getPartExpanded(string fullyQualifiedNamePart, char openingDelimiter, char closingDelimiter, IReadOnlySet<string> sqlKeywords, bool isQuoted)
        {
            if (fullyQualifiedNamePart.IsNullOrEmpty()) { return string.Empty; }

            if (partIsDelimited(fullyQualifiedNamePart, openingDelimiter, closingDelimiter)) { return fullyQualifiedNamePart; }

            isQuoted = isQuoted || fullyQualifiedNamePart.ToCharArray().Any(o => o > 255);
            if (isQuoted || fullyQualifiedNamePart.Contains(openingDelimiter)) { return QuoteExpand(fullyQualifiedNamePart, openingDelimiter, closingDelimiter); }


            // Keywords are looked up by the upper-cased part, so the set needs upper-case entries
            // to match. With an entry "SELECT", the part "select" comes out as [select] under
            // square delimiters.
            bool isKeyword = sqlKeywords.Contains(fullyQualifiedNamePart.ToUpperInvariant());
            // With square delimiters, "Order Details" fails PartIsSimpleUnquoted because of the
            // space and becomes [Order Details], while "Orders" stays bare.
            if (fullyQualifiedNamePart != "*" && (!PartIsSimpleUnquoted(fullyQualifiedNamePart) || isKeyword))
            {
                return $"{openingDelimiter}{fullyQualifiedNamePart}{closingDelimiter}";
            }

            return fullyQualifiedNamePart;
        }

        // A part counts as delimited only when it is at least two characters long and starts and
        // ends with the given delimiters.
        static bool partIsDelimited(string name, char openingDelimiter, char closingDelimiter)
        {
            return name.Length >= 2 && name[0] == openingDelimiter && name[^1] == closingDelimiter;
        }

        // Escapes by doubling: the shared character when both delimiters are the same, otherwise
        // only the closing one. With double quotes, a"b becomes "a""b"; with square brackets, a]b
        // becomes [a]]b].
        static string QuoteExpand(string fullyQualifiedNamePart, char openingDelimiter, char closingDelimiter)
        {
            fullyQualifiedNamePart = openingDelimiter == closingDelimiter
                ? fullyQualifiedNamePart.Replace($"{openingDelimiter}", $"{openingDelimiter}{openingDelimiter}")
                : fullyQualifiedNamePart.Replace($"{closingDelimiter}", $"{closingDelimiter}{closingDelimiter}");
            return $"{openingDelimiter}{fullyQualifiedNamePart}{closingDelimiter}";
        }
    }

    ///<summary>
    /// Assumes name is only a single part. Converts a delimited name to a
    /// <see cref="FullyQualifiedName"/>. If the name was not delimited, then <paramref name="name"/> is returned
    /// with <see cref="Name"/> quoted.
    ///</summary>
    ///<param name="name">Single part object name.</param>
    ///<param name="openingDelimiter">Opening delimiter of <paramref name="name"/> to be removed.</param>
    ///<param name="closingDelimiter">Closing delimiter of <paramref name="name"/> to be removed.</param>
    ///<returns><see cref="FullyQualifiedName"/> with no delimiter.</returns>
    public static FullyQualifiedName ParseDelimited(string name, char openingDelimiter, char closingDelimiter)
    {
        // A delimited input has its delimiters stripped and comes back with NameQuoted false, with
        // inner text left as written. Input shorter than two characters always takes the
        // undelimited branch.
        return !partIsDelimited(name, openingDelimiter, closingDelimiter) ? new FullyQualifiedName(name, false) { NameQuoted = true } : new FullyQualifiedName(name[1..^1], false);

        static bool partIsDelimited(string name, char openingDelimiter, char closingDelimiter)
        {
            return name.Length >= 2 && name[0] == openingDelimiter && name[^1] == closingDelimiter;
        }
    }

    ///<summary>
    /// Converts a delimited multi-part name to a <see cref="FullyQualifiedName"/>. If a part is delimited
    /// in <paramref name="name"/>, then the resultant <see cref="FullyQualifiedName"/> object
    /// will have its respective part quoted and the delimiters removed. If the part was not delimited then the resultant
    /// <see cref="FullyQualifiedName"/> object will have its respective part unquoted.
    ///</summary>
    ///<param name="name"><see cref="FullyQualifiedName"/> object to be reparsed.</param>
    ///<param name="openingDelimiter">Opening delimiter of <paramref name="name"/>.</param>
    ///<param name="closingDelimiter">Closing delimiter of <paramref name="name"/>.</param>
    ///<returns><see cref="FullyQualifiedName"/> object with no delimiters.</returns>
    public static FullyQualifiedName ParseDelimited(FullyQualifiedName name, char openingDelimiter, char closingDelimiter)
    {
        (string part3, bool part3Quoted) = ProcessFullPart(name.Parent3, openingDelimiter, closingDelimiter);
        (string part2, bool part2Quoted) = ProcessFullPart(name.Parent2, openingDelimiter, closingDelimiter);
        (string part1, bool part1Quoted) = ProcessFullPart(name.Parent, openingDelimiter, closingDelimiter);
        (string part0, bool part0Quoted) = ProcessFullPart(name.Name, openingDelimiter, closingDelimiter);
        // Always builds through the four-part branch, so empty outer parts stay empty and
        // unflagged. With square delimiters, "[dbo]" becomes "dbo" flagged as quoted, while "dbo"
        // stays unflagged.
        return CreatedFromQuotedParts([part3, part2, part1, part0], [part3Quoted, part2Quoted, part1Quoted, part0Quoted]);

        (string Name, bool IsQuoted) ProcessFullPart(string part, char openingDelimiter, char closingDelimiter)
        {
            // Null or empty parts come back unchanged and unflagged.
            return string.IsNullOrEmpty(part) || !partIsDelimited(part, openingDelimiter, closingDelimiter) ? (part, false) : (part[1..^1], true);

            static bool partIsDelimited(string name, char openingDelimiter, char closingDelimiter)
            {
                return name.Length >= 2 && name[0] == openingDelimiter && name[^1] == closingDelimiter;
            }
        }
    }

    ///<summary>
    /// Determines whether the specified name part can be written without delimiters when
    /// <see cref="Expanded"/> is called.
    ///</summary>
    ///<param name="name">Name to be evaluated.</param>
    ///<returns><c>true</c> if no delimiters are needed.</returns>
    private static bool PartIsSimpleUnquoted(string name)
    {
        // Expects a non-empty name, since the first character is read at once. Expanded calls it
        // only after ruling out empty parts.
        bool success = true;
        // A leading colon makes the part plain whatever follows, so a name such as ":p1" is never
        // delimited.
        if (name[0] == ':') { return true; }
        // A space or a dot anywhere always needs delimiters.
        if (name.IndexOfAny([' ', '.']) >= 0)
        {
            success = false;

        }
        else
        {
            char firstChar = name[0];
            // The first character must be a letter, '@' or '#'. A leading digit or underscore, as
            // in "_tmp" or "1st", needs delimiters.
            if (!(char.IsLetter(firstChar) || firstChar == '@' || firstChar == '#'))
            {
                success = false;
            }

            for (int i = 1; i < name.Length; i++)
            {
                char nameChar = name[i];
                if (!(char.IsLetterOrDigit(nameChar) || nameChar == '_'))
                {
                    // The only other character allowed is '@' in second place after a leading '@'.
                    // "@@ROWCOUNT" stays bare, while "@a@b" fails at its second '@'.
                    if (i != 1 || nameChar != '@' || firstChar != '@')
                    {
                        success = false;
                    }
                }
            }
        }

        return success;
    }

    ///<summary>
    /// Parses a single string for an expanded name.
    ///</summary>
    ///<param name="expandedName">Delimited name of string.</param>
    ///<param name="openingDelimiter">Opening delimiter of name.</param>
    ///<param name="closingDelimiter">Closing delimiter of name.</param>
    ///<returns></returns>
    public static FullyQualifiedName Parse(string expandedName, char openingDelimiter, char closingDelimiter)
    {
        const string dot = ".";
        // Null or empty input returns the shared Empty instance.
        if (expandedName.IsNullOrEmpty())
        {
            return Empty;
        }

        // Scans left to right with pos as the cursor. Each pass of the outer loop skips separating
        // dots and reads one part, delimited or bare, and appends its text and flag to the two
        // parallel lists.
        int pos = 0;
        int found, found2;
        string buff = string.Empty;
        string matchEnclosingIdentifier = new(closingDelimiter, 1);
        string replaceIdentifierEscape = new(closingDelimiter, 2);
        bool isQuoted;
        int pEnclosingIdentifier;
        int next;

        List<string> parts = [];
        List<bool> isQuotedList = [];

        while (pos < expandedName.Length)
        {
            // A single dot separates parts and is skipped; a dot right after a dot yields an empty
            // part. "db..t" therefore gives parts "db", "" and "t", that is Parent2 db, an empty
            // Parent and Name t.
            while (pos < expandedName.Length && expandedName[pos] == dot[0])
            {
                pos++;
                if (pos < expandedName.Length && expandedName[pos] == dot[0])
                {
                    parts.Add(string.Empty);
                    isQuotedList.Add(false);
                    pos++;
                }
            }

            isQuoted = false;
            found = expandedName.IndexOf(dot[0], pos);
            // A part is read as delimited only when an opening delimiter occurs before the next
            // dot; otherwise the text up to the dot is taken bare.
            pEnclosingIdentifier = expandedName.IndexOf(openingDelimiter, pos);
            found2 = -1;
            if (pEnclosingIdentifier > -1)
            {
                if ((found == -1 || pEnclosingIdentifier < found))
                {
                    // Doing quoted searching
                    isQuoted = true;
                    // Steps past the opening delimiter.
                    pos = pEnclosingIdentifier + 1;
                    if (pos < expandedName.Length)
                    {
                        // A closing delimiter followed by another one is escaped, so the search
                        // resumes after the pair until it finds a single closing delimiter. For
                        // "[a]]b].c", the ']' at index 2 is followed by one at 3, so the search
                        // resumes at 4 and stops at 5, giving the raw text "a]]b".
                        found2 = expandedName.IndexOf(closingDelimiter, pos); // Find enclosing ']'s...
                        next = found2 + 1;
                        while (found2 > -1 && next < expandedName.Length && expandedName[next] == closingDelimiter)
                        {
                            if (next + 1 < expandedName.Length)
                            {
                                found2 = expandedName.IndexOf(closingDelimiter, next + 1);
                                next = found2 + 1;
                            }
                            else
                            {
                                // A doubled closing delimiter at the very end leaves no
                                // terminator, so the part runs to the end of the input.
                                found2 = -1;
                                break;
                            }
                        }
                    }

                    if (found2 > -1)
                    {
                        buff = expandedName.Substring(pos, found2 - pos);
                        pos = (found2 + 1);
                    }
                    else
                    {
                        // Without a terminating delimiter, the rest of the input becomes the part.
                        buff = expandedName.Substring(pos, expandedName.Length - pos);
                        pos = expandedName.Length;
                    }
                    // Undoubles escaped closing delimiters, turning "a]]b" into "a]b".
                    buff = buff.Replace(replaceIdentifierEscape, matchEnclosingIdentifier);
                }
            }

            if (!isQuoted)
            {
                // A bare part ends at the next dot, which is left for the dot-skipping loop; the
                // last part runs to the end of the input.
                if (found > -1)
                {
                    buff = expandedName.Substring(pos, found - pos);
                    pos = found;
                }
                else
                {
                    buff = expandedName.Substring(pos, expandedName.Length - pos);
                    pos = expandedName.Length;
                }
            }

            parts.Add(buff);
            isQuotedList.Add(isQuoted);
        }

        // More than four parts makes CreatedFromQuotedParts throw.
        return CreatedFromQuotedParts(parts.ToArray(), isQuotedList.ToArray());
    }

    /// <summary>
    /// Takes the parts outermost first, with all flags false. Passing no parts or more than four
    /// throws.
    /// </summary>
    public static FullyQualifiedName Create(params string[] parts)
    {
        return CreatedFromQuotedParts(parts, new bool[parts.Length]);
    }

    public static FullyQualifiedName CreateFromParts(string[] parts)
    {
        return CreatedFromQuotedParts(parts, new bool[parts.Length]);
    }

    /// <summary>
    /// Splits on every dot without regard to delimiters, so "[a.b].c" yields the three parts "[a",
    /// "b]" and "c".
    /// </summary>
    public static FullyQualifiedName CreateFromParts(string tableFullName)
    {
        return CreateFromParts(tableFullName.Split('.'));
    }

    public static FullyQualifiedName CreatedFromQuotedParts(string parentName, string objName, bool parentQuoted, bool nameQuoted)
    {
        return CreatedFromQuotedParts([parentName, objName], [parentQuoted, nameQuoted]);
    }

    /// <summary>
    /// Aligns the parts to the right: one part fills Name, two fill Parent and Name, and so on,
    /// with quoted[i] applying to parts[i]. The flag array must be at least as long as parts, and
    /// any count outside one to four throws.
    /// </summary>
    public static FullyQualifiedName CreatedFromQuotedParts(string[] parts, bool[] quoted)
    {
        return parts.Length switch
        {
            1 => new FullyQualifiedName(parts[0]) { NameQuoted = quoted[0] },
            2 => new FullyQualifiedName(parts[0], parts[1]) { ParentQuoted = quoted[0], NameQuoted = quoted[1] },
            3 => new FullyQualifiedName(parts[0], parts[1], parts[2]) { Parent2Quoted = quoted[0], ParentQuoted = quoted[1], NameQuoted = quoted[2] },
            4 => new FullyQualifiedName(parts[0], parts[1], parts[2], parts[3]) { Parent3Quoted = quoted[0], Parent2Quoted = quoted[1], ParentQuoted = quoted[2], NameQuoted = quoted[3] },
            _ => throw new Exception($"{nameof(CreatedFromQuotedParts)}(...) received {parts.Length} {nameof(parts)}, 4 expected.")
        };
    }

    /// <summary>
    /// SQL Server bracket syntax: "[dbo].[My Table]" gives Parent dbo and Name My Table, both
    /// flagged.
    /// </summary>
    public static FullyQualifiedName SqlServerParse(string sqlExpanded) => Parse(sqlExpanded, '[', ']');
    /// <summary>
    /// Double-quote syntax, where an embedded quote is written twice.
    /// </summary>
    public static FullyQualifiedName DoubleQuoteParse(string sqlExpanded) => Parse(sqlExpanded, '"', '"');

    public bool HasParent() => !Parent.IsNullOrEmpty();

    public bool HasParent2() => !Parent2.IsNullOrEmpty();

    public bool HasParent3() => !Parent3.IsNullOrEmpty();

    /// <summary>
    /// Returns a copy with Parent2, Parent and Name lower-cased in the current culture; the flags
    /// are copied unchanged.
    /// </summary>
    public FullyQualifiedName Lowercased()
    {
        FullyQualifiedName newFqn = new FullyQualifiedName(this)
        {
            Parent2 = Parent2.ToLower(),
            Parent = Parent.ToLower(),
            Name = Name.ToLower()
        };

        return newFqn;
    }

    /// <summary>
    /// Same as Lowercased but upper-cases the same three parts.
    /// </summary>
    public FullyQualifiedName Uppercased()
    {
        FullyQualifiedName newFqn = new FullyQualifiedName(this)
        {
            Parent2 = Parent2.ToUpper(),
            Parent = Parent.ToUpper(),
            Name = Name.ToUpper()
        };

        return newFqn;
    }

    public string ParentLowercased()
    {
        // Returns an empty string when there is no Parent, otherwise Parent in invariant lower
        // case.
        return !HasParent() ? string.Empty : Parent.ToLowerInvariant();
    }

    /// <summary>
    /// Drops Name and moves every part and its flag one level inward. "db.dbo.t" becomes Parent db
    /// and Name dbo, with Parent3 emptied and unflagged.
    /// </summary>
    public FullyQualifiedName ShiftedRight()
    {
        FullyQualifiedName newFqn = new FullyQualifiedName(this)
        {
            Name = Parent,
            Parent = Parent2,
            Parent2 = Parent3,
            Parent3 = string.Empty,
            NameQuoted = ParentQuoted,
            ParentQuoted = Parent2Quoted,
            Parent2Quoted = Parent3Quoted,
            Parent3Quoted = false
        };

        return newFqn;

    }

    public static FullyQualifiedName Empty => s_EmptyName;

    ///<summary>Returns a string in dotted format (," " escaped)</summary>
    public string DoubleQuoteExpanded() => Expanded('"', '"', null);

    /// <summary>
    /// Truncates Parent2, Parent and Name to at most maxLength characters each. A value of 5 turns
    /// Name "Customers" into "Custo", and a negative maxLength throws from the range slice.
    /// </summary>
    public FullyQualifiedName CutToMaxLength(int maxLength)
    {
        FullyQualifiedName newFqn = new FullyQualifiedName(this)
        {
            Parent2 = Parent2[..Math.Min(maxLength, Parent2.Length)],
            Parent = Parent[..Math.Min(maxLength, Parent.Length)],
            Name = Name[..Math.Min(maxLength, Name.Length)]
        };

        return newFqn;
    }

    public FullyQualifiedName NamePrepend(string prefix)
    {
        // Puts prefix before Name's text; the Name flag and the other parts are copied unchanged.
        FullyQualifiedName newFqn = new FullyQualifiedName(this) { Name = prefix + Name };

        return newFqn;
    }

    public FullyQualifiedName NameAppend(string suffix)
    {
        FullyQualifiedName newFqn = new FullyQualifiedName(this) { Name = Name + suffix };

        return newFqn;
    }

    public bool ParentIs(string parentName)
    {
        // Checks Parent alone, ordinally and ignoring case; outer parts are not consulted.
        return Parent.Equals(parentName, StringComparison.OrdinalIgnoreCase);
    }

    public bool IsAnyOf(string[] names)
    {
        // True only when Parent is empty and Name matches one of names ignoring case; Parent2 and
        // Parent3 are not checked.
        return !HasParent() && NameIsAnyOf(names);
    }

    public bool NameIsAnyOf(string[] names)
    {
        return names.Any(a => Name.Equals(a, StringComparison.OrdinalIgnoreCase));
    }

    public bool NameIs(string nameIn)
    {
        // Uses invariant culture ignoring case, whereas ParentIs and NameIsAnyOf compare ordinally
        // ignoring case.
        return string.Equals(Name, nameIn, StringComparison.InvariantCultureIgnoreCase);
    }

    public bool Is(string nameIn)
    {
        return !HasParent() && NameIs(nameIn);
    }

    public bool Is(string parentIn, string nameIn)
    {
        // Exact ordinal match of Parent and Name that ignores the flags and the outer parts.
        return parentIn.Equals(Parent, StringComparison.Ordinal) && nameIn.Equals(Name, StringComparison.Ordinal);
    }

    /// <summary>
    /// Sets flags from the text according to the mode. AlwaysInsensitive flags nothing.
    /// AlwaysSensitive flags every non-empty parent and always Name. LowercasedInsensitive flags
    /// parts that differ from their lower-case form, so "Orders" is flagged and "orders" is not;
    /// UppercasedInsensitive works the other way round. Any other mode throws.
    /// </summary>
    public static FullyQualifiedName ParsedCaseSensitivity(FullyQualifiedName name, IdentifierComparisonMode cmp)
    {
        return resolve(name.Parent3, name.Parent2, name.Parent, name.Name, cmp);

        static FullyQualifiedName resolve(string part3, string part2, string part1, string part0, IdentifierComparisonMode cmp)
        {
            return cmp switch
            {
                IdentifierComparisonMode.AlwaysInsensitive => new FullyQualifiedName(part3, part2, part1, part0),
                IdentifierComparisonMode.AlwaysSensitive => CreatedFromQuotedParts([part3, part2, part1, part0], [part3.HasContent(), part2.HasContent(), part1.HasContent(), true]),
                IdentifierComparisonMode.LowercasedInsensitive => CreatedFromQuotedParts([part3, part2, part1, part0], [part3 != part3.ToLowerInvariant(), part2 != part2.ToLowerInvariant(), part1 != part1.ToLowerInvariant(), part0 != part0.ToLowerInvariant()]),
                IdentifierComparisonMode.UppercasedInsensitive => CreatedFromQuotedParts([part3, part2, part1, part0], [part3 != part3.ToUpperInvariant(), part2 != part2.ToUpperInvariant(), part1 != part1.ToUpperInvariant(), part0 != part0.ToUpperInvariant()]),
                _ => throw new SwitchExpressionException(cmp)
            };
        }
    }

    /// <summary>
    /// Single-part form of the same rules: the whole string becomes Name, with no splitting on
    /// dots.
    /// </summary>
    public static FullyQualifiedName ParsedCaseSensitivity(string name, IdentifierComparisonMode cmp)
    {
        return cmp switch
        {
            IdentifierComparisonMode.AlwaysInsensitive => new FullyQualifiedName(name),
            IdentifierComparisonMode.AlwaysSensitive => CreatedFromQuotedParts([name], [true]),
            IdentifierComparisonMode.LowercasedInsensitive => CreatedFromQuotedParts([name], [name != name.ToLowerInvariant()]),
            IdentifierComparisonMode.UppercasedInsensitive => CreatedFromQuotedParts([name], [name != name.ToUpperInvariant()]),
            _ => throw new SwitchExpressionException(cmp)
        };
    }

    public FullyQualifiedName WithParent(string newParent)
    {
        // A null newParent becomes empty; only Parent's text changes and its flag is kept.
        FullyQualifiedName newFqn = new FullyQualifiedName(this) { Parent = newParent ?? string.Empty };
        return newFqn;
    }

    public FullyQualifiedName WithName(string newName)
    {
        FullyQualifiedName newFqn = new FullyQualifiedName(this) { Name = newName };
        return newFqn;
    }

    /// <summary>
    /// One character per part, outermost first: 'Q' for flagged, 'N' for unflagged with text, '0'
    /// for empty. Leading zeros are trimmed, so unflagged "dbo" with a flagged Name gives "NQ".
    /// </summary>
    private string AQuotedBooleans() => $"{(Parent3Quoted ? 'Q' : Parent3?.Length > 0 ? 'N' : '0')}{(Parent2Quoted ? 'Q' : Parent2?.Length > 0 ? 'N' : '0')}{(ParentQuoted ? 'Q' : Parent?.Length > 0 ? 'N' : '0')}{(NameQuoted ? 'Q' : Name?.Length > 0 ? 'N' : '0')}".TrimStart('0');

    /// <summary>
    /// Compares only the rightmost part (<see cref="Name"/>) of this <see cref="FullyQualifiedName"/> object.
    /// The comparison is based on the corresponding '<c>WasQuoted</c>' property.
    /// </summary>
    /// <param name="other">Name to be compared.</param>
    /// <returns>
    /// <c>true</c> if the <see cref="Name"/> id quoted is equal and case compared accordingly.
    /// <c>false</c> otherwise, including the >1-part case.
    /// </returns>
    public bool QuotedEquals(string other)
    {
        // Requires Parent2 and Parent to be empty, and compares Name using this object's flag
        // only.
        return !HasParent2() && !HasParent() && QuotedCompare(0, other);
    }

    /// <summary>
    /// Compares the three rightmost parts of this <see cref="FullyQualifiedName"/> object to the corresponding parts of
    /// <paramref name="other"/> <see cref="FullyQualifiedName"/> object, respecting the '<c>WasQuoted</c>'
    /// properties of this object.
    /// </summary>
    /// <param name="other"><see cref="FullyQualifiedName"/> object to be compared.</param>
    /// <returns><c>true</c> if the two objects are equal, factoring in the <c>WasQuoted</c> values.
    /// <c>false</c> otherwise.</returns>
    public bool QuotedEquals(FullyQualifiedName other)
    {
        // Parent3 is not compared, and each of the other three parts uses this object's flag, not
        // the flags of other.
        return QuotedCompare(2, other.Parent2) && QuotedCompare(1, other.Parent) && QuotedCompare(0, other.Name);
    }

    private bool QuotedCompare(int part, string b)
    {
        return part switch
        {
            3 => Quoted(Parent3Quoted, Parent3, b),
            2 => Quoted(Parent2Quoted, Parent2, b),
            1 => Quoted(ParentQuoted, Parent, b),
            0 => Quoted(NameQuoted, Name, b),
            _ => throw new SwitchExpressionException(part)
        };

        // Two null or empty parts match, and an empty part never matches a non-empty one.
        // Otherwise a flagged part must match exactly, and an unflagged one matches in invariant
        // culture ignoring case.
        static bool Quoted(bool a, string b, string c)
        {
            bool aIsNullOrEmpty = string.IsNullOrEmpty(b);
            bool bIsNullOrEmpty = string.IsNullOrEmpty(c);
            if (aIsNullOrEmpty != bIsNullOrEmpty) { return false; }
            if (aIsNullOrEmpty) { return true; }

            return a ? (b == c) : string.Equals(b, c, StringComparison.InvariantCultureIgnoreCase);
        }
    }

    public bool RightPartsEqual(FullyQualifiedName other, int partCount)
    {
        // Compares the rightmost partCount parts as QuotedCompare does, and counts outside 1 to 4
        // throw. With 2, only Parent and Name are compared, so "db.dbo.t" matches "dbo.t".
        return partCount switch
        {
            4 => QuotedCompare(3, other.Parent3) && QuotedCompare(2, other.Parent2) && QuotedCompare(1, other.Parent) && QuotedCompare(0, other.Name),
            3 => QuotedCompare(2, other.Parent2) && QuotedCompare(1, other.Parent) && QuotedCompare(0, other.Name),
            2 => QuotedCompare(1, other.Parent) && QuotedCompare(0, other.Name),
            1 => QuotedCompare(0, other.Name),
            _ => throw new SwitchExpressionException(partCount)
        };

    }

    /// <summary>
    /// An instance is empty only when all four texts are empty strings.
    /// </summary>
    public bool IsEmpty() => Name == string.Empty && Parent == string.Empty && Parent2 == string.Empty && Parent3 == string.Empty;

    public bool HasContent() => !IsEmpty();

    /// <summary>
    /// Every part must match under the CompareTo rule: ordinal when either side flags the part,
    /// ordinal ignoring case otherwise. Flagged "Orders" against unflagged "ORDERS" is unequal,
    /// while the same two texts are equal when both are unflagged.
    /// </summary>
    public bool Equals(FullyQualifiedName other)
    {
        if (other == (FullyQualifiedName)null) { return false; }
        if (!Parent3.Equals(other.Parent3, (Parent3Quoted || other.Parent3Quoted) ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase)) { return false; }
        if (!Parent2.Equals(other.Parent2, (Parent2Quoted || other.Parent2Quoted) ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase)) { return false; }
        if (!Parent.Equals(other.Parent, (ParentQuoted || other.ParentQuoted) ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase)) { return false; }
        return Name.Equals(other.Name, (NameQuoted || other.NameQuoted) ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase);
    }

    public bool EqualsSimple(FullyQualifiedName itemName)
    {
        // Needs a non-empty itemName. Parents match when both are absent or when the string
        // EqualsSimple extension accepts them, and Name must pass the same check; Parent2 and
        // Parent3 are not compared.
        return !itemName.IsNullOrEmpty() && ((!HasParent() && !itemName.HasParent()) || Parent.EqualsSimple(itemName.Parent)) && EqualsSimple(itemName.Name);
    }

    public bool EqualsSimple(string itemName)
    {
        return Name.EqualsSimple(itemName);
    }

    /// <summary>
    /// Lists the non-empty parts outermost first and drops empty levels. Parent2 "db", an empty
    /// Parent and Name "t" give ["db", "t"], so positions are lost.
    /// </summary>
    public string[] GetParts()
    {
        List<string> names = [];

        if (Parent3 != string.Empty) { names.Add(Parent3); }
        if (Parent2 != string.Empty) { names.Add(Parent2); }
        if (Parent != string.Empty) { names.Add(Parent); }
        if (Name != string.Empty) { names.Add(Name); }
        return names.ToArray();
    }

    public Stack<string> GetPartsStack()
    {
        // Pushes the innermost part first, so popping yields the outermost present part first and
        // Name last.
        Stack<string> names = [];
        if (Name != string.Empty) { names.Push(Name); }
        if (Parent != string.Empty) { names.Push(Parent); }
        if (Parent2 != string.Empty) { names.Push(Parent2); }
        if (Parent3 != string.Empty) { names.Push(Parent3); }
        return names;
    }

    /// <summary>
    /// Left out of JSON serialization, as is AsString, because both are computed from other
    /// properties.
    /// </summary>
    [JsonIgnore] public string SanitizedName => Name.Sanitized();

    [JsonIgnore]
    public string AsString => ToString();

    /// <summary>
    /// Keeps only the Parent and Name texts; the outer parts are dropped and both flags are false.
    /// </summary>
    public FullyQualifiedName OnlyParentAndName() => new FullyQualifiedName(Parent, Name);

    /// <summary>
    /// Clears only Parent; Parent2, Parent3 and all flags are kept.
    /// </summary>
    public FullyQualifiedName WithoutParent() { FullyQualifiedName newFqn = new FullyQualifiedName(this) { Parent = string.Empty }; return newFqn; }

    /// <summary>
    /// Both conversions carry the four texts only, and a FullyQualifiedName built this way has all
    /// flags false.
    /// </summary>
    public static implicit operator FullyQualifiedName(QualifiedName item) => new FullyQualifiedName(item.Parent3, item.Parent2, item.Parent, item.Name);

    public static implicit operator QualifiedName(FullyQualifiedName item) => new QualifiedName(item.Parent3, item.Parent2, item.Parent, item.Name);

    /// <summary>
    /// Applies func to each non-empty unflagged part and keeps flagged parts as written, leaving
    /// empty levels out. With ToUpperInvariant, unflagged "dbo" and flagged "MyT" give ["DBO",
    /// "MyT"].
    /// </summary>
    public string[] UnquotedParts(Func<string, string> func)
    {
        List<string> list = [];

        if (Parent3 != string.Empty) { list.Add(Parent3Quoted ? Parent3 : func(Parent3)); }
        if (Parent2 != string.Empty) { list.Add(Parent2Quoted ? Parent2 : func(Parent2)); }
        if (Parent != string.Empty) { list.Add(ParentQuoted ? Parent : func(Parent)); }
        if (Name != string.Empty) { list.Add(NameQuoted ? Name : func(Name)); }

        return list.ToArray();
    }

    private bool ICloneShallow(StringBuilder cloneString)
    {
        RuntimeHelpers.EnsureSufficientExecutionStack();
        cloneString.Append("{\"Parent3\":\"");
        cloneString.Append(Parent3);
        cloneString.Append("\"");
        cloneString.Append(",\"Parent2\":\"");
        cloneString.Append(Parent2);
        cloneString.Append("\"");
        cloneString.Append(",\"Parent\":\"");
        cloneString.Append(Parent);
        cloneString.Append("\"");
        cloneString.Append(",\"Name\":\"");
        cloneString.Append(Name);
        cloneString.Append("\"");
        cloneString.Append(",\"Parent3Quoted\":\"");
        cloneString.Append(Parent3Quoted.ToString());
        cloneString.Append("\"");
        cloneString.Append(",\"Parent2Quoted\":\"");
        cloneString.Append(Parent2Quoted.ToString());
        cloneString.Append("\"");
        cloneString.Append(",\"ParentQuoted\":\"");
        cloneString.Append(ParentQuoted.ToString());
        cloneString.Append("\"");
        cloneString.Append(",\"NameQuoted\":\"");
        cloneString.Append(NameQuoted.ToString());
        cloneString.Append("\"");
        cloneString.Append(",\"SanitizedName\":\"");
        cloneString.Append(SanitizedName);
        cloneString.Append("\"");
        cloneString.Append(",\"AsString\":\"");
        cloneString.Append(AsString);
        cloneString.Append("\"}");
        return true;
    }

    public static bool operator !=(FullyQualifiedName? left, FullyQualifiedName? right) => !(left == right);

    /// <summary>
    /// Null-aware: two nulls are equal, otherwise the left operand's Equals decides, so a null left
    /// with a non-null right is unequal.
    /// </summary>
    public static bool operator ==(FullyQualifiedName? left, FullyQualifiedName? right) => (left is null && right is null) || (left is not null && left.Equals(right));

    public override bool Equals(object? obj) => Equals(obj as FullyQualifiedName);

    /// <summary>
    /// Returns a new instance with the same texts and flags.
    /// </summary>
    public FullyQualifiedName Clone() => new FullyQualifiedName(this);
}

public static class FullyQualifiedNameExtensions
{
    /// <summary>
    /// True for null or an all-empty name. NotNullWhen(false) lets callers use item without a null
    /// check after a false result.
    /// </summary>
    public static bool IsNullOrEmpty([NotNullWhen(false)] this FullyQualifiedName? item) => item == (FullyQualifiedName?)null || item.IsEmpty();

    /// <summary>
    /// Puts the whole string in Name, unflagged and without splitting on dots, so "dbo.t" becomes a
    /// one-part name.
    /// </summary>
    public static FullyQualifiedName FQN(this string name) => new FullyQualifiedName(name);
    /// <summary>
    /// Copies the four texts only; the flags of the result are false.
    /// </summary>
    public static FullyQualifiedName FQN(this QualifiedName name) => new FullyQualifiedName(name.Parent3, name.Parent2, name.Parent, name.Name);
    public static QualifiedName AsQualified(this FullyQualifiedName name) => new(name.Parent3, name.Parent2, name.Parent, name.Name);
}
