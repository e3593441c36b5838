/*
 * Guesses a SemanticKind for a database column from its name alone. The name is split into tokens,
 * lower-cased and has one known pair of adjacent tokens merged. The result then goes through a
 * fixed sequence of checks, and the first kind that matches is returned. A key matches either a
 * token or the whole name with separators removed, and a few rules need two tokens together.
 * Because the first match wins, moving a check changes the result for names that hit several
 * rules: the Email check runs before the Phone check, so a name matching both is classed as Email.
 */
using System.Text.RegularExpressions;

namespace Meta.Seeder.DataGenerator;

/// <summary>
/// Column-name → <see cref="SemanticKind"/> detector, so a column called
/// <c>email</c> gets an email, not a uniformly-random int.
///
/// Heuristics only look at the lower-cased column name itself, never sample or
/// type.
///
/// <para>
/// The name is split into tokens; a key matches when it equals one of the tokens
/// or the whole name with separators removed. Pair rules match when both keys
/// appear as tokens. Checks run in a fixed order and the first hit wins.
/// </para>
/// </summary>
public static class SemanticKindDetector
{
    /// <summary>
    /// Splits an identifier into tokens at runs of non-alphanumeric characters,
    /// at case boundaries and at digit/letter boundaries.
    /// </summary>
    private static readonly Regex Tokenizer =
        new(
            "(?<=[a-z0-9])(?=[A-Z])"
            + "|(?<=[A-Z])(?=[A-Z][a-z])"
            + "|(?<=[a-zA-Z])(?=[0-9])"
            + "|(?<=[0-9])(?=[a-zA-Z])"
            + "|[^a-zA-Z0-9]+",
            RegexOptions.Compiled);

