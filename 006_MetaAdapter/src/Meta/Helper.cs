/*
 * Packs row values into a compact binary form for transfer and maps table and schema names from
 * source to target using rule text. ValuesAsByteArray writes a null bitmask first, then each
 * non-null value in a type-specific binary form. SchemaMappedName fills placeholders in the rule
 * text, parses it with ToInvariantDictionary and passes the result to ResolveQualifiedName. That
 * method renames the table part once through RemapName, then picks a schema, recursing as it
 * strips database prefixes from the rule keys. The other members are stateless checks and
 * converters for numeric types, date literals and long number text, and the only shared state is
 * the read-only list of rule separators.
 */
using Util;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Text;
using Flurl.Util;
using Meta.Interfaces;
using Microsoft.SqlServer.Types;
using Util.Extensions;

namespace Meta
{
	/// <summary>
	/// Helper methods
	/// </summary>
	public class Helper
	{
		#region Static members
		/// <summary>
		/// Separators of rules in transformation text
		/// </summary>
		private static readonly string[] RuleSeparators = [ ";" , "\t" , "\r\n" , "\r" , "\n" ];


		/// <summary>
		/// Textual description of LoadMode enum
		/// </summary>
		/// <param name="mode">Load mode</param>
		/// <returns>LoadMode description</returns>
		public static string StrLoadMode( LoadMode mode )
		{
			// Reflection finds the enum field named by mode and returns its DescriptionAttribute
			// text. First() throws if that member has no Description, and a value with no named
			// member, such as a cast integer, gives an empty member array, so indexing [0] throws.
			return ( mode.GetType().GetMember( mode.ToString() )[0].GetCustomAttributes( true ).OfType<DescriptionAttribute>().First() ).Description;
		} // StrLoadMode()


