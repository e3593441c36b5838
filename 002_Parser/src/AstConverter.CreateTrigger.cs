/*
 * Builds one CreateTrigger node from one parsed trigger statement in a single pass. Each property
 * of the new node is filled from the matching part of the source: names go through ToOmniFullName,
 * body statements through ConvertStatement2, and the three enum-valued parts through switch
 * expressions that map each source member to the target member of the same name. The method reads
 * only its argument and the partial class's helpers, and keeps no state between calls. Any enum
 * value without an arm throws ArgumentOutOfRangeException, and since the node is only returned at
 * the end, a throw leaves the caller with no partial result.
 */
using System;
using System.Linq;
using Parser.TSQL.Base;
using Omni = Parser.Omni;
using CreateTrigger = Parser.Omni.Ast.CreateTrigger;
using TriggerActionTime = Parser.Omni.TriggerActionTime;

internal partial class AstConverter
{
    /// <summary>
    /// Converts one trigger statement, so a caller gets either a fully populated node or an
    /// exception, never a half-filled node. The steps run in a fixed order: name, scope, target
    /// table, body, firing time, events. Because the body is converted before the firing time and
    /// events are checked, an unknown TriggerType or event value is detected only after every body
    /// statement has already gone through ConvertStatement2. The argument is dereferenced on the
    /// very first line, so a null statement fails there with a NullReferenceException rather than
    /// producing an empty node.
    /// </summary>
    internal CreateTrigger ConvertCreateTrigger(CreateTriggerStatement a)
    {
        // The source statement's TextRange is handed to the constructor, so the new node carries
        // the same source span as the statement it was built from. This is the only value supplied
        // at construction; every other property is assigned by the steps below. Until the method
        // reaches its return, the node is incomplete and is not visible to any caller.
        var b = new CreateTrigger(a.TextRange);

        // The trigger's own name goes through the same ToOmniFullName helper as the target table
        // further down, so both end up in one name form. Nothing here checks that a name is
        // present or well formed; whatever ToOmniFullName does with a missing or partial name
        // decides the outcome for this property.
        b.Name = ToOmniFullName(a.Name);
        // Scope of the trigger: on a single object, on a database, or on the whole server. Each of
        // the three source members maps to the target member with the same name. Unlike the
        // firing-time and event switches further down, this switch has no Invalid arm, so any
        // value other than these three makes the whole conversion throw instead of being passed
        // on. In the throw path GetTriggerOnType is called a second time to supply the offending
        // value, and nameof yields only the method name, GetTriggerOnType, as the exception's
        // parameter name.
        b.On = a.GetTriggerOnType() switch
        {
            TriggerOnType.Object => Omni.TriggerOnType.Object,
            TriggerOnType.Database => Omni.TriggerOnType.Database,
            TriggerOnType.AllServer => Omni.TriggerOnType.AllServer,

            _ => throw new ArgumentOutOfRangeException(nameof(a.GetTriggerOnType), a.GetTriggerOnType(), null),
        };

        // The table or object the trigger is attached to is read from the statement's Owner
        // property and stored as TableName, converted with the same helper as the trigger name. It
        // is assigned regardless of the scope chosen above: no branch here looks at b.On, so for a
        // Database or AllServer trigger whatever Owner holds is still converted and copied across
        // unchanged.
        b.TableName = ToOmniFullName(a.Owner);

        // Select on its own is lazy, but spreading it into a collection expression enumerates it
        // at once, so ConvertStatement2 runs for every body statement right here, in source order,
        // and the result keeps that order one to one. An empty BodyStatements gives an empty Body
        // rather than null. If ConvertStatement2 throws for any statement, the exception escapes
        // this method and no node is returned, even though Name, On and TableName were already set
        // on b. Example: a body of three statements yields a Body of three converted statements in
        // the same three positions.
        b.Body = [.. a.BodyStatements.Select(x => ConvertStatement2(x))];

        // Firing time. For and After both become After, matching T-SQL, where FOR is a synonym for
        // AFTER; the distinction is not kept, so output generated from this node cannot tell which
        // keyword the source used. For example, CREATE TRIGGER t ON x FOR INSERT and the same
        // statement written with AFTER give identical Time values. InsteadOf maps straight across.
        // Invalid is carried through as Invalid instead of throwing, so a node can be returned
        // with an Invalid Time and anything reading Time has to allow for it. Only a member with
        // no arm throws.
        b.Time = a.GetTriggerType() switch
        {
            TriggerType.Invalid => TriggerActionTime.Invalid,
            TriggerType.For => TriggerActionTime.After,
            TriggerType.After => TriggerActionTime.After,
            TriggerType.InsteadOf => TriggerActionTime.InsteadOf,

            _ => throw new ArgumentOutOfRangeException(nameof(a.GetTriggerType), a.GetTriggerType(), null),
        };

        // Events come from the statement's Attributes, one output entry per attribute in the same
        // order; nothing is filtered or deduplicated, so a repeated event stays repeated, and no
        // attributes give an empty Events. Each source member maps by name to the same-named
        // target member rather than by numeric cast, so the two enums' underlying values need not
        // line up. A member added to the source enum without an arm here makes that event throw at
        // runtime. As with Time, Invalid passes through. No check ties events to the scope.
        // Example: attributes Insert, Update, Insert give Events Insert, Update, Insert.
        b.Events = [.. a.Attributes.Select(y => y.GetEventType() switch
        {
            TriggerEventType.Invalid => Omni.TriggerEventType.Invalid,
            TriggerEventType.AddRoleMember => Omni.TriggerEventType.AddRoleMember,
            TriggerEventType.AddServerRoleMember => Omni.TriggerEventType.AddServerRoleMember,
            TriggerEventType.AddSignature => Omni.TriggerEventType.AddSignature,
            TriggerEventType.AddSignatureSchemaObject => Omni.TriggerEventType.AddSignatureSchemaObject,
            TriggerEventType.AlterApplicationRole => Omni.TriggerEventType.AlterApplicationRole,
            TriggerEventType.AlterAssembly => Omni.TriggerEventType.AlterAssembly,
            TriggerEventType.AlterAsymmetricKey => Omni.TriggerEventType.AlterAsymmetricKey,
            TriggerEventType.AlterAuthorization => Omni.TriggerEventType.AlterAuthorization,
            TriggerEventType.AlterAuthorizationDatabase => Omni.TriggerEventType.AlterAuthorizationDatabase,
            TriggerEventType.AlterAuthorizationServer => Omni.TriggerEventType.AlterAuthorizationServer,
            TriggerEventType.AlterAvailabilityGroup => Omni.TriggerEventType.AlterAvailabilityGroup,
            TriggerEventType.AlterBrokerPriority => Omni.TriggerEventType.AlterBrokerPriority,
            TriggerEventType.AlterCertificate => Omni.TriggerEventType.AlterCertificate,
            TriggerEventType.AlterCredential => Omni.TriggerEventType.AlterCredential,
            TriggerEventType.AlterCryptographicProvider => Omni.TriggerEventType.AlterCryptographicProvider,
            TriggerEventType.AlterDatabase => Omni.TriggerEventType.AlterDatabase,
            TriggerEventType.AlterDatabaseAuditSpecification => Omni.TriggerEventType.AlterDatabaseAuditSpecification,
            TriggerEventType.AlterDatabaseEncryptionKey => Omni.TriggerEventType.AlterDatabaseEncryptionKey,
            TriggerEventType.AlterEndpoint => Omni.TriggerEventType.AlterEndpoint,
            TriggerEventType.AlterEventSession => Omni.TriggerEventType.AlterEventSession,
            TriggerEventType.AlterExtendedProperty => Omni.TriggerEventType.AlterExtendedProperty,
            TriggerEventType.AlterFulltextCatalog => Omni.TriggerEventType.AlterFulltextCatalog,
            TriggerEventType.AlterFulltextIndex => Omni.TriggerEventType.AlterFulltextIndex,
            TriggerEventType.AlterFulltextStoplist => Omni.TriggerEventType.AlterFulltextStoplist,
            TriggerEventType.AlterFunction => Omni.TriggerEventType.AlterFunction,
            TriggerEventType.AlterIndex => Omni.TriggerEventType.AlterIndex,
            TriggerEventType.AlterInstance => Omni.TriggerEventType.AlterInstance,
            TriggerEventType.AlterLinkedServer => Omni.TriggerEventType.AlterLinkedServer,
            TriggerEventType.AlterLogin => Omni.TriggerEventType.AlterLogin,
            TriggerEventType.AlterMasterKey => Omni.TriggerEventType.AlterMasterKey,
            TriggerEventType.AlterMessage => Omni.TriggerEventType.AlterMessage,
            TriggerEventType.AlterMessageType => Omni.TriggerEventType.AlterMessageType,
            TriggerEventType.AlterPartitionFunction => Omni.TriggerEventType.AlterPartitionFunction,
            TriggerEventType.AlterPartitionScheme => Omni.TriggerEventType.AlterPartitionScheme,
            TriggerEventType.AlterPlanGuide => Omni.TriggerEventType.AlterPlanGuide,
            TriggerEventType.AlterProcedure => Omni.TriggerEventType.AlterProcedure,
            TriggerEventType.AlterQueue => Omni.TriggerEventType.AlterQueue,
            TriggerEventType.AlterRemoteServer => Omni.TriggerEventType.AlterRemoteServer,
            TriggerEventType.AlterRemoteServiceBinding => Omni.TriggerEventType.AlterRemoteServiceBinding,
            TriggerEventType.AlterResourceGovernorConfig => Omni.TriggerEventType.AlterResourceGovernorConfig,
            TriggerEventType.AlterResourcePool => Omni.TriggerEventType.AlterResourcePool,
            TriggerEventType.AlterRole => Omni.TriggerEventType.AlterRole,
            TriggerEventType.AlterRoute => Omni.TriggerEventType.AlterRoute,
            TriggerEventType.AlterSchema => Omni.TriggerEventType.AlterSchema,
            TriggerEventType.AlterSearchPropertyList => Omni.TriggerEventType.AlterSearchPropertyList,
            TriggerEventType.AlterSequence => Omni.TriggerEventType.AlterSequence,
            TriggerEventType.AlterServerAudit => Omni.TriggerEventType.AlterServerAudit,
            TriggerEventType.AlterServerAuditSpecification => Omni.TriggerEventType.AlterServerAuditSpecification,
            TriggerEventType.AlterServerConfiguration => Omni.TriggerEventType.AlterServerConfiguration,
            TriggerEventType.AlterServerRole => Omni.TriggerEventType.AlterServerRole,
            TriggerEventType.AlterService => Omni.TriggerEventType.AlterService,
            TriggerEventType.AlterServiceMasterKey => Omni.TriggerEventType.AlterServiceMasterKey,
            TriggerEventType.AlterSymmetricKey => Omni.TriggerEventType.AlterSymmetricKey,
            TriggerEventType.AlterTable => Omni.TriggerEventType.AlterTable,
            TriggerEventType.AlterTrigger => Omni.TriggerEventType.AlterTrigger,
            TriggerEventType.AlterUser => Omni.TriggerEventType.AlterUser,
            TriggerEventType.AlterView => Omni.TriggerEventType.AlterView,
            TriggerEventType.AlterWorkloadGroup => Omni.TriggerEventType.AlterWorkloadGroup,
            TriggerEventType.AlterXmlSchemaCollection => Omni.TriggerEventType.AlterXmlSchemaCollection,
            TriggerEventType.BackupServiceMasterKey => Omni.TriggerEventType.BackupServiceMasterKey,
            TriggerEventType.BindDefault => Omni.TriggerEventType.BindDefault,
            TriggerEventType.BindRule => Omni.TriggerEventType.BindRule,
            TriggerEventType.CreateApplicationRole => Omni.TriggerEventType.CreateApplicationRole,
            TriggerEventType.CreateAssembly => Omni.TriggerEventType.CreateAssembly,
            TriggerEventType.CreateAsymmetricKey => Omni.TriggerEventType.CreateAsymmetricKey,
            TriggerEventType.CreateAvailabilityGroup => Omni.TriggerEventType.CreateAvailabilityGroup,
            TriggerEventType.CreateBrokerPriority => Omni.TriggerEventType.CreateBrokerPriority,
            TriggerEventType.CreateCertificate => Omni.TriggerEventType.CreateCertificate,
            TriggerEventType.CreateContract => Omni.TriggerEventType.CreateContract,
            TriggerEventType.CreateCredential => Omni.TriggerEventType.CreateCredential,
            TriggerEventType.CreateCryptographicProvider => Omni.TriggerEventType.CreateCryptographicProvider,
            TriggerEventType.CreateDatabase => Omni.TriggerEventType.CreateDatabase,
            TriggerEventType.CreateDatabaseAuditSpecification => Omni.TriggerEventType.CreateDatabaseAuditSpecification,
            TriggerEventType.CreateDatabaseEncryptionKey => Omni.TriggerEventType.CreateDatabaseEncryptionKey,
            TriggerEventType.CreateDefault => Omni.TriggerEventType.CreateDefault,
            TriggerEventType.CreateEndpoint => Omni.TriggerEventType.CreateEndpoint,
            TriggerEventType.CreateEventNotification => Omni.TriggerEventType.CreateEventNotification,
            TriggerEventType.CreateEventSession => Omni.TriggerEventType.CreateEventSession,
            TriggerEventType.CreateExtendedProcedure => Omni.TriggerEventType.CreateExtendedProcedure,
            TriggerEventType.CreateExtendedProperty => Omni.TriggerEventType.CreateExtendedProperty,
            TriggerEventType.CreateFulltextCatalog => Omni.TriggerEventType.CreateFulltextCatalog,
            TriggerEventType.CreateFulltextIndex => Omni.TriggerEventType.CreateFulltextIndex,
            TriggerEventType.CreateFulltextStoplist => Omni.TriggerEventType.CreateFulltextStoplist,
            TriggerEventType.CreateFunction => Omni.TriggerEventType.CreateFunction,
            TriggerEventType.CreateIndex => Omni.TriggerEventType.CreateIndex,
            TriggerEventType.CreateLinkedServer => Omni.TriggerEventType.CreateLinkedServer,
            TriggerEventType.CreateLinkedServerLogin => Omni.TriggerEventType.CreateLinkedServerLogin,
            TriggerEventType.CreateLogin => Omni.TriggerEventType.CreateLogin,
            TriggerEventType.CreateMasterKey => Omni.TriggerEventType.CreateMasterKey,
            TriggerEventType.CreateMessage => Omni.TriggerEventType.CreateMessage,
            TriggerEventType.CreateMessageType => Omni.TriggerEventType.CreateMessageType,
            TriggerEventType.CreatePartitionFunction => Omni.TriggerEventType.CreatePartitionFunction,
            TriggerEventType.CreatePartitionScheme => Omni.TriggerEventType.CreatePartitionScheme,
            TriggerEventType.CreatePlanGuide => Omni.TriggerEventType.CreatePlanGuide,
            TriggerEventType.CreateProcedure => Omni.TriggerEventType.CreateProcedure,
            TriggerEventType.CreateQueue => Omni.TriggerEventType.CreateQueue,
            TriggerEventType.CreateRemoteServer => Omni.TriggerEventType.CreateRemoteServer,
            TriggerEventType.CreateRemoteServiceBinding => Omni.TriggerEventType.CreateRemoteServiceBinding,
            TriggerEventType.CreateResourcePool => Omni.TriggerEventType.CreateResourcePool,
            TriggerEventType.CreateRole => Omni.TriggerEventType.CreateRole,
            TriggerEventType.CreateRoute => Omni.TriggerEventType.CreateRoute,
            TriggerEventType.CreateRule => Omni.TriggerEventType.CreateRule,
            TriggerEventType.CreateSchema => Omni.TriggerEventType.CreateSchema,
            TriggerEventType.CreateSearchPropertyList => Omni.TriggerEventType.CreateSearchPropertyList,
            TriggerEventType.CreateSequence => Omni.TriggerEventType.CreateSequence,
            TriggerEventType.CreateSequenceEvents => Omni.TriggerEventType.CreateSequenceEvents,
            TriggerEventType.CreateServerAudit => Omni.TriggerEventType.CreateServerAudit,
            TriggerEventType.CreateServerAuditSpecification => Omni.TriggerEventType.CreateServerAuditSpecification,
            TriggerEventType.CreateServerRole => Omni.TriggerEventType.CreateServerRole,
            TriggerEventType.CreateService => Omni.TriggerEventType.CreateService,
            TriggerEventType.CreateSpatialIndex => Omni.TriggerEventType.CreateSpatialIndex,
            TriggerEventType.CreateStatistics => Omni.TriggerEventType.CreateStatistics,
            TriggerEventType.CreateSymmetricKey => Omni.TriggerEventType.CreateSymmetricKey,
            TriggerEventType.CreateSynonym => Omni.TriggerEventType.CreateSynonym,
            TriggerEventType.CreateTable => Omni.TriggerEventType.CreateTable,
            TriggerEventType.CreateTrigger => Omni.TriggerEventType.CreateTrigger,
            TriggerEventType.CreateType => Omni.TriggerEventType.CreateType,
            TriggerEventType.CreateUser => Omni.TriggerEventType.CreateUser,
            TriggerEventType.CreateView => Omni.TriggerEventType.CreateView,
            TriggerEventType.CreateWorkloadGroup => Omni.TriggerEventType.CreateWorkloadGroup,
            TriggerEventType.CreateXmlIndex => Omni.TriggerEventType.CreateXmlIndex,
            TriggerEventType.CreateXmlSchemaCollection => Omni.TriggerEventType.CreateXmlSchemaCollection,
            TriggerEventType.DdlApplicationRoleEvents => Omni.TriggerEventType.DdlApplicationRoleEvents,
            TriggerEventType.DdlAssemblyEvents => Omni.TriggerEventType.DdlAssemblyEvents,
            TriggerEventType.DdlAsymmetricKeyEvents => Omni.TriggerEventType.DdlAsymmetricKeyEvents,
            TriggerEventType.DdlAuthorizationDatabaseEvents => Omni.TriggerEventType.DdlAuthorizationDatabaseEvents,
            TriggerEventType.DdlAuthorizationServerEvents => Omni.TriggerEventType.DdlAuthorizationServerEvents,
            TriggerEventType.DdlAvailabilityGroupEvents => Omni.TriggerEventType.DdlAvailabilityGroupEvents,
            TriggerEventType.DdlBrokerPriorityEvents => Omni.TriggerEventType.DdlBrokerPriorityEvents,
            TriggerEventType.DdlCertificateEvents => Omni.TriggerEventType.DdlCertificateEvents,
            TriggerEventType.DdlContractEvents => Omni.TriggerEventType.DdlContractEvents,
            TriggerEventType.DdlCredentialEvents => Omni.TriggerEventType.DdlCredentialEvents,
            TriggerEventType.DdlCryptoSignatureEvents => Omni.TriggerEventType.DdlCryptoSignatureEvents,
            TriggerEventType.DdlCryptographicProviderEvents => Omni.TriggerEventType.DdlCryptographicProviderEvents,
            TriggerEventType.DdlDatabaseAuditSpecificationEvents => Omni.TriggerEventType.DdlDatabaseAuditSpecificationEvents,
            TriggerEventType.DdlDatabaseEncryptionKeyEvents => Omni.TriggerEventType.DdlDatabaseEncryptionKeyEvents,
            TriggerEventType.DdlDatabaseEvents => Omni.TriggerEventType.DdlDatabaseEvents,
            TriggerEventType.DdlDatabaseLevelEvents => Omni.TriggerEventType.DdlDatabaseLevelEvents,
            TriggerEventType.DdlDatabaseSecurityEvents => Omni.TriggerEventType.DdlDatabaseSecurityEvents,
            TriggerEventType.DdlDefaultEvents => Omni.TriggerEventType.DdlDefaultEvents,
            TriggerEventType.DdlEndpointEvents => Omni.TriggerEventType.DdlEndpointEvents,
            TriggerEventType.DdlEventNotificationEvents => Omni.TriggerEventType.DdlEventNotificationEvents,
            TriggerEventType.DdlEventSessionEvents => Omni.TriggerEventType.DdlEventSessionEvents,
            TriggerEventType.DdlEvents => Omni.TriggerEventType.DdlEvents,
            TriggerEventType.DdlExtendedProcedureEvents => Omni.TriggerEventType.DdlExtendedProcedureEvents,
            TriggerEventType.DdlExtendedPropertyEvents => Omni.TriggerEventType.DdlExtendedPropertyEvents,
            TriggerEventType.DdlFulltextCatalogEvents => Omni.TriggerEventType.DdlFulltextCatalogEvents,
            TriggerEventType.DdlFulltextStoplistEvents => Omni.TriggerEventType.DdlFulltextStoplistEvents,
            TriggerEventType.DdlFunctionEvents => Omni.TriggerEventType.DdlFunctionEvents,
            TriggerEventType.DdlGdrDatabaseEvents => Omni.TriggerEventType.DdlGdrDatabaseEvents,
            TriggerEventType.DdlGdrServerEvents => Omni.TriggerEventType.DdlGdrServerEvents,
            TriggerEventType.DdlIndexEvents => Omni.TriggerEventType.DdlIndexEvents,
            TriggerEventType.DdlLinkedServerEvents => Omni.TriggerEventType.DdlLinkedServerEvents,
            TriggerEventType.DdlLinkedServerLoginEvents => Omni.TriggerEventType.DdlLinkedServerLoginEvents,
            TriggerEventType.DdlLoginEvents => Omni.TriggerEventType.DdlLoginEvents,
            TriggerEventType.DdlMasterKeyEvents => Omni.TriggerEventType.DdlMasterKeyEvents,
            TriggerEventType.DdlMessageEvents => Omni.TriggerEventType.DdlMessageEvents,
            TriggerEventType.DdlMessageTypeEvents => Omni.TriggerEventType.DdlMessageTypeEvents,
            TriggerEventType.DdlPartitionEvents => Omni.TriggerEventType.DdlPartitionEvents,
            TriggerEventType.DdlPartitionFunctionEvents => Omni.TriggerEventType.DdlPartitionFunctionEvents,
            TriggerEventType.DdlPartitionSchemeEvents => Omni.TriggerEventType.DdlPartitionSchemeEvents,
            TriggerEventType.DdlPlanGuideEvents => Omni.TriggerEventType.DdlPlanGuideEvents,
            TriggerEventType.DdlProcedureEvents => Omni.TriggerEventType.DdlProcedureEvents,
            TriggerEventType.DdlQueueEvents => Omni.TriggerEventType.DdlQueueEvents,
            TriggerEventType.DdlRemoteServerEvents => Omni.TriggerEventType.DdlRemoteServerEvents,
            TriggerEventType.DdlRemoteServiceBindingEvents => Omni.TriggerEventType.DdlRemoteServiceBindingEvents,
            TriggerEventType.DdlResourceGovernorEvents => Omni.TriggerEventType.DdlResourceGovernorEvents,
            TriggerEventType.DdlResourcePool => Omni.TriggerEventType.DdlResourcePool,
            TriggerEventType.DdlRoleEvents => Omni.TriggerEventType.DdlRoleEvents,
            TriggerEventType.DdlRouteEvents => Omni.TriggerEventType.DdlRouteEvents,
            TriggerEventType.DdlRuleEvents => Omni.TriggerEventType.DdlRuleEvents,
            TriggerEventType.DdlSchemaEvents => Omni.TriggerEventType.DdlSchemaEvents,
            TriggerEventType.DdlSearchPropertyListEvents => Omni.TriggerEventType.DdlSearchPropertyListEvents,
            TriggerEventType.DdlSequenceEvents => Omni.TriggerEventType.DdlSequenceEvents,
            TriggerEventType.DdlServerAuditEvents => Omni.TriggerEventType.DdlServerAuditEvents,
            TriggerEventType.DdlServerAuditSpecificationEvents => Omni.TriggerEventType.DdlServerAuditSpecificationEvents,
            TriggerEventType.DdlServerLevelEvents => Omni.TriggerEventType.DdlServerLevelEvents,
            TriggerEventType.DdlServerSecurityEvents => Omni.TriggerEventType.DdlServerSecurityEvents,
            TriggerEventType.DdlServiceEvents => Omni.TriggerEventType.DdlServiceEvents,
            TriggerEventType.DdlServiceMasterKeyEvents => Omni.TriggerEventType.DdlServiceMasterKeyEvents,
            TriggerEventType.DdlSsbEvents => Omni.TriggerEventType.DdlSsbEvents,
            TriggerEventType.DdlStatisticsEvents => Omni.TriggerEventType.DdlStatisticsEvents,
            TriggerEventType.DdlSymmetricKeyEvents => Omni.TriggerEventType.DdlSymmetricKeyEvents,
            TriggerEventType.DdlSynonymEvents => Omni.TriggerEventType.DdlSynonymEvents,
            TriggerEventType.DdlTableEvents => Omni.TriggerEventType.DdlTableEvents,
            TriggerEventType.DdlTableViewEvents => Omni.TriggerEventType.DdlTableViewEvents,
            TriggerEventType.DdlTriggerEvents => Omni.TriggerEventType.DdlTriggerEvents,
            TriggerEventType.DdlTypeEvents => Omni.TriggerEventType.DdlTypeEvents,
            TriggerEventType.DdlUserEvents => Omni.TriggerEventType.DdlUserEvents,
            TriggerEventType.DdlViewEvents => Omni.TriggerEventType.DdlViewEvents,
            TriggerEventType.DdlWorkloadGroup => Omni.TriggerEventType.DdlWorkloadGroup,
            TriggerEventType.DdlXmlSchemaCollectionEvents => Omni.TriggerEventType.DdlXmlSchemaCollectionEvents,
            TriggerEventType.Delete => Omni.TriggerEventType.Delete,
            TriggerEventType.DenyDatabase => Omni.TriggerEventType.DenyDatabase,
            TriggerEventType.DenyServer => Omni.TriggerEventType.DenyServer,
            TriggerEventType.DropApplicationRole => Omni.TriggerEventType.DropApplicationRole,
            TriggerEventType.DropAssembly => Omni.TriggerEventType.DropAssembly,
            TriggerEventType.DropAsymmetricKey => Omni.TriggerEventType.DropAsymmetricKey,
            TriggerEventType.DropAvailabilityGroup => Omni.TriggerEventType.DropAvailabilityGroup,
            TriggerEventType.DropBrokerPriority => Omni.TriggerEventType.DropBrokerPriority,
            TriggerEventType.DropCertificate => Omni.TriggerEventType.DropCertificate,
            TriggerEventType.DropContract => Omni.TriggerEventType.DropContract,
            TriggerEventType.DropCredential => Omni.TriggerEventType.DropCredential,
            TriggerEventType.DropCryptographicProvider => Omni.TriggerEventType.DropCryptographicProvider,
            TriggerEventType.DropDatabase => Omni.TriggerEventType.DropDatabase,
            TriggerEventType.DropDatabaseAuditSpecification => Omni.TriggerEventType.DropDatabaseAuditSpecification,
            TriggerEventType.DropDatabaseEncryptionKey => Omni.TriggerEventType.DropDatabaseEncryptionKey,
            TriggerEventType.DropDefault => Omni.TriggerEventType.DropDefault,
            TriggerEventType.DropEndpoint => Omni.TriggerEventType.DropEndpoint,
            TriggerEventType.DropEventNotification => Omni.TriggerEventType.DropEventNotification,
            TriggerEventType.DropEventSession => Omni.TriggerEventType.DropEventSession,
            TriggerEventType.DropExtendedProcedure => Omni.TriggerEventType.DropExtendedProcedure,
            TriggerEventType.DropExtendedProperty => Omni.TriggerEventType.DropExtendedProperty,
            TriggerEventType.DropFulltextCatalog => Omni.TriggerEventType.DropFulltextCatalog,
            TriggerEventType.DropFulltextIndex => Omni.TriggerEventType.DropFulltextIndex,
            TriggerEventType.DropFulltextStoplist => Omni.TriggerEventType.DropFulltextStoplist,
            TriggerEventType.DropFunction => Omni.TriggerEventType.DropFunction,
            TriggerEventType.DropIndex => Omni.TriggerEventType.DropIndex,
            TriggerEventType.DropLinkedServer => Omni.TriggerEventType.DropLinkedServer,
            TriggerEventType.DropLinkedServerLogin => Omni.TriggerEventType.DropLinkedServerLogin,
            TriggerEventType.DropLogin => Omni.TriggerEventType.DropLogin,
            TriggerEventType.DropMasterKey => Omni.TriggerEventType.DropMasterKey,
            TriggerEventType.DropMessage => Omni.TriggerEventType.DropMessage,
            TriggerEventType.DropMessageType => Omni.TriggerEventType.DropMessageType,
            TriggerEventType.DropPartitionFunction => Omni.TriggerEventType.DropPartitionFunction,
            TriggerEventType.DropPartitionScheme => Omni.TriggerEventType.DropPartitionScheme,
            TriggerEventType.DropPlanGuide => Omni.TriggerEventType.DropPlanGuide,
            TriggerEventType.DropProcedure => Omni.TriggerEventType.DropProcedure,
            TriggerEventType.DropQueue => Omni.TriggerEventType.DropQueue,
            TriggerEventType.DropRemoteServer => Omni.TriggerEventType.DropRemoteServer,
            TriggerEventType.DropRemoteServiceBinding => Omni.TriggerEventType.DropRemoteServiceBinding,
            TriggerEventType.DropResourcePool => Omni.TriggerEventType.DropResourcePool,
            TriggerEventType.DropRole => Omni.TriggerEventType.DropRole,
            TriggerEventType.DropRoleMember => Omni.TriggerEventType.DropRoleMember,
            TriggerEventType.DropRoute => Omni.TriggerEventType.DropRoute,
            TriggerEventType.DropRule => Omni.TriggerEventType.DropRule,
            TriggerEventType.DropSchema => Omni.TriggerEventType.DropSchema,
            TriggerEventType.DropSearchPropertyList => Omni.TriggerEventType.DropSearchPropertyList,
            TriggerEventType.DropSequence => Omni.TriggerEventType.DropSequence,
            TriggerEventType.DropServerAudit => Omni.TriggerEventType.DropServerAudit,
            TriggerEventType.DropServerAuditSpecification => Omni.TriggerEventType.DropServerAuditSpecification,
            TriggerEventType.DropServerRole => Omni.TriggerEventType.DropServerRole,
            TriggerEventType.DropServerRoleMember => Omni.TriggerEventType.DropServerRoleMember,
            TriggerEventType.DropService => Omni.TriggerEventType.DropService,
            TriggerEventType.DropSignature => Omni.TriggerEventType.DropSignature,
            TriggerEventType.DropSignatureSchemaObject => Omni.TriggerEventType.DropSignatureSchemaObject,
            TriggerEventType.DropStatistics => Omni.TriggerEventType.DropStatistics,
            TriggerEventType.DropSymmetricKey => Omni.TriggerEventType.DropSymmetricKey,
            TriggerEventType.DropSynonym => Omni.TriggerEventType.DropSynonym,
            TriggerEventType.DropTable => Omni.TriggerEventType.DropTable,
            TriggerEventType.DropTrigger => Omni.TriggerEventType.DropTrigger,
            TriggerEventType.DropType => Omni.TriggerEventType.DropType,
            TriggerEventType.DropUser => Omni.TriggerEventType.DropUser,
            TriggerEventType.DropView => Omni.TriggerEventType.DropView,
            TriggerEventType.DropWorkloadGroup => Omni.TriggerEventType.DropWorkloadGroup,
            TriggerEventType.DropXmlSchemaCollection => Omni.TriggerEventType.DropXmlSchemaCollection,
            TriggerEventType.GrantDatabase => Omni.TriggerEventType.GrantDatabase,
            TriggerEventType.GrantServer => Omni.TriggerEventType.GrantServer,
            TriggerEventType.Logon => Omni.TriggerEventType.Logon,
            TriggerEventType.Insert => Omni.TriggerEventType.Insert,
            TriggerEventType.Rename => Omni.TriggerEventType.Rename,
            TriggerEventType.RestoreServiceMasterKey => Omni.TriggerEventType.RestoreServiceMasterKey,
            TriggerEventType.RevokeDatabase => Omni.TriggerEventType.RevokeDatabase,
            TriggerEventType.RevokeServer => Omni.TriggerEventType.RevokeServer,
            TriggerEventType.UnbindDefault => Omni.TriggerEventType.UnbindDefault,
            TriggerEventType.UnbindRule => Omni.TriggerEventType.UnbindRule,
            TriggerEventType.Update => Omni.TriggerEventType.Update,
            TriggerEventType.UpdateStatistics => Omni.TriggerEventType.UpdateStatistics,

            _ => throw new ArgumentOutOfRangeException(nameof(y.GetEventType), y.GetEventType(), null),
        })];

        // Reached only when none of the three switches threw and every body statement converted,
        // so the returned node always has Name, On, TableName, Body, Time and Events assigned,
        // although Time and individual entries of Events may still be Invalid. The node goes back
        // to the caller as built; this method keeps no reference to it and caches nothing, so each
        // call produces an independent node.
        return b;
    }
}
