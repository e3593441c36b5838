/*
 * Turns statement nodes into SQL text by appending to the shared output of the partial
 * StringOutput class. Each private Print method reads one node's properties in a fixed order and
 * writes keywords, fetched by numeric id from StringResolver, plus identifiers and nested
 * expressions, through helpers such as KeywordSpace, FormatExpression and PrintCommaSeparatedList.
 * Nodes nest by delegation: grant, deny and revoke pass each permission to PrintPermission, view
 * creation passes its query to PrintMergeStatement, and the trigger printers pass events and body
 * statements to other printers. Every method appends to the same output, so the order of calls is
 * the order of the text. An enum value with no case throws ArgumentOutOfRangeException after any
 * earlier text is already written.
 */
using System;
using System.Linq;
using System.Text;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

#nullable disable

namespace Parser.TSQL.FabricWarehouse
{
    public partial class StringOutput : BaseStringOutput
    {
        #region Views

        /// <summary>
        /// Writes a view definition in a fixed order: the leading keyword and Target, an optional
        /// name list, an optional option clause from Condition, the keyword with id -322467819 on
        /// its own line, the Source query, and an optional three-keyword trailer.
        /// </summary>
        private void PrintCreateView(FlaggedStatement5 a)
        {
            // Target is written straight after the leading keyword with no Space call, so any gap
            // between them comes from KeywordSpace.
            KeywordSpace(StringResolver.GetString(-322466613));
            FormatExpression(a.Target);

            // The name list is printed only when Any reports entries. An empty list writes
            // nothing, not even the separating space, so no blank is left after the target.
            var args = a.Options;
            if (args.Any)
            {
                Space();
                // PrintCreateIndex passes the same true flag for its column lists. PrintPermission
                // passes a.Grantees.Any instead, and the grant, deny and revoke lists pass false.
                PrintCommaSeparatedList<SimpleName>(args, PrintIdentifier, true);
            }

            // Condition goes through PrintWithOptions on a new line. When it is null, no line
            // break is added here and the method goes straight to the next NewLine.
            if (a.Condition != null)
            {
                NewLine();
                PrintWithOptions(a.Condition);
            }

            // Wrapping the keyword in two NewLine calls puts it on its own line between header and
            // query. Both trigger printers use the same id before their bodies, and revoke uses it
            // before GrantedBy.
            NewLine();
            Keyword(StringResolver.GetString(-322467819));
            NewLine();

            // Whatever PrintMergeStatement writes for Source becomes the view body, so its layout
            // decides the rest of the text.
            PrintMergeStatement(a.Source);

            // When IsExtended is true, a trailer of three keywords goes on a new line after the
            // query. The first keyword uses id -322467341, which also introduces option lists in
            // the index, trigger and raise-error printers. The last keyword goes through Keyword
            // rather than KeywordSpace, so no trailing separator follows it.
            if (a.IsExtended())
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467341));
                KeywordSpace(StringResolver.GetString(-322466654));
                Keyword(StringResolver.GetString(-322466602));
            }
        }

        /// <summary>
        /// Maps a view attribute kind to exactly one keyword with no separators, so spacing is left
        /// to the caller. An attribute type outside the three cases throws
        /// ArgumentOutOfRangeException with no message.
        /// </summary>
        private void PrintViewAttribute(ViewAttributeNode a)
        {
            switch (a.GetAttributeType())
            {
                case ViewAttributeType.SchemaBinding:
                    Keyword(StringResolver.GetString(-322466568));
                    break;
                case ViewAttributeType.Encryption:
                    Keyword(StringResolver.GetString(-322466588));
                    break;
                case ViewAttributeType.ViewMetadata:
                    Keyword(StringResolver.GetString(-322466795));
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        #endregion


        #region Index

        /// <summary>
        /// Writes an index definition in this order: the leading keyword, an optional index-kind
        /// keyword, a keyword and Table, another keyword (id -322467334) and Source, then a column
        /// list whose source depends on the index kind, and finally an optional parenthesised
        /// setting.
        /// </summary>
        private void PrintCreateIndex(AlterIndexStatement2 a)
        {
            KeywordSpace(StringResolver.GetString(-322467290));
            // IndexType.Invalid is accepted and writes nothing, so the text goes straight from the
            // leading keyword to the next one. Any unlisted type throws with a resolved parameter
            // name and a message that ends with the type's ToString value. The leading keyword is
            // already in the output when this happens.
            switch (a.GetIndexType())
            {
                case IndexType.ClusteredColumnstore:
                    KeywordSpace(StringResolver.GetString(-322568878));
                    break;
                case IndexType.Clustered:
                    KeywordSpace(StringResolver.GetString(-322480054));
                    break;
                case IndexType.NonClustered:
                    KeywordSpace(StringResolver.GetString(-322476213));
                    break;
                case IndexType.Invalid:
                    break;
                default:
                    throw new ArgumentOutOfRangeException(StringResolver.GetString(-322568842), StringResolver.GetString(-322568851) + a.GetIndexType().ToString());
            }

            // Table goes through FormatTableReferenceWithSpace because another keyword follows it.
            // Source goes through FormatTableReference because the column list follows it
            // directly.
            KeywordSpace(StringResolver.GetString(-322480042));
            FormatTableReferenceWithSpace(a.Table);
            KeywordSpace(StringResolver.GetString(-322467334));
            FormatTableReference(a.Source);

            // ClusteredColumnstore lists plain identifiers from Columns. Every other kind, Invalid
            // included, prints IncludedColumns through PrintIndexColumn, which can add a keyword
            // after each column. Example: a Clustered index with two included columns, only the
            // second flagged, prints both column references with the extra keyword after the
            // second only.
            if (a.GetIndexType() == IndexType.ClusteredColumnstore)
            {
                PrintCommaSeparatedList<SimpleName>(a.Columns, PrintIdentifier, true);
            }
            else
            {
                PrintCommaSeparatedList<ConstraintEntry>(a.IncludedColumns, PrintIndexColumn, true);
            }

            // When Options is set, a parenthesised clause follows: one keyword, an equals sign and
            // the value written by PrintOnOffOption. KeywordSpaceBoth is used for the lead-in
            // keyword because it comes right after the column list.
            if (a.Options != null)
            {
                KeywordSpaceBoth(StringResolver.GetString(-322467341));
                OpenParenthesis();
                Keyword(StringResolver.GetString(-322569028));
                Eq();
                PrintOnOffOption(a.Options);
                CloseParenthesis();
            }
        }

        /// <summary>
        /// Prints one index column reference. A space and one keyword are added only when
        /// GetFlagged is true. Unflagged columns return early, so no trailing space is written.
        /// </summary>
        private void PrintIndexColumn(ConstraintEntry a)
        {
            FormatTableReference(a.Constraint);

            if (!a.GetFlagged())
            {
                return;
            }

            Space();
            Keyword(StringResolver.GetString(-322466815));
        }

        /// <summary>
        /// Writes one keyword. When GetEnabled is true it adds a space, the shared option lead-in
        /// keyword (id -322467341) and a final keyword. When it is false, the single keyword stands
        /// alone.
        /// </summary>
        private void PrintViewOption(FlaggedStatement4 a)
        {
            Keyword(StringResolver.GetString(-322466764));
            if (a.GetEnabled())
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467341));
                Keyword(StringResolver.GetString(-322466782));
            }
        }
        #endregion

        #region Priv Stuff
        /// <summary>
        /// Writes the statement in four parts: the leading keyword, the privilege part, an optional
        /// target clause gated by Grantee, and the principal list from Grantees with an optional
        /// grant-option keyword. PrintDenyStatement and PrintRevokeStatement follow the same layout
        /// with different property names, so keep them in step when changing one.
        /// </summary>
        private void PrintGrantStatement(GrantStatement3 a)
        {
            KeywordSpace(StringResolver.GetString(-322510100));
            // AllPrivileges writes one keyword. SpecificPrivileges writes each PermissionNode
            // through PrintPermission, comma-separated. Any other value throws after the leading
            // keyword is already in the output.
            switch (a.GetPrivilegesType())
            {
                case PrivilegesType.AllPrivileges:
                    KeywordSpace(StringResolver.GetString(-322510090));
                    break;
                case PrivilegesType.SpecificPrivileges:

                    PrintCommaSeparatedList<PermissionNode>(a.Permissions, PrintPermission, false);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }

            // The target clause exists only when Grantee is set, and is introduced by the keyword
            // with id -322467334. Inside it, Securable is optional: when present it is printed
            // first, then the separator string with id -322508489, then Grantee. When Grantee is
            // null, Securable is skipped even if set.
            if (a.Grantee != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467334));
                if (a.Securable != null)
                {
                    PrintIdentifier(a.Securable);
                    Out(StringResolver.GetString(-322508489));
                }
                FormatTableReferenceWithSpace(a.Grantee);
            }

            // The keyword with id -322467279 before the principal list is written unconditionally,
            // whether or not a target clause came before it.
            KeywordSpace(StringResolver.GetString(-322467279));
            PrintCommaSeparatedList<FullyQualifiedNameNode>(a.Grantees, FormatTableReference, false);
            // When GetWithGrantOption is true, one keyword is appended after a space.
            // PrintDenyStatement appends the same id (-322466708) in the same position.
            if (a.GetWithGrantOption())
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322466708));
            }
        }

        /// <summary>
        /// Mirrors PrintGrantStatement step for step with a different leading keyword.
        /// SecurableClass gates the target clause, ObjectName is the optional prefix before the
        /// separator, and Principals fills the closing list.
        /// </summary>
        private void PrintDenyStatement(PrivilegeStatement2 a)
        {
            KeywordSpace(StringResolver.GetString(-322465890));
            // Privileges are written exactly as in PrintGrantStatement. AllPrivileges uses the
            // shared keyword id -322510090, and specific permissions go through PrintPermission.
            switch (a.GetPrivilegesType())
            {
                case PrivilegesType.AllPrivileges:
                    KeywordSpace(StringResolver.GetString(-322510090));
                    break;
                case PrivilegesType.SpecificPrivileges:

                    PrintCommaSeparatedList<PermissionNode>(a.Permissions, PrintPermission, false);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }

            // ObjectName is read only inside the SecurableClass branch, so an ObjectName without a
            // SecurableClass produces no target clause at all.
            if (a.SecurableClass != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467334));
                if (a.ObjectName != null)
                {
                    PrintIdentifier(a.ObjectName);
                    Out(StringResolver.GetString(-322508489));
                }
                FormatTableReferenceWithSpace(a.SecurableClass);
            }

            // The principal list is introduced by the same keyword id (-322467279) as in the grant
            // and revoke printers.
            KeywordSpace(StringResolver.GetString(-322467279));
            PrintCommaSeparatedList<FullyQualifiedNameNode>(a.Principals, FormatTableReference, false);
            if (a.GetWithGrantOption())
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322466708));
            }
        }

        /// <summary>
        /// Picks the text for one permission with a single switch that maps each PermissionType
        /// member to its own resolver id. The text is written with Out, then the node's own
        /// Grantees list follows. A new PermissionType member needs a case here; otherwise the
        /// default branch throws ArgumentOutOfRangeException carrying a resolved parameter name and
        /// the value.
        /// </summary>
        private void PrintPermission(PermissionNode a)
        {
            // kw is assigned in every case, and the default branch throws. That is what lets the
            // compiler accept reading kw after the switch.
            string kw;
            switch (a.GetPermission())
            {
                // Cases follow the member names roughly alphabetically, not the order of the
                // resolver ids, so an id must be checked against its own case whenever one is
                // edited.
                case PermissionType.AdministerBulkOperations:
                    kw = StringResolver.GetString(-322465899);
                    break;
                case PermissionType.AdministerDatabaseBulkOperations:
                    kw = StringResolver.GetString(-322465870);
                    break;
                case PermissionType.Alter:
                    kw = StringResolver.GetString(-322465848);
                    break;
                case PermissionType.AlterAnyApplicationRole:
                    kw = StringResolver.GetString(-322465796);
                    break;
                case PermissionType.AlterAnyAssembly:
                    kw = StringResolver.GetString(-322466019);
                    break;
                case PermissionType.AlterAnyAsymmetricKey:
                    kw = StringResolver.GetString(-322466046);
                    break;
                case PermissionType.AlterAnyAvailabilityGroup:
                    kw = StringResolver.GetString(-322466011);
                    break;
                case PermissionType.AlterAnyCertificate:
                    kw = StringResolver.GetString(-322465984);
                    break;
                case PermissionType.AlterAnyColumnEncryptionKey:
                    kw = StringResolver.GetString(-322465948);
                    break;
                case PermissionType.AlterAnyColumnMasterKeyDefinition:
                    kw = StringResolver.GetString(-322466114);
                    break;
                case PermissionType.AlterAnyConnection:
                    kw = StringResolver.GetString(-322466093);
                    break;
                case PermissionType.AlterAnyContract:
                    kw = StringResolver.GetString(-322466058);
                    break;
                case PermissionType.AlterAnyCredential:
                    kw = StringResolver.GetString(-322466273);
                    break;
                case PermissionType.AlterAnyDatabase:
                    kw = StringResolver.GetString(-322466302);
                    break;
                case PermissionType.AlterAnyDatabaseAudit:
                    kw = StringResolver.GetString(-322466261);
                    break;
                case PermissionType.AlterAnyDatabaseDdlTrigger:
                    kw = StringResolver.GetString(-322466230);
                    break;
                case PermissionType.AlterAnyDatabaseEventNotification:
                    kw = StringResolver.GetString(-322466201);
                    break;
                case PermissionType.AlterAnyDatabaseEventSession:
                    kw = StringResolver.GetString(-322469445);
                    break;
                case PermissionType.AlterAnyDatabaseScopedConfiguration:
                    kw = StringResolver.GetString(-322469422);
                    break;
                case PermissionType.AlterAnyDataspace:
                    kw = StringResolver.GetString(-322469404);
                    break;
                case PermissionType.AlterAnyEndpoint:
                    kw = StringResolver.GetString(-322469622);
                    break;
                case PermissionType.AlterAnyEventNotification:
                    kw = StringResolver.GetString(-322469581);
                    break;
                case PermissionType.AlterAnyEventSession:
                    kw = StringResolver.GetString(-322469554);
                    break;
                case PermissionType.AlterAnyExternal:
                    kw = StringResolver.GetString(-322469520);
                    break;
                case PermissionType.AlterAnyExternalDataSource:
                    kw = StringResolver.GetString(-322469735);
                    break;
                case PermissionType.AlterAnyExternalFileFormat:
                    kw = StringResolver.GetString(-322469710);
                    break;
                case PermissionType.AlterAnyExternalLibrary:
                    kw = StringResolver.GetString(-322469681);
                    break;
                case PermissionType.AlterAnyFullTextCatalog:
                    kw = StringResolver.GetString(-322469652);
                    break;
                case PermissionType.AlterAnyLinkedServer:
                    kw = StringResolver.GetString(-322469878);
                    break;
                case PermissionType.AlterAnyLogin:
                    kw = StringResolver.GetString(-322469844);
                    break;
                case PermissionType.AlterAnyMask:
                    kw = StringResolver.GetString(-322469802);
                    break;
                case PermissionType.AlterAnyMessageType:
                    kw = StringResolver.GetString(-322469821);
                    break;
                case PermissionType.AlterAnyRemoteServiceBinding:
                    kw = StringResolver.GetString(-322469788);
                    break;
                case PermissionType.AlterAnyRole:
                    kw = StringResolver.GetString(-322468929);
                    break;
                case PermissionType.AlterAnyRoute:
                    kw = StringResolver.GetString(-322468952);
                    break;
                case PermissionType.AlterAnySchema:
                    kw = StringResolver.GetString(-322468910);
                    break;
                case PermissionType.AlterAnySecurityPolicy:
                    kw = StringResolver.GetString(-322468867);
                    break;
                case PermissionType.AlterAnySensitivityClassification:
                    kw = StringResolver.GetString(-322469091);
                    break;
                case PermissionType.AlterAnyServerAudit:
                    kw = StringResolver.GetString(-322469072);
                    break;
                case PermissionType.AlterAnyServerRole:
                    kw = StringResolver.GetString(-322469035);
                    break;
                case PermissionType.AlterAnyService:
                    kw = StringResolver.GetString(-322468999);
                    break;
                case PermissionType.AlterAnySymmetricKey:
                    kw = StringResolver.GetString(-322469023);
                    break;
                case PermissionType.AlterAnyUser:
                    kw = StringResolver.GetString(-322469245);
                    break;
                case PermissionType.AlterResources:
                    kw = StringResolver.GetString(-322469204);
                    break;
                case PermissionType.AlterServerState:
                    kw = StringResolver.GetString(-322469162);
                    break;
                case PermissionType.AlterSettings:
                    kw = StringResolver.GetString(-322469121);
                    break;
                case PermissionType.AlterTrace:
                    kw = StringResolver.GetString(-322469144);
                    break;
                case PermissionType.Authenticate:
                    kw = StringResolver.GetString(-322469354);
                    break;
                case PermissionType.AuthenticateServer:
                    kw = StringResolver.GetString(-322469371);
                    break;
                case PermissionType.BackupDatabase:
                    kw = StringResolver.GetString(-322469333);
                    break;
                case PermissionType.BackupLog:
                    kw = StringResolver.GetString(-322469291);
                    break;
                case PermissionType.Checkpoint:
                    kw = StringResolver.GetString(-322466666);
                    break;
                case PermissionType.Connect:
                    kw = StringResolver.GetString(-322469310);
                    break;
                case PermissionType.ConnectAnyDatabase:
                    kw = StringResolver.GetString(-322469260);
                    break;
                case PermissionType.ConnectReplication:
                    kw = StringResolver.GetString(-322468453);
                    break;
                case PermissionType.ConnectSql:
                    kw = StringResolver.GetString(-322468479);
                    break;
                case PermissionType.Control:
                    kw = StringResolver.GetString(-322468433);
                    break;
                case PermissionType.ControlServer:
                    kw = StringResolver.GetString(-322468447);
                    break;
                case PermissionType.CreateAggregate:
                    kw = StringResolver.GetString(-322468406);
                    break;
                case PermissionType.CreateAnyDatabase:
                    kw = StringResolver.GetString(-322468363);
                    break;
                case PermissionType.CreateAnyExternalLibrary:
                    kw = StringResolver.GetString(-322468581);
                    break;
                case PermissionType.CreateAssembly:
                    kw = StringResolver.GetString(-322468551);
                    break;
                case PermissionType.CreateAsymmetricKey:
                    kw = StringResolver.GetString(-322468573);
                    break;
                case PermissionType.CreateAvailabilityGroup:
                    kw = StringResolver.GetString(-322468537);
                    break;
                case PermissionType.CreateCertificate:
                    kw = StringResolver.GetString(-322468505);
                    break;
                case PermissionType.CreateContract:
                    kw = StringResolver.GetString(-322468724);
                    break;
                case PermissionType.CreateDatabase:
                    kw = StringResolver.GetString(-322468682);
                    break;
                case PermissionType.CreateDatabaseDdlEventNotification:
                    kw = StringResolver.GetString(-322468704);
                    break;
                case PermissionType.CreateDdlEventNotification:
                    kw = StringResolver.GetString(-322468619);
                    break;
                case PermissionType.CreateDefault:
                    kw = StringResolver.GetString(-322468847);
                    break;
                case PermissionType.CreateEndpoint:
                    kw = StringResolver.GetString(-322468806);
                    break;
                case PermissionType.CreateFulltextCatalog:
                    kw = StringResolver.GetString(-322468828);
                    break;
                case PermissionType.CreateFunction:
                    kw = StringResolver.GetString(-322468794);
                    break;
                case PermissionType.CreateMessageType:
                    kw = StringResolver.GetString(-322468752);
                    break;
                case PermissionType.CreateProcedure:
                    kw = StringResolver.GetString(-322467946);
                    break;
                case PermissionType.CreateQueue:
                    kw = StringResolver.GetString(-322467967);
                    break;
                case PermissionType.CreateRemoteServiceBinding:
                    kw = StringResolver.GetString(-322467924);
                    break;
                case PermissionType.CreateRole:
                    kw = StringResolver.GetString(-322551139);
                    break;
                case PermissionType.CreateRoute:
                    kw = StringResolver.GetString(-322467896);
                    break;
                case PermissionType.CreateRule:
                    kw = StringResolver.GetString(-322467849);
                    break;
                case PermissionType.CreateSchema:
                    kw = StringResolver.GetString(-322467867);
                    break;
                case PermissionType.CreateSequence:
                    kw = StringResolver.GetString(-322466977);
                    break;
                case PermissionType.CreateServerRole:
                    kw = StringResolver.GetString(-322468079);
                    break;
                case PermissionType.CreateService:
                    kw = StringResolver.GetString(-322468042);
                    break;
                case PermissionType.CreateSymmetricKey:
                    kw = StringResolver.GetString(-322468061);
                    break;
                case PermissionType.CreateSynonym:
                    kw = StringResolver.GetString(-322467012);
                    break;
                case PermissionType.CreateTable:
                    kw = StringResolver.GetString(-322468026);
                    break;
                case PermissionType.CreateTraceEventNotification:
                    kw = StringResolver.GetString(-322467979);
                    break;
                case PermissionType.CreateType:
                    kw = StringResolver.GetString(-322468209);
                    break;
                case PermissionType.CreateView:
                    kw = StringResolver.GetString(-322466636);
                    break;
                case PermissionType.CreateXmlSchemaCollection:
                    kw = StringResolver.GetString(-322468163);
                    break;
                case PermissionType.Delete:
                    kw = StringResolver.GetString(-322466860);
                    break;
                case PermissionType.Execute:
                    kw = StringResolver.GetString(-322468136);
                    break;
                case PermissionType.ExecuteAnyExternalEndpoint:
                    kw = StringResolver.GetString(-322468150);
                    break;
                case PermissionType.ExecuteAnyExternalScript:
                    kw = StringResolver.GetString(-322468122);
                    break;
                case PermissionType.ExecuteExternalScript:
                    kw = StringResolver.GetString(-322468348);
                    break;
                case PermissionType.ExecuteAccessAssembly:
                    kw = StringResolver.GetString(-322468314);
                    break;
                case PermissionType.Impersonate:
                    kw = StringResolver.GetString(-322468280);
                    break;
                case PermissionType.ImpersonateAnyLogin:
                    kw = StringResolver.GetString(-322468234);
                    break;
                case PermissionType.Insert:
                    kw = StringResolver.GetString(-322466924);
                    break;
                case PermissionType.KillDatabaseConnection:
                    kw = StringResolver.GetString(-322471526);
                    break;
                case PermissionType.Receive:
                    kw = StringResolver.GetString(-322466553);
                    break;
                case PermissionType.References:
                    kw = StringResolver.GetString(-322471491);
                    break;
                case PermissionType.Select:
                    kw = StringResolver.GetString(-322471510);
                    break;
                case PermissionType.SelectAllUserSecurables:
                    kw = StringResolver.GetString(-322471457);
                    break;
                case PermissionType.Send:
                    kw = StringResolver.GetString(-322471428);
                    break;
                case PermissionType.Showplan:
                    kw = StringResolver.GetString(-322471437);
                    break;
                case PermissionType.Shutdown:
                    kw = StringResolver.GetString(-322471454);
                    break;
                case PermissionType.SubscribeQueryNotifications:
                    kw = StringResolver.GetString(-322471659);
                    break;
                case PermissionType.TakeOwnership:
                    kw = StringResolver.GetString(-322471631);
                    break;
                case PermissionType.Unmask:
                    kw = StringResolver.GetString(-322471590);
                    break;
                case PermissionType.UnsafeAssembly:
                    kw = StringResolver.GetString(-322471601);
                    break;
                case PermissionType.Update:
                    kw = StringResolver.GetString(-322447140);
                    break;
                case PermissionType.ViewAnyColumnEncryptionKeyDefinition:
                    kw = StringResolver.GetString(-322471559);
                    break;
                case PermissionType.ViewAnyColumnMasterKeyDefinition:
                    kw = StringResolver.GetString(-322471799);
                    break;
                case PermissionType.ViewAnyDatabase:
                    kw = StringResolver.GetString(-322471715);
                    break;
                case PermissionType.ViewAnyDefinition:
                    kw = StringResolver.GetString(-322471739);
                    break;
                case PermissionType.ViewChangeTracking:
                    kw = StringResolver.GetString(-322471701);
                    break;
                case PermissionType.ViewDatabaseState:
                    kw = StringResolver.GetString(-322471922);
                    break;
                case PermissionType.ViewDefinition:
                    kw = StringResolver.GetString(-322471884);
                    break;
                case PermissionType.ViewServerState:
                    kw = StringResolver.GetString(-322471842);
                    break;
                default:
                    throw new ArgumentOutOfRangeException(StringResolver.GetString(-322507368), a.GetPermission(), null);
            }
            // Out writes the resolved text as it stands, so the casing and inner spacing of
            // multi-word permissions come from the string itself, not from the Keyword helpers.
            Out(kw);

            // The node's Grantees follow the permission text directly. The flag passed is
            // a.Grantees.Any, so it is true exactly when the list has entries, which lets the list
            // formatting differ between empty and non-empty lists.
            PrintCommaSeparatedList<SimpleName>(a.Grantees, PrintIdentifier, a.Grantees.Any);
        }

        /// <summary>
        /// Follows the grant layout with its own leading keyword. Privileges come from Columns,
        /// Grantor gates the target clause, Securable is its optional prefix, and Grantees fills
        /// the principal list. Two optional trailers follow: a keyword on a new line when
        /// GetWithGrantOption is true, then a keyword and GrantedBy when GrantedBy is set.
        /// </summary>
        private void PrintRevokeStatement(PrivilegeStatement3 a)
        {
            KeywordSpace(StringResolver.GetString(-322510142));
            // The privilege kind comes from GetPrivileges rather than GetPrivilegesType, but the
            // cases and their keyword ids match grant and deny.
            switch (a.GetPrivileges())
            {
                case PrivilegesType.AllPrivileges:
                    KeywordSpace(StringResolver.GetString(-322510090));
                    break;
                case PrivilegesType.SpecificPrivileges:
                    PrintCommaSeparatedList<PermissionNode>(a.Columns, PrintPermission, false);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }

            // Unlike grant and deny, the optional prefix goes through PrintPrincipal instead of
            // PrintIdentifier. The separator id (-322508489) after it is the same.
            if (a.Grantor != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467334));
                if (a.Securable != null)
                {
                    PrintPrincipal(a.Securable);
                    Out(StringResolver.GetString(-322508489));
                }
                FormatTableReferenceWithSpace(a.Grantor);
            }

            KeywordSpace(StringResolver.GetString(-322467279));
            PrintCommaSeparatedList<FullyQualifiedNameNode>(a.Grantees, FormatTableReference, false);

            // This grant-option trailer starts on a new line and uses its own id (-322471866).
            // Grant and deny instead append a different keyword on the same line.
            if (a.GetWithGrantOption())
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322471866));
            }

            // GrantedBy is introduced by id -322467819, the same keyword the view and trigger
            // printers put before their bodies. It is written after both the principal list and
            // the grant-option trailer.
            if (a.GrantedBy != null)
            {
                KeywordSpace(StringResolver.GetString(-322467819));
                FormatTableReference(a.GrantedBy);
            }
        }


        #endregion


        #region Other

        /// <summary>
        /// Writes two keywords and an optional identifier from Option. Only when WithOverride is true
        /// does it add another keyword and an optional Value expression, so Value is ignored while
        /// the flag is false. The first keyword id (-322466479) is also the one the trigger
        /// printers use to open a statement block.
        /// </summary>
        private void PrintColumnReference(BoolOptionStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322466479));
            Keyword(StringResolver.GetString(-322467310));
            if (a.Option != null)
            {
                Space();
                PrintIdentifier(a.Option);
            }
            if (a.WithOverride)
            {
                // KeywordSpaceBefore is used here because the text before it ends with Keyword or
                // PrintIdentifier, not with a spaced keyword.
                KeywordSpaceBefore(StringResolver.GetString(-322471826));
                if (a.Value != null)
                {
                    Space();
                    FormatExpression(a.Value);
                }
            }
        }

        /// <summary>
        /// Writes two keywords, the second with id -322467310, which PrintColumnReference and
        /// PrintOwnerClause share. If Name is set, a space and the name follow. A null Name ends
        /// the output after the keywords.
        /// </summary>
        private void PrintSchemaAuthorization(CommitTransaction a)
        {
            KeywordSpace(StringResolver.GetString(-322470982));
            KeywordSpace(StringResolver.GetString(-322467310));
            if (a.Name == null)
            {
                return;
            }
            Space();
            PrintIdentifier(a.Name);
        }

        /// <summary>
        /// Has the same shape as PrintSchemaAuthorization, with a different first keyword and the
        /// identifier taken from Expression. When Expression is null, only the two keywords are
        /// written.
        /// </summary>
        private void PrintOwnerClause(PrintStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322470993));
            KeywordSpace(StringResolver.GetString(-322467310));
            if (a.Expression != null)
            {
                Space();
                PrintIdentifier(a.Expression);
            }
        }

        /// <summary>
        /// Writes one keyword, then the Value identifier unconditionally.
        /// </summary>
        private void PrintNameClause(ExpressionStatement3 a)
        {
            KeywordSpace(StringResolver.GetString(-322470946));
            PrintIdentifier(a.Value);
        }

        /// <summary>
        /// Prints the Body identifier followed at once, with no space, by the string with id
        /// -322521102 written through Out.
        /// </summary>
        private void PrintNameWithSuffix(SingleChildStatement4 a)
        {
            PrintIdentifier(a.Body);
            Out(StringResolver.GetString(-322521102));
        }
        #endregion

        #region Raiderror

        /// <summary>
        /// GetFlag chooses between two layouts. When it is false, a parenthesised list holds
        /// Message, an optional pair of slots and any extra Arguments. When it is true, Severity
        /// and Message are written separated by a space. The first layout ends with
        /// CloseParenthesis, and both then take the optional option list.
        /// </summary>
        private void PrintRaiseError(RaiseErrorStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322470955));
            if (!a.GetFlag())
            {
                OpenParenthesis();
                FormatExpression(a.Message);
                // The second and third slots are written as a pair whenever State or Code is set.
                // Each slot prints its expression when present and otherwise its identifier form.
                // Example: with State null, Code set and Argument set, the output is Message,
                // Code, Argument.
                if (a.State != null || a.Code != null)
                {
                    CommaSpace();
                    if (a.State != null)
                    {
                        FormatExpression(a.State);
                    }
                    else
                    {
                        PrintIdentifier(a.Code);
                    }
                    CommaSpace();
                    if (a.Argument != null)
                    {
                        FormatExpression(a.Argument);
                    }
                    else
                    {
                        PrintIdentifier(a.Detail);
                    }
                }
                // Each extra argument gets ListCommaSpace before it, including the first. It
                // therefore follows Message directly when the slots were skipped, or the third
                // slot when they were written.
                foreach (SqlExpression arg in a.Arguments)
                {
                    ListCommaSpace();
                    FormatExpression(arg);
                }
            }
            else
            {
                FormatExpression(a.Severity);
                Space();
                FormatExpression(a.Message);
            }
            if (!a.GetFlag())
            {
                CloseParenthesis();
            }

            // Unlike the other lists here, RaiseOptions is tested with Count rather than Any. When
            // it has entries, a space and the shared option lead-in keyword (id -322467341) come
            // before the comma-separated options.
            if (a.RaiseOptions.Count != 0)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467341));
                PrintCommaSeparatedList<RaisErrorOption>(a.RaiseOptions, PrintRaiseErrorOption, false);
            }
        }

        /// <summary>
        /// Maps each RaisErrorOption value to one keyword with no separators. The enum value itself
        /// is switched on, so a value outside the three cases throws.
        /// </summary>
        private void PrintRaiseErrorOption(RaisErrorOption a)
        {
            switch (a)
            {
                case RaisErrorOption.Log:
                    Keyword(StringResolver.GetString(-322561972));
                    break;
                case RaisErrorOption.NoWait:
                    Keyword(StringResolver.GetString(-322470971));
                    break;
                case RaisErrorOption.SetError:
                    Keyword(StringResolver.GetString(-322470922));
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        #endregion

        #region Triggers

        /// <summary>
        /// Builds the statement top to bottom: the name and the ON-style target, an optional
        /// options line, the firing-kind keywords with the event list, two optional flag lines, the
        /// body keyword, then the body. When Table is set, the body is a dotted three-part
        /// reference; otherwise it is a block of statements.
        /// </summary>
        private void PrintCreateTrigger(CreateTriggerStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322551103));
            FormatTableReferenceWithSpace(a.Name);
            KeywordSpace(StringResolver.GetString(-322467334));
            // PrintTriggerOn receives the on-type together with Owner and decides how the target
            // after the keyword with id -322467334 is written.
            PrintTriggerOn(a.GetTriggerOnType(), a.Owner);
            // The options line is written only when Options has entries. It sits on its own line
            // after the shared lead-in keyword (id -322467341).
            if (a.Options.Any)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467341));
                PrintCommaSeparatedList<TriggerOptions>(a.Options, PrintTriggerOption, false);
            }
            NewLine();
            var x = a.GetTriggerType();
            // For and After each write one keyword, and InsteadOf writes two. Any other
            // TriggerType throws after the header is already written. The For id (-322467031) is
            // written again in the GetIsAfter trailer.
            switch (x)
            {
                case TriggerType.For:
                    KeywordSpace(StringResolver.GetString(-322467031));
                    break;
                case TriggerType.After:
                    KeywordSpace(StringResolver.GetString(-322470935));
                    break;
                case TriggerType.InsteadOf:
                    KeywordSpace(StringResolver.GetString(-322471139));
                    KeywordSpace(StringResolver.GetString(-322471153));
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
            
            // WriteEventTypeText may leave a separator after the last event. TrimWhiteSpace runs
            // first so that a trailing comma becomes the last character, and TrimTrailingComma can
            // then remove it. Without both, the next line would start after a dangling comma.
            PrintCommaSeparatedList<TriggerEvent2>(a.Attributes, WriteEventTypeText, false);
            TrimWhiteSpace();
            TrimTrailingComma();
            // GetIsInsteadOf and GetIsAfter are read independently of TriggerType. Either trailer
            // can appear with any firing kind, and when both are true the GetIsInsteadOf line
            // comes first.
            if (a.GetIsInsteadOf())
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467341));
                Keyword(StringResolver.GetString(-322471164));
            }
            if (a.GetIsAfter())
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322471111));
                KeywordSpace(StringResolver.GetString(-322467031));
                Keyword(StringResolver.GetString(-322471121));
            }
            NewLine();
            Keyword(StringResolver.GetString(-322467819));
            NewLine();
            // When Table is set, two keywords are followed by Table, Condition and Target joined
            // with PrintDot, and BodyStatements is not read. Otherwise each body statement is
            // printed inside an indented block that opens with the id -322466479 keyword and
            // closes with the id -322466437 keyword.
            if (a.Table != null)
            {
                KeywordSpace(StringResolver.GetString(-322471075));
                KeywordSpace(StringResolver.GetString(-322471092));
                PrintIdentifier(a.Table);
                PrintDot();
                PrintIdentifier(a.Condition);
                PrintDot();
                PrintIdentifier(a.Target);
            }
            else
            {
                Keyword(StringResolver.GetString(-322466479));
                OpenIndentedBlock();
                foreach (Statement stmt in a.BodyStatements)
                {
                    PrintStatement(stmt);
                }
                // TrimWhiteSpace runs before the block is closed, so any whitespace left by the
                // last statement does not come before the closing keyword.
                TrimWhiteSpace();
                CloseIndentedBlock();
                Keyword(StringResolver.GetString(-322466437));
            }
        }
        /// <summary>
        /// Uses the same layout and the same ids in the same order as PrintCreateTrigger, but reads
        /// different properties. On-type and Options go to PrintTriggerOn, Conditions supply the
        /// option list and Columns the events, and GetIsAppend gates the second trailer. Table,
        /// Body and Schedule form the dotted body reference, and Statements is the block body
        /// otherwise. A layout change to one method needs the same change to the other.
        /// </summary>
        private void PrintAlterTrigger(TriggerStatement2 a)
        {
            KeywordSpace(StringResolver.GetString(-322551103));
            FormatTableReferenceWithSpace(a.Name);
            KeywordSpace(StringResolver.GetString(-322467334));
            // Options here plays the part that Owner plays in PrintCreateTrigger. It is passed to
            // PrintTriggerOn, not printed as an option list.
            PrintTriggerOn(a.GetOnType(), a.Options);
            if (a.Conditions.Any)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467341));
                PrintCommaSeparatedList<TriggerOptions>(a.Conditions, PrintTriggerOption, false);
            }
            NewLine();
            var x = a.GetTriggerType();
            switch (x)
            {
                case TriggerType.For:
                    KeywordSpace(StringResolver.GetString(-322467031));
                    break;
                case TriggerType.After:
                    KeywordSpace(StringResolver.GetString(-322470935));
                    break;
                case TriggerType.InsteadOf:
                    KeywordSpace(StringResolver.GetString(-322471139));
                    KeywordSpace(StringResolver.GetString(-322471153));
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
            
            // The event list comes from Columns and gets the same whitespace-then-comma trimming
            // as in PrintCreateTrigger, for the same reason.
            PrintCommaSeparatedList<TriggerEvent2>(a.Columns, WriteEventTypeText, false);
            TrimWhiteSpace();
            TrimTrailingComma();
            if (a.GetIsInsteadOf())
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467341));
                Keyword(StringResolver.GetString(-322471164));
            }
            // GetIsAppend gates the trailer that GetIsAfter gates in PrintCreateTrigger, with the
            // same three keyword ids in the same order.
            if (a.GetIsAppend())
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322471111));
                KeywordSpace(StringResolver.GetString(-322467031));
                Keyword(StringResolver.GetString(-322471121));
            }
            NewLine();
            Keyword(StringResolver.GetString(-322467819));
            NewLine();
            // When Table is set, the dotted reference is built from Table, Body and Schedule, and
            // Statements is not read. Otherwise the statements are printed in an indented block,
            // trimmed before it is closed, as in PrintCreateTrigger.
            if (a.Table != null)
            {
                KeywordSpace(StringResolver.GetString(-322471075));
                KeywordSpace(StringResolver.GetString(-322471092));
                PrintIdentifier(a.Table);
                PrintDot();
                PrintIdentifier(a.Body);
                PrintDot();
                PrintIdentifier(a.Schedule);
            }
            else
            {
                Keyword(StringResolver.GetString(-322466479));
                OpenIndentedBlock();
                foreach (Statement stmt in a.Statements)
                {
                    PrintStatement(stmt);
                }
                TrimWhiteSpace();
                CloseIndentedBlock();
                Keyword(StringResolver.GetString(-322466437));
            }
        }
        #endregion
    }
}