		/// <summary>
		/// Render values to byte array that will be transferred to channel
		/// </summary>
		/// <param name="values">Object array</param>
		/// <param name="types">Data types</param>
		/// <returns>Byte[] array represents column data</returns>
		[return: NotNullIfNotNull( "values" )]
		public static Byte[] ValuesAsByteArray( object[] values , ColumnType[] types )
		{
			// no values - nothing to render

			if ( values == null )
				return null;

			// prepend array
			// we should prepend our byte array with a bitmask of all non-null columns to identify
			// whether they were null on source or empty
			// or column type doesnt support null values

			var nonNullBits = new System.Collections.BitArray( (int) Math.Ceiling( values.Length / 8.0 ) * 8 );
			// There is one bit per column, set when the value is neither null nor DBNull. The
			// BitArray is rounded up to a multiple of 8, so 10 columns give 16 bits and the 6
			// padding bits stay false.
			for ( var i = 0 ; i < values.Length ; i++ )
				nonNullBits[i] = values[i] != null && !( values[i] is DBNull );

			// CopyTo packs bit i into byte i/8 at bit position i%8, lowest bit first, so 16 bits
			// become 2 bytes. With zero values, both the mask and the whole result are empty.
			var nonNulls = new Byte[(int) Math.Ceiling( nonNullBits.Length / 8.0 )];
			nonNullBits.CopyTo( nonNulls , 0 );

			using var ms = new System.IO.MemoryStream();

			// Strings are UTF-8 without a byte order mark, and BinaryWriter writes each one as a
			// 7-bit-encoded length followed by its bytes. Ending the using block flushes the
			// writer before the stream is read.
			using ( var bw = new System.IO.BinaryWriter( ms , new System.Text.UTF8Encoding( encoderShouldEmitUTF8Identifier: false ) ) )
			{
				bw.Write( nonNulls , 0 , nonNulls.Length );

				// Values follow in column order and null columns write nothing, so a reader must
				// check the mask to know which column the next bytes belong to. The types array
				// must line up index for index with values.
				for ( var index = 0 ; index < values.Length ; index++ )
				{
					if ( values[index] == null || values[index] is DBNull )
						continue;

					switch ( types[index] )
					{
						// Convert throws on values outside the target width; for example, 300 for
						// a UI1 column raises an OverflowException.
						case ColumnType.UI1: bw.Write( Convert.ToByte( values[index] ) ); break;
						case ColumnType.I1: bw.Write( Convert.ToSByte(  values[index] ) ); break;
						case ColumnType.YEAR: case ColumnType.I2: bw.Write( Convert.ToInt16(  values[index] ) ); break;
						case ColumnType.UI2: bw.Write( Convert.ToUInt16(  values[index] ) ); break;
						// I3 and UI3 use the same 4-byte Int32 form as I4, just as YEAR shares
						// Int16 above.
						case ColumnType.I3: case ColumnType.UI3: case ColumnType.I4: bw.Write( Convert.ToInt32( values[index] ) ); break;
						case ColumnType.UI4: bw.Write( Convert.ToUInt32(  values[index] ) ); break;
						case ColumnType.I8: bw.Write( Convert.ToInt64(  values[index] ) ); break;
						case ColumnType.UI8: bw.Write( Convert.ToUInt64(  values[index] ) ); break;
						case ColumnType.FLOAT: bw.Write( Convert.ToSingle(  values[index] ) ); break;
						case ColumnType.DOUBLE: bw.Write( Convert.ToDouble(  values[index] ) ); break;

						// All decimal and money variants are written as the 16-byte System.Decimal
						// form, which keeps the scale.
						case ColumnType.DECIMAL:
						case ColumnType.MONEY_FRAC4:
						case ColumnType.MONEY_FRAC2:
						case ColumnType.SMALLMONEY_mssql:
							bw.Write( Convert.ToDecimal(  values[index] ) );
							break;

						case ColumnType.DATE:
						case ColumnType.DATETIME:
						case ColumnType.DATETIME2_mssql:
						case ColumnType.TIMESTAMP:
						case ColumnType.SMALLDATETIME_mssql:
							// ToBinary packs the ticks and the DateTimeKind into one long, so
							// DateTime.FromBinary restores both.
							long ms1 = Convert.ToDateTime( values[index] ).ToBinary();
							bw.Write( ms1 );
							break;

						case ColumnType.TIME:
							// The cast accepts only a TimeSpan. Fractional milliseconds are
							// dropped toward zero, so 1.9 ms is written as 1.
							long milliseconds = (long) (((TimeSpan) values[index]).TotalMilliseconds);
							bw.Write( milliseconds );
							break;

						case ColumnType.CHAR: case ColumnType.VARCHAR: case ColumnType.VARCHARMAX_mssql:
						case ColumnType.NCHAR: case ColumnType.NVARCHAR: case ColumnType.NVARCHARMAX_mssql:
						case ColumnType.TEXT: case ColumnType.TINYTEXT_mysql: case ColumnType.MEDIUMTEXT_mysql: case ColumnType.LONGTEXT_mysql:
						case ColumnType.NTEXT:
						case ColumnType.XML:
						case ColumnType.LONG_ora:
							// Convert.ToString turns any object into text, which is then written
							// in the length-prefixed string form.
							bw.Write( Convert.ToString( values[index] ) );
							break;

						case ColumnType.BIT:
						case ColumnType.BOOLEAN:
							// A bool writes 1 or 0. Any other value goes through Convert.ToInt64,
							// so any nonzero number, such as 5, writes 1.
							byte bit = (byte) (values[index] is bool ? ( (bool) values[index] ? 1 : 0 ) : Convert.ToInt64( values[index] ) == 0 ? 0 : 1);
							bw.Write( bit );
							break;

						case ColumnType.BINARY: case ColumnType.VARBINARY: case ColumnType.VARBINARYMAX_mssql:
						case ColumnType.IMAGE_mssql:
						case ColumnType.BLOB: case ColumnType.TINYBLOB_mysql: case ColumnType.MEDIUMBLOB_mysql: case ColumnType.LONGBLOB_mysql:
						case ColumnType.RAW_ora:
						case ColumnType.LONG_RAW_ora:
							// The value must already be a byte[]. It is written as an Int32 length
							// followed by the raw bytes, so an empty array still takes 4 bytes.
							byte[] arr = (byte[]) values[index];
							bw.Write( arr.Length );
							bw.Write( arr );
							break;

						case ColumnType.GUID:
							// Guid.ToByteArray always gives 16 bytes, and they are still
							// length-prefixed like binary columns.
							byte[] guidBinary = ((Guid) (values[index])).ToByteArray();
							bw.Write( guidBinary.Length );
							bw.Write( guidBinary );
							break;

						case ColumnType.HIERARCHYID:
							// The hierarchy value travels as its path text from ToString, for
							// example /1/2/.
							bw.Write( ((SqlHierarchyId) (values[index])).ToString() );
							break;

						case ColumnType.GEOGRAPHY:
							bw.Write( Convert.ToString( values[index] ) );
							break;

						// The mask marks a variant value as present, yet no bytes follow for it,
						// so a reader must also read nothing for this column.
						case ColumnType.SQLVARIANT:
							// skip
							break;

						default:
							// Any column type not listed stops the whole row with an exception
							// that carries the unmatched type.
							throw new SwitchExpressionException( types[index] );
					}
				}
			}

			// MemoryStream.ToArray still returns the buffer after the writer has closed the
			// stream.
			return ms.ToArray();
		} // ValuesAsByteArray()


