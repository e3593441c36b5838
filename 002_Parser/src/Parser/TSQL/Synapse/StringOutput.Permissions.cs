/*
 * Converts parsed statement nodes back into SQL text using the base writer's helpers for keywords,
 * spacing, lists and indentation. Each Print method takes one tree node and writes its clauses
 * from left to right. Every keyword and fixed piece of text comes from StringResolver.GetString
 * with a numeric key, so the words themselves do not appear here. Choices driven by enums (index
 * type, privileges type, permission, trigger type, raise option) go through switches whose default
 * arm throws ArgumentOutOfRangeException, so an enum value without a case throws instead of
 * printing nothing. The grant-style printers call PrintPermission for each permission, and trigger
 * bodies hand each nested statement back to PrintStatement.
 */
using System;
using System.Text;
using System.Linq;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.Synapse;

public partial class StringOutput : Parser.Base.BaseStringOutput
{
	/// <summary>
	/// Writes, in order: a leading keyword, an optional index-type keyword, a keyword, the table
	/// reference, a keyword, the source reference, a column list and an optional parenthesised
	/// option. The column list depends on the type. A clustered columnstore index prints Columns as
	/// plain identifiers. Every other type, Invalid included, prints IncludedColumns through
	/// PrintConstraintEntry.
	/// </summary>
	private void PrintCreateIndex(CreateIndexStatement2 index)
	{
		KeywordSpace(StringResolver.GetString(-322467290));
		switch (index.GetIndexType())
		{
			case IndexType.ClusteredColumnstore:
			{
				KeywordSpace(StringResolver.GetString(-322568878));
				break;
			}
			case IndexType.Clustered:
			{
				KeywordSpace(StringResolver.GetString(-322480054));
				break;
			}
			case IndexType.NonClustered:
			{
				KeywordSpace(StringResolver.GetString(-322476213));
				break;
			}
			// Invalid is accepted but adds no type keyword, so output goes straight on to the next
			// keyword. Any other value without a case throws, with the index type's name appended
			// to the message.
			case IndexType.Invalid:
				break;
			default:
				throw new ArgumentOutOfRangeException(StringResolver.GetString(-322620962), StringResolver.GetString(-322620971) + index.GetIndexType().ToString());
		}
		KeywordSpace(StringResolver.GetString(-322480042));
		WriteColumnReferenceWithSpace(index.Table);
		KeywordSpace(StringResolver.GetString(-322467334));
		WriteColumnReference(index.Source);
		if (index.GetIndexType() == IndexType.ClusteredColumnstore)
		{
			PrintCommaSeparatedList(index.Columns, WriteIdentifier, true);
		}
		else
		{
			PrintCommaSeparatedList(index.IncludedColumns, PrintConstraintEntry, true);
		}
		// A null Options omits the clause entirely. Otherwise it writes a keyword with spaces on
		// both sides, an opening parenthesis, a keyword, the Eq token, the value from
		// PrintOnOffOption and a closing parenthesis.
		if (index.Options != null)
		{
			KeywordSpaceBoth(StringResolver.GetString(-322467341));
			PrintOpenParenthesis();
			Keyword(StringResolver.GetString(-322569028));
			Eq();
			PrintOnOffOption(index.Options);
			PrintCloseParenthesis();
		}
	}

	/// <summary>
	/// Writes one included-column entry. The Constraint reference is always written, and a space
	/// plus a keyword follow only when the entry is flagged. An unflagged entry returns right after
	/// the reference, so no trailing space is left.
	/// </summary>
	private void PrintConstraintEntry(ConstraintEntry entry)
	{
		WriteColumnReference(entry.Constraint);
		if (!entry.GetFlagged())
		{
			return;
		}
		Space();
		Keyword(StringResolver.GetString(-322466815));
	}

	/// <summary>
	/// Writes one keyword. Only when enabled does it add a space and two more keywords, so a
	/// disabled statement prints as a single keyword with no trailing space.
	/// </summary>
	private void PrintFlaggedStatement(FlaggedStatement4 statement)
	{
		Keyword(StringResolver.GetString(-322466764));
		if (statement.GetEnabled())
		{
			Space();
			KeywordSpace(StringResolver.GetString(-322467341));
			Keyword(StringResolver.GetString(-322466782));
		}
	}