    /// <summary>
    /// Returns <see cref="SemanticKind.Unknown"/> when the column name is empty/whitespace
    /// or nothing matches.
    /// </summary>
    public static SemanticKind FromColumnName(string? columnName)
    {
        // Null, empty and whitespace-only names stop here, before ToLowerInvariant could be called
        // on null.
        if (string.IsNullOrWhiteSpace(columnName))
        {
            return SemanticKind.Unknown;
        }

        // Tokenize once; the lookups below probe the token set and the joined name.
        List<string> tokenList = Tokenizer.Split(columnName)
            .Where(t => t.Length > 0)
            .Select(t => t.ToLowerInvariant())
            .ToList();

        // Re-join the first occurrence of a known pair of adjacent tokens into one token.
        for (int i = 0; i < tokenList.Count - 1; i++)
        {
            // The split turns Customer_Email2 into customer, email and 2, with empty pieces from
            // leading separators dropped; the loop bound keeps i + 1 in range, and the break means
            // only the first matching adjacent pair is merged.
            if (tokenList[i] == StringResolver.GetString(1332249556)
                && tokenList[i + 1] == StringResolver.GetString(1332249580))
            {
                tokenList[i] = StringResolver.GetString(1332249575);
                // Overwriting the first token and removing the second leaves a single merged
                // token, which then appears in both the token set and the joined text.
                tokenList.RemoveAt(i + 1);

                break;
            }
        }

        // Tokens are compared ordinally, and the joined text has no separators, so customer_email2
        // yields customeremail2.
        DetectionInput ctx = new DetectionInput
        {
            Tokens = new HashSet<string>(tokenList, StringComparer.Ordinal),
            JoinedText = string.Concat(tokenList),
        };

        // First name.
        if (TokenMatches(new[] { StringResolver.GetString(1332249595), StringResolver.GetString(1332249483) }, ref ctx)
            || PairWithNoise(StringResolver.GetString(1332249499), StringResolver.GetString(1332249519), ref ctx)
            || PairWithNoise(StringResolver.GetString(1332249506), StringResolver.GetString(1332249519), ref ctx)
        )
        {
            return SemanticKind.FirstName;
        }

        // Last name.
        if (TokenMatches(new[] { StringResolver.GetString(1332249526), StringResolver.GetString(1332248645), StringResolver.GetString(1332248667) }, ref ctx)
            || PairWithNoise(StringResolver.GetString(1332248676), StringResolver.GetString(1332249519), ref ctx)
            || PairWithNoise(StringResolver.GetString(1332248703), StringResolver.GetString(1332249519), ref ctx)
        )
        {
            return SemanticKind.LastName;
        }

        // Full name.
        if (TokenMatches(new[] { StringResolver.GetString(1332248588) }, ref ctx)
            || PairWithNoise(StringResolver.GetString(1332248579), StringResolver.GetString(1332249519), ref ctx)
            || ctx.JoinedText == StringResolver.GetString(1332249519)
        )
        {
            // Reached when the full-name rule matched; its last alternative compares the whole
            // joined name with a key, so that key counts only when it is the entire name, not when
            // it is one token among others.
            return SemanticKind.FullName;
        }

        // Credit card — before SSN.
        if (TokenMatches(new[] { StringResolver.GetString(1332248598) }, ref ctx)
            || PairWithNoise(StringResolver.GetString(1332248616), StringResolver.GetString(1332248637), ref ctx)
            || PairWithNoise(StringResolver.GetString(1332248637), StringResolver.GetString(1332279289), ref ctx)
        )
        {
            return SemanticKind.CreditCard;
        }

        // SSN / national ID.
        if (TokenMatches(new[] { StringResolver.GetString(1332248624) }, ref ctx)
            || PairWithNoise(StringResolver.GetString(1332248778), StringResolver.GetString(1332248799), ref ctx)
        )
        {
            return SemanticKind.Ssn;
        }

        // UUID.
        string u1 = "uuid";
        string u2 = "guid";

        // These keys also match as the whole joined name, and row_guid hits this check through its
        // guid token.
        if (TokenMatches(u1, ref ctx) || TokenMatches(u2, ref ctx))
        {
            return SemanticKind.Uuid;
        }

        // MAC.
        if (TokenMatches(new[] { StringResolver.GetString(1332337626), StringResolver.GetString(1332248814), StringResolver.GetString(1332279325) }, ref ctx)
            || PairWithNoise(StringResolver.GetString(1332337626), StringResolver.GetString(1332248831), ref ctx)
        )
        {
            return SemanticKind.MacAddress;
        }

        // IBAN.
        string i1 = "iban";
        string i2 = "bankaccount";

        // bankaccount can only match as a single token or as the joined name, so bank_account
        // matches through its joined text bankaccount.
        if (TokenMatches(i1, ref ctx) || TokenMatches(i2, ref ctx)) return SemanticKind.Iban;

        // Hex color.
        if (TokenMatches(new[] { StringResolver.GetString(1332248722), StringResolver.GetString(1332248740) }, ref ctx)
            || PairWithNoise(StringResolver.GetString(1332248763), StringResolver.GetString(1332248722), ref ctx)
        )
        {
            return SemanticKind.HexColor;
        }

        // Lat / Long.
        if (TokenMatches(new[] { StringResolver.GetString(1332248911), StringResolver.GetString(1332248926) }, ref ctx))
        {
            return SemanticKind.Latitude;
        }

        // Latitude is checked first, so a name holding keys from both lists gets Latitude.
        if (TokenMatches(new[] { StringResolver.GetString(1332248912), StringResolver.GetString(1332248928), StringResolver.GetString(1332248954) }, ref ctx))
        {
            return SemanticKind.Longitude;
        }

        // Date of birth.
        if (TokenMatches(new[] { StringResolver.GetString(1332248844), StringResolver.GetString(1332248838), StringResolver.GetString(1332248848) }, ref ctx)
            || PairWithNoise(StringResolver.GetString(1332248864), StringResolver.GetString(1332275706), ref ctx)
        )
        {
            return SemanticKind.DateOfBirth;
        }

        string tz1 = "timezone";
        string tz2 = "tz";

        // The two-letter key tz matches only as a whole token, so a longer token that merely
        // contains tz does not count.
        if (TokenMatches(tz1, ref ctx) || TokenMatches(tz2, ref ctx)) return SemanticKind.TimeZone;

        if (TokenMatches(new[] { StringResolver.GetString(1332277546), StringResolver.GetString(1332249052) }, ref ctx))
        {
            return SemanticKind.CurrencyCode;
        }

        if (TokenMatches(new[] { StringResolver.GetString(1332249071), StringResolver.GetString(1332249086), StringResolver.GetString(1332248969) }, ref ctx))
        {
            return SemanticKind.IsoLanguageCode;
        }

        string em1 = "email";
        string em2 = "mail";

        // mail also matches, so e_mail and mail_to both hit; this check runs after all the
        // identifier and locale checks above.
        if (TokenMatches(em1, ref ctx) || TokenMatches(em2, ref ctx)) return SemanticKind.Email;

        string ph1 = "phone";
        string ph2 = "tel";
        string ph3 = "mobile";
        string ph4 = "cell";

        // Keys must equal a whole token, so a single token such as hotel or telephone does not
        // match tel.
        if (TokenMatches(ph1, ref ctx)
            || TokenMatches(ph2, ref ctx)
            || TokenMatches(ph3, ref ctx)
            || TokenMatches(ph4, ref ctx)
        )
        {
            return SemanticKind.Phone;
        }

        // IP: one token anywhere, or the whole name spelled as one of two forms.
        bool isIp = ctx.Tokens.Contains(StringResolver.GetString(1332250196))
            || ctx.JoinedText == StringResolver.GetString(1332250221)
            || ctx.JoinedText == StringResolver.GetString(1332250210);

        // Unlike in TokenMatches, the first key counts as a token anywhere, while the other two
        // count only as the entire joined name.
        if (isIp)
        {
            return SemanticKind.IpAddress;
        }

        if (TokenMatches(new[] { StringResolver.GetString(1332248831), StringResolver.GetString(1332250226) }, ref ctx))
        {
            return SemanticKind.Address;
        }

        string ct1 = "city";
        string ct2 = "town";

        if (TokenMatches(ct1, ref ctx) || TokenMatches(ct2, ref ctx)) return SemanticKind.City;

        string st1 = "stateprovince";
        string st2 = "county";
        string st3 = "state";

        // stateprovince matches only as a single token or as the joined name, so state_province
        // reaches it through its joined form, though its state token alone already matches.
        if (TokenMatches(st1, ref ctx)
            || TokenMatches(st2, ref ctx)
            || TokenMatches(st3, ref ctx)
        )
        {
            return SemanticKind.State;
        }

        string pc1 = "postalcode";
        string pc2 = "zipcode";
        string pc3 = "zip";
        string pc4 = "postcode";
        string pc5 = "povcode";

        // For zip_code the tokens are zip and code and the joined text is zipcode, so it matches
        // in two ways; the order of keys within one check does not change the result.
        if (TokenMatches(pc1, ref ctx)
            || TokenMatches(pc2, ref ctx)
            || TokenMatches(pc3, ref ctx)
            || TokenMatches(pc4, ref ctx)
            || TokenMatches(pc5, ref ctx)
        )
        {
            return SemanticKind.PostalCode;
        }

        string cy1 = "country";

        if (TokenMatches(cy1, ref ctx)) return SemanticKind.Country;

        if (TokenMatches(new[] { StringResolver.GetString(1332250256), StringResolver.GetString(1332250278), StringResolver.GetString(1332250289) }, ref ctx))
        {
            return SemanticKind.Company;
        }

        if (TokenMatches(new[]
            {
                StringResolver.GetString(1332250432), StringResolver.GetString(1332250458), StringResolver.GetString(1332250478),
                StringResolver.GetString(1332337085), StringResolver.GetString(1332250493),
            }, ref ctx))
        {
            return SemanticKind.JobTitle;
        }

        if (TokenMatches(new[] { StringResolver.GetString(1332250382), StringResolver.GetString(1332250368), StringResolver.GetString(1332250390) }, ref ctx))
        {
            return SemanticKind.Url;
        }

        // Names that pass no check end as Unknown, which the default case of GenerateOne turns
        // into a full name.
        return SemanticKind.Unknown;
    }

