/*
 * Writes T-SQL text for statement-tree nodes by appending keywords, identifiers and punctuation to
 * one shared output, with one Write method per node kind. Every keyword comes from StringResolver
 * by numeric id, so the same id always yields the same text, and several ids are reused across
 * statements, such as the one that opens an option list in views, triggers and RAISERROR. The
 * methods build on the Keyword, KeywordSpace, Space, NewLine and list helpers, and compose by
 * passing each other as delegates to PrintCommaSeparatedList, as the grant, revoke and deny
 * writers do with WritePermissionName. Text appears strictly in call order, so moving a call moves
 * its text.
 */
using System;
using Parser.Base;

namespace Parser.TSQL.Base
{
    public partial class StringOutput
        : BaseStringOutput
    {
        /// <summary>
        /// Emits the view header, target and option identifiers, then an optional WITH clause, then
        /// a keyword on its own line, then the source query through PrintMergeOutput. Each later
        /// section opens with NewLine, so the source always starts on a fresh line after the
        /// header. The id written between header and source is the same one used before the trigger
        /// body and before the granted-by name in WriteDenyStatement.
        /// </summary>
        private void WriteCreateView(FlaggedStatement5 a)
        {
            KeywordSpace(StringResolver.GetString(-322466613));
            PrintNode(a.Target);
            // Options are printed only when present, so an empty option set leaves no stray space
            // after the target.
            if (a.Options.Any)
            {
                Space();
                PrintCommaSeparatedList(a.Options, PrintIdentifier, true);
            }
            // The condition goes on its own line and is written by PrintWithClause, not inline
            // with the header.
            if (a.Condition != null)
            {
                NewLine();
                PrintWithClause(a.Condition);
            }
            NewLine();
            Keyword(StringResolver.GetString(-322467819));
            NewLine();
            PrintMergeOutput(a.Source);
            // The extended suffix comes after the source text: three keywords on a new line, the
            // first being the same option-list opener used in WriteCheckOption and the trigger
            // writers.
            if (a.IsExtended())
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467341));
                KeywordSpace(StringResolver.GetString(-322466654));
                Keyword(StringResolver.GetString(-322466602));
            }
        }

        /// <summary>
        /// Maps each view attribute kind to a single keyword with no surrounding spaces; spacing
        /// and commas come from the list printer in WriteCreateView.
        /// </summary>
        private void WriteViewAttribute(ViewAttributeNode a)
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
                // A new ViewAttributeType member must get a case here, or printing that attribute
                // throws.
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes the multi-part name, then, only when the entry is flagged, a space and one
        /// trailing keyword.
        /// </summary>
        internal void WriteAliasedExpression(ConstraintEntry a)
        {
            WriteMultiPartName(a.Constraint);
            if (a.GetFlagged())
            {
                Space();
                Keyword(StringResolver.GetString(-322466815));
            }
        }

        /// <summary>
        /// Always writes the leading keyword; when enabled it appends the shared option-list
        /// keyword and a second keyword, giving three words separated by single spaces.
        /// </summary>
        private void WriteCheckOption(FlaggedStatement4 a)
        {
            Keyword(StringResolver.GetString(-322466764));
            // When the check is disabled, nothing follows the first keyword, not even a space.
            if (a.GetEnabled())
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467341));
                Keyword(StringResolver.GetString(-322466782));
            }
        }

        /// <summary>
        /// Writes a comment-style marker line for an error or comment node: a fixed prefix, an
        /// optional upper-cased type, an optional text part, and a closing line break.
        /// </summary>
        internal virtual void WriteErrorMessage(CommentStatement2 a)
        {
            // Missing target text becomes an empty string, so the later length check decides
            // whether a text part is written. Line feeds are replaced with spaces so the whole
            // message stays on one output line; for example, target text "a\nb" is written as "a
            // b".
            string text = (a.Target?.LiteralValue() ?? string.Empty).Replace(StringResolver.GetString(-322463929), StringResolver.GetString(-322508315)).Replace('\n', ' ');
            Out(StringResolver.GetString(-322466731));
            // The type suffix is skipped for the enum's default value. Other values are written as
            // their enum member name, upper-cased with the invariant culture so the output does
            // not depend on the current locale.
            if (a.GetCommentType() != default)
            {
                Out(StringResolver.GetString(-322466750) + a.GetCommentType().ToString().ToUpperInvariant());
            }
            // An empty or absent message writes no separator, so the marker line holds only the
            // prefix and, if set, the type.
            if (text.Length > 0)
            {
                Out(StringResolver.GetString(-322466695) + text);
            }
            // The closing line break means whatever is printed next starts on a new line instead
            // of being joined to the marker.
            NewLine();
        }

        /// <summary>
        /// Writes a grant: leading keyword, privilege part, optional securable clause, recipient
        /// keyword and list, then the optional grant option. The privilege switch and securable
        /// clause have the same shape as WriteRevokeStatement and WriteDenyStatement, so a change
        /// in one usually belongs in all three.
        /// </summary>
        private void WriteGrantStatement(GrantStatement3 a)
        {
            KeywordSpace(StringResolver.GetString(-322510100));
            // AllPrivileges writes one shared keyword with a trailing space. SpecificPrivileges
            // writes each permission through WritePermissionName. Any other value throws before
            // the rest of the statement is written.
            switch (a.GetPrivilegesType())
            {
                case PrivilegesType.AllPrivileges:
                    KeywordSpace(StringResolver.GetString(-322510090));
                    break;
                case PrivilegesType.SpecificPrivileges:
                    PrintCommaSeparatedList(a.Permissions, WritePermissionName, false);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
            // The securable clause depends only on Grantee. When Grantee is null, Securable is
            // never printed, even if it is set.
            if (a.Grantee != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467334));
                // When present, Securable is written as an identifier followed by a resolved
                // separator, directly before the Grantee name.
                if (a.Securable != null)
                {
                    PrintIdentifier(a.Securable);
                    Out(StringResolver.GetString(-322508489));
                }
                WriteMultiPartNameWithSpace(a.Grantee);
            }
            // The recipient keyword and Grantees list are always written, even when the list is
            // empty.
            KeywordSpace(StringResolver.GetString(-322466470));
            PrintCommaSeparatedList(a.Grantees, WriteMultiPartName, false);
            // With the grant option set, a space and one keyword follow the last recipient;
            // WriteRevokeStatement writes the same id.
            if (a.GetWithGrantOption())
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322466708));
            }
        }

        /// <summary>
        /// Writes a revoke using the same layout as WriteGrantStatement, except for its leading
        /// keyword, a different keyword before the principals, and the node's own field names:
        /// SecurableClass and ObjectName form the securable clause.
        /// </summary>
        private void WriteRevokeStatement(PrivilegeStatement2 a)
        {
            KeywordSpace(StringResolver.GetString(-322465890));
            switch (a.GetPrivilegesType())
            {
                case PrivilegesType.AllPrivileges:
                    KeywordSpace(StringResolver.GetString(-322510090));
                    break;
                case PrivilegesType.SpecificPrivileges:
                    PrintCommaSeparatedList(a.Permissions, WritePermissionName, false);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
            // ObjectName is written only inside this block, so it needs SecurableClass to be
            // non-null to appear at all.
            if (a.SecurableClass != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467334));
                if (a.ObjectName != null)
                {
                    PrintIdentifier(a.ObjectName);
                    Out(StringResolver.GetString(-322508489));
                }
                WriteMultiPartNameWithSpace(a.SecurableClass);
            }
            // This keyword id differs from the one WriteGrantStatement uses before its recipients;
            // WriteDenyStatement uses the same id as here.
            KeywordSpace(StringResolver.GetString(-322467279));
            PrintCommaSeparatedList(a.Principals, WriteMultiPartName, false);
            // The grant-option keyword uses the same id as in WriteGrantStatement and is appended
            // after the principal list.
            if (a.GetWithGrantOption())
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322466708));
            }
        }

        /// <summary>
        /// Writes one permission name, then that node's own identifier list. It is used as the
        /// element writer for the privilege lists of grant, revoke and deny.
        /// </summary>
        private void WritePermissionName(PermissionNode a)
        {
            // Each PermissionType member maps to exactly one resolved string. A value with no arm
            // throws ArgumentOutOfRangeException carrying the offending value, so a new enum
            // member needs an arm here before it can be printed.
            var permission = a.GetPermission() switch
            {
                PermissionType.AdministerBulkOperations => StringResolver.GetString(-322465899),
                PermissionType.AdministerDatabaseBulkOperations => StringResolver.GetString(-322465870),
                PermissionType.Alter => StringResolver.GetString(-322465848),
                PermissionType.AlterAnyApplicationRole => StringResolver.GetString(-322465796),
                PermissionType.AlterAnyAssembly => StringResolver.GetString(-322466019),
                PermissionType.AlterAnyAsymmetricKey => StringResolver.GetString(-322466046),
                PermissionType.AlterAnyAvailabilityGroup => StringResolver.GetString(-322466011),
                PermissionType.AlterAnyCertificate => StringResolver.GetString(-322465984),
                PermissionType.AlterAnyColumnEncryptionKey => StringResolver.GetString(-322465948),
                PermissionType.AlterAnyColumnMasterKeyDefinition => StringResolver.GetString(-322466114),
                PermissionType.AlterAnyConnection => StringResolver.GetString(-322466093),
                PermissionType.AlterAnyContract => StringResolver.GetString(-322466058),
                PermissionType.AlterAnyCredential => StringResolver.GetString(-322466273),
                PermissionType.AlterAnyDatabase => StringResolver.GetString(-322466302),
                PermissionType.AlterAnyDatabaseAudit => StringResolver.GetString(-322466261),
                PermissionType.AlterAnyDatabaseDdlTrigger => StringResolver.GetString(-322466230),
                PermissionType.AlterAnyDatabaseEventNotification => StringResolver.GetString(-322466201),
                PermissionType.AlterAnyDatabaseEventSession => StringResolver.GetString(-322469445),
                PermissionType.AlterAnyDatabaseScopedConfiguration => StringResolver.GetString(-322469422),
                PermissionType.AlterAnyDataspace => StringResolver.GetString(-322469404),
                PermissionType.AlterAnyEndpoint => StringResolver.GetString(-322469622),
                PermissionType.AlterAnyEventNotification => StringResolver.GetString(-322469581),
                PermissionType.AlterAnyEventSession => StringResolver.GetString(-322469554),
                PermissionType.AlterAnyExternal => StringResolver.GetString(-322469520),
                PermissionType.AlterAnyExternalDataSource => StringResolver.GetString(-322469735),
                PermissionType.AlterAnyExternalFileFormat => StringResolver.GetString(-322469710),
                PermissionType.AlterAnyExternalLibrary => StringResolver.GetString(-322469681),
                PermissionType.AlterAnyFullTextCatalog => StringResolver.GetString(-322469652),
                PermissionType.AlterAnyLinkedServer => StringResolver.GetString(-322469878),
                PermissionType.AlterAnyLogin => StringResolver.GetString(-322469844),
                PermissionType.AlterAnyMask => StringResolver.GetString(-322469802),
                PermissionType.AlterAnyMessageType => StringResolver.GetString(-322469821),
                PermissionType.AlterAnyRemoteServiceBinding => StringResolver.GetString(-322469788),
                PermissionType.AlterAnyRole => StringResolver.GetString(-322468929),
                PermissionType.AlterAnyRoute => StringResolver.GetString(-322468952),
                PermissionType.AlterAnySchema => StringResolver.GetString(-322468910),
                PermissionType.AlterAnySecurityPolicy => StringResolver.GetString(-322468867),
                PermissionType.AlterAnySensitivityClassification => StringResolver.GetString(-322469091),
                PermissionType.AlterAnyServerAudit => StringResolver.GetString(-322469072),
                PermissionType.AlterAnyServerRole => StringResolver.GetString(-322469035),
                PermissionType.AlterAnyService => StringResolver.GetString(-322468999),
                PermissionType.AlterAnySymmetricKey => StringResolver.GetString(-322469023),
                PermissionType.AlterAnyUser => StringResolver.GetString(-322469245),
                PermissionType.AlterResources => StringResolver.GetString(-322469204),
                PermissionType.AlterServerState => StringResolver.GetString(-322469162),
                PermissionType.AlterSettings => StringResolver.GetString(-322469121),
                PermissionType.AlterTrace => StringResolver.GetString(-322469144),
                PermissionType.Authenticate => StringResolver.GetString(-322469354),
                PermissionType.AuthenticateServer => StringResolver.GetString(-322469371),
                PermissionType.BackupDatabase => StringResolver.GetString(-322469333),
                PermissionType.BackupLog => StringResolver.GetString(-322469291),
                PermissionType.Checkpoint => StringResolver.GetString(-322466666),
                PermissionType.Connect => StringResolver.GetString(-322469310),
                PermissionType.ConnectAnyDatabase => StringResolver.GetString(-322469260),
                PermissionType.ConnectReplication => StringResolver.GetString(-322468453),
                PermissionType.ConnectSql => StringResolver.GetString(-322468479),
                PermissionType.Control => StringResolver.GetString(-322468433),
                PermissionType.ControlServer => StringResolver.GetString(-322468447),
                PermissionType.CreateAggregate => StringResolver.GetString(-322468406),
                PermissionType.CreateAnyDatabase => StringResolver.GetString(-322468363),
                PermissionType.CreateAnyExternalLibrary => StringResolver.GetString(-322468581),
                PermissionType.CreateAssembly => StringResolver.GetString(-322468551),
                PermissionType.CreateAsymmetricKey => StringResolver.GetString(-322468573),
                PermissionType.CreateAvailabilityGroup => StringResolver.GetString(-322468537),
                PermissionType.CreateCertificate => StringResolver.GetString(-322468505),
                PermissionType.CreateContract => StringResolver.GetString(-322468724),
                PermissionType.CreateDatabase => StringResolver.GetString(-322468682),
                PermissionType.CreateDatabaseDdlEventNotification => StringResolver.GetString(-322468704),
                PermissionType.CreateDdlEventNotification => StringResolver.GetString(-322468619),
                PermissionType.CreateDefault => StringResolver.GetString(-322468847),
                PermissionType.CreateEndpoint => StringResolver.GetString(-322468806),
                PermissionType.CreateFulltextCatalog => StringResolver.GetString(-322468828),
                PermissionType.CreateFunction => StringResolver.GetString(-322468794),
                PermissionType.CreateMessageType => StringResolver.GetString(-322468752),
                PermissionType.CreateProcedure => StringResolver.GetString(-322467946),
                PermissionType.CreateQueue => StringResolver.GetString(-322467967),
                PermissionType.CreateRemoteServiceBinding => StringResolver.GetString(-322467924),
                PermissionType.CreateRole => StringResolver.GetString(-322551139),
                PermissionType.CreateRoute => StringResolver.GetString(-322467896),
                PermissionType.CreateRule => StringResolver.GetString(-322467849),
                PermissionType.CreateSchema => StringResolver.GetString(-322467867),
                PermissionType.CreateSequence => StringResolver.GetString(-322466977),
                PermissionType.CreateServerRole => StringResolver.GetString(-322468079),
                PermissionType.CreateService => StringResolver.GetString(-322468042),
                PermissionType.CreateSymmetricKey => StringResolver.GetString(-322468061),
                PermissionType.CreateSynonym => StringResolver.GetString(-322467012),
                PermissionType.CreateTable => StringResolver.GetString(-322468026),
                PermissionType.CreateTraceEventNotification => StringResolver.GetString(-322467979),
                PermissionType.CreateType => StringResolver.GetString(-322468209),
                PermissionType.CreateView => StringResolver.GetString(-322466636),
                PermissionType.CreateXmlSchemaCollection => StringResolver.GetString(-322468163),
                PermissionType.Delete => StringResolver.GetString(-322466860),
                PermissionType.Execute => StringResolver.GetString(-322468136),
                PermissionType.ExecuteAnyExternalEndpoint => StringResolver.GetString(-322468150),
                PermissionType.ExecuteAnyExternalScript => StringResolver.GetString(-322468122),
                PermissionType.ExecuteExternalScript => StringResolver.GetString(-322468348),
                PermissionType.ExecuteAccessAssembly => StringResolver.GetString(-322468314),
                PermissionType.Impersonate => StringResolver.GetString(-322468280),
                PermissionType.ImpersonateAnyLogin => StringResolver.GetString(-322468234),
                PermissionType.Insert => StringResolver.GetString(-322466924),
                PermissionType.KillDatabaseConnection => StringResolver.GetString(-322471526),
                PermissionType.Receive => StringResolver.GetString(-322466553),
                PermissionType.References => StringResolver.GetString(-322471491),
                PermissionType.Select => StringResolver.GetString(-322471510),
                PermissionType.SelectAllUserSecurables => StringResolver.GetString(-322471457),
                PermissionType.Send => StringResolver.GetString(-322471428),
                PermissionType.Showplan => StringResolver.GetString(-322471437),
                PermissionType.Shutdown => StringResolver.GetString(-322471454),
                PermissionType.SubscribeQueryNotifications => StringResolver.GetString(-322471659),
                PermissionType.TakeOwnership => StringResolver.GetString(-322471631),
                PermissionType.Unmask => StringResolver.GetString(-322471590),
                PermissionType.UnsafeAssembly => StringResolver.GetString(-322471601),
                PermissionType.Update => StringResolver.GetString(-322447140),
                PermissionType.ViewAnyColumnEncryptionKeyDefinition => StringResolver.GetString(-322471559),
                PermissionType.ViewAnyColumnMasterKeyDefinition => StringResolver.GetString(-322471799),
                PermissionType.ViewAnyDatabase => StringResolver.GetString(-322471715),
                PermissionType.ViewAnyDefinition => StringResolver.GetString(-322471739),
                PermissionType.ViewChangeTracking => StringResolver.GetString(-322471701),
                PermissionType.ViewDatabaseState => StringResolver.GetString(-322471922),
                PermissionType.ViewDefinition => StringResolver.GetString(-322471884),
                PermissionType.ViewServerState => StringResolver.GetString(-322471842),
                _ => throw new ArgumentOutOfRangeException(StringResolver.GetString(-322507368), a.GetPermission(), null)
            };
            // The permission text is written with Out, not Keyword, so it goes out exactly as
            // resolved, with no keyword handling applied.
            Out(permission);
            // The third argument is true exactly when the node has identifiers, so an empty list
            // is always passed false.
            PrintCommaSeparatedList(a.Grantees, PrintIdentifier, a.Grantees.Any);
        }

        /// <summary>
        /// Writes a deny in the same shape as grant and revoke, but it takes its permission list
        /// from Columns, writes the securable through WritePrincipalUnimplemented, and adds an
        /// optional trailing granted-by name.
        /// </summary>
        private void WriteDenyStatement(PrivilegeStatement3 a)
        {
            KeywordSpace(StringResolver.GetString(-322510142));
            // The same three-way privilege choice as in grant and revoke; an unknown value throws
            // before any securable or principal text is written.
            switch (a.GetPrivileges())
            {
                case PrivilegesType.AllPrivileges:
                    KeywordSpace(StringResolver.GetString(-322510090));
                    break;
                case PrivilegesType.SpecificPrivileges:
                    PrintCommaSeparatedList(a.Columns, WritePermissionName, false);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
            // The securable clause depends on Grantor. Securable is printed only inside it,
            // followed by the shared separator and then the Grantor name.
            if (a.Grantor != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467334));
                if (a.Securable != null)
                {
                    WritePrincipalUnimplemented(a.Securable);
                    Out(StringResolver.GetString(-322508489));
                }
                WriteMultiPartNameWithSpace(a.Grantor);
            }
            KeywordSpace(StringResolver.GetString(-322467279));
            PrintCommaSeparatedList(a.Grantees, WriteMultiPartName, false);
            // Unlike grant and revoke, the grant-option text here starts on a new line and uses
            // its own keyword id.
            if (a.GetWithGrantOption())
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322471866));
            }
            // A non-null GrantedBy adds a keyword and a multi-part name at the very end, after any
            // grant-option text.
            if (a.GrantedBy != null)
            {
                KeywordSpace(StringResolver.GetString(-322467819));
                WriteMultiPartName(a.GrantedBy);
            }
        }

        /// <summary>
        /// Writes two keywords, an optional identifier, and, when a.abiy() returns true, a further
        /// keyword with an optional value node. The leading id is the same one that opens the
        /// trigger body block.
        /// </summary>
        private void WriteAuthorization(BoolOptionStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322466479));
            Keyword(StringResolver.GetString(-322467310));
            if (a.Option != null)
            {
                Space();
                PrintIdentifier(a.Option);
            }
            // The value is printed only inside this branch, so a set Value without a.WithOverride
            // returning true produces no output.
            if (a.WithOverride)
            {
                KeywordSpaceBefore(StringResolver.GetString(-322471826));
                if (a.Value != null)
                {
                    Space();
                    PrintNode(a.Value);
                }
            }
        }

        /// <summary>
        /// Writes one keyword and, when present, a space and the identifier; with no expression,
        /// only the keyword is written.
        /// </summary>
        private void WriteOwnerClause(SingleExpressionStatement3 a)
        {
            Keyword(StringResolver.GetString(-322471010));
            if (a.Expression != null)
            {
                Space();
                PrintIdentifier(a.Expression);
            }
        }

        /// <summary>
        /// Writes two keywords and, when a name is present, the identifier. The second keyword id
        /// is also used by WriteAuthorization and WriteAuthorizationTarget.
        /// </summary>
        private void WriteSchemaOwner(CommitTransaction a)
        {
            KeywordSpace(StringResolver.GetString(-322470982));
            KeywordSpace(StringResolver.GetString(-322467310));
            if (a.Name != null)
            {
                Space();
                PrintIdentifier(a.Name);
            }
        }

        /// <summary>
        /// Same structure as WriteSchemaOwner, differing only in the first keyword id.
        /// </summary>
        private void WriteAuthorizationTarget(PrintStatement a)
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
        /// Writes a keyword with a trailing space and then the identifier, with no null check on
        /// Value.
        /// </summary>
        private void WriteTargetName(ExpressionStatement3 a)
        {
            KeywordSpace(StringResolver.GetString(-322470946));
            PrintIdentifier(a.Value);
        }

        /// <summary>
        /// Writes the identifier immediately followed by a fixed resolved suffix, with no space
        /// between them.
        /// </summary>
        private void WriteSuffixedName(SingleChildStatement4 a)
        {
            PrintIdentifier(a.Body);
            Out(StringResolver.GetString(-322521102));
        }

        /// <summary>
        /// Writes a RAISERROR-style statement. When the flag is clear it writes the parenthesized
        /// argument form; when set, severity and message separated by a space. The parenthesized
        /// form is closed with a paren, and any WITH-style options follow in both cases.
        /// </summary>
        private void WriteExecuteStatement(RaiseErrorStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322470955));
            // The flag selects the layout: false gives the comma-separated parenthesized form,
            // true gives the two-part form.
            if (!a.GetFlag())
            {
                PrintOpenParen();
                PrintNode(a.Message);
                // The two optional slots are written together or not at all. Each slot prefers its
                // expression and falls back to its identifier. Example: State s, Argument null,
                // Detail d, Arguments [x, y] gives "(M, s, d, x, y". If State and Code are both
                // null, Argument and Detail are skipped entirely.
                if (a.State != null || a.Code != null)
                {
                    CommaSpace();
                    // State takes priority over Code; Code is printed only when State is null.
                    if (a.State != null)
                    {
                        PrintNode(a.State);
                    }
                    else
                    {
                        PrintIdentifier(a.Code);
                    }
                    CommaSpace();
                    // Argument takes priority over Detail in the second slot, in the same way.
                    if (a.Argument != null)
                    {
                        PrintNode(a.Argument);
                    }
                    else
                    {
                        PrintIdentifier(a.Detail);
                    }
                }
                // Each extra argument is preceded by a list comma, so they continue the list after
                // the message or the two slots.
                foreach (SqlExpression expression in a.Arguments)
                {
                    ListCommaSpace();
                    PrintNode(expression);
                }
            }
            else
            {
                // In this layout no open paren is written; severity and message are separated by a
                // single space.
                PrintNode(a.Severity);
                Space();
                PrintNode(a.Message);
            }
            // The closing paren is written only after the parenthesized layout.
            if (!a.GetFlag())
            {
                PrintCloseParen();
            }
            // Options are added only when at least one exists: a space, the shared option-list
            // keyword, then the comma-separated option keywords.
            if (a.RaiseOptions.Count != 0)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467341));
                PrintCommaSeparatedList(a.RaiseOptions, WriteRaiseErrorOption, false);
            }
        }

        /// <summary>
        /// Maps each RAISERROR option to a single keyword; any other value throws.
        /// </summary>
        private void WriteRaiseErrorOption(RaisErrorOption a)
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

        /// <summary>
        /// Writes a trigger in a fixed order: header with name and target, optional options,
        /// trigger-type keyword and event list, two optional flag clauses, a separator keyword,
        /// then either an external three-part name or a statement block. WriteAlterTrigger repeats
        /// this order, so the two must be changed together.
        /// </summary>
        private void WriteCreateTrigger(CreateTriggerStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322551103));
            WriteMultiPartNameWithSpace(a.Name);
            KeywordSpace(StringResolver.GetString(-322467334));
            // The trigger target is printed from its on-type together with Owner, which
            // PrintTriggerOnType receives as its second argument.
            PrintTriggerOnType(a.GetTriggerOnType(), a.Owner);
            // Options go on their own line after the shared option-list keyword, and only when
            // there are any.
            if (a.Options.Any)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467341));
                PrintCommaSeparatedList(a.Options, PrintTriggerOption, false);
            }
            NewLine();
            // For and After each write one keyword; InsteadOf writes two. Any other value throws
            // before events or body are written.
            var triggerType = a.GetTriggerType();
            switch (triggerType)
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
            // The trims run after the event list so any trailing whitespace or commas at the end
            // of the output are removed before the next clause begins.
            PrintCommaSeparatedList(a.Attributes, PrintTriggerEventType, false);
            TrimWhiteSpace();
            TrimTrailingCommas();
            // These two clauses depend on their own flags, not on the trigger type chosen above;
            // each starts on a new line and both may appear.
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
            // A non-null Table selects the external form. It writes two keywords and then Table,
            // Condition and Target as identifiers, joined by PrintLiteralToken, and writes no body
            // block.
            if (a.Table != null)
            {
                KeywordSpace(StringResolver.GetString(-322471075));
                KeywordSpace(StringResolver.GetString(-322471092));
                PrintIdentifier(a.Table);
                // The same literal token separates each pair of the three name parts.
                PrintLiteralToken();
                PrintIdentifier(a.Condition);
                PrintLiteralToken();
                PrintIdentifier(a.Target);
            }
            else
            {
                // The block form opens with a keyword, indents, and prints each body statement in
                // order. An empty BodyStatements still produces the opening and closing keywords.
                Keyword(StringResolver.GetString(-322466479));
                BeginIndentedBlock();
                foreach (var t in a.BodyStatements)
                {
                    PrintStatement(t);
                }
                // Trailing whitespace is trimmed before leaving the indent, so the closing keyword
                // follows the last statement directly. BeginIndentedBlock and EndIndentedBlock
                // must stay paired.
                TrimWhiteSpace();
                EndIndentedBlock();
                Keyword(StringResolver.GetString(-322466437));
            }
        }

        /// <summary>
        /// Mirrors WriteCreateTrigger and starts with the same keyword id, but reads this node's
        /// fields: Options is the on-type's second argument, Conditions are the trigger options,
        /// Columns are the events, GetIsAppend drives the second flag clause, and Body and Schedule
        /// are the second and third external name parts.
        /// </summary>
        private void WriteAlterTrigger(TriggerStatement2 a)
        {
            KeywordSpace(StringResolver.GetString(-322551103));
            WriteMultiPartNameWithSpace(a.Name);
            KeywordSpace(StringResolver.GetString(-322467334));
            // Here Options, not Owner, is passed as the second argument to PrintTriggerOnType.
            PrintTriggerOnType(a.GetOnType(), a.Options);
            // Conditions plays the role of the trigger option list and is printed with
            // PrintTriggerOption.
            if (a.Conditions.Any)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467341));
                PrintCommaSeparatedList(a.Conditions, PrintTriggerOption, false);
            }
            NewLine();
            var triggerType = a.GetTriggerType();
            switch (triggerType)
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
            // Columns holds the event list, followed by the same whitespace and comma trimming as
            // in WriteCreateTrigger.
            PrintCommaSeparatedList(a.Columns, PrintTriggerEventType, false);
            TrimWhiteSpace();
            TrimTrailingCommas();
            if (a.GetIsInsteadOf())
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467341));
                Keyword(StringResolver.GetString(-322471164));
            }
            // This clause writes the same three keyword ids as the one WriteCreateTrigger writes
            // for GetIsAfter.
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
            // The external form joins Table, Body and Schedule with literal tokens; otherwise the
            // Statements block is written as in WriteCreateTrigger.
            if (a.Table != null)
            {
                KeywordSpace(StringResolver.GetString(-322471075));
                KeywordSpace(StringResolver.GetString(-322471092));
                PrintIdentifier(a.Table);
                PrintLiteralToken();
                PrintIdentifier(a.Body);
                PrintLiteralToken();
                PrintIdentifier(a.Schedule);
            }
            else
            {
                Keyword(StringResolver.GetString(-322466479));
                BeginIndentedBlock();
                // Each statement is printed in order inside the indented block, which is closed
                // the same way as in WriteCreateTrigger.
                foreach (var t in a.Statements)
                {
                    PrintStatement(t);
                }
                TrimWhiteSpace();
                EndIndentedBlock();
                Keyword(StringResolver.GetString(-322466437));
            }
        }
    }
}