	/// <summary>
	/// Writes an opening keyword, then either a single keyword for all privileges or the
	/// comma-separated permission list. The on-clause appears only when Grantee is set, so a
	/// Securable without a Grantee is not printed. After that come a keyword and the Grantees list,
	/// plus the grant-option keyword when its flag is set.
	/// </summary>
	private void PrintGrantStatement(GrantStatement3 statement)
	{
		KeywordSpace(StringResolver.GetString(-322510100));
		switch (statement.GetPrivilegesType())
		{
			case PrivilegesType.AllPrivileges:
			{
				KeywordSpace(StringResolver.GetString(-322510090));
				break;
			}
			case PrivilegesType.SpecificPrivileges:
			{
				PrintCommaSeparatedList(statement.Permissions, PrintPermission, false);
				break;
			}
			default:
				throw new ArgumentOutOfRangeException();
		}
		if (statement.Grantee != null)
		{
			Space();
			KeywordSpace(StringResolver.GetString(-322467334));
			// When Securable is present it comes before the Grantee reference, joined to it by a
			// fixed resolved separator. Example: Securable s and Grantee g produce the keyword,
			// then s, the separator, g and a trailing space.
			if (statement.Securable != null)
			{
				WriteIdentifier(statement.Securable);
				Out(StringResolver.GetString(-322508489));
			}
			WriteColumnReferenceWithSpace(statement.Grantee);
		}
		KeywordSpace(StringResolver.GetString(-322466470));
		PrintCommaSeparatedList(statement.Grantees, WriteColumnReference, false);
		if (statement.GetWithGrantOption())
		{
			Space();
			KeywordSpace(StringResolver.GetString(-322466708));
		}
	}

	/// <summary>
	/// Uses the same layout as PrintGrantStatement but a different opening keyword and different
	/// fields. SecurableClass controls whether the on-clause appears, ObjectName is its optional
	/// prefix, and Principals fill the final list.
	/// </summary>
	private void PrintPrivilegeStatement(PrivilegeStatement2 statement)
	{
		KeywordSpace(StringResolver.GetString(-322465890));
		switch (statement.GetPrivilegesType())
		{
			case PrivilegesType.AllPrivileges:
			{
				KeywordSpace(StringResolver.GetString(-322510090));
				break;
			}
			case PrivilegesType.SpecificPrivileges:
			{
				PrintCommaSeparatedList(statement.Permissions, PrintPermission, false);
				break;
			}
			default:
				throw new ArgumentOutOfRangeException();
		}
		if (statement.SecurableClass != null)
		{
			Space();
			KeywordSpace(StringResolver.GetString(-322467334));
			if (statement.ObjectName != null)
			{
				WriteIdentifier(statement.ObjectName);
				Out(StringResolver.GetString(-322508489));
			}
			WriteColumnReferenceWithSpace(statement.SecurableClass);
		}
		KeywordSpace(StringResolver.GetString(-322467279));
		PrintCommaSeparatedList(statement.Principals, WriteColumnReference, false);
		if (statement.GetWithGrantOption())
		{
			Space();
			KeywordSpace(StringResolver.GetString(-322466708));
		}
	}

