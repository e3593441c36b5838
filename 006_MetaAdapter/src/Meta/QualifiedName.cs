/*
 * Holds a database object name as up to four dotted parts (Parent3, Parent2, Parent, Name), plus a
 * database alias, a per-part quoted flag and a mutable file path. Every change goes through a
 * private copy constructor followed by init setters, so each derived name is a new instance whose
 * cached hash is rebuilt from the alias and the four parts. Parse and ParseDelimited split
 * delimited text into parts and quoted flags, and CreatedFromQuotedParts right-aligns those parts
 * so the last one is always Name. Expanded and SqlCondition turn a name back into SQL text. The
 * ParsedCaseSensitivity overloads decide which parts count as quoted under a comparison mode.
 */
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Text;
using System.Text.Json.Serialization;
using Meta.Extensions;
using Meta.Interfaces;
using Util.Extensions;
using System.Collections.Frozen;
using System.Runtime.CompilerServices;
using System.Runtime.Intrinsics;

namespace Meta;

/// <summary>
/// The debugger view shows the quoted-flag summary from AQuotedBooleans, then the dotted form from
/// ToString.
/// </summary>
[DebuggerDisplay("{AQuotedBooleans()}: {ToString()}")]
public sealed class QualifiedName : IComparable, IEquatable<QualifiedName>
{
    /// <summary>
    /// A name built here with no init properties set keeps every part empty and the hash field at
    /// its default of zero.
    /// </summary>
    public QualifiedName()
    {
        /* default constructor for deserializer */
    }

    /// <summary>
    /// Null becomes the empty string through the Name setter, and objQuoted is the only quoted flag
    /// set.
    /// </summary>
    public QualifiedName([AllowNull] string objName, bool objQuoted = false) : this()
    {
        Name = objName ?? string.Empty;
        NameQuoted = objQuoted;
    }

    /// <summary>
    /// The name is built unquoted first, then re-run through ParsedCaseSensitivity, and only its
    /// Name flag is copied back. For example, LowercasedInsensitive marks "Orders" quoted and
    /// leaves "orders" unquoted.
    /// </summary>
    public QualifiedName([AllowNull] string objName, IdentifierComparisonMode cmp) : this(objName)
    {
        var a = ParsedCaseSensitivity(this, cmp);
        NameQuoted = a.NameQuoted;
    }

    /// <summary>
    /// Name goes through the one-part constructor, so NameQuoted starts out false.
    /// </summary>
    public QualifiedName(string parentName, [AllowNull] string objName) : this(objName)
    {
        Parent = parentName ?? string.Empty;
    }

    public QualifiedName(string parentName, [AllowNull] string objName, bool parentQuoted, bool objQuoted) : this(parentName, objName)
    {
        NameQuoted = objQuoted;
        ParentQuoted = parentQuoted;
    }


    /// <summary>
    /// Both quoted flags come from ParsedCaseSensitivity applied to the two parts already stored.
    /// </summary>
    public QualifiedName(string parentName, [AllowNull] string objName, IdentifierComparisonMode cmp) : this(parentName, objName)
    {
        var a = ParsedCaseSensitivity(this, cmp);
        ParentQuoted = a.ParentQuoted;
        NameQuoted = a.NameQuoted;
    }

    /// <summary>
    /// Parent and Name are assigned again after the chained constructor has set them, which gives
    /// the same values.
    /// </summary>
    public QualifiedName(string gparentName, string parentName, [AllowNull] string objName) : this (parentName, objName)
    {
        Parent2 = gparentName ?? string.Empty;
        Parent = parentName ?? string.Empty;
        Name = objName ?? string.Empty;
    }

    /// <summary>
    /// Setting Parent3 also overwrites FilePath with that value.
    /// </summary>
    public QualifiedName(string ggparentName, string gparentName, string parentName, [AllowNull] string objName) : this(gparentName, parentName, objName)
    {
        Parent3 = ggparentName ?? string.Empty;
    }

    /// <summary>
    /// Copies every field, including the cached hash. Callers then change parts through init
    /// setters, each of which recomputes the hash, so the copy's hash always matches its final
    /// parts.
    /// </summary>
    private QualifiedName(QualifiedName a) 
    {
        _databaseAlias       = a._databaseAlias;
        _parent3             = a._parent3;
        _parent2             = a._parent2;
        _parent              = a._parent;
        _name                = a._name;
        _filePath            = a._filePath;
        Parent3Quoted        = a.Parent3Quoted;
        Parent2Quoted        = a.Parent2Quoted;
        ParentQuoted         = a.ParentQuoted;
        NameQuoted           = a.NameQuoted;
        _hash                = a._hash;
    }


    /// <summary>
    /// Backing instance for Empty: every part is empty and nothing is quoted.
    /// </summary>
    private static readonly QualifiedName m_empty = new(string.Empty, false);

    /// <summary>
    /// The alias takes part in the hash and in CompareTo, so two names that differ only in alias
    /// are unequal.
    /// </summary>
    public string DatabaseAlias
    {
        get => _databaseAlias;
        init
        {
            _databaseAlias = NormalizeString(value);
            _hash       = ComputeHashCode();
        }
    }
    public string Parent3
    {
        get => _parent3;
        init
        {
            _parent3 = NormalizeString(value); 
            // FilePath follows Parent3 whenever Parent3 is assigned, including through AddChild,
            // ShiftedLeft and ShiftedRight; ShiftedRight clears it.
            FilePath = _parent3; 
            _hash    = ComputeHashCode();
        }
    }
    public string Parent2
    {
        get => _parent2;
        init
        {
            _parent2 = NormalizeString(value);
            _hash    = ComputeHashCode();
        }
    }
    public string Parent
    {
        get => _parent;
        init
        {
            _parent = NormalizeString(value);
            _hash   = ComputeHashCode();
        }
    }
    public string Name
    {
        get => _name;
        init{
            _name = NormalizeString(value);
            _hash = ComputeHashCode();
        }
    }
    
