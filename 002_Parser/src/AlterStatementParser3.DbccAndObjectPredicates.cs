/*
 * Answers, for the statement parser, whether the upcoming token can open a given grammar
 * construct, by comparing the kind returned by GetLookAheadTokenKind against fixed TokenId values.
 * The single-keyword checks compare against one kind or a small set of kinds. The data type and
 * expression checks combine a switch over many kinds with the inherited AheadIs helpers, joined by
 * ||, so the helpers run only when the switch gives false. No fields are kept here, so every
 * answer depends only on what the inherited lookahead methods report at the moment of the call.
 */
using System;
using System.Collections.Generic;
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
	#region Private Methods – Tokens

	/// <summary>
	/// True when the next token can begin a data type reference: the Dot, LocalVar, TempVar,
	/// Multiplication or Cursor kinds, any of the listed type keywords, or, failing those, whatever
	/// AheadIsIdentifier or AheadIsDataTypeName accepts. Unlike IsSimpleDataType, it also takes
	/// Table, Dec, Character, Rowversion and Sysname, and it falls back to identifiers, so any
	/// token AheadIsIdentifier accepts passes here. Adding a type keyword to this switch does not
	/// add it to IsSimpleDataType.
	/// </summary>
	private bool IsDataTypeStart()
	{
		return this.GetLookAheadTokenKind() switch
		{
			TokenId.Dot or TokenId.LocalVar or TokenId.TempVar or TokenId.Multiplication or TokenId.Cursor => true,
			TokenId.Double or TokenId.Table or TokenId.Bigint or TokenId.Binary or TokenId.Bit or TokenId.Char or TokenId.Character or TokenId.Date or TokenId.Datetime or TokenId.Datetime2 or TokenId.Datetimeoffset or TokenId.Dec or TokenId.Decimal or TokenId.Float or TokenId.Geography or TokenId.Geometry or TokenId.Hierarchyid or TokenId.Image or TokenId.Int or TokenId.Integer or TokenId.Money or TokenId.Nchar or TokenId.Ntext or TokenId.Numeric or TokenId.Nvarchar or TokenId.Real or TokenId.Rowversion or TokenId.Smalldatetime or TokenId.Smallint or TokenId.Smallmoney or TokenId.Sql_Variant or TokenId.Sysname or TokenId.Text or TokenId.Time or TokenId.Timestamp or TokenId.Tinyint or TokenId.Uniqueidentifier or TokenId.Varbinary or TokenId.Varchar or TokenId.Xml => true,
			_ => false
		} || this.AheadIsIdentifier() || this.AheadIsDataTypeName();
	}

	/// <summary>
	/// A narrower data type test that accepts only the built-in type keywords in the switch or what
	/// AheadIsDataTypeName accepts. It has no identifier fallback and no Dot, variable or
	/// Multiplication kinds. For example, a TokenId.Table lookahead gives false here but true in
	/// IsDataTypeStart, and so does TokenId.Sysname unless AheadIsDataTypeName accepts it.
	/// </summary>
	private bool IsSimpleDataType()
	{
		return this.GetLookAheadTokenKind() switch
		{
			TokenId.Double or TokenId.Bigint or TokenId.Binary or TokenId.Bit or TokenId.Char or TokenId.Date or TokenId.Datetime or TokenId.Datetime2 or TokenId.Datetimeoffset or TokenId.Decimal or TokenId.Float or TokenId.Geography or TokenId.Geometry or TokenId.Hierarchyid or TokenId.Image or TokenId.Int or TokenId.Integer or TokenId.Money or TokenId.Nchar or TokenId.Ntext or TokenId.Numeric or TokenId.Nvarchar or TokenId.Real or TokenId.Smalldatetime or TokenId.Smallint or TokenId.Smallmoney or TokenId.Sql_Variant or TokenId.Time or TokenId.Timestamp or TokenId.Tinyint or TokenId.Uniqueidentifier or TokenId.Varbinary or TokenId.Varchar or TokenId.Xml => true,
			_ => false
		} || this.AheadIsDataTypeName();
	}

	/// <summary>
	/// From here to IsUserOptions, each check tests one command keyword kind by exact equality with
	/// GetLookAheadTokenKind. None of them looks past the next token or falls back to identifiers.
	/// </summary>
	private bool IsCheckAlloc() => this.GetLookAheadTokenKind() == TokenId.Checkalloc;
	private bool IsCheckCatalog() => this.GetLookAheadTokenKind() == TokenId.Checkcatalog;
	private bool IsCheckConstraints() => this.GetLookAheadTokenKind() == TokenId.Checkconstraints;
	private bool IsCheckDb() => this.GetLookAheadTokenKind() == TokenId.Checkdb;
	private bool IsCheckFilegroup() => this.GetLookAheadTokenKind() == TokenId.Checkfilegroup;
	private bool IsCheckIdent() => this.GetLookAheadTokenKind() == TokenId.Checkident;
	private bool IsCheckTable() => this.GetLookAheadTokenKind() == TokenId.Checktable;
	private bool IsCleanTable() => this.GetLookAheadTokenKind() == TokenId.Cleantable;
	private bool IsCloneDatabase() => this.GetLookAheadTokenKind() == TokenId.Clonedatabase;
	private bool IsDbReindex() => this.GetLookAheadTokenKind() == TokenId.Dbreindex;
	/// <summary>
	/// Unlike its neighbours, this check delegates entirely to AheadIsIdentifier, so it always
	/// gives the same answer as IsPlainIdentifier.
	/// </summary>
	private bool IsIdentifierStart() => this.AheadIsIdentifier();
	private bool IsDropCleanBuffers() => this.GetLookAheadTokenKind() == TokenId.Dropcleanbuffers;
	private bool IsFreeProcCache() => this.GetLookAheadTokenKind() == TokenId.Freeproccache;
	private bool IsFreeSessionCache() => this.GetLookAheadTokenKind() == TokenId.Freesessioncache;
	private bool IsFreeSystemCache() => this.GetLookAheadTokenKind() == TokenId.Freesystemcache;
	private bool IsHelp() => this.GetLookAheadTokenKind() == TokenId.Help;
	private bool IsInputBuffer() => this.GetLookAheadTokenKind() == TokenId.Inputbuffer;
	private bool IsIndexDefrag() => this.GetLookAheadTokenKind() == TokenId.Indexdefrag;
	private bool IsOpenTran() => this.GetLookAheadTokenKind() == TokenId.Opentran;
	private bool IsOutputBuffer() => this.GetLookAheadTokenKind() == TokenId.Outputbuffer;
	private bool IsProcCache() => this.GetLookAheadTokenKind() == TokenId.Proccache;
	private bool IsShowContig() => this.GetLookAheadTokenKind() == TokenId.Showcontig;
	/// <summary>
	/// Compares against the underscored kind TokenId.Show_Statistics, so a token of any other kind
	/// gives false even if it reads alike.
	/// </summary>
	private bool IsShowStatistics() => this.GetLookAheadTokenKind() == TokenId.Show_Statistics;
	private bool IsShrinkDatabase() => this.GetLookAheadTokenKind() == TokenId.Shrinkdatabase;
	private bool IsShrinkFile() => this.GetLookAheadTokenKind() == TokenId.Shrinkfile;
	private bool IsSqlPerf() => this.GetLookAheadTokenKind() == TokenId.Sqlperf;
	private bool IsDbcc() => this.GetLookAheadTokenKind() == TokenId.Dbcc;
	private bool IsTraceOff() => this.GetLookAheadTokenKind() == TokenId.Traceoff;
	private bool IsTraceOn() => this.GetLookAheadTokenKind() == TokenId.Traceon;
	private bool IsTraceStatus() => this.GetLookAheadTokenKind() == TokenId.Tracestatus;
	private bool IsUpdateUsage() => this.GetLookAheadTokenKind() == TokenId.Updateusage;
	private bool IsUserOptions() => this.GetLookAheadTokenKind() == TokenId.Useroptions;
	private bool IsDeallocate() => this.GetLookAheadTokenKind() == TokenId.Deallocate;
	private bool IsDeclare() => this.GetLookAheadTokenKind() == TokenId.Declare;
	/// <summary>
	/// IsDefault, IsDefaultKeyword2 and IsDefaultWord all test TokenId.Default and return the same
	/// answer. Editing one of them leaves the other two unchanged.
	/// </summary>
	private bool IsDefault() => this.GetLookAheadTokenKind() == TokenId.Default;
	private bool IsDefaultKeyword2() => this.GetLookAheadTokenKind() == TokenId.Default;
	private bool IsDelete() => this.GetLookAheadTokenKind() == TokenId.Delete;
	private bool IsDenseRank() => this.GetLookAheadTokenKind() == TokenId.Dense_Rank;
	private bool IsDeny() => this.GetLookAheadTokenKind() == TokenId.Deny;
	private bool IsDisable() => this.GetLookAheadTokenKind() == TokenId.Disable;
	private bool IsDrop() => this.GetLookAheadTokenKind() == TokenId.Drop;
	/// <summary>
	/// Object-kind checks, each an exact match on one kind. Several pairs below test the same kind:
	/// Encryption and EncryptionOption, Master and MasterWord, Resource and ResourceWord, Index and
	/// IndexWord, Function and FunctionWord, Role and RoleWord, Table and TableToken2.
	/// </summary>
	private bool IsAggregate() => this.GetLookAheadTokenKind() == TokenId.Aggregate;
	private bool IsApplication() => this.GetLookAheadTokenKind() == TokenId.Application;
	private bool IsAssembly() => this.GetLookAheadTokenKind() == TokenId.Assembly;
	private bool IsAsymmetric() => this.GetLookAheadTokenKind() == TokenId.Asymmetric;
	private bool IsAvailability() => this.GetLookAheadTokenKind() == TokenId.Availability;
	private bool IsBroker() => this.GetLookAheadTokenKind() == TokenId.Broker;
	private bool IsCertificate() => this.GetLookAheadTokenKind() == TokenId.Certificate;
	private bool IsEncryption() => this.GetLookAheadTokenKind() == TokenId.Encryption;
	private bool IsMaster() => this.GetLookAheadTokenKind() == TokenId.Master;
	private bool IsContract() => this.GetLookAheadTokenKind() == TokenId.Contract;
	private bool IsCredential() => this.GetLookAheadTokenKind() == TokenId.Credential;
	private bool IsCryptographic() => this.GetLookAheadTokenKind() == TokenId.Cryptographic;
	/// <summary>
	/// True for the If keyword or anything AheadIsIdentifier accepts. If is compared first, so the
	/// identifier helper runs only when the next kind is not If.
	/// </summary>
	private bool IsIfKeywordOrIdentifier() => this.GetLookAheadTokenKind() == TokenId.If || this.AheadIsIdentifier();
	private bool IsAudit() => this.GetLookAheadTokenKind() == TokenId.Audit;
	private bool IsEncryptionOption() => this.GetLookAheadTokenKind() == TokenId.Encryption;
	private bool IsScoped() => this.GetLookAheadTokenKind() == TokenId.Scoped;
	private bool IsDefaultWord() => this.GetLookAheadTokenKind() == TokenId.Default;
	private bool IsEndpoint() => this.GetLookAheadTokenKind() == TokenId.Endpoint;
	private bool IsNotification() => this.GetLookAheadTokenKind() == TokenId.Notification;
	private bool IsSession() => this.GetLookAheadTokenKind() == TokenId.Session;
	private bool IsData() => this.GetLookAheadTokenKind() == TokenId.Data;
	private bool IsFile() => this.GetLookAheadTokenKind() == TokenId.File;
	private bool IsLanguage() => this.GetLookAheadTokenKind() == TokenId.Language;
	private bool IsLibrary() => this.GetLookAheadTokenKind() == TokenId.Library;
	private bool IsResource() => this.GetLookAheadTokenKind() == TokenId.Resource;
	private bool IsTable() => this.GetLookAheadTokenKind() == TokenId.Table;
	private bool IsCatalog() => this.GetLookAheadTokenKind() == TokenId.Catalog;
	private bool IsIndex() => this.GetLookAheadTokenKind() == TokenId.Index;
	private bool IsStoplist() => this.GetLookAheadTokenKind() == TokenId.Stoplist;
	private bool IsFunction() => this.GetLookAheadTokenKind() == TokenId.Function;
	private bool IsIndexWord() => this.GetLookAheadTokenKind() == TokenId.Index;
	private bool IsLogin() => this.GetLookAheadTokenKind() == TokenId.Login;
	private bool IsMasterWord() => this.GetLookAheadTokenKind() == TokenId.Master;
	private bool IsMessage() => this.GetLookAheadTokenKind() == TokenId.Message;
	private bool IsFunctionWord() => this.GetLookAheadTokenKind() == TokenId.Function;
	private bool IsScheme() => this.GetLookAheadTokenKind() == TokenId.Scheme;
	private bool IsProcedure() => this.GetLookAheadTokenKind() == TokenId.Procedure;
	private bool IsQueue() => this.GetLookAheadTokenKind() == TokenId.Queue;
	private bool IsRemote() => this.GetLookAheadTokenKind() == TokenId.Remote;
	private bool IsResourceWord() => this.GetLookAheadTokenKind() == TokenId.Resource;
	private bool IsRole() => this.GetLookAheadTokenKind() == TokenId.Role;
	private bool IsRoute() => this.GetLookAheadTokenKind() == TokenId.Route;
	private bool IsRule() => this.GetLookAheadTokenKind() == TokenId.Rule;
	private bool IsSchema() => this.GetLookAheadTokenKind() == TokenId.Schema;
	private bool IsSearch() => this.GetLookAheadTokenKind() == TokenId.Search;
	private bool IsSecurity() => this.GetLookAheadTokenKind() == TokenId.Security;
	private bool IsSensitivity() => this.GetLookAheadTokenKind() == TokenId.Sensitivity;
	private bool IsSequence() => this.GetLookAheadTokenKind() == TokenId.Sequence;
	private bool IsPlainIdentifier() => this.AheadIsIdentifier();
	private bool IsSpecification() => this.GetLookAheadTokenKind() == TokenId.Specification;
	private bool IsRoleWord() => this.GetLookAheadTokenKind() == TokenId.Role;
	private bool IsService() => this.GetLookAheadTokenKind() == TokenId.Service;
	/// <summary>
	/// One lookahead read with two accepted values, Counter or Signature, through an is-or pattern.
	/// Any other kind gives false.
	/// </summary>
	private bool IsCounterOrSignature() => this.GetLookAheadTokenKind() is TokenId.Counter or TokenId.Signature;
	private bool IsStatistics() => this.GetLookAheadTokenKind() == TokenId.Statistics;
	private bool IsSymmetric() => this.GetLookAheadTokenKind() == TokenId.Symmetric;
	private bool IsSynonym() => this.GetLookAheadTokenKind() == TokenId.Synonym;
	private bool IsTableToken2() => this.GetLookAheadTokenKind() == TokenId.Table;
	private bool IsTrigger() => this.GetLookAheadTokenKind() == TokenId.Trigger;
	private bool IsType() => this.GetLookAheadTokenKind() == TokenId.Type;
	private bool IsUser() => this.GetLookAheadTokenKind() == TokenId.User;
	private bool IsView() => this.GetLookAheadTokenKind() == TokenId.View;
	private bool IsClassifier() => this.GetLookAheadTokenKind() == TokenId.Classifier;
	private bool IsGroup() => this.GetLookAheadTokenKind() == TokenId.Group;
	private bool IsXml() => this.GetLookAheadTokenKind() == TokenId.Xml;
	private bool IsEnable() => this.GetLookAheadTokenKind() == TokenId.Enable;
	private bool IsEnd() => this.GetLookAheadTokenKind() == TokenId.End;
	/// <summary>
	/// Accepts either Add or Drop, whereas IsDrop alone rejects Add.
	/// </summary>
	private bool IsAddOrDrop() => this.GetLookAheadTokenKind() is TokenId.Add or TokenId.Drop;

	/// <summary>
	/// Accepts Dot, LocalVar, TempVar, Multiplication or an identifier, and no literals, operators
	/// or parentheses. A StringLiteral or OpenParen lookahead is not matched by the switch, so the
	/// result then rests on AheadIsIdentifier alone.
	/// </summary>
	private bool IsBasicExpressionStart()
	{
		return this.GetLookAheadTokenKind() switch
		{
			TokenId.Dot or TokenId.LocalVar or TokenId.TempVar or TokenId.Multiplication => true,
			_ => false
		} || this.AheadIsIdentifier();
	}

	/// <summary>
	/// The widest expression test. Besides literals, variables, parentheses, the unary signs, Case,
	/// Null, Current_Timestamp, Current_User, Session_User, System_User and User, it accepts All,
	/// Distinct and Default. It then tries AheadIsIdentifier, AheadIsTableFunctionCall,
	/// AheadIsExpressionStart, AheadIsLocalVariableAssign, AheadIsStatementKeyword and
	/// AheadIsRankingFunctionCall in that order, stopping at the first true. It is the only check
	/// here that calls AheadIsLocalVariableAssign.
	/// </summary>
	private bool IsExpressionStart()
	{
		return this.GetLookAheadTokenKind() switch
		{
			TokenId.Dot or TokenId.HexIntegerLiteral or TokenId.LocalVar or TokenId.MoneyLiteral or TokenId.OpenBrace or TokenId.OpenParen or TokenId.StringLiteral or TokenId.TempVar or TokenId.Addition or TokenId.BitwiseNot or TokenId.IntegerLiteral or TokenId.Multiplication or TokenId.RealLiteral or TokenId.Subtraction or TokenId.All or TokenId.Case or TokenId.Current_Timestamp or TokenId.Current_User or TokenId.Default or TokenId.Distinct or TokenId.Not or TokenId.Null or TokenId.Session_User or TokenId.System_User or TokenId.User => true,
			_ => false
		} || this.AheadIsIdentifier() || this.AheadIsTableFunctionCall() || this.AheadIsExpressionStart() || this.AheadIsLocalVariableAssign() || this.AheadIsStatementKeyword() || this.AheadIsRankingFunctionCall();
	}

	/// <summary>
	/// True only for Every or Some; every other kind gives false without any helper call.
	/// </summary>
	private bool IsSmallTokenRange() => this.GetLookAheadTokenKind() is TokenId.Every or TokenId.Some;

	/// <summary>
	/// Matches IsExpressionStart minus All, Default, Distinct and the AheadIsLocalVariableAssign
	/// call. Everything else, including Not and the order of the helpers, is the same. For example,
	/// a Default lookahead gives true in IsExpressionStart but is not matched by this switch, so
	/// the answer depends on the helpers alone.
	/// </summary>
	private bool IsExpressionStartNoDefault()
	{
		return this.GetLookAheadTokenKind() switch
		{
			TokenId.Dot or TokenId.HexIntegerLiteral or TokenId.LocalVar or TokenId.MoneyLiteral or TokenId.OpenBrace or TokenId.OpenParen or TokenId.StringLiteral or TokenId.TempVar or TokenId.Addition or TokenId.BitwiseNot or TokenId.IntegerLiteral or TokenId.Multiplication or TokenId.RealLiteral or TokenId.Subtraction or TokenId.Case or TokenId.Current_Timestamp or TokenId.Current_User or TokenId.Not or TokenId.Null or TokenId.Session_User or TokenId.System_User or TokenId.User => true,
			_ => false
		} || this.AheadIsIdentifier() || this.AheadIsTableFunctionCall() || this.AheadIsExpressionStart() || this.AheadIsStatementKeyword() || this.AheadIsRankingFunctionCall();
	}

	/// <summary>
	/// Removes Addition, Subtraction, BitwiseNot, Not, All, Default and Distinct from the
	/// IsExpressionStart set, while Multiplication stays in. A Subtraction lookahead, as in a
	/// leading minus, is not matched by this switch, so the result rests on the five helpers that
	/// follow it.
	/// </summary>
	private bool IsExpressionStartNoAddition()
	{
		return this.GetLookAheadTokenKind() switch
		{
			TokenId.Dot or TokenId.HexIntegerLiteral or TokenId.LocalVar or TokenId.MoneyLiteral or TokenId.OpenBrace or TokenId.OpenParen or TokenId.StringLiteral or TokenId.TempVar or TokenId.IntegerLiteral or TokenId.Multiplication or TokenId.RealLiteral or TokenId.Case or TokenId.Current_Timestamp or TokenId.Current_User or TokenId.Null or TokenId.Session_User or TokenId.System_User or TokenId.User => true,
			_ => false
		} || this.AheadIsIdentifier() || this.AheadIsTableFunctionCall() || this.AheadIsExpressionStart() || this.AheadIsStatementKeyword() || this.AheadIsRankingFunctionCall();
	}

	/// <summary>
	/// Accepts Default and Not together with all the IsSimpleOperandStart kinds, but not All or
	/// Distinct, and it skips AheadIsLocalVariableAssign. Compared with IsExpressionStartNoDefault,
	/// its switch differs only by including Default.
	/// </summary>
	private bool IsExpressionStartNoNot()
	{
		return this.GetLookAheadTokenKind() switch
		{
			TokenId.Dot or TokenId.HexIntegerLiteral or TokenId.LocalVar or TokenId.MoneyLiteral or TokenId.OpenBrace or TokenId.OpenParen or TokenId.StringLiteral or TokenId.TempVar or TokenId.Addition or TokenId.BitwiseNot or TokenId.IntegerLiteral or TokenId.Multiplication or TokenId.RealLiteral or TokenId.Subtraction or TokenId.Case or TokenId.Current_Timestamp or TokenId.Current_User or TokenId.Default or TokenId.Not or TokenId.Null or TokenId.Session_User or TokenId.System_User or TokenId.User => true,
			_ => false
		} || this.AheadIsIdentifier() || this.AheadIsTableFunctionCall() || this.AheadIsExpressionStart() || this.AheadIsStatementKeyword() || this.AheadIsRankingFunctionCall();
	}

	/// <summary>
	/// True only for Any, Avg, Count or Count_Big, decided from the single lookahead kind.
	/// </summary>
	private bool IsTokenRange1379() => this.GetLookAheadTokenKind() is TokenId.Any or TokenId.Avg or TokenId.Count or TokenId.Count_Big;
	private bool IsFetch() => this.GetLookAheadTokenKind() == TokenId.Fetch;

	/// <summary>
	/// Accepts either File or Filegroup, whereas IsFile alone rejects Filegroup.
	/// </summary>
	private bool IsFileOrFilegroup() => this.GetLookAheadTokenKind() is TokenId.File or TokenId.Filegroup;

	/// <summary>
	/// Each of the five Filetable checks compares against one underscored option kind, with no
	/// identifier fallback.
	/// </summary>
	private bool IsFiletableCollateFilename() => this.GetLookAheadTokenKind() == TokenId.Filetable_Collate_Filename;
	private bool IsFiletableDirectory() => this.GetLookAheadTokenKind() == TokenId.Filetable_Directory;
	private bool IsFiletableFullpathUniqueConstraintName() => this.GetLookAheadTokenKind() == TokenId.Filetable_Fullpath_Unique_Constraint_Name;
	private bool IsFiletablePrimaryKeyConstraintName() => this.GetLookAheadTokenKind() == TokenId.Filetable_Primary_Key_Constraint_Name;
	private bool IsFiletableStreamidUniqueConstraintName() => this.GetLookAheadTokenKind() == TokenId.Filetable_Streamid_Unique_Constraint_Name;
	private bool IsFirstValue() => this.GetLookAheadTokenKind() == TokenId.First_Value;
	private bool IsFor() => this.GetLookAheadTokenKind() == TokenId.For;
	private bool IsFreetext() => this.GetLookAheadTokenKind() == TokenId.Freetext;
	private bool IsFreetexttable() => this.GetLookAheadTokenKind() == TokenId.Freetexttable;
	private bool IsFrom() => this.GetLookAheadTokenKind() == TokenId.From;

	/// <summary>
	/// Uses the same kinds and identifier fallback as IsBasicExpressionStart, so the two always
	/// agree. Changing one leaves the other as it was.
	/// </summary>
	private bool IsSimpleExpressionStart()
	{
		return this.GetLookAheadTokenKind() switch
		{
			TokenId.Dot or TokenId.LocalVar or TokenId.TempVar or TokenId.Multiplication => true,
			_ => false
		} || this.AheadIsIdentifier();
	}

	/// <summary>
	/// Adds Coalesce, Left, Nullif and Right to the basic Dot, variable and Multiplication kinds.
	/// It then tries the two-token patterns Greater followed by Greater and Variant_Join followed
	/// by Greater through AheadIsTokenSequence, then AheadIsIdentifier, and last a data type name
	/// followed by OpenParen. The last pair is joined by &amp;&amp;, so AheadTwoIs runs only when
	/// AheadIsDataTypeName is true, and a data type name with no open parenthesis after it fails
	/// that branch.
	/// </summary>
	private bool IsColumnOrFunctionStart()
	{
		return this.GetLookAheadTokenKind() switch
		{
			TokenId.Dot or TokenId.LocalVar or TokenId.TempVar or TokenId.Multiplication or TokenId.Coalesce or TokenId.Left or TokenId.Nullif or TokenId.Right => true,
			_ => false
		} || this.AheadIsTokenSequence(TokenId.Colon, TokenId.Colon) || this.AheadIsTokenSequence(TokenId.BracketedIdentifier, TokenId.Colon) || this.AheadIsIdentifier() || (this.AheadIsDataTypeName() && this.AheadTwoIs(TokenId.OpenParen));
	}

	private bool IsGet() => this.GetLookAheadTokenKind() == TokenId.Get;
	private bool IsGoto() => this.GetLookAheadTokenKind() == TokenId.Goto;
	private bool IsGrant() => this.GetLookAheadTokenKind() == TokenId.Grant;


	/// <summary>
	/// Takes the IsSimpleOperandStart set plus Cube, Grouping and Rollup, with the same helper
	/// chain. A Rollup or Cube lookahead is matched here by the switch but by no other expression
	/// check's switch.
	/// </summary>
	private bool IsGroupingExpressionStart()
	{
		return this.GetLookAheadTokenKind() switch
		{
			TokenId.Dot or TokenId.HexIntegerLiteral or TokenId.LocalVar or TokenId.MoneyLiteral or TokenId.OpenBrace or TokenId.OpenParen or TokenId.StringLiteral or TokenId.TempVar or TokenId.Addition or TokenId.BitwiseNot or TokenId.IntegerLiteral or TokenId.Multiplication or TokenId.RealLiteral or TokenId.Subtraction or TokenId.Case or TokenId.Current_Timestamp or TokenId.Current_User or TokenId.Not or TokenId.Null or TokenId.Session_User or TokenId.System_User or TokenId.User or TokenId.Cube or TokenId.Grouping or TokenId.Rollup => true,
			_ => false
		} || this.AheadIsIdentifier() || this.AheadIsTableFunctionCall() || this.AheadIsExpressionStart() || this.AheadIsStatementKeyword() || this.AheadIsRankingFunctionCall();
	}
	/// <summary>
	/// Matches Grouping only; Cube and Rollup give false here, although IsGroupingExpressionStart
	/// accepts all three.
	/// </summary>
	private bool IsGrouping() => this.GetLookAheadTokenKind() == TokenId.Grouping;

	/// <summary>
	/// Uses the same switch and helper chain as IsExpressionStartNoDefault, so the two agree on
	/// every token. The unary Addition, Subtraction, BitwiseNot and Not kinds are accepted, but
	/// All, Default and Distinct are not.
	/// </summary>
	private bool IsSimpleOperandStart()
	{
		return this.GetLookAheadTokenKind() switch
		{
			TokenId.Dot or TokenId.HexIntegerLiteral or TokenId.LocalVar or TokenId.MoneyLiteral or TokenId.OpenBrace or TokenId.OpenParen or TokenId.StringLiteral or TokenId.TempVar or TokenId.Addition or TokenId.BitwiseNot or TokenId.IntegerLiteral or TokenId.Multiplication or TokenId.RealLiteral or TokenId.Subtraction or TokenId.Case or TokenId.Current_Timestamp or TokenId.Current_User or TokenId.Not or TokenId.Null or TokenId.Session_User or TokenId.System_User or TokenId.User => true,
			_ => false
		} || this.AheadIsIdentifier() || this.AheadIsTableFunctionCall() || this.AheadIsExpressionStart() || this.AheadIsStatementKeyword() || this.AheadIsRankingFunctionCall();
	}
	#endregion
}