	/// <summary>
	/// Maps each PermissionType member to exactly one resolved keyword and writes it with Out,
	/// which adds no spacing. It then prints the node's Grantees as identifiers. A new
	/// PermissionType member needs a case here, or the default arm throws.
	/// </summary>
	private void PrintPermission(PermissionNode permission)
	{
		string keyword;
		switch (permission.GetPermission())
		{
			case PermissionType.AdministerBulkOperations:
			{
				keyword = StringResolver.GetString(-322465899);
				break;
			}
			case PermissionType.AdministerDatabaseBulkOperations:
			{
				keyword = StringResolver.GetString(-322465870);
				break;
			}
			case PermissionType.Alter:
			{
				keyword = StringResolver.GetString(-322465848);
				break;
			}
			case PermissionType.AlterAnyApplicationRole:
			{
				keyword = StringResolver.GetString(-322465796);
				break;
			}
			case PermissionType.AlterAnyAssembly:
			{
				keyword = StringResolver.GetString(-322466019);
				break;
			}
			case PermissionType.AlterAnyAsymmetricKey:
			{
				keyword = StringResolver.GetString(-322466046);
				break;
			}
			case PermissionType.AlterAnyAvailabilityGroup:
			{
				keyword = StringResolver.GetString(-322466011);
				break;
			}
			case PermissionType.AlterAnyCertificate:
			{
				keyword = StringResolver.GetString(-322465984);
				break;
			}
			case PermissionType.AlterAnyColumnEncryptionKey:
			{
				keyword = StringResolver.GetString(-322465948);
				break;
			}
			case PermissionType.AlterAnyColumnMasterKeyDefinition:
			{
				keyword = StringResolver.GetString(-322466114);
				break;
			}
			case PermissionType.AlterAnyConnection:
			{
				keyword = StringResolver.GetString(-322466093);
				break;
			}
			case PermissionType.AlterAnyContract:
			{
				keyword = StringResolver.GetString(-322466058);
				break;
			}
			case PermissionType.AlterAnyCredential:
			{
				keyword = StringResolver.GetString(-322466273);
				break;
			}
			case PermissionType.AlterAnyDatabase:
			{
				keyword = StringResolver.GetString(-322466302);
				break;
			}
			case PermissionType.AlterAnyDatabaseAudit:
			{
				keyword = StringResolver.GetString(-322466261);
				break;
			}
			case PermissionType.AlterAnyDatabaseDdlTrigger:
			{
				keyword = StringResolver.GetString(-322466230);
				break;
			}
			case PermissionType.AlterAnyDatabaseEventNotification:
			{
				keyword = StringResolver.GetString(-322466201);
				break;
			}
			case PermissionType.AlterAnyDatabaseEventSession:
			{
				keyword = StringResolver.GetString(-322469445);
				break;
			}
			case PermissionType.AlterAnyDatabaseScopedConfiguration:
			{
				keyword = StringResolver.GetString(-322469422);
				break;
			}
			case PermissionType.AlterAnyDataspace:
			{
				keyword = StringResolver.GetString(-322469404);
				break;
			}
			case PermissionType.AlterAnyEndpoint:
			{
				keyword = StringResolver.GetString(-322469622);
				break;
			}
			case PermissionType.AlterAnyEventNotification:
			{
				keyword = StringResolver.GetString(-322469581);
				break;
			}
			case PermissionType.AlterAnyEventSession:
			{
				keyword = StringResolver.GetString(-322469554);
				break;
			}
			case PermissionType.AlterAnyExternal:
			{
				keyword = StringResolver.GetString(-322469520);
				break;
			}
			case PermissionType.AlterAnyExternalDataSource:
			{
				keyword = StringResolver.GetString(-322469735);
				break;
			}
			case PermissionType.AlterAnyExternalFileFormat:
			{
				keyword = StringResolver.GetString(-322469710);
				break;
			}
			case PermissionType.AlterAnyExternalLibrary:
			{
				keyword = StringResolver.GetString(-322469681);
				break;
			}
			case PermissionType.AlterAnyFullTextCatalog:
			{
				keyword = StringResolver.GetString(-322469652);
				break;
			}
			case PermissionType.AlterAnyLinkedServer:
			{
				keyword = StringResolver.GetString(-322469878);
				break;
			}
			case PermissionType.AlterAnyLogin:
			{
				keyword = StringResolver.GetString(-322469844);
				break;
			}
			case PermissionType.AlterAnyMask:
			{
				keyword = StringResolver.GetString(-322469802);
				break;
			}
			case PermissionType.AlterAnyMessageType:
			{
				keyword = StringResolver.GetString(-322469821);
				break;
			}
			case PermissionType.AlterAnyRemoteServiceBinding:
			{
				keyword = StringResolver.GetString(-322469788);
				break;
			}
			case PermissionType.AlterAnyRole:
			{
				keyword = StringResolver.GetString(-322468929);
				break;
			}
			case PermissionType.AlterAnyRoute:
			{
				keyword = StringResolver.GetString(-322468952);
				break;
			}
			case PermissionType.AlterAnySchema:
			{
				keyword = StringResolver.GetString(-322468910);
				break;
			}
			case PermissionType.AlterAnySecurityPolicy:
			{
				keyword = StringResolver.GetString(-322468867);
				break;
			}
			case PermissionType.AlterAnySensitivityClassification:
			{
				keyword = StringResolver.GetString(-322469091);
				break;
			}
			case PermissionType.AlterAnyServerAudit:
			{
				keyword = StringResolver.GetString(-322469072);
				break;
			}
			case PermissionType.AlterAnyServerRole:
			{
				keyword = StringResolver.GetString(-322469035);
				break;
			}
			case PermissionType.AlterAnyService:
			{
				keyword = StringResolver.GetString(-322468999);
				break;
			}
			case PermissionType.AlterAnySymmetricKey:
			{
				keyword = StringResolver.GetString(-322469023);
				break;
			}
			case PermissionType.AlterAnyUser:
			{
				keyword = StringResolver.GetString(-322469245);
				break;
			}
			case PermissionType.AlterResources:
			{
				keyword = StringResolver.GetString(-322469204);
				break;
			}
			case PermissionType.AlterServerState:
			{
				keyword = StringResolver.GetString(-322469162);
				break;
			}
			case PermissionType.AlterSettings:
			{
				keyword = StringResolver.GetString(-322469121);
				break;
			}
			case PermissionType.AlterTrace:
			{
				keyword = StringResolver.GetString(-322469144);
				break;
			}
			case PermissionType.Authenticate:
			{
				keyword = StringResolver.GetString(-322469354);
				break;
			}
			case PermissionType.AuthenticateServer:
			{
				keyword = StringResolver.GetString(-322469371);
				break;
			}
			case PermissionType.BackupDatabase:
			{
				keyword = StringResolver.GetString(-322469333);
				break;
			}
			case PermissionType.BackupLog:
			{
				keyword = StringResolver.GetString(-322469291);
				break;
			}
			case PermissionType.Checkpoint:
			{
				keyword = StringResolver.GetString(-322466666);
				break;
			}
			case PermissionType.Connect:
			{
				keyword = StringResolver.GetString(-322469310);
				break;
			}
			case PermissionType.ConnectAnyDatabase:
			{
				keyword = StringResolver.GetString(-322469260);
				break;
			}
			case PermissionType.ConnectReplication:
			{
				keyword = StringResolver.GetString(-322468453);
				break;
			}
			case PermissionType.ConnectSql:
			{
				keyword = StringResolver.GetString(-322468479);
				break;
			}
			case PermissionType.Control:
			{
				keyword = StringResolver.GetString(-322468433);
				break;
			}
			case PermissionType.ControlServer:
			{
				keyword = StringResolver.GetString(-322468447);
				break;
			}
			case PermissionType.CreateAggregate:
			{
				keyword = StringResolver.GetString(-322468406);
				break;
			}
			case PermissionType.CreateAnyDatabase:
			{
				keyword = StringResolver.GetString(-322468363);
				break;
			}
			case PermissionType.CreateAnyExternalLibrary:
			{
				keyword = StringResolver.GetString(-322468581);
				break;
			}
			case PermissionType.CreateAssembly:
			{
				keyword = StringResolver.GetString(-322468551);
				break;
			}
			case PermissionType.CreateAsymmetricKey:
			{
				keyword = StringResolver.GetString(-322468573);
				break;
			}
			case PermissionType.CreateAvailabilityGroup:
			{
				keyword = StringResolver.GetString(-322468537);
				break;
			}
			case PermissionType.CreateCertificate:
			{
				keyword = StringResolver.GetString(-322468505);
				break;
			}
			case PermissionType.CreateContract:
			{
				keyword = StringResolver.GetString(-322468724);
				break;
			}
			case PermissionType.CreateDatabase:
			{
				keyword = StringResolver.GetString(-322468682);
				break;
			}
			case PermissionType.CreateDatabaseDdlEventNotification:
			{
				keyword = StringResolver.GetString(-322468704);
				break;
			}
			case PermissionType.CreateDdlEventNotification:
			{
				keyword = StringResolver.GetString(-322468619);
				break;
			}
			case PermissionType.CreateDefault:
			{
				keyword = StringResolver.GetString(-322468847);
				break;
			}
			case PermissionType.CreateEndpoint:
			{
				keyword = StringResolver.GetString(-322468806);
				break;
			}
			case PermissionType.CreateFulltextCatalog:
			{
				keyword = StringResolver.GetString(-322468828);
				break;
			}
			case PermissionType.CreateFunction:
			{
				keyword = StringResolver.GetString(-322468794);
				break;
			}
			case PermissionType.CreateMessageType:
			{
				keyword = StringResolver.GetString(-322468752);
				break;
			}
			case PermissionType.CreateProcedure:
			{
				keyword = StringResolver.GetString(-322467946);
				break;
			}
			case PermissionType.CreateQueue:
			{
				keyword = StringResolver.GetString(-322467967);
				break;
			}
			case PermissionType.CreateRemoteServiceBinding:
			{
				keyword = StringResolver.GetString(-322467924);
				break;
			}
			case PermissionType.CreateRole:
			{
				keyword = StringResolver.GetString(-322551139);
				break;
			}
			case PermissionType.CreateRoute:
			{
				keyword = StringResolver.GetString(-322467896);
				break;
			}
			case PermissionType.CreateRule:
			{
				keyword = StringResolver.GetString(-322467849);
				break;
			}
			case PermissionType.CreateSchema:
			{
				keyword = StringResolver.GetString(-322467867);
				break;
			}
			case PermissionType.CreateSequence:
			{
				keyword = StringResolver.GetString(-322466977);
				break;
			}
			case PermissionType.CreateServerRole:
			{
				keyword = StringResolver.GetString(-322468079);
				break;
			}
			case PermissionType.CreateService:
			{
				keyword = StringResolver.GetString(-322468042);
				break;
			}
			case PermissionType.CreateSymmetricKey:
			{
				keyword = StringResolver.GetString(-322468061);
				break;
			}
			case PermissionType.CreateSynonym:
			{
				keyword = StringResolver.GetString(-322467012);
				break;
			}
			case PermissionType.CreateTable:
			{
				keyword = StringResolver.GetString(-322468026);
				break;
			}
			case PermissionType.CreateTraceEventNotification:
			{
				keyword = StringResolver.GetString(-322467979);
				break;
			}
			case PermissionType.CreateType:
			{
				keyword = StringResolver.GetString(-322468209);
				break;
			}
			case PermissionType.CreateView:
			{
				keyword = StringResolver.GetString(-322466636);
				break;
			}
			case PermissionType.CreateXmlSchemaCollection:
			{
				keyword = StringResolver.GetString(-322468163);
				break;
			}
			case PermissionType.Delete:
			{
				keyword = StringResolver.GetString(-322466860);
				break;
			}
			case PermissionType.Execute:
			{
				keyword = StringResolver.GetString(-322468136);
				break;
			}
			case PermissionType.ExecuteAnyExternalEndpoint:
			{
				keyword = StringResolver.GetString(-322468150);
				break;
			}
			case PermissionType.ExecuteAnyExternalScript:
			{
				keyword = StringResolver.GetString(-322468122);
				break;
			}
			case PermissionType.ExecuteExternalScript:
			{
				keyword = StringResolver.GetString(-322468348);
				break;
			}
			case PermissionType.ExecuteAccessAssembly:
			{
				keyword = StringResolver.GetString(-322468314);
				break;
			}
			case PermissionType.Impersonate:
			{
				keyword = StringResolver.GetString(-322468280);
				break;
			}
			case PermissionType.ImpersonateAnyLogin:
			{
				keyword = StringResolver.GetString(-322468234);
				break;
			}
			case PermissionType.Insert:
			{
				keyword = StringResolver.GetString(-322466924);
				break;
			}
			case PermissionType.KillDatabaseConnection:
			{
				keyword = StringResolver.GetString(-322471526);
				break;
			}
			case PermissionType.Receive:
			{
				keyword = StringResolver.GetString(-322466553);
				break;
			}
			case PermissionType.References:
			{
				keyword = StringResolver.GetString(-322471491);
				break;
			}
			case PermissionType.Select:
			{
				keyword = StringResolver.GetString(-322471510);
				break;
			}
			case PermissionType.SelectAllUserSecurables:
			{
				keyword = StringResolver.GetString(-322471457);
				break;
			}
			case PermissionType.Send:
			{
				keyword = StringResolver.GetString(-322471428);
				break;
			}
			case PermissionType.Showplan:
			{
				keyword = StringResolver.GetString(-322471437);
				break;
			}
			case PermissionType.Shutdown:
			{
				keyword = StringResolver.GetString(-322471454);
				break;
			}
			case PermissionType.SubscribeQueryNotifications:
			{
				keyword = StringResolver.GetString(-322471659);
				break;
			}
			case PermissionType.TakeOwnership:
			{
				keyword = StringResolver.GetString(-322471631);
				break;
			}
			case PermissionType.Unmask:
			{
				keyword = StringResolver.GetString(-322471590);
				break;
			}
			case PermissionType.UnsafeAssembly:
			{
				keyword = StringResolver.GetString(-322471601);
				break;
			}
			case PermissionType.Update:
			{
				keyword = StringResolver.GetString(-322447140);
				break;
			}
			case PermissionType.ViewAnyColumnEncryptionKeyDefinition:
			{
				keyword = StringResolver.GetString(-322471559);
				break;
			}
			case PermissionType.ViewAnyColumnMasterKeyDefinition:
			{
				keyword = StringResolver.GetString(-322471799);
				break;
			}
			case PermissionType.ViewAnyDatabase:
			{
				keyword = StringResolver.GetString(-322471715);
				break;
			}
			case PermissionType.ViewAnyDefinition:
			{
				keyword = StringResolver.GetString(-322471739);
				break;
			}
			case PermissionType.ViewChangeTracking:
			{
				keyword = StringResolver.GetString(-322471701);
				break;
			}
			case PermissionType.ViewDatabaseState:
			{
				keyword = StringResolver.GetString(-322471922);
				break;
			}
			case PermissionType.ViewDefinition:
			{
				keyword = StringResolver.GetString(-322471884);
				break;
			}
			case PermissionType.ViewServerState:
			{
				keyword = StringResolver.GetString(-322471842);
				break;
			}
			default:
				// This overload takes the parameter name, the offending value as actualValue, and
				// a null message.
				throw new ArgumentOutOfRangeException(StringResolver.GetString(-322507368), permission.GetPermission(), null);
		}
		Out(keyword);
		PrintCommaSeparatedList(permission.Grantees, WriteIdentifier, permission.Grantees.Any);
	}

