/*
 * Stream and string helpers for SIARD handling: opening a stream as a forward-only synchronous
 * XmlReader that drops comments, processing instructions and whitespace; reading a whole stream as
 * bytes or text according to a column's SIARD XML type; and parsing a declaration such as
 * "VARCHAR(20)" into a ColumnDataType with precision and scale.
 */
using System;
using System.IO;
using System.Xml;
using MetaAdapter.Dbs.Siard;
using Util;
using Util.Extensions;
using Meta.Databases.Siard;
using Meta;
using System.Linq;
using Meta.Model;

internal static class DataExtensions
{
    public static XmlReader OpenXmlReader(this Stream stream) => XmlReader.Create(
        input: stream,
        settings: new()
        {
            Async = false,
            IgnoreComments = true,
            IgnoreProcessingInstructions = true,
            IgnoreWhitespace = true,
            CheckCharacters = true
        }
    );

    /// <summary>
    /// Consumes the whole stream; a column whose SIARD XML type equals the blob type yields raw
    /// bytes, any other type yields a string decoded with SiardDatabase.TextEncoding.
    /// </summary>
    public static object ReadColumnValue(this Stream blobFileStreamWiithSeeder, TableColumn column)
    {
        var dataType = SiardColumnXml.AsSiardXmlDataType(column);
        
        return dataType.EqualsSimple(SiardDatabase.BlobXmlDataType) 
            ? blobFileStreamWiithSeeder.ToFullByteArray() 
            : SiardDatabase.TextEncoding.GetString(blobFileStreamWiithSeeder.ToFullByteArray());
    }

    /// <summary>
    /// Precision and scale stay -1 when there are no parentheses; with more than one "(" the unit
    /// also stays empty.
    /// </summary>
    public static ColumnDataType ParseColumnDataType(this string input) 
    {
        input = input.Trim();
        
        var tests = -1;
        var scale = -1;
        var unit = string.Empty;
        
        var units = input.Split(separator: '(');

        if (units.Length == 1)
        {
            unit = units[0].Trim();    
        }
        else if (units.Length == 2)
        {
            unit = units[0].Trim();
            var bits = units[1].Split(',');
            if (bits.Length >= 1)
            {
                var lastBit = bits[0].Trim(trimChar: ')').Trim().ToUpperInvariant();
                                
                // A failed parse leaves tests at 0, so "VARCHAR(MAX)" gets precision 0.
                int.TryParse(lastBit.TrimEnd(new[] { 'K', 'M', 'G' }), out tests);

                // Suffix multiplier, traced: "BLOB(2K)" gives lastBit "2K", the trimmed "2" parses
                // to 2, and 'K' multiplies it to 2048; a plain number such as "20" multiplies by
                // 1.
                var last = char.ToUpperInvariant(lastBit.LastOrDefault());
                var num = last switch
                {
                    'K' => 1024,
                    'M' => 1024 * 1024,
                    'G' => 1024 * 1024 * 1024,
                    _ => 1
                };

                tests = (int)Math.Clamp((long)tests * num, int.MinValue, int.MaxValue);

                // Double precision is capped, so "DOUBLE(60)" ends with precision 53.
                if( unit.EqualsSimple("double") && tests > 53 )
                    tests = 53;

                scale = -1;
            }
            
            // With two arguments both numbers are re-parsed and replace the suffix-scaled value:
            // "DECIMAL(10,2)" gives precision 10 and scale 2, while "(2K,1)" gives precision 0
            // because "2K" no longer parses.
            if (bits.Length == 2)
            {
                int.TryParse(bits[0], out tests);
                int.TryParse(bits[1].Trim(trimChar: ')'), out scale);
            }
        }

        // The type name is resolved by ParseTypeName on a temporary SiardColumn using only the
        // text before the parenthesis.
        var parsedType = new SiardColumn(nameof(SiardDatabase), new SiardEngine()).ParseTypeName(unit);

        return new(EngineType.Siard)
        {
            ColumnType = parsedType, 
            Precision = tests, 
            Scale = scale
        };
    }
}