    /// <summary>
    /// True when any of the keys is one of the tokens or equals the whole joined name.
    /// </summary>
    private static bool TokenMatches(string[] tokens, ref DetectionInput ctx)
    {
        // Stops at the first key that matches; a key equal to the whole joined name counts even
        // when the name was split into several tokens, as with bank_account.
        foreach (string key in tokens)
        {
            if (ctx.Tokens.Contains(key) || ctx.JoinedText == key)
            {
                return true;
            }
        }

        return false;
    }

    /// <summary>
    /// Single-key <see cref="TokenMatches(string[], ref DetectionInput)"/> wrapper.
    /// </summary>
    private static bool TokenMatches(string tokenVar, ref DetectionInput ctx)
    {
        // Wraps the key in a one-element array on every call, so each single-key check allocates.
        string[] tokens = [tokenVar];
        return TokenMatches(tokens, ref ctx);
    }

    /// <summary>True when both keys appear as tokens.</summary>
    /// <param name="a">The first key.</param>
    /// <param name="b">The second key.</param>
    private static bool PairWithNoise(string a, string b, ref DetectionInput ctx)
    {
        // The order of the two keys does not matter, and other tokens may be present, so any
        // tokens around or between them are ignored.
        return ctx.Tokens.Contains(a) && ctx.Tokens.Contains(b);
    }

    /// <summary>
    /// Passed by ref so the struct is not copied on each check; none of the checks modify it.
    /// </summary>
    private struct DetectionInput
    {
        // The token set built from the column name.
        public HashSet<string> Tokens;

        // All tokens concatenated without separators.
        public string JoinedText;
    }
}