		/// <summary>
		/// Maps qualified name E.g. db.schema.table to target database wich may not have schemas and different rules applied
		/// </summary>
		/// <param name="name">Qualified name which maybe contain database and schema</param>
		/// <param name="source">Source database</param>
		/// <param name="target">Target database</param>
		/// <param name="schemaRules">Schema transformation rules</param>
		/// <param name="tableRules">Table transformation rules</param>
		/// <param name="columnRules">Column transformation rules</param>
		/// <returns>Name mapped to target database</returns>
		public static QualifiedName? SchemaMappedName( QualifiedName? name , IDatabase source , IDatabase target , string? schemaRules , string? tableRules = null , string? columnRules = null )
		{
			// A null name returns null.
			if ( name == null )
				return null;

			// interpolate special strings like {db} that can be used in transformation rules
			schemaRules = Interpolate( schemaRules , source , name );
			tableRules = Interpolate( tableRules , source , name );

			// Schema rule keys are lowercased to match the lowercased source schema looked up
			// later. Table rule keys keep their case for the comparisons in RemapName.
			var schemaTransformation = ToInvariantDictionary( schemaRules );
			var tableTransformation = ToInvariantDictionary( tableRules , lowerKey: false );

			// Passing false means database prefixes have not yet been stripped from the schema
			// rule keys.
			return ResolveQualifiedName( name , source , target , schemaTransformation , tableTransformation , false );
		} // SchemaMappedName()


		/// <summary>
		/// Converts semicolon separated text
		/// <code>abc = 123;qwerty = 123456;key = value</code>
		/// Lexer will resolve key/value pair assuming equals symbol as separator
		/// </summary>
		/// <param name="text">Valid string unchecked</param>
		/// <param name="lowerKey">True to settle lower case key (DEFAULT)</param>
		/// <returns>Dictionary of key/value pairs</returns>
		public static Dictionary<string , string> ToInvariantDictionary( string? text , bool lowerKey = true )
		{
			var result = new Dictionary<string , string>();
			// Rules are split on semicolons, tabs and any line-break style. For example,
			// "Sales=dbo;HR=people" gives sales→dbo and hr→people when lowerKey is true.
			foreach ( var rule in text.SplitSimple( RuleSeparators ) )
			{
				var keyAndValue = rule.SplitSimple( '=' );
				// A rule that does not split into exactly two parts, such as one with no '=' or
				// with two, is skipped without error.
				if ( keyAndValue.Length != 2 )
					continue;

				var key = lowerKey ? keyAndValue[0].ToLowerInvariant() : keyAndValue[0].ToInvariantString();
				// TryAdd keeps the first value when a key repeats; with lowerKey, Sales and SALES
				// count as the same key.
				result.TryAdd( key , keyAndValue[1] );
			}

			return result;
		} // ToInvariantDictionary()