    /// <summary>
    /// FilePath is the only mutable state, and it is left out of the hash, equality and ordering; a
    /// null value is stored as empty.
    /// </summary>
    public string FilePath
    {
        get => _filePath;
        set => _filePath = value ?? string.Empty;
    }

    /// <summary>
    /// Null becomes empty, and interning makes repeated part names share one string instance.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    static string NormalizeString(string? a)
    {
        return string.Intern(a ?? string.Empty);
    }



    public bool Parent3Quoted
    {
        get => _parent3Quoted;
        init => _parent3Quoted = value;
    }
    public bool Parent2Quoted
    {
        get => _parent2Quoted;
        init => _parent2Quoted = value;
    }
    public bool ParentQuoted
    {
        get => _parentQuoted;
        init => _parentQuoted = value;
    }
    public bool NameQuoted
    {
        get => _nameQuoted;
        init => _nameQuoted = value;
    }

    /// <summary>
    /// The quoted flags and FilePath are not included, so names differing only in quoting hash
    /// alike.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private int ComputeHashCode() => HashCode.Combine(
        DatabaseAlias,
        Parent3,
        Parent2, 
        Parent, 
        Name
    );

    /// <summary>
    /// Returns the value cached by the last identity setter rather than recomputing it.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public override int GetHashCode() => _hash;
    
    
    /// <summary>
    /// Each casing helper rewrites only Parent2, Parent and Name through Transform; Parent3, the
    /// alias and the quoted flags are kept unchanged.
    /// </summary>
    public QualifiedName Lowercased() => Transform(static a => a.ToLower());
    public QualifiedName Uppercased() => Transform(static a => a.ToUpper());
    public QualifiedName PascalSnaked() => Transform(static a => a.ToPascalSnake());
    public QualifiedName SnakeCased() => Transform(static a => a.ToSnakeCase());
    public QualifiedName ToCamelCase() => Transform(static a => a.ToCamelCase());
    public QualifiedName ToPascalCase() => Transform(static a => a.ToPascalCase());
    public QualifiedName ToScreamingSnake() => Transform(static a => a.ToScreamingSnake());

    /// <summary>
    /// Unchanged returns this same instance instead of a copy; an undefined enum value throws
    /// SwitchExpressionException.
    /// </summary>
    public QualifiedName ToCasing(CasingMode casing) => casing switch
    {
        CasingMode.Unchanged      => this,
        CasingMode.Lowercase      => Lowercased(),
        CasingMode.Uppercase      => Uppercased(),
        CasingMode.SnakeCase      => SnakeCased(),
        CasingMode.PascalSnake    => PascalSnaked(),
        CasingMode.ScreamingSnake => ToScreamingSnake(),
        CasingMode.CamelCase      => ToCamelCase(),
        CasingMode.PascalCase     => ToPascalCase(),
        _                         => throw new SwitchExpressionException(casing)
    };

    /// <summary>
    /// The transformer runs on Parent2, Parent and Name only, and each assignment refreshes the
    /// hash of the new copy.
    /// </summary>
    private QualifiedName Transform(Func<string, string> transformer)
    {
        var result = new QualifiedName(this)
        {
            Parent2 = transformer(Parent2),
            Parent = transformer(Parent),
            Name = transformer(Name)
        };
        return result;
    }


    /// <summary>
    /// Removes every underscore from the same three parts, so "dbo.order_line" becomes
    /// "dbo.orderline"; Parent3 is left as is.
    /// </summary>
    public QualifiedName WithoutUnderscores()
    {
        var result = new QualifiedName(this)
        {
            Parent2 = Parent2.ReplaceSimple("_", string.Empty),
            Parent = Parent.ReplaceSimple("_", string.Empty),
            Name = Name.ReplaceSimple("_", string.Empty)
        };
        return result;
    }

    /// <summary>
    /// Uses the invariant culture, unlike Lowercased, which calls culture-sensitive ToLower.
    /// </summary>
    public string ParentLowercased()
    {
        if (!HasParent())
            return string.Empty;
        return Parent.ToLowerInvariant();
    }

    public QualifiedName WithoutDatabaseAlias()
    {
        var result = new QualifiedName(this)
        {
            DatabaseAlias = string.Empty
        };
        return result;
    }

    /// <summary>
    /// Clone is used because FilePath has a normal setter rather than init, so it can be set after
    /// construction.
    /// </summary>
    public QualifiedName WithFilePath(string filePath)
    {
        var result = Clone();
        result.FilePath = filePath;
        return result;
    }

    public QualifiedName WithDatabaseAlias(string dbAlias)
    {
        var result = new QualifiedName(this)
        {
            DatabaseAlias = dbAlias
        };
        return result;
    }

    /// <summary>
    /// Two names are equal when their alias and four parts match, so quoting and FilePath never
    /// affect the result.
    /// </summary>
    public bool Equals(QualifiedName? b) => b != null && GetHashCode() == b.GetHashCode() &&
        DatabaseAlias == b.DatabaseAlias && Parent3 == b.Parent3 && Parent2 == b.Parent2 &&
        Parent == b.Parent && Name == b.Name;

    

    /// <summary>
    /// Requires a non-empty other name, then either both names lacking a parent or parents matching
    /// by string EqualsSimple, and finally matching Name parts.
    /// </summary>
    public bool EqualsSimple(QualifiedName? itemName) =>
        !itemName.IsNullOrEmpty() &&
        (
            !HasParent() && !itemName.HasParent() ||
            Parent.EqualsSimple(itemName.Parent)
        ) &&
        EqualsSimple(itemName.Name);
    public bool EqualsSimple(string? itemName) => Name.EqualsSimple(itemName);

   /// <summary>
   /// Moves each part one place up and puts the child as the new Name, dropping the old Parent3.
   /// For example, Parent2 "db", Parent "dbo", Name "T" plus child "C" becomes "db.dbo.T.C".
   /// </summary>
   public QualifiedName AddChild(string child)
    {
        var result = new QualifiedName(this)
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
        return result;
    }

    /// <summary>
    /// Anything that is not a QualifiedName becomes null and sorts before this name.
    /// </summary>
    public int CompareTo(object? obj)
    {
        var b = obj as QualifiedName;
        return CompareTo(b);
    }
    /// <summary>
    /// Orders by alias, then Parent, then Name, all ordinal. Parent2 and Parent3 are never
    /// compared, so names differing only there compare as 0.
    /// </summary>
    public int CompareTo(QualifiedName? other){
        if (other == null) return 1;
        
        if (DatabaseAlias != other.DatabaseAlias)
            return string.Compare(DatabaseAlias, other.DatabaseAlias, StringComparison.Ordinal);
            
        if (Parent != other.Parent)
            return string.Compare(Parent, other.Parent, StringComparison.Ordinal);
            
        return string.Compare(Name, other.Name, StringComparison.Ordinal);
    }

    /// <summary>
    /// Empty upper parts leave leading dots, which are trimmed. For example, Parent "dbo" and Name
    /// "T" give "..dbo.T", which becomes "dbo.T"; an empty part in the middle keeps its double dot.
    /// </summary>
    public override string ToString()
    {
        return $"{Parent3}.{Parent2}.{Parent}.{Name}".TrimStart('.');
    }

    /// <summary>
    /// Joins the parts with underscores, trims leading underscores left by empty upper parts, then
    /// passes the result to Sanitized.
    /// </summary>
    public string ToIdentifierString()
    {
        return $"{Parent3}_{Parent2}_{Parent}_{Name}".TrimStart('_').Sanitized();
    }

    // each part is wrapped with the specified opening and closing delimiters
    // when it is quoted, is not a plain identifier, or is a reserved word
    public string Expanded(char openingDelimiter, char closingDelimiter, FrozenSet<string>? reservedWords = null)
    {
        // Builds the text from the Name outward, inserting each owner in front. When Parent2 is
        // present but Parent is empty, the empty Parent still adds a dot, so db, "" and T give
        // "[db]..[T]".
        reservedWords ??= FrozenSet<string>.Empty;

        var builder = new StringBuilder();

        // Name always exists, and is possibly reserved..
        builder.Append(EnsureDelimited(Name, openingDelimiter, closingDelimiter, reservedWords, NameQuoted));

        // if the schema element has any content, indicate that the item has an owner schema..
        if (Parent2.HasContent() || Parent.HasContent())
            builder.Insert(0, EnsureDelimited(Parent, openingDelimiter, closingDelimiter, reservedWords, ParentQuoted) + '.');

        // if the database element has any content, indicate that the item has an owner database..
        if (Parent2.HasContent())
            builder.Insert(0, EnsureDelimited(Parent2, openingDelimiter, closingDelimiter, reservedWords, Parent2Quoted) + '.');

        // if the server element has any content, indicate that the item has an owner server.
        if (Parent3.HasContent())
            builder.Insert(0, EnsureDelimited(Parent3, openingDelimiter, closingDelimiter, reservedWords, Parent3Quoted) + '.');

        // Strips leading dots left by empty inserted parts, but always keeps at least one
        // character.
        while (builder.Length > 1 && builder[0] == '.')
            builder.Remove(0, 1);

        return builder.ToString();

        // Empty parts give an empty string, and text already wrapped in the delimiters is returned
        // untouched.
        static string EnsureDelimited(string? item, char openingDelimiter, char closingDelimiter, IReadOnlySet<string> reservedWords,
                                      bool qt)
        {
            if (item.IsNullOrEmpty())
                return string.Empty;

            if (HasDelimiters(item, openingDelimiter, closingDelimiter))
                return item;

            // Any character above 255 forces quoting, as if the part were flagged as quoted.
            qt = qt || item.ToCharArray().Any(static a => a > byte.MaxValue);

            // Quoted parts, or parts containing the opening delimiter, go through AlwaysDelimited,
            // which doubles any embedded closing delimiter.
            if (qt || item.Contains(openingDelimiter))
                return AlwaysDelimited(item, openingDelimiter, closingDelimiter);

            // Reserved words are matched in upper case, so "Order" matches a set containing
            // "ORDER" and becomes "[Order]".
            var isReserved = reservedWords.Contains(item.ToUpperInvariant());
            // Parts for which IsNstDescriptor holds stay bare even when unsuitable or reserved.
            // Other parts are wrapped through AlwaysDelimited, for example "my table" becomes "[my
            // table]".
            if (!item.IsNstDescriptor() && (!IsSuitable(item) || isReserved))
                return AlwaysDelimited(item, openingDelimiter, closingDelimiter);

            return item;
        }
    }

    /// <summary>
    /// True only when the text has at least two characters and starts and ends with the given
    /// delimiters.
    /// </summary>
    static bool HasDelimiters(string item, char openingDelimiter, char closingDelimiter) =>
        item.Length >= 2 && item[0] == openingDelimiter && item[^1] == closingDelimiter;

    /// <summary>
    /// Escapes embedded delimiters by doubling them before wrapping. Null is returned unchanged.
    /// </summary>
    [return: NotNullIfNotNull(nameof(item))]    
    public static string? AlwaysDelimited(string? item, char openingDelimiter, char closingDelimiter)
    {
        if (item == null) return item;
        
        
        // When both delimiters are the same character, that character is doubled: a"b becomes
        // "a""b". Otherwise only the closer is doubled: x]y becomes [x]]y].
        if (openingDelimiter == closingDelimiter)
        {
            item = item.Replace($"{openingDelimiter}", $"{openingDelimiter}{openingDelimiter}");
        }
        else
        {
            item = item.Replace($"{closingDelimiter}", $"{closingDelimiter}{closingDelimiter}");
        }

        return $"{openingDelimiter}{item}{closingDelimiter}";
    }

    // reverse expansion processing: this returns a single object
    // which has had the delimiters cleaned up in its name
    public static QualifiedName ParseDelimited(string name, char openingDelimiter, char closingDelimiter)
    {
        // Unwrapped text becomes a single unquoted Name, without being split at dots.
        if (!HasDelimiters(name, openingDelimiter, closingDelimiter)) 
            return CreatedFromQuotedParts([name], [false]);
        
        // Removes the outer delimiters and marks the Name quoted; doubled closers inside are
        // turned back into single ones.
        return new QualifiedName(name[1..^1].Replace(new string(closingDelimiter, 2), new string(closingDelimiter, 1)), true);
        
    }
    /// <summary>
    /// Unwraps each of the four parts on its own and rebuilds a four-part name. The alias is not
    /// carried over, and FilePath follows the new Parent3.
    /// </summary>
    public static QualifiedName ParseDelimited(QualifiedName name, char openingDelimiter, char closingDelimiter)
    {
        var (p3, q3) = ParseDelimited(name.Parent3, ref openingDelimiter, ref closingDelimiter);
        var (p2, q2) = ParseDelimited(name.Parent2, ref openingDelimiter, ref closingDelimiter);
        var (p, q) = ParseDelimited(name.Parent, ref openingDelimiter, ref closingDelimiter);
        var (p0, q0) = ParseDelimited(name.Name, ref openingDelimiter, ref closingDelimiter);

        return CreatedFromQuotedParts(
            [p3, p2, p, p0], [q3, q2, q, q0]);
    }

    /// <summary>
    /// Checks a bare part against identifier rules. Callers must pass a non-empty string, because
    /// the first character is read without a length check.
    /// </summary>
    static bool IsSuitable(string itemString)
    {
        bool isParseOk = true;
        int n;

        char itemChar = itemString[0];

        // the first character might be a colon, which will indicate that the name is a
        // T-SQL expression, and we'll assume it will be handled according to that rule and just
        // do as told (ignore the rest of the analysis).
        if (itemChar == ':')
            return true;
        
        // Any space or dot makes the part unsuitable, whatever its other characters.
        if (itemString.IndexOfAny([' ', '.']) >= 0)
            isParseOk = false;
        else
        {
            // check first character versus T-SQL rules
            if (!(char.IsLetter(itemChar) || itemChar == '@' || itemChar == '#'))
                isParseOk = false;

            // check other characters versus T-SQL rules
            n = 1;
            // After the first character, only letters, digits and underscores are accepted, plus a
            // second '@' after a leading '@'. So "@@ROWCOUNT" passes, while "##tmp" and "a$b"
            // fail.
            while (n < itemString.Length)
            {
                char c = itemString[n];
                if (char.IsLetterOrDigit(c) || c == '_' || (n == 1 && c == '@' && itemChar == '@'))
                {
                }
                else
                    isParseOk = false;
                n++;
            }
        }

        return isParseOk;
    }


    /// <summary>
    /// Splits dotted, optionally delimited text into at most four parts, each with a quoted flag.
    /// "[dbo].[Order]]s]" gives "dbo" and "Order]s", both quoted. Empty input returns the shared
    /// Empty instance.
    /// </summary>
    public static QualifiedName Parse(string expandedName, char openingDelimiter, char closingDelimiter)
    {
        if (expandedName.IsNullOrEmpty())
            return Empty;
        
        // Used at the end of each delimited part to turn escaped doubled closers back into single
        // ones.
        var doubleCloser = new string(closingDelimiter, 2);
        var singleCloser = new string(closingDelimiter, 1);

        var parts = new List<string>();
        var quotes = new List<bool>();

        var cutterPosition = 0;
        int delimiterPosition;

        // Each pass consumes one part. cutterPosition always ends either at the next dot or at the
        // end of the input.
        while (cutterPosition < expandedName.Length)
        {
            // absorb any leading periods..
            while (cutterPosition < expandedName.Length && expandedName[cutterPosition] == '.')
            {
                // Each dot is skipped. A second dot directly after it records an empty part, so
                // "db..T" yields "db", "" and "T".
                cutterPosition++;
                if (cutterPosition < expandedName.Length && expandedName[cutterPosition] == '.')
                {
                    parts.Add(string.Empty);
                    quotes.Add(false);
                    cutterPosition++;
                }
            }

            bool useDelimiters = false;

            // The part counts as delimited when an opening delimiter occurs before the next dot,
            // or anywhere if there is no later dot.
            int dotPosition = expandedName.IndexOf('.', cutterPosition);
            int delimitedStart = expandedName.IndexOf(openingDelimiter, cutterPosition);
            delimiterPosition = -1;

            string theCutter;

            if (delimitedStart > -1 && (dotPosition == -1 || delimitedStart < dotPosition))
            {
                useDelimiters = true;
                cutterPosition = delimitedStart + 1; // skip past the opening delimiter..
                if (cutterPosition < expandedName.Length)
                {
                    // Looks for the closing delimiter. A closer that is immediately followed by
                    // another closer is an escape, so the search continues past the pair.
                    delimiterPosition = expandedName.IndexOf(closingDelimiter, cutterPosition);
                    int n = delimiterPosition + 1;

                    // handle doubled-close-delimiter escaping (e.g. ]] inside [x]]y[)
                    while (delimiterPosition > -1 && (n < expandedName.Length && expandedName[n] == closingDelimiter))
                    {
                        // A doubled closer at the very end of the input leaves no real closer, so
                        // the part is treated as unterminated.
                        if (n + 1 < expandedName.Length)
                        {
                            delimiterPosition = expandedName.IndexOf(closingDelimiter, n + 1);
                            n = delimiterPosition + 1;
                        }
                        else
                        {
                            delimiterPosition = -1;
                            break;
                        }
                    }
                }

                // The text between the delimiters becomes the part, and scanning resumes right
                // after the closer.
                if (delimiterPosition > -1) // found right delimiter
                {
                    theCutter = expandedName[cutterPosition..delimiterPosition];
                    cutterPosition = delimiterPosition + 1;
                }
                else // found end of string
                {
                    // An unterminated delimited part takes the rest of the input and is still
                    // flagged as quoted.
                    theCutter = expandedName[cutterPosition..];
                    cutterPosition = expandedName.Length;
                }
                theCutter = theCutter.Replace(doubleCloser, singleCloser);
            }
            else if (dotPosition > -1) // found period
            {
                theCutter = expandedName[cutterPosition..dotPosition];
                // The cursor stops on the dot itself, so the next pass skips it as a leading
                // period.
                cutterPosition = dotPosition;
            }
            else // found end of string
            {
                theCutter = expandedName[cutterPosition..];
                cutterPosition = expandedName.Length;
            }

            parts.Add(theCutter);
            quotes.Add(useDelimiters);
        }
        // More than four parts, or none at all, reach the throwing branch of
        // CreatedFromQuotedParts.
        return CreatedFromQuotedParts(parts.ToArray(), quotes.ToArray());
    }


    /// <summary>
    /// Every part is unquoted, and the last argument becomes the Name.
    /// </summary>
    public static QualifiedName Create(params string[] parts)
    {
        return CreatedFromQuotedParts(parts, new bool[parts.Length]);
    }
    public static QualifiedName CreateFromParts(string[] parts)
    {
        return CreatedFromQuotedParts(parts, new bool[parts.Length]);
    }
    
    /// <summary>
    /// Splits on every dot with no regard for delimiters, so a dot inside brackets still starts a
    /// new part.
    /// </summary>
    public static QualifiedName CreateFromParts(string tableFullName)
    {
        return CreateFromParts(tableFullName.Split('.'));
    }

    public static QualifiedName CreatedFromQuotedParts(string parentName, string objName, bool parentQuoted, bool nameQuoted)
    {
        return CreatedFromQuotedParts([parentName, objName], [parentQuoted, nameQuoted]);
    }


    /// <summary>
    /// Right-aligns the parts: the last is always Name and the first fills the highest level for
    /// that count. The quoted array must be at least as long as parts. Counts other than one to
    /// four throw.
    /// </summary>
    public static QualifiedName CreatedFromQuotedParts(string[] parts, bool[] quoted)
    {
        return parts.Length switch
        {
            1 => new QualifiedName(parts[0], quoted[0])
            {
                NameQuoted = quoted[0],
            },
            2 => new QualifiedName(parts[0], parts[1])
            {
                ParentQuoted = quoted[0],
                NameQuoted = quoted[1],
            },
            3 => new QualifiedName(parts[0], parts[1], parts[2])
            {
                Parent2Quoted = quoted[0],
                ParentQuoted  = quoted[1],
                NameQuoted    = quoted[2]
            },
            4 => new QualifiedName(parts[0], parts[1], parts[2], parts[3])
            {
                Parent3Quoted = quoted[0],
                Parent2Quoted = quoted[1],
                ParentQuoted  = quoted[2],
                NameQuoted    = quoted[3]
            },
            _ => throw new Exception("More than three delimiters cannot be handled!")
        };
    }
    

    /// <summary>
    /// Both helpers parse with fixed delimiter pairs: square brackets, or double quotes at both
    /// ends.
    /// </summary>
    public static QualifiedName SqlServerParse(string sqlExpanded) => Parse(sqlExpanded, '[', ']');
    public static QualifiedName DoubleQuoteParse(string sqlExpanded) => Parse(sqlExpanded, '"', '"');

    /// <summary>
    /// A part counts as present only when it is neither null nor empty.
    /// </summary>
    public bool HasParent() => !string.IsNullOrEmpty(Parent);
    public bool HasParent2() => !string.IsNullOrEmpty(Parent2);
    public bool HasParent3() => !string.IsNullOrEmpty(Parent3);

    /// <summary>
    /// Does the same as AddChild: each part moves one level up, the old Parent3 is dropped and
    /// newName becomes the leaf.
    /// </summary>
    public QualifiedName ShiftedLeft(string newName)
    {
        var result = new QualifiedName(this)
        {
            Parent3 = Parent2,
            Parent2 = Parent,
            Parent = Name,
            Name = newName,
            Parent3Quoted = Parent2Quoted,
            Parent2Quoted = ParentQuoted,
            ParentQuoted = NameQuoted,
            NameQuoted = false
        };
        return result;
    }
    /// <summary>
    /// Moves each part one level down and drops the old Name. For example, "a.b.c.d" becomes
    /// "a.b.c" with an empty Parent3, which also clears FilePath.
    /// </summary>
    public QualifiedName ShiftedRight()
    {
        var result = new QualifiedName(this)
        {
            Parent3 = string.Empty,
            Parent2 = Parent3,
            Parent = Parent2,
            Name = Parent,
            Parent3Quoted = false,
            Parent2Quoted = Parent3Quoted,
            ParentQuoted = Parent2Quoted,
            NameQuoted = ParentQuoted
        };
        return result;
    }

    /// <summary>
    /// Always the same shared instance, so reference checks against Empty work.
    /// </summary>
    public static QualifiedName Empty => m_empty;

    public string SqlServerExpanded() => Expanded('[', ']');
    public string DoubleQuoteExpanded() => Expanded('"', '"');

    /// <summary>
    /// Truncates Parent2, Parent and Name, but not Parent3 or the alias. A negative maxLength
    /// throws from the range slice.
    /// </summary>
    public QualifiedName CutToMaxLength(int maxLength)
    {
        var result = new QualifiedName(this)
        {
            Parent2 = Cut(Parent2, maxLength),
            Parent = Cut(Parent, maxLength),
            Name = Cut(Name, maxLength)
        };
        return result;

        static string Cut(string value, int max) => value.Length > max ? value[..max] : value;
    }
    /// <summary>
    /// Only Name changes; the quoted flags and the other parts are copied unchanged.
    /// </summary>
    public QualifiedName NamePrepend(string prefix)
    {
        var result = new QualifiedName(this)
        {
            Name = prefix + Name
        };
        return result;
    }

    public QualifiedName NameAppend(string suffix)
    {
        var result = new QualifiedName(this)
        {
            Name = Name + suffix
        };
        return result;
    }

    /// <summary>
    /// Compares Parent case-insensitively by ordinal, with no culture rules.
    /// </summary>
    public bool ParentIs(string parentName) => Parent.Equals(parentName, StringComparison.OrdinalIgnoreCase);

    /// <summary>
    /// True only for a name with no parent whose Name matches one of the given names, ignoring
    /// case.
    /// </summary>
    public bool IsAnyOf(string[] names) => !HasParent() && NameIsAnyOf(names);

    public bool NameIsAnyOf(string[] names) => names.Any(a => Name.Equals(a, StringComparison.OrdinalIgnoreCase));

    /// <summary>
    /// Uses invariant-culture case-insensitive comparison, which differs from the ordinal
    /// comparisons of ParentIs and NameIsAnyOf.
    /// </summary>
    public bool NameIs(string nameIn) => string.Equals(Name, nameIn, StringComparison.InvariantCultureIgnoreCase);
    public bool Is(string nameIn) => !HasParent() && NameIs(nameIn);

    /// <summary>
    /// Unlike the one-argument Is, both parent and name must match exactly, with case-sensitive
    /// ordinal comparison.
    /// </summary>
    public bool Is(string parentIn, string nameIn) =>
        parentIn.Equals(Parent, StringComparison.Ordinal) && nameIn.Equals(Name, StringComparison.Ordinal);


    /// <summary>
    /// Keeps the result under maxLen by cutting Name before the suffix. Name "Customer", suffix
    /// "_idx" and maxLen 10 give 12, which is not below 10, so the result is "Custom_idx", exactly
    /// 10 characters. A suffix longer than maxLen throws.
    /// </summary>
    public QualifiedName AppendClip(string suffix, int maxLen)
    {
        var result = new QualifiedName(this)
        {
            Name = Name.Length + suffix.Length < maxLen
                ? Name + suffix
                : Name[..(maxLen - suffix.Length)] + suffix
        };
        return result;
    }

    /// <summary>
    /// Lowercases both sides and compares hashes, so Parent2, Parent and Name match regardless of
    /// case, while Parent3 and the alias must match exactly.
    /// </summary>
    public bool Is(QualifiedName other)
    {
        return other != null &&
               Lowercased() == other.Lowercased();
    }

    /// <summary>
    /// Builds a LIKE filter on the catalog columns, with values passed through engine.Escape.
    /// </summary>
    public string SqlCondition(IEngine engine, string? schemaColumn, string nameColumn)
    {
        // Engines whose type is Unicode-prefixed get N'...' literals.
        var p = engine.Type.IsUnicodePrefixed() ? "N" : string.Empty;
        
        // Without a schema column or a parent, only the name is matched. Otherwise Parent "dbo"
        // and Name "T" give "s like N'dbo' and n like N'T' escape '\'", where the escape clause
        // applies only to the name LIKE.
        return !schemaColumn.HasContent() || !HasParent() 
            ? $"{nameColumn} like {p}'{engine.Escape(Name)}' escape '\\'"
            : $"{schemaColumn} like {p}'{engine.Escape(Parent)}' and {nameColumn} like {p}'{engine.Escape(Name)}' escape '\\'";
        
    }

    /// <summary>
    /// No N prefix and no escape clause are added, so only the escaped Name text is matched.
    /// </summary>
    public string SqlCondition(IEngine engine, string nameColumn) => nameColumn + " like '" + engine.Escape(Name) + "'";




    /// <summary>
    /// Quoting is decided from all four parts, and FilePath is then copied from the source. The
    /// alias is not carried over.
    /// </summary>
    public static QualifiedName ParsedCaseSensitivity(QualifiedName name, IdentifierComparisonMode cmp)
    {
        var result = ParsedCaseSensitivity(name.Parent3, name.Parent2, name.Parent, name.Name, cmp).Clone();
        result.FilePath = name.FilePath;
        return result;
    }

    public static QualifiedName ParsedCaseSensitivity(string parent3, string parent2, string parent,
                                                  string name, IdentifierComparisonMode cmp)
    {
        // AlwaysInsensitive quotes nothing. AlwaysSensitive quotes every non-empty owner part and
        // always the Name. The lowercased and uppercased modes quote a part only when it changes
        // under that case mapping, so "Orders" is quoted under LowercasedInsensitive.
        return cmp switch
        {
            IdentifierComparisonMode.AlwaysInsensitive     => new QualifiedName(parent3, parent2, parent, name),
            IdentifierComparisonMode.AlwaysSensitive       => CreatedFromQuotedParts([parent3, parent2, parent, name],[parent3.HasContent(), parent2.HasContent(), parent.HasContent(), true]),
            IdentifierComparisonMode.LowercasedInsensitive => CreatedFromQuotedParts(
                [parent3, parent2, parent, name],
                [
                    parent3 != parent3.ToLowerInvariant(),
                    parent2 != parent2.ToLowerInvariant(),
                    parent != parent.ToLowerInvariant(),
                    name != name.ToLowerInvariant()
                ]),
            IdentifierComparisonMode.UppercasedInsensitive => CreatedFromQuotedParts(
                [parent3, parent2, parent, name],
                [
                    parent3 != parent3.ToUpperInvariant(),
                    parent2 != parent2.ToUpperInvariant(),
                    parent != parent.ToUpperInvariant(),
                    name != name.ToUpperInvariant()
                ]),
            _ => throw new SwitchExpressionException(cmp)
        };
    }

    /// <summary>
    /// Same rules as the four-part overload, applied to the parts Parent2, Parent and Name.
    /// </summary>
    public static QualifiedName ParsedCaseSensitivity(string parent2,        string parent, string name, 
                                                      IdentifierComparisonMode cmp)
    {
        return cmp switch
        {
            IdentifierComparisonMode.AlwaysInsensitive     => new QualifiedName(parent2, parent, name),
            IdentifierComparisonMode.AlwaysSensitive       => CreatedFromQuotedParts([parent2, parent, name],[parent2.HasContent(), parent.HasContent(), true]),
            IdentifierComparisonMode.LowercasedInsensitive => CreatedFromQuotedParts(
                [parent2, parent, name],
                [
                    parent2 != parent2.ToLowerInvariant(),
                    parent != parent.ToLowerInvariant(),
                    name != name.ToLowerInvariant()
                ]),
            IdentifierComparisonMode.UppercasedInsensitive => CreatedFromQuotedParts(
                [parent2, parent, name],
                [
                    parent2 != parent2.ToUpperInvariant(),
                    parent != parent.ToUpperInvariant(),
                    name != name.ToUpperInvariant()
                ]),
            _ => throw new SwitchExpressionException(cmp)
        };
    }

    /// <summary>
    /// Same rules for a parent and a name; an empty parent is never quoted under AlwaysSensitive.
    /// </summary>
    public static QualifiedName ParsedCaseSensitivity(string parent,                 string name, IdentifierComparisonMode cmp)
    {
        return cmp switch
        {
            IdentifierComparisonMode.AlwaysInsensitive     => new QualifiedName(parent, name),
            IdentifierComparisonMode.AlwaysSensitive       => CreatedFromQuotedParts([parent, name],[parent.HasContent(), true]),
            IdentifierComparisonMode.LowercasedInsensitive => CreatedFromQuotedParts(
                [parent, name],
                [
                    parent != parent.ToLowerInvariant(),
                    name != name.ToLowerInvariant()
                ]),
            IdentifierComparisonMode.UppercasedInsensitive => CreatedFromQuotedParts(
                [parent, name],
                [
                    parent != parent.ToUpperInvariant(),
                    name != name.ToUpperInvariant()
                ]),
            _ => throw new SwitchExpressionException(cmp)
        };
    }
    /// <summary>
    /// A single part becomes Name. AlwaysSensitive always quotes it, and the case modes quote it
    /// only when mapping its case changes it.
    /// </summary>
    public static QualifiedName ParsedCaseSensitivity(string name, IdentifierComparisonMode cmp)
    {
        return cmp switch
        {
            IdentifierComparisonMode.AlwaysInsensitive     => new QualifiedName(name),
            IdentifierComparisonMode.AlwaysSensitive       => CreatedFromQuotedParts([name],[true]),
            IdentifierComparisonMode.LowercasedInsensitive => CreatedFromQuotedParts(
                [name],
                [
                    name != name.ToLowerInvariant()
                ]),
            IdentifierComparisonMode.UppercasedInsensitive => CreatedFromQuotedParts(
                [name],
                [
                    name != name.ToUpperInvariant()
                ]),
            _ => throw new SwitchExpressionException(cmp)
        };
    }

    /// <summary>
    /// Copies that replace a quoting flag, which callers written with
    /// with-expressions ask for.
    /// </summary>
    public QualifiedName WithParentQuoted(bool parentQuoted) => new(this) { ParentQuoted = parentQuoted };

    public QualifiedName WithNameQuoted(bool nameQuoted) => new(this) { NameQuoted = nameQuoted };

    /// <summary>
    /// Replaces only Parent; ParentQuoted keeps its old value.
    /// </summary>
    public QualifiedName WithParent(string newParent)
    {
        var result = new QualifiedName(this)
        {
            Parent = newParent
        };
        return result;
    }

    /// <summary>
    /// Parent2 and Parent3 are kept, so a three-part name becomes "db..T".
    /// </summary>
    public QualifiedName WithoutParent()
    {
        var result = new QualifiedName(this)
        {
            Parent = string.Empty
        };
        return result;
    }

    public QualifiedName WithName(string newName)
    {
        var result = new QualifiedName(this)
        {
            Name = newName
        };
        return result;
    }

    /// <summary>
    /// One character per part, from Parent3 down: Q when quoted, N when present but unquoted, 0
    /// when empty. Leading zeros are trimmed, so an unquoted "dbo" with a quoted "T" gives "NQ".
    /// </summary>
    string AQuotedBooleans()
    {
        
        var a = $"{(Parent3Quoted ? 'Q' : Parent3?.Length > 0 ? 'N' : '0')}{(Parent2Quoted ? 'Q' : Parent2?.Length > 0 ? 'N' : '0')}{(ParentQuoted ? 'Q' : Parent?.Length > 0 ? 'N' : '0')}{(NameQuoted ? 'Q' : Name?.Length > 0 ? 'N' : '0')}";
        return a.TrimStart('0');
        

    }

    public string DebugQuotedName()
    {
        return $"{AQuotedBooleans()}:{this}";
    }

    /// <summary>
    /// Counts at most three parts, ignoring Parent3. Any Parent2 gives 3, even when Parent is
    /// empty.
    /// </summary>
    public int PartCount()
    {
        if (HasParent2())
            return 3;
        if (HasParent())
            return 2;
        return 1;
    }

    [JsonIgnore]
    public string AliasOrName => DatabaseAlias.HasContent() ? DatabaseAlias : Name;

    /// <summary>
    /// Prefixes the dotted form with the alias and a colon, giving "alias:dbo.T"; without an alias
    /// it is just the dotted form.
    /// </summary>
    [JsonIgnore]
    public string AliasedName => !DatabaseAlias.HasContent() ? ToString() : DatabaseAlias + ':' + ToString();

    [JsonIgnore]
    public string AliasedNameBasic => !DatabaseAlias.HasContent() ? Name : DatabaseAlias + ':' + Name;

    /// <summary>
    /// Keeps only the Name, unquoted, together with the alias. All owner parts and FilePath are
    /// dropped.
    /// </summary>
    public QualifiedName ExtractName()
    {
        return new QualifiedName(Name, false).WithDatabaseAlias(DatabaseAlias);
    }

    /// <summary>
    /// Matches only when this name has neither Parent2 nor Parent; Parent3 is not checked.
    /// </summary>
    public bool QuotedEquals(string other)
    {
        return !HasParent2() && !HasParent() && QuotedElementEquals(0, other);
    }

    /// <summary>
    /// Uses this name's quoted flags for every part and ignores the other's, so a.QuotedEquals(b)
    /// and b.QuotedEquals(a) can differ.
    /// </summary>
    public bool QuotedEquals(QualifiedName other)
    {
        return QuotedElementEquals(2, other.Parent2) &&
               QuotedElementEquals(1, other.Parent) &&
               QuotedElementEquals(0, other.Name);
    }

    // 0: name, 1: parent, 2: parent2, 3: parent3
    bool QuotedElementEquals(int elementPos, string other)
    {
        // Position 0 is Name, up to 3 for Parent3. Any other position throws.
        return elementPos switch {
            3 => QtEquals(Parent3Quoted, Parent3, other),
            2 => QtEquals(Parent2Quoted, Parent2, other),
            1 => QtEquals(ParentQuoted, Parent, other),
            0 => QtEquals(NameQuoted, Name, other),
            _ => throw new SwitchExpressionException(elementPos)
        };
    }

    /// <summary>
    /// Compares the rightmost partCount parts, with Name always included. Counts outside one to
    /// four throw.
    /// </summary>
    public bool RightPartsEqual(QualifiedName other, int partCount)
    {
        return partCount switch
        {
            4 => QuotedElementEquals(3, other.Parent3) &&
                 QuotedElementEquals(2, other.Parent2) &&
                 QuotedElementEquals(1, other.Parent) &&
                 QuotedElementEquals(0, other.Name),
            3 => QuotedElementEquals(2, other.Parent2) &&
                 QuotedElementEquals(1, other.Parent) &&
                 QuotedElementEquals(0, other.Name),
            2 => QuotedElementEquals(1, other.Parent) && QuotedElementEquals(0, other.Name),
            1 => QuotedElementEquals(0, other.Name),
            _ => throw new SwitchExpressionException(partCount)
        };
    }

    /// <summary>
    /// The alias is ignored, so an alias-only name still counts as empty.
    /// </summary>
    public bool IsEmpty() =>
        Name == string.Empty &&
        Parent == string.Empty &&
        Parent2 == string.Empty &&
        Parent3 == string.Empty;

    /// <summary>
    /// Empty parts are skipped, so "db..T" gives ["db", "T"] and the level of each part is lost.
    /// </summary>
    public string[] GetParts()
    {
        var result = new List<string>();

        if (Parent3 != string.Empty)
            result.Add(Parent3);

        if (Parent2 != string.Empty)
            result.Add(Parent2);

        if (Parent != string.Empty)
            result.Add(Parent);

        if (Name != string.Empty)
            result.Add(Name);

        return result.ToArray();
    }

    [JsonIgnore]
    public string SanitizedName => Name.Sanitized();

    [JsonIgnore]
    public string AsString => ToString();

    /// <summary>
    /// Builds a fresh name from Parent and Name only. The alias, quoting, upper parts and FilePath
    /// are not kept.
    /// </summary>
    public QualifiedName OnlyParentAndName() => new QualifiedName(Parent, Name);

    public static bool operator !=(QualifiedName left, QualifiedName right) => !(left == right);

    /// <summary>
    /// The reference check covers two nulls. A null left side with a non-null right gives false,
    /// and a null right side is rejected by Equals.
    /// </summary>
    public static bool operator ==(QualifiedName left, QualifiedName right)
    {
        if (ReferenceEquals(left, right))
            return true;
        
        if (left is null)
            return false;
        
        return left.Equals(right);
    }

    /// <summary>
    /// Any object that is not a QualifiedName becomes null and compares unequal.
    /// </summary>
    public override bool Equals(object? obj) => Equals(obj as QualifiedName);
    
    /// <summary>
    /// Copies every field, including FilePath and the cached hash.
    /// </summary>
    public QualifiedName Clone() => new(this);
    
    /// <summary>
    /// The delimiters are passed by reference but never changed. Empty or unwrapped text is
    /// returned unquoted, and wrapped text loses its outer pair.
    /// </summary>
    static (string Value, bool Quoted) ParseDelimited(string v, ref char open, ref char close)
    {
        return string.IsNullOrEmpty(v) || !HasDelimiters(v, open, close) 
            ? (v, false) 
            : (v[1..^1], true);
    }
    
    /// <summary>
    /// Readonly fields can still be assigned in the init accessors, so part values only change
    /// during construction or object initializers.
    /// </summary>
    readonly string _databaseAlias = string.Empty;
    readonly string _parent3 = string.Empty;
    readonly string _parent2 = string.Empty;
    readonly string _parent = string.Empty;
    readonly string _name = string.Empty;
    string _filePath = string.Empty;
    readonly bool _parent3Quoted;
    readonly bool _parent2Quoted;
    readonly bool _parentQuoted;
    readonly bool _nameQuoted;
    /// <summary>
    /// Hash cached from the alias and the four parts, refreshed by every init setter that changes
    /// one of them.
    /// </summary>
    readonly int _hash;


    /// <summary>
    /// Two empty values match, and an empty value never matches a non-empty one. Quoted parts must
    /// match exactly. Unquoted parts compare ignoring case, so "Orders" matches "ORDERS" only when
    /// unquoted.
    /// </summary>
    static bool QtEquals(bool quote, string? first, string? otherValue)
    {
        var p1Valid = !string.IsNullOrEmpty(first);
        var p2Valid = !string.IsNullOrEmpty(otherValue);
        if (p1Valid != p2Valid) return false;
        if (!p1Valid) return true;
        return quote ? first == otherValue : string.Equals(first, otherValue, StringComparison.InvariantCultureIgnoreCase);
    }
}