	/// <summary>
	/// A third privilege form with its own opening keyword; it takes its permissions from Columns.
	/// Grantor controls whether the on-clause appears, and its optional prefix is written by
	/// PrintSecurableClass rather than as an identifier.
	/// </summary>
	private void PrintPrivilegeStatement3(PrivilegeStatement3 statement)
	{
		KeywordSpace(StringResolver.GetString(-322510142));
		switch (statement.GetPrivileges())
		{
			case PrivilegesType.AllPrivileges:
			{
				KeywordSpace(StringResolver.GetString(-322510090));
				break;
			}
			case PrivilegesType.SpecificPrivileges:
			{
				PrintCommaSeparatedList(statement.Columns, PrintPermission, false);
				break;
			}
			default:
				throw new ArgumentOutOfRangeException();
		}
		if (statement.Grantor != null)
		{
			Space();
			KeywordSpace(StringResolver.GetString(-322467334));
			if (statement.Securable != null)
			{
				PrintSecurableClass(statement.Securable);
				Out(StringResolver.GetString(-322508489));
			}
			WriteColumnReferenceWithSpace(statement.Grantor);
		}
		KeywordSpace(StringResolver.GetString(-322467279));
		PrintCommaSeparatedList(statement.Grantees, WriteColumnReference, false);
		// Unlike the other two forms, the grant-option keyword starts on a new line. A non-null
		// GrantedBy then adds a keyword and its reference, either after that keyword or directly
		// after the grantee list when the option is off.
		if (statement.GetWithGrantOption())
		{
			NewLine();
			KeywordSpace(StringResolver.GetString(-322471866));
		}
		if (statement.GrantedBy != null)
		{
			KeywordSpace(StringResolver.GetString(-322467819));
			WriteColumnReference(statement.GrantedBy);
		}
	}