		/// <summary>
		/// Remaps and truncates name to new configuration
		/// </summary>
		/// <param name="name">Old name</param>
		/// <param name="mapping">Mapping rules</param>
		/// <returns>New name</returns>
		public static string RemapName( string name , IDictionary<string , string> mapping )
		{
			// A null or empty mapping returns the name unchanged and skips truncation.
			if ( mapping == null || mapping.Count == 0 )
				return name;

			// This is set by a [pattern:...] entry, and 0 means no length limit.
			var truncate = 0;
			// Rules are tried in the dictionary's enumeration order and the first match ends the
			// loop, so a pattern entry enumerated after the matching rule is never read.
			foreach ( var (key , value) in mapping )
			{
				var left = key;
				var right = value;

				// [pattern:length]
				if ( right.StartsWithSimple( "[pattern:" ) )
				{
					// Digits are gathered from a fixed offset in the value. If there are none,
					// TryParse fails and truncate falls back to 0.
					var index = 9;
					var number = string.Empty;

					// shift from pattern
					while ( index < right.Length && char.IsNumber( right[index] ) )
						number += right[index++];

					// wtf - no length specified ?
					if ( !int.TryParse( number , out truncate ) )
						truncate = 0;

					// A pattern entry only sets the length and never renames.
					continue;
				}

				// Rules with an empty target value are ignored.
				if ( right.HasContent() )
				{
					// any name maps to the given one
					if ( left == "*" )
					{
						// A key of * replaces the whole name with the value, whatever the name is.
						name = right;
						break;
					}

					// from a to b
					if ( !left.StartsWithSimple( "*" ) && !left.EndsWithSimple( "*" ) && name.EqualsSimple( left ) )
					{
						// For an exact rule, the whole name equals the key, so the result is just
						// the value.
						name = name.ReplaceSimple( left , right );
						break;
					}

					// from a* to b

					if ( !left.StartsWithSimple( "*" ) && left.EndsWithSimple( "*" ) && name.StartsWithSimple( left.RemoveLast() ) )
					{
						// This is a prefix rule; for example, tmp_*=stage_ turns tmp_orders into
						// stage_orders.
						name = right + name.Substring( left.RemoveLast().Length );
						break;
					}

					// from *a to b

					if ( left.StartsWithSimple( "*" ) && !left.EndsWithSimple( "*" ) && name.EndsWithSimple( left.Substring( 1 ) ) )
					{
						// This is a suffix rule; for example, *_old=_arch turns orders_old into
						// orders_arch.
						name = name.Substring( 0 , name.Length - left.Substring( 1 ).Length ) + right;
						break;
					}

					// from *a* to b

					if ( left.StartsWithSimple( "*" ) && left.EndsWithSimple( "*" ) && name.ContainsSimple( left.Substring( 1 , left.Length - 2 ) ) )
					{
						// This is a contains rule; for example, *tmp*=stage turns ordtmpx into
						// ordstagex.
						name = name.ReplaceSimple( left.Substring( 1 , left.Length - 2 ) , right );
						break;
					}
				}
			}

			// Truncation runs after any renaming, so the limit applies to the mapped name.
			if ( truncate > 0 )
				name = name.LimitLength( truncate );

			return name;
		} // RemapName()


		/// <summary>
		/// Checks whether type is a floating point or decimal number
		/// </summary>
		/// <param name="type">Type to check</param>
		/// <returns>True for fractional number types</returns>
		[MethodImpl( MethodImplOptions.AggressiveInlining )]
		public static bool IsFractionalNumber( Type type )
		{
			// Type.GetTypeCode reports an enum by its underlying type and a null type as Empty. As
			// a result, Nullable<double> (TypeCode.Object) and null both return false.
			switch ( Type.GetTypeCode( type ) )
			{
				case TypeCode.Single:
				case TypeCode.Double:
				case TypeCode.Decimal:
					return true;

				default:
					return false;
			}
		} // IsFractionalNumber()


