/*
 * Converts text to and from HTML character references using a table of character and name pairs
 * loaded from resource strings. HtmlEncode sends each char through EntityTable.EncodeChar.
 * HtmlDecode scans for '&', handles decimal and hex numeric references itself, and resolves named
 * references through EntityTable.DecodeEntity. Each call builds a fresh EntityTable, so both
 * dictionaries are rebuilt every time and nothing is shared between calls or threads. A null input
 * returns null from both methods.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Text;

internal sealed class HtmlEncoding
{
    /// <summary>
    /// IndexOfAny stops at whichever delimiter comes first, so a second '&amp;' found before any
    /// ';' ends the current candidate reference.
    /// </summary>
    private static readonly char[] EntityDelimiters = new char[] { ';', '&' };

    /// <summary>
    /// Works one UTF-16 char at a time, so each half of a surrogate pair is looked up on its own.
    /// Chars missing from the encode map are copied unchanged, and an empty input gives an empty
    /// string.
    /// </summary>
    public static string HtmlEncode(string text)
    {
        if (text == null)
        {
            return null;
        }

        // One table serves every char of this call; it is not kept after the method returns.
        var entities = new EntityTable();
        var builder = new StringBuilder();
        foreach (var ch in text)
        {
            var encoded = entities.EncodeChar(ch);
            builder.Append(encoded);
        }
        return builder.ToString();
    }

    public static string HtmlDecode(string text)
    {
        if (text == null)
        {
            return null;
        }

        // Text without an '&' cannot hold a reference, so the same instance is returned without
        // building the entity table.
        if (text.IndexOf('&') < 0)
        {
            return text;
        }

        var builder = new StringBuilder();
        var length = text.Length;
        var entities = new EntityTable();

        // When a reference is consumed, i is moved to its closing ';', and the loop's own i++
        // resumes on the char after it.
        for (var i = 0; i < length; i++)
        {
            var ch = text[i];
            if (ch != '&')
            {
                builder.Append(ch);
                continue;
            }

            // The search starts after the '&', so any hit is at index 1 or more, and end > 0 only
            // filters out the -1 returned when neither delimiter follows.
            var end = text.IndexOfAny(EntityDelimiters, i + 1);
            // Only a ';' closes a reference. With no delimiter, or with an '&' found first, this
            // '&' is written literally and the next chars are copied one by one, so "&ab&x;" gives
            // "&ab" and then "&x;" is tried as its own reference.
            if (end > 0 && text[end] == ';')
            {
                // The name excludes both the '&' and the ';'; for "&#65;" it is "#65".
                var entity = text.Substring(i + 1, end - i - 1);
                // A lone "#" has length 1, so it is not treated as numeric. It falls through to
                // the named lookup and comes back as "&#;" unless the table has a "#" entry.
                if (entity.Length > 1 && entity[0] == '#')
                {
                    try
                    {
                        // "&#x41;" parses "41" as hexadecimal to 65, and "&#65;" parses "65" as
                        // decimal to the same 65; both append char 65.
                        int code;
                        if (entity[1] == 'x' || entity[1] == 'X')
                        {
                            // AllowHexSpecifier accepts bare hex digits with no prefix, which is
                            // why the x is removed with Substring(2); an empty or non-hex
                            // remainder throws.
                            code = int.Parse(entity.Substring(2), NumberStyles.AllowHexSpecifier);
                        }
                        else
                        {
                            // Values above 0xFFFF are appended as a surrogate pair, so 65601
                            // (0x10041) appends U+10041; smaller values are cast to char.
                            code = int.Parse(entity.Substring(1));
                        }
                        // i moves to end only after parsing has succeeded, so a parse failure
                        // leaves the reference unconsumed at this point.
                        if (code > 0xFFFF)
                        {
                            builder.Append(char.ConvertFromUtf32(code));
                        }
                        else
                        {
                            builder.Append((char)code);
                        }
                        i = end;
                    }
                    catch
                    {
                        builder.Append('&');
                    }
                }
                else
                {
                    // Set before the lookup so the whole "&name;" is consumed whether or not the
                    // name is known.
                    i = end;
                    var decoded = entities.DecodeEntity(entity);
                    if (decoded != '\0')
                    {
                        builder.Append(decoded);
                    }
                    else
                    {
                        // Unknown names are restored verbatim, so "&nosuch;" comes back as
                        // "&nosuch;".
                        builder.Append('&');
                        builder.Append(entity);
                        builder.Append(';');
                    }
                }
            }
            else
            {
                builder.Append('&');
            }
        }

        // Unlike the early return, this path always allocates a new string, even when no reference
        // was decoded.
        return builder.ToString();
    }

    /// <summary>
    /// Holds both directions of the table: encodeMap from char to name and decodeMap from name to
    /// char. Each entry string is read as its char at index 0 and its name from index 2 onward;
    /// index 1 is skipped.
    /// </summary>
    private sealed class EntityTable
    {
        private readonly Dictionary<char, string> encodeMap = new Dictionary<char, string>();
        private readonly Dictionary<string, char> decodeMap = new Dictionary<string, char>();

        public EntityTable()
        {
            // Entries whose char is below space or above 'Z' in ordinal order go into encodeMap,
            // and so do the markup chars '"', '&', '<' and '>'. The other chars from space through
            // 'Z' are decode-only and pass through HtmlEncode unchanged.
            foreach (var entry in Entries)
            {
                var ch = entry[0];
                if (ch < ' ' || ch > 'Z' || ch == '"' || ch == '&' || ch == '<' || ch == '>')
                {
                    // The indexer overwrites instead of throwing, so when two entries share a
                    // char, the later entry's name is the one used for encoding.
                    encodeMap[entry[0]] = entry.Substring(2);
                }
            }

            foreach (var entry in Entries)
            {
                // Every entry is decodable, including those left out of encodeMap. A repeated name
                // keeps the later entry's char, and lookup uses the default ordinal,
                // case-sensitive string comparer.
                decodeMap[entry.Substring(2)] = entry[0];
            }
        }

        /// <summary>
        /// Static, so it is filled once per type before any constructor runs, while the
        /// dictionaries are rebuilt per instance. Each string must have at least two chars, or
        /// entry[0] or Substring(2) in the constructor throws.
        /// </summary>
        private static readonly string[] Entries = new string[]
        {
            StringResources.GetString(-1029282114), StringResources.GetString(-1029282133), StringResources.GetString(-1029282092), StringResources.GetString(-1029282101),
            StringResources.GetString(-1029282049), StringResources.GetString(-1029282064), StringResources.GetString(-1029282075), StringResources.GetString(-1029283560),
            StringResources.GetString(-1029283570), StringResources.GetString(-1029283523), StringResources.GetString(-1029283533), StringResources.GetString(-1029283552),
            StringResources.GetString(-1029283500), StringResources.GetString(-1029283515), StringResources.GetString(-1029283464), StringResources.GetString(-1029283476),
            StringResources.GetString(-1029283485), StringResources.GetString(-1029283434), StringResources.GetString(-1029283452), StringResources.GetString(-1029283400),
            StringResources.GetString(-1029283412), StringResources.GetString(-1029283424), StringResources.GetString(-1029283369), StringResources.GetString(-1029283381),
            StringResources.GetString(-1029283336), StringResources.GetString(-1029283345), StringResources.GetString(-1029283358), StringResources.GetString(-1029283824),
            StringResources.GetString(-1029283834), StringResources.GetString(-1029283787), StringResources.GetString(-1029283798), StringResources.GetString(-1029283752),
            StringResources.GetString(-1029283761), StringResources.GetString(-1029283774), StringResources.GetString(-1029283728), StringResources.GetString(-1029283743),
            StringResources.GetString(-1029283690), StringResources.GetString(-1029283705), StringResources.GetString(-1029283660), StringResources.GetString(-1029283675),
            StringResources.GetString(-1029283622), StringResources.GetString(-1029283640), StringResources.GetString(-1029283591), StringResources.GetString(-1029283604),
            StringResources.GetString(-1029283614), StringResources.GetString(-1029283056), StringResources.GetString(-1029283071), StringResources.GetString(-1029283018),
            StringResources.GetString(-1029283033), StringResources.GetString(-1029282987), StringResources.GetString(-1029283000), StringResources.GetString(-1029282951),
            StringResources.GetString(-1029282962), StringResources.GetString(-1029282916), StringResources.GetString(-1029282925), StringResources.GetString(-1029282937),
            StringResources.GetString(-1029282892), StringResources.GetString(-1029282907), StringResources.GetString(-1029282854), StringResources.GetString(-1029282872),
            StringResources.GetString(-1029282823), StringResources.GetString(-1029282836), StringResources.GetString(-1029282846), StringResources.GetString(-1029283309),
            StringResources.GetString(-1029283328), StringResources.GetString(-1029283279), StringResources.GetString(-1029283289), StringResources.GetString(-1029283238),
            StringResources.GetString(-1029283253), StringResources.GetString(-1029283207), StringResources.GetString(-1029283217), StringResources.GetString(-1029283172),
            StringResources.GetString(-1029283187), StringResources.GetString(-1029283197), StringResources.GetString(-1029283152), StringResources.GetString(-1029283161),
            StringResources.GetString(-1029283115), StringResources.GetString(-1029283125), StringResources.GetString(-1029283080), StringResources.GetString(-1029283095),
            StringResources.GetString(-1029284578), StringResources.GetString(-1029284596), StringResources.GetString(-1029284605), StringResources.GetString(-1029284560),
            StringResources.GetString(-1029284575), StringResources.GetString(-1029284521), StringResources.GetString(-1029284534), StringResources.GetString(-1029284482),
            StringResources.GetString(-1029284497), StringResources.GetString(-1029284452), StringResources.GetString(-1029284467), StringResources.GetString(-1029284477),
            StringResources.GetString(-1029284432), StringResources.GetString(-1029284441), StringResources.GetString(-1029284396), StringResources.GetString(-1029284411),
            StringResources.GetString(-1029284358), StringResources.GetString(-1029284373), StringResources.GetString(-1029284839), StringResources.GetString(-1029284852),
            StringResources.GetString(-1029284803), StringResources.GetString(-1029284813), StringResources.GetString(-1029284826), StringResources.GetString(-1029284787),
            StringResources.GetString(-1029284744), StringResources.GetString(-1029284767), StringResources.GetString(-1029284722), StringResources.GetString(-1029284677),
            StringResources.GetString(-1029284700), StringResources.GetString(-1029284655), StringResources.GetString(-1029284612), StringResources.GetString(-1029284629),
            StringResources.GetString(-1029284076), StringResources.GetString(-1029284093), StringResources.GetString(-1029284050), StringResources.GetString(-1029284015),
            StringResources.GetString(-1029284030), StringResources.GetString(-1029283987), StringResources.GetString(-1029283944), StringResources.GetString(-1029283963),
            StringResources.GetString(-1029283920), StringResources.GetString(-1029283879), StringResources.GetString(-1029283890), StringResources.GetString(-1029283841),
            StringResources.GetString(-1029283860), StringResources.GetString(-1029284329), StringResources.GetString(-1029284348), StringResources.GetString(-1029284297),
            StringResources.GetString(-1029284318), StringResources.GetString(-1029284275), StringResources.GetString(-1029284236), StringResources.GetString(-1029284249),
            StringResources.GetString(-1029284202), StringResources.GetString(-1029284223), StringResources.GetString(-1029284180), StringResources.GetString(-1029284133),
            StringResources.GetString(-1029284156), StringResources.GetString(-1029284109), StringResources.GetString(-1029285602), StringResources.GetString(-1029285631),
            StringResources.GetString(-1029285582), StringResources.GetString(-1029285539), StringResources.GetString(-1029285560), StringResources.GetString(-1029285515),
            StringResources.GetString(-1029285536), StringResources.GetString(-1029285495), StringResources.GetString(-1029285442), StringResources.GetString(-1029285457),
            StringResources.GetString(-1029285412), StringResources.GetString(-1029285433), StringResources.GetString(-1029285388), StringResources.GetString(-1029285401),
            StringResources.GetString(-1029285876), StringResources.GetString(-1029285829), StringResources.GetString(-1029285846), StringResources.GetString(-1029285811),
            StringResources.GetString(-1029285764), StringResources.GetString(-1029285777), StringResources.GetString(-1029285730), StringResources.GetString(-1029285755),
            StringResources.GetString(-1029285714), StringResources.GetString(-1029285675), StringResources.GetString(-1029285692), StringResources.GetString(-1029285647),
            StringResources.GetString(-1029285662), StringResources.GetString(-1029285109), StringResources.GetString(-1029285068), StringResources.GetString(-1029285081),
            StringResources.GetString(-1029285034), StringResources.GetString(-1029285055), StringResources.GetString(-1029285012), StringResources.GetString(-1029284965),
            StringResources.GetString(-1029284986), StringResources.GetString(-1029284947), StringResources.GetString(-1029284904), StringResources.GetString(-1029284921),
            StringResources.GetString(-1029284878), StringResources.GetString(-1029285351), StringResources.GetString(-1029285370), StringResources.GetString(-1029285329),
            StringResources.GetString(-1029285288), StringResources.GetString(-1029285311), StringResources.GetString(-1029285266), StringResources.GetString(-1029285227),
            StringResources.GetString(-1029285248), StringResources.GetString(-1029285207), StringResources.GetString(-1029285162), StringResources.GetString(-1029285123),
            StringResources.GetString(-1029285144), StringResources.GetString(-1029286635), StringResources.GetString(-1029286656), StringResources.GetString(-1029286615),
            StringResources.GetString(-1029286566), StringResources.GetString(-1029286591), StringResources.GetString(-1029286552), StringResources.GetString(-1029286507),
            StringResources.GetString(-1029286522), StringResources.GetString(-1029286477), StringResources.GetString(-1029286436), StringResources.GetString(-1029286455),
            StringResources.GetString(-1029286412), StringResources.GetString(-1029286431), StringResources.GetString(-1029286894), StringResources.GetString(-1029286849),
            StringResources.GetString(-1029286872), StringResources.GetString(-1029286827), StringResources.GetString(-1029286846), StringResources.GetString(-1029286801),
            StringResources.GetString(-1029286758), StringResources.GetString(-1029286783), StringResources.GetString(-1029286740), StringResources.GetString(-1029286695),
            StringResources.GetString(-1029286716), StringResources.GetString(-1029286667), StringResources.GetString(-1029286682), StringResources.GetString(-1029286127),
            StringResources.GetString(-1029286084), StringResources.GetString(-1029286107), StringResources.GetString(-1029286064), StringResources.GetString(-1029286019),
            StringResources.GetString(-1029286040), StringResources.GetString(-1029285989), StringResources.GetString(-1029286006), StringResources.GetString(-1029285957),
            StringResources.GetString(-1029285974), StringResources.GetString(-1029285931), StringResources.GetString(-1029285948), StringResources.GetString(-1029285907),
            StringResources.GetString(-1029286372), StringResources.GetString(-1029286391), StringResources.GetString(-1029286348), StringResources.GetString(-1029286363),
            StringResources.GetString(-1029286320), StringResources.GetString(-1029286335), StringResources.GetString(-1029286282), StringResources.GetString(-1029286303),
            StringResources.GetString(-1029286256), StringResources.GetString(-1029286211), StringResources.GetString(-1029286226), StringResources.GetString(-1029286181),
            StringResources.GetString(-1029286202), StringResources.GetString(-1029286161), StringResources.GetString(-1029287656), StringResources.GetString(-1029287675),
            StringResources.GetString(-1029287632), StringResources.GetString(-1029287585), StringResources.GetString(-1029287612), StringResources.GetString(-1029287571),
            StringResources.GetString(-1029287522), StringResources.GetString(-1029287541), StringResources.GetString(-1029287494), StringResources.GetString(-1029287517),
            StringResources.GetString(-1029287474), StringResources.GetString(-1029287433)
        };

        /// <summary>
        /// A mapped char is returned as its name wrapped between two resource strings; any other
        /// char is returned as a one-char string. ContainsKey followed by the indexer costs two
        /// lookups per char.
        /// </summary>
        public string EncodeChar(char ch)
        {
            if (!encodeMap.ContainsKey(ch))
            {
                return ch.ToString();
            }
            return StringResources.GetString(-1029245083) + encodeMap[ch] + StringResources.GetString(-1029259458);
        }

        /// <summary>
        /// Returns the char for an exact name match and '\0' otherwise. Because '\0' is also the
        /// not-found result, HtmlDecode would treat a table entry for char zero as an unknown name.
        /// </summary>
        public char DecodeEntity(string entity)
        {
            if (!decodeMap.ContainsKey(entity))
            {
                return '\0';
            }
            return decodeMap[entity];
        }
    }
}