	/// <summary>
	/// Writes two keywords, then the Option identifier if present. A marker keyword follows only
	/// when GetWithMark is true. Value is printed only inside that branch, so a statement without
	/// the mark never shows its Value.
	/// </summary>
	private void PrintBoolOptionStatement(BoolOptionStatement statement)
	{
		KeywordSpace(StringResolver.GetString(-322466479));
		Keyword(StringResolver.GetString(-322467310));
		if (statement.Option != null)
		{
			Space();
			WriteIdentifier(statement.Option);
		}
		if (statement.WithOverride)
		{
			KeywordSpaceBefore(StringResolver.GetString(-322471826));
			if (statement.Value != null)
			{
				Space();
				WriteExpression(statement.Value);
			}
		}
	}

	/// <summary>
	/// Writes two keywords, each followed by a space. When a name is present, a further Space comes
	/// before the identifier. With no name the method stops after the second keyword.
	/// </summary>
	private void PrintCommitTransaction(CommitTransaction statement)
	{
		KeywordSpace(StringResolver.GetString(-322470982));
		KeywordSpace(StringResolver.GetString(-322467310));
		if (statement.Name == null)
		{
			return;
		}
		Space();
		WriteIdentifier(statement.Name);
	}

	/// <summary>
	/// Has the same shape as PrintCommitTransaction, but its Expression is written with
	/// WriteIdentifier rather than WriteExpression.
	/// </summary>
	private void PrintPrintStatement(PrintStatement statement)
	{
		KeywordSpace(StringResolver.GetString(-322470993));
		KeywordSpace(StringResolver.GetString(-322467310));
		if (statement.Expression != null)
		{
			Space();
			WriteIdentifier(statement.Expression);
		}
	}