		/// <summary>
		/// Checks whether type is a whole number
		/// </summary>
		/// <param name="type">Type to check</param>
		/// <returns>True for integral number types</returns>
		[MethodImpl( MethodImplOptions.AggressiveInlining )]
		public static bool IsIntegralNumber( Type type )
		{
			// The same rules apply here: an int-backed enum returns true, while int?, char and
			// bool return false.
			switch ( Type.GetTypeCode( type ) )
			{
				case TypeCode.SByte:
				case TypeCode.Byte:
				case TypeCode.Int16:
				case TypeCode.UInt16:
				case TypeCode.Int32:
				case TypeCode.UInt32:
				case TypeCode.Int64:
				case TypeCode.UInt64:
					return true;

				default:
					return false;
			}
		} // IsIntegralNumber()


		/// <summary>
		/// Renders date or date and time as SQL literal, Oracle gets its own form
		/// </summary>
		/// <param name="engineType">Target engine</param>
		/// <param name="item">Value to render</param>
		/// <returns>SQL literal</returns>
		[MethodImpl( MethodImplOptions.AggressiveInlining )]
		public static string ToSqlDateTimeOracleAware( EngineType engineType , DateTime item )
		{
			// A value at exactly midnight renders as a date only; any other time of day uses the
			// full date-time form.
			var text = item.TimeOfDay.Ticks == 0 ? item.ToSqlDate() : item.ToSqlDateTime( 0 , 1 , 9999 );
			// Other engines wrap the text with the same string on both sides, while Oracle gets a
			// different prefix and suffix.
			if ( engineType != EngineType.Oracle )
				return StringResolver.GetString( 1332342432 ) + text + StringResolver.GetString( 1332342432 );

			return StringResolver.GetString( 1332268464 ) + text + StringResolver.GetString( 1332270469 );
		} // ToSqlDateTimeOracleAware()


		/// <summary>
		/// Cuts number text to the digits a decimal can hold and converts it
		/// </summary>
		/// <param name="numberString">Number as text</param>
		/// <param name="isPositive">True if number is positive</param>
		/// <param name="data">Converted decimal</param>
		/// <returns>True</returns>
		public static bool TryTruncateNumberString( string numberString , bool isPositive , out object data )
		{
			// The limit is 28 characters for a positive number, one more for a minus sign and one
			// more for a decimal point. For example, "-12.5" allows 30 characters and keeps all 5.
			var length = isPositive ? 28 : 29;
			if ( numberString.Contains( '.' ) )
				length++;

			length = Math.Min( length , numberString.Length );
			// Text that is not a number in the invariant format makes Convert.ToDecimal throw
			// rather than return false.
			data = Convert.ToDecimal( numberString.Substring( 0 , length ) , CultureInfo.InvariantCulture );
			return true;
		} // TryTruncateNumberString()
		#endregion


		#region Private methods
		private static string? Interpolate( string? text , IDatabase source , QualifiedName? name )
		{
			// Null or blank rule text is returned as it is.
			if ( text.IsNullOrWhiteSpace() )
				return text;

			// Placeholders come from the source database and the name. For example,
			// {schema}_arch=x with parent dbo becomes dbo_arch=x.
			text = text.ReplaceSimple( "{db}" , source.Name.Name );
			text = text.ReplaceSimple( "{dba}" , name.DatabaseAlias );
			text = text.ReplaceSimple( "{schema}" , name.Parent );
			text = text.ReplaceSimple( "{table}" , name.Name );

			return text;
		} // Interpolate()


		internal static QualifiedName? ResolveQualifiedName( QualifiedName? name , IDatabase source , IDatabase target , IDictionary<string , string> schemaRules , IDictionary<string , string> tableRules , bool aliasStripped )
		{
			// A null name returns null.
			if ( name == null )
				return null;

			// Renaming happens on a clone. Recursive calls pass null table rules, so RemapName
			// leaves the name as it is and the table rules apply only once.
			var remapped = name.WithName( RemapName( name.Name , tableRules ) );
			name = remapped;
			// Targets without schemas get the bare table name, with both alias and schema dropped.
			if ( !target.Engine.SupportsSchemas )
				return new QualifiedName( name.Name , false );

			// remove db qualifier since we have unknown but possibly fixed target db

			var applicableRulesForSchemaRemap = schemaRules.Where( kvp => kvp.Key.StartsWithSimple( $"{name.DatabaseAlias}." ) ).ToArray( );
			// When rule keys start with this name's alias, the prefix is cut and resolution
			// restarts on the name without its alias. For example, alias sales with rule
			// sales.dbo=core becomes dbo=core, and on duplicate stripped keys the first one wins.
			if ( applicableRulesForSchemaRemap.Length > 0 && name.DatabaseAlias.HasContent() )
			{
				var rulesWithoutDbName = new Dictionary<string , string>();
				foreach ( var (key , value) in applicableRulesForSchemaRemap )
				{
					var withoutDbName = key.Substring( name.DatabaseAlias.Length + 1 );
					if ( !rulesWithoutDbName.ContainsKey( withoutDbName ) )
						rulesWithoutDbName.Add( withoutDbName , value );
				}

				return ResolveQualifiedName( name.WithoutDatabaseAlias() , source , target , rulesWithoutDbName , null , false );
			}

			// For a name without an alias, everything up to the first dot is cut from every key
			// once, so db1.dbo=core becomes dbo=core. Passing true stops this step from running
			// again.
			if ( !aliasStripped && !name.DatabaseAlias.HasContent() )
			{
				var rulesWithoutTableName = new Dictionary<string , string>();
				foreach ( var (key , value) in schemaRules )
				{
					var withoutDbName = key.Substring( key.IndexOfSimple( "." ) + 1 );
					if ( !rulesWithoutTableName.ContainsKey( withoutDbName ) )
						rulesWithoutTableName.Add( withoutDbName , value );
				}

				return ResolveQualifiedName( name.WithoutDatabaseAlias() , source , target , rulesWithoutTableName , null , true );
			}

			// a rule with empty key maps names without schema to the given schema
			if ( !name.HasParent() && schemaRules.TryGetValue( string.Empty , out var defaultSchema ) )
				return new QualifiedName( defaultSchema , name.Name );

			// hotfix
			var limitToSchemaName = schemaRules.ContainsKey( "*" );
			// A * key is a catch-all schema, but an exact match on the lowercased source schema is
			// checked first. For example, rules dbo=core;*=misc send dbo.t to core.t and hr.t to
			// misc.t.
			var limitToSchemaValue = limitToSchemaName ? schemaRules["*"] : string.Empty;

			var fromSchemaName = name.Parent.ToLowerInvariant( );
			if ( schemaRules.TryGetValue( fromSchemaName , out var toSchemaName ) )
				return new QualifiedName( toSchemaName , name.Name );

			if ( limitToSchemaName )
				return new QualifiedName( limitToSchemaValue , name.Name );

			// hotfix
			// if target is empty then we should take source schema mapping
			// this scenario can occur when user is copying tables but there is hidden schema like dbo in mssql
			// and target unfortunately require schema specification E.g. scylla
			var mappedDefaultSchema = target.DefaultSchema.HasContent( ) ? target.DefaultSchema : source.DefaultSchema;

			// optimized for dbo removal
			// for example fqn is 'exampleDb.dbo.table1' and source dedicated schema remap rules were not provided for target then we have implicit mapping
			// to dbo as a target schema where dbo is schema on source but from the target perspective is meaningless, thus we should fallback to database default
			// or assigned schema on target mapping settings

			var mappedName = name.HasParent( ) && ( !name.ParentIs( source.DefaultSchema ) || target.Engine.IsArchival( ) )
				? name.WithoutDatabaseAlias( )
				: new QualifiedName( mappedDefaultSchema , name.Name );

			// align to target default
			if ( !mappedName.HasParent( ) && target.DefaultSchema.HasContent( ) )
				mappedName = new QualifiedName( target.DefaultSchema , name.Name );

			// The fallback keeps the schema if it differs from the source default, or keeps any
			// schema when the target is archival; otherwise it uses the target default, or the
			// source default if the target has none. For example, with source default dbo and
			// target default public, dbo.orders becomes public.orders while hr.orders stays
			// hr.orders. A result still without a schema takes the target default when one exists.
			return mappedName;
		} // ResolveQualifiedName()
		#endregion
	} // Helper
} // Meta