	private void PrintExpressionStatement(ExpressionStatement3 statement)
	{
		KeywordSpace(StringResolver.GetString(-322470946));
		WriteIdentifier(statement.Value);
	}

	/// <summary>
	/// Writes the Body identifier followed by a fixed resolved string, using Out.
	/// </summary>
	private void PrintSingleChildStatement(SingleChildStatement4 statement)
	{
		WriteIdentifier(statement.Body);
		Out(StringResolver.GetString(-322521102));
	}

	/// <summary>
	/// GetFlag chooses between two layouts. When false, it writes an opening parenthesis and
	/// Message, then two more slots if State or Code is set, then each extra argument after a list
	/// separator, and closes with PrintCloseParenthesis. When true, it writes Severity, a space and
	/// Message. Both layouts end with the optional options clause.
	/// </summary>
	private void PrintRaiseError(RaiseErrorStatement statement)
	{
		KeywordSpace(StringResolver.GetString(-322470955));
		if (!statement.GetFlag())
		{
			PrintOpenParenthesis();
			WriteExpression(statement.Message);
			if (statement.State != null || statement.Code != null)
			{
				CommaSpace();
				// State takes priority over Code in the first slot, and Argument over Detail in
				// the second. Example: Message m, State null, Code c, Argument a and Arguments [x,
				// y] give m, c, a, x, y with separators between them. When both State and Code are
				// null, the second slot is skipped too, even if Argument is set.
				if (statement.State != null)
				{
					WriteExpression(statement.State);
				}
				else
				{
					WriteIdentifier(statement.Code);
				}
				CommaSpace();
				if (statement.Argument != null)
				{
					WriteExpression(statement.Argument);
				}
				else
				{
					WriteIdentifier(statement.Detail);
				}
			}
			foreach (SqlExpression argument in statement.Arguments)
			{
				ListCommaSpace();
				WriteExpression(argument);
			}
		}
		else
		{
			WriteExpression(statement.Severity);
			Space();
			WriteExpression(statement.Message);
		}
		if (!statement.GetFlag())
		{
			PrintCloseParenthesis();
		}
		// When the option count is zero the clause is omitted. Otherwise it writes a space, a
		// keyword and the options separated by commas.
		if (statement.RaiseOptions.Count != 0)
		{
			Space();
			KeywordSpace(StringResolver.GetString(-322467341));
			PrintCommaSeparatedList(statement.RaiseOptions, PrintRaiseErrorOption, false);
		}
	}

	/// <summary>
	/// Writes each option as a bare keyword without spacing, because the comma list supplies the
	/// separators. An unlisted option value throws.
	/// </summary>
	private void PrintRaiseErrorOption(RaisErrorOption option)
	{
		switch (option)
		{
			case RaisErrorOption.Log:
			{
				Keyword(StringResolver.GetString(-322561972));
				break;
			}
			case RaisErrorOption.NoWait:
			{
				Keyword(StringResolver.GetString(-322470971));
				break;
			}
			case RaisErrorOption.SetError:
			{
				Keyword(StringResolver.GetString(-322470922));
				break;
			}
			default:
				throw new ArgumentOutOfRangeException();
		}
	}

	/// <summary>
	/// Writes the trigger in a fixed line order. A header line holds the name and the on-target,
	/// then comes an optional options line, the event line, optional extra lines, a keyword on its
	/// own line, and finally the body.
	/// </summary>
	private void PrintCreateTrigger(CreateTriggerStatement trigger)
	{
		KeywordSpace(StringResolver.GetString(-322551103));
		WriteColumnReferenceWithSpace(trigger.Name);
		KeywordSpace(StringResolver.GetString(-322467334));
		WriteTriggerOn(trigger.GetTriggerOnType(), trigger.Owner);
		if (trigger.Options.Any)
		{
			NewLine();
			KeywordSpace(StringResolver.GetString(-322467341));
			PrintCommaSeparatedList(trigger.Options, WriteTriggerOption, false);
		}
		NewLine();
		// InsteadOf writes two keywords; For and After write one each.
		switch (trigger.GetTriggerType())
		{
			case TriggerType.For:
			{
				KeywordSpace(StringResolver.GetString(-322467031));
				break;
			}
			case TriggerType.After:
			{
				KeywordSpace(StringResolver.GetString(-322470935));
				break;
			}
			case TriggerType.InsteadOf:
			{
				KeywordSpace(StringResolver.GetString(-322471139));
				KeywordSpace(StringResolver.GetString(-322471153));
				break;
			}
			default:
				throw new ArgumentOutOfRangeException();
		}
		PrintCommaSeparatedList(trigger.Attributes, WriteTriggerEventType, false);
		// After the event list, trailing white space is trimmed first and then trailing commas, so
		// the line ends at the last event before the next NewLine.
		TrimWhiteSpace();
		PrintTrimTrailingCommas();
		// These flags are read separately from GetTriggerType, so either line, or both, can appear
		// whatever type keyword was printed above.
		if (trigger.GetIsInsteadOf())
		{
			NewLine();
			KeywordSpace(StringResolver.GetString(-322467341));
			Keyword(StringResolver.GetString(-322471164));
		}
		if (trigger.GetIsAfter())
		{
			NewLine();
			KeywordSpace(StringResolver.GetString(-322471111));
			KeywordSpace(StringResolver.GetString(-322467031));
			Keyword(StringResolver.GetString(-322471121));
		}
		NewLine();
		Keyword(StringResolver.GetString(-322467819));
		NewLine();
		// When Table is set, the body is two keywords followed by Table, Condition and Target
		// joined by WriteSeparator, and BodyStatements is not printed. Otherwise it writes a
		// keyword, an indented block of statements printed through PrintStatement, and a closing
		// keyword.
		if (trigger.Table != null)
		{
			KeywordSpace(StringResolver.GetString(-322471075));
			KeywordSpace(StringResolver.GetString(-322471092));
			WriteIdentifier(trigger.Table);
			WriteSeparator();
			WriteIdentifier(trigger.Condition);
			WriteSeparator();
			WriteIdentifier(trigger.Target);
		}
		else
		{
			Keyword(StringResolver.GetString(-322466479));
			WriteIndentStart();
			foreach (Statement statement in trigger.BodyStatements)
			{
				PrintStatement(statement);
			}
			// Trimming before the indent ends removes white space left by the last nested
			// statement, so the closing keyword follows the dedent directly. With no statements,
			// only the opening and closing keywords are printed.
			TrimWhiteSpace();
			WriteIndentEnd();
			Keyword(StringResolver.GetString(-322466437));
		}
	}

	/// <summary>
	/// Mirrors PrintCreateTrigger for TriggerStatement2. Options feeds WriteTriggerOn, Conditions
	/// fills the options line and Columns the event list. GetIsAppend controls the second optional
	/// line, and Body and Schedule take part in the separated form. A layout change made in one
	/// trigger printer needs to be made in the other so that both node types print alike.
	/// </summary>
	private void PrintTriggerStatement(TriggerStatement2 trigger)
	{
		KeywordSpace(StringResolver.GetString(-322551103));
		WriteColumnReferenceWithSpace(trigger.Name);
		KeywordSpace(StringResolver.GetString(-322467334));
		WriteTriggerOn(trigger.GetOnType(), trigger.Options);
		if (trigger.Conditions.Any)
		{
			NewLine();
			KeywordSpace(StringResolver.GetString(-322467341));
			PrintCommaSeparatedList(trigger.Conditions, WriteTriggerOption, false);
		}
		NewLine();
		switch (trigger.GetTriggerType())
		{
			case TriggerType.For:
			{
				KeywordSpace(StringResolver.GetString(-322467031));
				break;
			}
			case TriggerType.After:
			{
				KeywordSpace(StringResolver.GetString(-322470935));
				break;
			}
			case TriggerType.InsteadOf:
			{
				KeywordSpace(StringResolver.GetString(-322471139));
				KeywordSpace(StringResolver.GetString(-322471153));
				break;
			}
			default:
				throw new ArgumentOutOfRangeException();
		}
		PrintCommaSeparatedList(trigger.Columns, WriteTriggerEventType, false);
		TrimWhiteSpace();
		PrintTrimTrailingCommas();
		if (trigger.GetIsInsteadOf())
		{
			NewLine();
			KeywordSpace(StringResolver.GetString(-322467341));
			Keyword(StringResolver.GetString(-322471164));
		}
		if (trigger.GetIsAppend())
		{
			NewLine();
			KeywordSpace(StringResolver.GetString(-322471111));
			KeywordSpace(StringResolver.GetString(-322467031));
			Keyword(StringResolver.GetString(-322471121));
		}
		NewLine();
		Keyword(StringResolver.GetString(-322467819));
		NewLine();
		// Table again chooses between the separated form and the block form. In the block form,
		// Statements supplies the nested statements.
		if (trigger.Table != null)
		{
			KeywordSpace(StringResolver.GetString(-322471075));
			KeywordSpace(StringResolver.GetString(-322471092));
			WriteIdentifier(trigger.Table);
			WriteSeparator();
			WriteIdentifier(trigger.Body);
			WriteSeparator();
			WriteIdentifier(trigger.Schedule);
		}
		else
		{
			Keyword(StringResolver.GetString(-322466479));
			WriteIndentStart();
			foreach (Statement statement in trigger.Statements)
			{
				PrintStatement(statement);
			}
			TrimWhiteSpace();
			WriteIndentEnd();
			Keyword(StringResolver.GetString(-322466437));
		}
	}

}
