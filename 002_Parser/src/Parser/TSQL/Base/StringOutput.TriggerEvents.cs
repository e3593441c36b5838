/*
 * Writes parsed T-SQL statement nodes back out as text, using the output helpers of the base class
 * such as Out, Keyword, KeywordSpace, Space and the parenthesis and list printers.
 * PrintAlterTableAction is the entry point for ALTER TABLE. It writes the table name, then either
 * hands each constraint item to PrintTableItem, which writes ADD and an optional CONSTRAINT name
 * before PrintTableConstraint, or hands the column change to PrintAlterColumn. Trigger text is
 * split between PrintTriggerEventType, which writes the keyword for one event, and
 * PrintTriggerOnType, which writes the ON target. Every method writes straight to the shared
 * output in call order, so callers must invoke them in the order the statement needs.
 */
using System;
using Parser.Base;

namespace Parser.TSQL.Base;

public partial class StringOutput : BaseStringOutput
{
    /// <summary>
    /// Maps the event type of one trigger event node to its T-SQL keyword and writes it as a single
    /// token. The switch covers group names such as DDL_TABLE_EVENTS, single events such as
    /// CREATE_TABLE, and also DELETE, INSERT, UPDATE and LOGON. The spelling is written as given,
    /// with underscores. An enum member added without a matching case reaches the default and
    /// throws.
    /// </summary>
    void PrintTriggerEventType(TriggerEvent2 input) {
        // Declared without an initializer. Every case assigns it and the default throws, so the
        // compiler accepts it as assigned by the time Out reads it at the end.
        string text;
        // GetEventType is read once for the switch, and read again only in the default branch to
        // report the value that had no case.
        switch(input.GetEventType()) {
            case TriggerEventType.AlterServerConfiguration:
                text = "ALTER_SERVER_CONFIGURATION"; break;
            case TriggerEventType.DdlEvents:
                text = "DDL_EVENTS"; break;
            case TriggerEventType.DdlDatabaseLevelEvents:
                text = "DDL_DATABASE_LEVEL_EVENTS"; break;
            case TriggerEventType.DdlAssemblyEvents:
                text = "DDL_ASSEMBLY_EVENTS"; break;
            case TriggerEventType.AlterAssembly:
                text = "ALTER_ASSEMBLY"; break;
            case TriggerEventType.CreateAssembly:
                text = "CREATE_ASSEMBLY"; break;
            case TriggerEventType.DropAssembly:
                text = "DROP_ASSEMBLY"; break;
            case TriggerEventType.DdlDatabaseSecurityEvents:
                text = "DDL_DATABASE_SECURITY_EVENTS"; break;
            case TriggerEventType.DdlApplicationRoleEvents:
                text = "DDL_APPLICATION_ROLE_EVENTS"; break;
            case TriggerEventType.AlterApplicationRole:
                text = "ALTER_APPLICATION_ROLE"; break;
            case TriggerEventType.CreateApplicationRole:
                text = "CREATE_APPLICATION_ROLE"; break;
            case TriggerEventType.DropApplicationRole:
                text = "DROP_APPLICATION_ROLE"; break;
            case TriggerEventType.DdlAsymmetricKeyEvents:
                text = "DDL_ASYMMETRIC_KEY_EVENTS"; break;
            case TriggerEventType.AlterAsymmetricKey:
                text = "ALTER_ASYMMETRIC_KEY"; break;
            case TriggerEventType.CreateAsymmetricKey:
                text = "CREATE_ASYMMETRIC_KEY"; break;
            case TriggerEventType.DropAsymmetricKey:
                text = "DROP_ASYMMETRIC_KEY"; break;
            case TriggerEventType.DdlAuthorizationDatabaseEvents:
                text = "DDL_AUTHORIZATION_DATABASE_EVENTS"; break;
            case TriggerEventType.AlterAuthorizationDatabase:
                text = "ALTER_AUTHORIZATION_DATABASE"; break;
            case TriggerEventType.DdlCertificateEvents:
                text = "DDL_CERTIFICATE_EVENTS"; break;
            case TriggerEventType.AlterCertificate:
                text = "ALTER_CERTIFICATE"; break;
            case TriggerEventType.CreateCertificate:
                text = "CREATE_CERTIFICATE"; break;
            case TriggerEventType.DropCertificate:
                text = "DROP_CERTIFICATE"; break;
            case TriggerEventType.DdlCryptoSignatureEvents:
                text = "DDL_CRYPTO_SIGNATURE_EVENTS"; break;
            case TriggerEventType.AddSignature:
                text = "ADD_SIGNATURE"; break;
            case TriggerEventType.AddSignatureSchemaObject:
                text = "ADD_SIGNATURE_SCHEMA_OBJECT"; break;
            case TriggerEventType.DropSignature:
                text = "DROP_SIGNATURE"; break;
            case TriggerEventType.DropSignatureSchemaObject:
                text = "DROP_SIGNATURE_SCHEMA_OBJECT"; break;
            case TriggerEventType.DdlDatabaseAuditSpecificationEvents:
                text = "DDL_DATABASE_AUDIT_SPECIFICATION_EVENTS"; break;
            case TriggerEventType.AlterDatabaseAuditSpecification:
                text = "ALTER_DATABASE_AUDIT_SPECIFICATION"; break;
            case TriggerEventType.CreateDatabaseAuditSpecification:
                text = "CREATE_DATABASE_AUDIT_SPECIFICATION"; break;
            case TriggerEventType.DropDatabaseAuditSpecification:
                text = "DROP_DATABASE_AUDIT_SPECIFICATION"; break;
            case TriggerEventType.DdlDatabaseEncryptionKeyEvents:
                text = "DDL_DATABASE_ENCRYPTION_KEY_EVENTS"; break;
            case TriggerEventType.AlterDatabaseEncryptionKey:
                text = "ALTER_DATABASE_ENCRYPTION_KEY"; break;
            case TriggerEventType.CreateDatabaseEncryptionKey:
                text = "CREATE_DATABASE_ENCRYPTION_KEY"; break;
            case TriggerEventType.DropDatabaseEncryptionKey:
                text = "DROP_DATABASE_ENCRYPTION_KEY"; break;
            case TriggerEventType.DdlGdrDatabaseEvents:
                text = "DDL_GDR_DATABASE_EVENTS"; break;
            case TriggerEventType.DenyDatabase:
                text = "DENY_DATABASE"; break;
            case TriggerEventType.GrantDatabase:
                text = "GRANT_DATABASE"; break;
            case TriggerEventType.RevokeDatabase:
                text = "REVOKE_DATABASE"; break;
            case TriggerEventType.DdlMasterKeyEvents:
                text = "DDL_MASTER_KEY_EVENTS"; break;
            case TriggerEventType.AlterMasterKey:
                text = "ALTER_MASTER_KEY"; break;
            case TriggerEventType.CreateMasterKey:
                text = "CREATE_MASTER_KEY"; break;
            case TriggerEventType.DropMasterKey:
                text = "DROP_MASTER_KEY"; break;
            case TriggerEventType.DdlRoleEvents:
                text = "DDL_ROLE_EVENTS"; break;
            case TriggerEventType.AddRoleMember:
                text = "ADD_ROLE_MEMBER"; break;
            case TriggerEventType.AlterRole:
                text = "ALTER_ROLE"; break;
            case TriggerEventType.CreateRole:
                text = "CREATE_ROLE"; break;
            case TriggerEventType.DropRole:
                text = "DROP_ROLE"; break;
            case TriggerEventType.DropRoleMember:
                text = "DROP_ROLE_MEMBER"; break;
            case TriggerEventType.DdlSchemaEvents:
                text = "DDL_SCHEMA_EVENTS"; break;
            case TriggerEventType.AlterSchema:
                text = "ALTER_SCHEMA"; break;
            case TriggerEventType.CreateSchema:
                text = "CREATE_SCHEMA"; break;
            case TriggerEventType.DropSchema:
                text = "DROP_SCHEMA"; break;
            case TriggerEventType.DdlSymmetricKeyEvents:
                text = "DDL_SYMMETRIC_KEY_EVENTS"; break;
            case TriggerEventType.AlterSymmetricKey:
                text = "ALTER_SYMMETRIC_KEY"; break;
            case TriggerEventType.CreateSymmetricKey:
                text = "CREATE_SYMMETRIC_KEY"; break;
            case TriggerEventType.DropSymmetricKey:
                text = "DROP_SYMMETRIC_KEY"; break;
            case TriggerEventType.DdlUserEvents:
                text = "DDL_USER_EVENTS"; break;
            case TriggerEventType.AlterUser:
                text = "ALTER_USER"; break;
            case TriggerEventType.CreateUser:
                text = "CREATE_USER"; break;
            case TriggerEventType.DropUser:
                text = "DROP_USER"; break;
            case TriggerEventType.DdlDefaultEvents:
                text = "DDL_DEFAULT_EVENTS"; break;
            case TriggerEventType.BindDefault:
                text = "BIND_DEFAULT"; break;
            case TriggerEventType.CreateDefault:
                text = "CREATE_DEFAULT"; break;
            case TriggerEventType.DropDefault:
                text = "DROP_DEFAULT"; break;
            case TriggerEventType.UnbindDefault:
                text = "UNBIND_DEFAULT"; break;
            case TriggerEventType.DdlEventNotificationEvents:
                text = "DDL_EVENT_NOTIFICATION_EVENTS"; break;
            case TriggerEventType.CreateEventNotification:
                text = "CREATE_EVENT_NOTIFICATION"; break;
            case TriggerEventType.DropEventNotification:
                text = "DROP_EVENT_NOTIFICATION"; break;
            case TriggerEventType.DdlExtendedPropertyEvents:
                text = "DDL_EXTENDED_PROPERTY_EVENTS"; break;
            case TriggerEventType.AlterExtendedProperty:
                text = "ALTER_EXTENDED_PROPERTY"; break;
            case TriggerEventType.CreateExtendedProperty:
                text = "CREATE_EXTENDED_PROPERTY"; break;
            case TriggerEventType.DropExtendedProperty:
                text = "DROP_EXTENDED_PROPERTY"; break;
            case TriggerEventType.DdlFulltextCatalogEvents:
                text = "DDL_FULLTEXT_CATALOG_EVENTS"; break;
            case TriggerEventType.AlterFulltextCatalog:
                text = "ALTER_FULLTEXT_CATALOG"; break;
            case TriggerEventType.CreateFulltextCatalog:
                text = "CREATE_FULLTEXT_CATALOG"; break;
            case TriggerEventType.DropFulltextCatalog:
                text = "DROP_FULLTEXT_CATALOG"; break;
            case TriggerEventType.DdlFulltextStoplistEvents:
                text = "DDL_FULLTEXT_STOPLIST_EVENTS"; break;
            case TriggerEventType.AlterFulltextStoplist:
                text = "ALTER_FULLTEXT_STOPLIST"; break;
            case TriggerEventType.CreateFulltextStoplist:
                text = "CREATE_FULLTEXT_STOPLIST"; break;
            case TriggerEventType.DropFulltextStoplist:
                text = "DROP_FULLTEXT_STOPLIST"; break;
            case TriggerEventType.DdlFunctionEvents:
                text = "DDL_FUNCTION_EVENTS"; break;
            case TriggerEventType.AlterFunction:
                text = "ALTER_FUNCTION"; break;
            case TriggerEventType.CreateFunction:
                text = "CREATE_FUNCTION"; break;
            case TriggerEventType.DropFunction:
                text = "DROP_FUNCTION"; break;
            case TriggerEventType.DdlPartitionEvents:
                text = "DDL_PARTITION_EVENTS"; break;
            case TriggerEventType.DdlPartitionFunctionEvents:
                text = "DDL_PARTITION_FUNCTION_EVENTS"; break;
            case TriggerEventType.AlterPartitionFunction:
                text = "ALTER_PARTITION_FUNCTION"; break;
            case TriggerEventType.CreatePartitionFunction:
                text = "CREATE_PARTITION_FUNCTION"; break;
            case TriggerEventType.DropPartitionFunction:
                text = "DROP_PARTITION_FUNCTION"; break;
            case TriggerEventType.DdlPartitionSchemeEvents:
                text = "DDL_PARTITION_SCHEME_EVENTS"; break;
            case TriggerEventType.AlterPartitionScheme:
                text = "ALTER_PARTITION_SCHEME"; break;
            case TriggerEventType.CreatePartitionScheme:
                text = "CREATE_PARTITION_SCHEME"; break;
            case TriggerEventType.DropPartitionScheme:
                text = "DROP_PARTITION_SCHEME"; break;
            case TriggerEventType.DdlPlanGuideEvents:
                text = "DDL_PLAN_GUIDE_EVENTS"; break;
            case TriggerEventType.AlterPlanGuide:
                text = "ALTER_PLAN_GUIDE"; break;
            case TriggerEventType.CreatePlanGuide:
                text = "CREATE_PLAN_GUIDE"; break;
            case TriggerEventType.DropPlanGuide:
                text = "DROP_PLAN_GUIDE"; break;
            case TriggerEventType.DdlProcedureEvents:
                text = "DDL_PROCEDURE_EVENTS"; break;
            case TriggerEventType.AlterProcedure:
                text = "ALTER_PROCEDURE"; break;
            case TriggerEventType.CreateProcedure:
                text = "CREATE_PROCEDURE"; break;
            case TriggerEventType.DropProcedure:
                text = "DROP_PROCEDURE"; break;
            case TriggerEventType.DdlRuleEvents:
                text = "DDL_RULE_EVENTS"; break;
            case TriggerEventType.BindRule:
                text = "BIND_RULE"; break;
            case TriggerEventType.CreateRule:
                text = "CREATE_RULE"; break;
            case TriggerEventType.DropRule:
                text = "DROP_RULE"; break;
            case TriggerEventType.UnbindRule:
                text = "UNBIND_RULE"; break;
            case TriggerEventType.DdlSearchPropertyListEvents:
                text = "DDL_SEARCH_PROPERTY_LIST_EVENTS"; break;
            case TriggerEventType.AlterSearchPropertyList:
                text = "ALTER_SEARCH_PROPERTY_LIST"; break;
            case TriggerEventType.CreateSearchPropertyList:
                text = "CREATE_SEARCH_PROPERTY_LIST"; break;
            case TriggerEventType.DropSearchPropertyList:
                text = "DROP_SEARCH_PROPERTY_LIST"; break;
            case TriggerEventType.DdlSequenceEvents:
                text = "DDL_SEQUENCE_EVENTS"; break;
            case TriggerEventType.AlterSequence:
                text = "ALTER_SEQUENCE"; break;
            case TriggerEventType.CreateSequence:
                text = "CREATE_SEQUENCE"; break;
            case TriggerEventType.DropSequence:
                text = "DROP_SEQUENCE"; break;
            case TriggerEventType.DdlSsbEvents:
                text = "DDL_SSB_EVENTS"; break;
            case TriggerEventType.DdlBrokerPriorityEvents:
                text = "DDL_BROKER_PRIORITY_EVENTS"; break;
            case TriggerEventType.AlterBrokerPriority:
                text = "ALTER_BROKER_PRIORITY"; break;
            case TriggerEventType.CreateBrokerPriority:
                text = "CREATE_BROKER_PRIORITY"; break;
            case TriggerEventType.DropBrokerPriority:
                text = "DROP_BROKER_PRIORITY"; break;
            case TriggerEventType.DdlContractEvents:
                text = "DDL_CONTRACT_EVENTS"; break;
            case TriggerEventType.CreateContract:
                text = "CREATE_CONTRACT"; break;
            case TriggerEventType.DropContract:
                text = "DROP_CONTRACT"; break;
            case TriggerEventType.DdlMessageTypeEvents:
                text = "DDL_MESSAGE_TYPE_EVENTS"; break;
            case TriggerEventType.AlterMessageType:
                text = "ALTER_MESSAGE_TYPE"; break;
            case TriggerEventType.CreateMessageType:
                text = "CREATE_MESSAGE_TYPE"; break;
            case TriggerEventType.DropMessageType:
                text = "DROP_MESSAGE_TYPE"; break;
            case TriggerEventType.DdlQueueEvents:
                text = "DDL_QUEUE_EVENTS"; break;
            case TriggerEventType.AlterQueue:
                text = "ALTER_QUEUE"; break;
            case TriggerEventType.CreateQueue:
                text = "CREATE_QUEUE"; break;
            case TriggerEventType.DropQueue:
                text = "DROP_QUEUE"; break;
            case TriggerEventType.DdlRemoteServiceBindingEvents:
                text = "DDL_REMOTE_SERVICE_BINDING_EVENTS"; break;
            case TriggerEventType.AlterRemoteServiceBinding:
                text = "ALTER_REMOTE_SERVICE_BINDING"; break;
            case TriggerEventType.CreateRemoteServiceBinding:
                text = "CREATE_REMOTE_SERVICE_BINDING"; break;
            case TriggerEventType.DropRemoteServiceBinding:
                text = "DROP_REMOTE_SERVICE_BINDING"; break;
            case TriggerEventType.DdlRouteEvents:
                text = "DDL_ROUTE_EVENTS"; break;
            case TriggerEventType.AlterRoute:
                text = "ALTER_ROUTE"; break;
            case TriggerEventType.CreateRoute:
                text = "CREATE_ROUTE"; break;
            case TriggerEventType.DropRoute:
                text = "DROP_ROUTE"; break;
            case TriggerEventType.DdlServiceEvents:
                text = "DDL_SERVICE_EVENTS"; break;
            case TriggerEventType.AlterService:
                text = "ALTER_SERVICE"; break;
            case TriggerEventType.CreateService:
                text = "CREATE_SERVICE"; break;
            case TriggerEventType.DropService:
                text = "DROP_SERVICE"; break;
            case TriggerEventType.DdlSynonymEvents:
                text = "DDL_SYNONYM_EVENTS"; break;
            case TriggerEventType.CreateSynonym:
                text = "CREATE_SYNONYM"; break;
            case TriggerEventType.DropSynonym:
                text = "DROP_SYNONYM"; break;
            case TriggerEventType.DdlTableViewEvents:
                text = "DDL_TABLE_VIEW_EVENTS"; break;
            case TriggerEventType.DdlIndexEvents:
                text = "DDL_INDEX_EVENTS"; break;
            case TriggerEventType.AlterFulltextIndex:
                text = "ALTER_FULLTEXT_INDEX"; break;
            case TriggerEventType.AlterIndex:
                text = "ALTER_INDEX"; break;
            case TriggerEventType.CreateFulltextIndex:
                text = "CREATE_FULLTEXT_INDEX"; break;
            case TriggerEventType.CreateIndex:
                text = "CREATE_INDEX"; break;
            case TriggerEventType.CreateSpatialIndex:
                text = "CREATE_SPATIAL_INDEX"; break;
            case TriggerEventType.CreateXmlIndex:
                text = "CREATE_XML_INDEX"; break;
            case TriggerEventType.DropFulltextIndex:
                text = "DROP_FULLTEXT_INDEX"; break;
            case TriggerEventType.DropIndex:
                text = "DROP_INDEX"; break;
            case TriggerEventType.DdlStatisticsEvents:
                text = "DDL_STATISTICS_EVENTS"; break;
            case TriggerEventType.CreateStatistics:
                text = "CREATE_STATISTICS"; break;
            case TriggerEventType.DropStatistics:
                text = "DROP_STATISTICS"; break;
            case TriggerEventType.UpdateStatistics:
                text = "UPDATE_STATISTICS"; break;
            case TriggerEventType.DdlTableEvents:
                text = "DDL_TABLE_EVENTS"; break;
            case TriggerEventType.AlterTable:
                text = "ALTER_TABLE"; break;
            case TriggerEventType.CreateTable:
                text = "CREATE_TABLE"; break;
            case TriggerEventType.DropTable:
                text = "DROP_TABLE"; break;
            case TriggerEventType.DdlViewEvents:
                text = "DDL_VIEW_EVENTS"; break;
            case TriggerEventType.AlterView:
                text = "ALTER_VIEW"; break;
            case TriggerEventType.CreateView:
                text = "CREATE_VIEW"; break;
            case TriggerEventType.DropView:
                text = "DROP_VIEW"; break;
            case TriggerEventType.DdlTriggerEvents:
                text = "DDL_TRIGGER_EVENTS"; break;
            case TriggerEventType.AlterTrigger:
                text = "ALTER_TRIGGER"; break;
            case TriggerEventType.CreateTrigger:
                text = "CREATE_TRIGGER"; break;
            case TriggerEventType.DropTrigger:
                text = "DROP_TRIGGER"; break;
            case TriggerEventType.DdlTypeEvents:
                text = "DDL_TYPE_EVENTS"; break;
            case TriggerEventType.CreateType:
                text = "CREATE_TYPE"; break;
            case TriggerEventType.DropType:
                text = "DROP_TYPE"; break;
            case TriggerEventType.DdlXmlSchemaCollectionEvents:
                text = "DDL_XML_SCHEMA_COLLECTION_EVENTS"; break;
            case TriggerEventType.AlterXmlSchemaCollection:
                text = "ALTER_XML_SCHEMA_COLLECTION"; break;
            case TriggerEventType.CreateXmlSchemaCollection:
                text = "CREATE_XML_SCHEMA_COLLECTION"; break;
            case TriggerEventType.DropXmlSchemaCollection:
                text = "DROP_XML_SCHEMA_COLLECTION"; break;
            case TriggerEventType.Rename:
                text = "RENAME"; break;
            case TriggerEventType.DdlServerLevelEvents:
                text = "DDL_SERVER_LEVEL_EVENTS"; break;
            case TriggerEventType.AlterInstance:
                text = "ALTER_INSTANCE"; break;
            case TriggerEventType.DdlAvailabilityGroupEvents:
                text = "DDL_AVAILABILITY_GROUP_EVENTS"; break;
            case TriggerEventType.AlterAvailabilityGroup:
                text = "ALTER_AVAILABILITY_GROUP"; break;
            case TriggerEventType.CreateAvailabilityGroup:
                text = "CREATE_AVAILABILITY_GROUP"; break;
            case TriggerEventType.DropAvailabilityGroup:
                text = "DROP_AVAILABILITY_GROUP"; break;
            case TriggerEventType.DdlDatabaseEvents:
                text = "DDL_DATABASE_EVENTS"; break;
            case TriggerEventType.AlterDatabase:
                text = "ALTER_DATABASE"; break;
            case TriggerEventType.CreateDatabase:
                text = "CREATE_DATABASE"; break;
            case TriggerEventType.DropDatabase:
                text = "DROP_DATABASE"; break;
            case TriggerEventType.DdlEndpointEvents:
                text = "DDL_ENDPOINT_EVENTS"; break;
            case TriggerEventType.AlterEndpoint:
                text = "ALTER_ENDPOINT"; break;
            case TriggerEventType.CreateEndpoint:
                text = "CREATE_ENDPOINT"; break;
            case TriggerEventType.DropEndpoint:
                text = "DROP_ENDPOINT"; break;
            case TriggerEventType.DdlEventSessionEvents:
                text = "DDL_EVENT_SESSION_EVENTS"; break;
            case TriggerEventType.AlterEventSession:
                text = "ALTER_EVENT_SESSION"; break;
            case TriggerEventType.CreateEventSession:
                text = "CREATE_EVENT_SESSION"; break;
            case TriggerEventType.DropEventSession:
                text = "DROP_EVENT_SESSION"; break;
            case TriggerEventType.DdlExtendedProcedureEvents:
                text = "DDL_EXTENDED_PROCEDURE_EVENTS"; break;
            case TriggerEventType.CreateExtendedProcedure:
                text = "CREATE_EXTENDED_PROCEDURE"; break;
            case TriggerEventType.DropExtendedProcedure:
                text = "DROP_EXTENDED_PROCEDURE"; break;
            case TriggerEventType.DdlLinkedServerEvents:
                text = "DDL_LINKED_SERVER_EVENTS"; break;
            case TriggerEventType.AlterLinkedServer:
                text = "ALTER_LINKED_SERVER"; break;
            case TriggerEventType.CreateLinkedServer:
                text = "CREATE_LINKED_SERVER"; break;
            case TriggerEventType.DdlLinkedServerLoginEvents:
                text = "DDL_LINKED_SERVER_LOGIN_EVENTS"; break;
            case TriggerEventType.CreateLinkedServerLogin:
                text = "CREATE_LINKED_SERVER_LOGIN"; break;
            case TriggerEventType.DropLinkedServerLogin:
                text = "DROP_LINKED_SERVER_LOGIN"; break;
            case TriggerEventType.DropLinkedServer:
                text = "DROP_LINKED_SERVER"; break;
            case TriggerEventType.DdlMessageEvents:
                text = "DDL_MESSAGE_EVENTS"; break;
            case TriggerEventType.AlterMessage:
                text = "ALTER_MESSAGE"; break;
            case TriggerEventType.CreateMessage:
                text = "CREATE_MESSAGE"; break;
            case TriggerEventType.DropMessage:
                text = "DROP_MESSAGE"; break;
            case TriggerEventType.DdlRemoteServerEvents:
                text = "DDL_REMOTE_SERVER_EVENTS"; break;
            case TriggerEventType.AlterRemoteServer:
                text = "ALTER_REMOTE_SERVER"; break;
            case TriggerEventType.CreateRemoteServer:
                text = "CREATE_REMOTE_SERVER"; break;
            case TriggerEventType.DropRemoteServer:
                text = "DROP_REMOTE_SERVER"; break;
            case TriggerEventType.DdlResourceGovernorEvents:
                text = "DDL_RESOURCE_GOVERNOR_EVENTS"; break;
            case TriggerEventType.AlterResourceGovernorConfig:
                text = "ALTER_RESOURCE_GOVERNOR_CONFIG"; break;
            case TriggerEventType.DdlResourcePool:
                text = "DDL_RESOURCE_POOL"; break;
            case TriggerEventType.AlterResourcePool:
                text = "ALTER_RESOURCE_POOL"; break;
            case TriggerEventType.CreateResourcePool:
                text = "CREATE_RESOURCE_POOL"; break;
            case TriggerEventType.DropResourcePool:
                text = "DROP_RESOURCE_POOL"; break;
            case TriggerEventType.DdlWorkloadGroup:
                text = "DDL_WORKLOAD_GROUP"; break;
            case TriggerEventType.AlterWorkloadGroup:
                text = "ALTER_WORKLOAD_GROUP"; break;
            case TriggerEventType.CreateWorkloadGroup:
                text = "CREATE_WORKLOAD_GROUP"; break;
            case TriggerEventType.DropWorkloadGroup:
                text = "DROP_WORKLOAD_GROUP"; break;
            case TriggerEventType.DdlServerSecurityEvents:
                text = "DDL_SERVER_SECURITY_EVENTS"; break;
            case TriggerEventType.AddServerRoleMember:
                text = "ADD_SERVER_ROLE_MEMBER"; break;
            case TriggerEventType.AlterServerRole:
                text = "ALTER_SERVER_ROLE"; break;
            case TriggerEventType.CreateServerRole:
                text = "CREATE_SERVER_ROLE"; break;
            case TriggerEventType.DdlAuthorizationServerEvents:
                text = "DDL_AUTHORIZATION_SERVER_EVENTS"; break;
            case TriggerEventType.AlterAuthorizationServer:
                text = "ALTER_AUTHORIZATION_SERVER"; break;
            case TriggerEventType.DdlCredentialEvents:
                text = "DDL_CREDENTIAL_EVENTS"; break;
            case TriggerEventType.AlterCredential:
                text = "ALTER_CREDENTIAL"; break;
            case TriggerEventType.CreateCredential:
                text = "CREATE_CREDENTIAL"; break;
            case TriggerEventType.DropCredential:
                text = "DROP_CREDENTIAL"; break;
            case TriggerEventType.DdlCryptographicProviderEvents:
                text = "DDL_CRYPTOGRAPHIC_PROVIDER_EVENTS"; break;
            case TriggerEventType.AlterCryptographicProvider:
                text = "ALTER_CRYPTOGRAPHIC_PROVIDER"; break;
            case TriggerEventType.CreateCryptographicProvider:
                text = "CREATE_CRYPTOGRAPHIC_PROVIDER"; break;
            case TriggerEventType.DropCryptographicProvider:
                text = "DROP_CRYPTOGRAPHIC_PROVIDER"; break;
            case TriggerEventType.DdlGdrServerEvents:
                text = "DDL_GDR_SERVER_EVENTS"; break;
            case TriggerEventType.DenyServer:
                text = "DENY_SERVER"; break;
            case TriggerEventType.GrantServer:
                text = "GRANT_SERVER"; break;
            case TriggerEventType.RevokeServer:
                text = "REVOKE_SERVER"; break;
            case TriggerEventType.DdlLoginEvents:
                text = "DDL_LOGIN_EVENTS"; break;
            case TriggerEventType.AlterLogin:
                text = "ALTER_LOGIN"; break;
            case TriggerEventType.CreateLogin:
                text = "CREATE_LOGIN"; break;
            case TriggerEventType.DropLogin:
                text = "DROP_LOGIN"; break;
            case TriggerEventType.DdlServerAuditEvents:
                text = "DDL_SERVER_AUDIT_EVENTS"; break;
            case TriggerEventType.AlterServerAudit:
                text = "ALTER_SERVER_AUDIT"; break;
            case TriggerEventType.CreateServerAudit:
                text = "CREATE_SERVER_AUDIT"; break;
            case TriggerEventType.DropServerAudit:
                text = "DROP_SERVER_AUDIT"; break;
            case TriggerEventType.DdlServerAuditSpecificationEvents:
                text = "DDL_SERVER_AUDIT_SPECIFICATION_EVENTS"; break;
            case TriggerEventType.AlterServerAuditSpecification:
                text = "ALTER_SERVER_AUDIT_SPECIFICATION"; break;
            case TriggerEventType.CreateServerAuditSpecification:
                text = "CREATE_SERVER_AUDIT_SPECIFICATION"; break;
            case TriggerEventType.DropServerAuditSpecification:
                text = "DROP_SERVER_AUDIT_SPECIFICATION"; break;
            case TriggerEventType.DdlServiceMasterKeyEvents:
                text = "DDL_SERVICE_MASTER_KEY_EVENTS"; break;
            case TriggerEventType.AlterServiceMasterKey:
                text = "ALTER_SERVICE_MASTER_KEY"; break;
            case TriggerEventType.DropServerRole:
                text = "DROP_SERVER_ROLE"; break;
            case TriggerEventType.DropServerRoleMember:
                text = "DROP_SERVER_ROLE_MEMBER"; break;
            case TriggerEventType.AlterAuthorization:
                text = "ALTER_AUTHORIZATION"; break;
            case TriggerEventType.BackupServiceMasterKey:
                text = "BACKUP_SERVICE_MASTER_KEY"; break;
            case TriggerEventType.CreateSequenceEvents:
                text = "CREATE_SEQUENCE_EVENTS"; break;
            case TriggerEventType.Delete:
                text = "DELETE"; break;
            case TriggerEventType.Insert:
                text = "INSERT"; break;
            case TriggerEventType.RestoreServiceMasterKey:
                text = "RESTORE_SERVICE_MASTER_KEY"; break;
            case TriggerEventType.Update:
                text = "UPDATE"; break;
            case TriggerEventType.Logon:
                text = "LOGON"; break;
            // Any value without a case ends here before Out is reached, including an integer cast
            // to the enum outside its members. This method therefore writes nothing for it.
            default: throw new ArgumentOutOfRangeException(nameof(input), input.GetEventType(), null);
        }
        // The single write point for every case; for example, CreateTable arrives here with text
        // holding CREATE_TABLE.
        Out(text);
    }

    /// <summary>
    /// Writes the target of a trigger: the multi-part object name for Object, or the keyword
    /// DATABASE or ALL SERVER. name is read only in the Object case, so for the other two cases its
    /// value, including null, has no effect on the output.
    /// </summary>
    void PrintTriggerOnType(TriggerOnType input, FullyQualifiedNameNode name) {
        switch(input) {
            // Object is the only case that passes name on, and it goes through WriteMultiPartName.
            case TriggerOnType.Object:
                WriteMultiPartName(name);
                break;

            case TriggerOnType.Database:
                Keyword("DATABASE");
                break;

            case TriggerOnType.AllServer:
                // ALL SERVER is passed as one keyword string, so the space between the two words
                // comes from the literal itself.
                Keyword("ALL SERVER");
                break;

            // A TriggerOnType value without a case throws here, before anything is written.
            default:
                throw new ArgumentOutOfRangeException(nameof(input), input, null);
        }
    }
    
    /// <summary>
    /// Writes the separator between the parts of a qualified name through Out; this method adds
    /// no keyword handling and no spacing around it.
    /// </summary>
    void PrintLiteralToken() {
        Out(StringResolver.GetString(-322504098));
    }
    
    /// <summary>
    /// Writes one ALTER TABLE statement: the keyword, the table's multi-part name and a space, then
    /// the action chosen by GetAlterType. Add and Constraint write the constraint items as a
    /// comma-separated list on one line. AlterColumn writes the column change. Any other type
    /// throws.
    /// </summary>
    void PrintAlterTableAction(AlterTableStatement3 input) {
        KeywordSpace("ALTER TABLE");
        WriteMultiPartName(input.TableName);
        // The space is written before the switch, so every branch starts after it. An AlterColumn
        // node whose Storage is null therefore leaves the text ending in the table name and this
        // space.
        Space();
        var what = input.GetAlterType();
        switch(what) {
            case AlterTableType.Add:
            // Both values share one branch. ConstraintItems is null-forgiven, so it must be set
            // for these types. Each item goes to PrintTableItem, which writes its own ADD, so
            // every list entry carries its own ADD keyword.
            case AlterTableType.Constraint: {
                    PrintCommaSeparatedList<ConstraintNode2>(input.ConstraintItems!, PrintTableItem, false);
                    break;
                }
            // For this type only Storage is read; ConstraintItems plays no part.
            case AlterTableType.AlterColumn: {
                // Storage is optional. When it is null, nothing follows the table name and its
                // trailing space.
                if(input.Storage != null) {
                    PrintAlterColumn(input.Storage);
                }

                break;
            }
            // The message reads GetAlterType again. ALTER TABLE, the table name and the space have
            // already been passed to the output before this throws.
            default: throw new NotImplementedException($"Not implemented Alter Table Type \"{input.GetAlterType()}\"");
        }
    }
    
    /// <summary>
    /// Writes ALTER COLUMN and the identifier from OldTypeNode. Only when NewTypeNode is present
    /// does it add a space, the type identifier and a size suffix. Last, it writes each entry of
    /// Defaults, each preceded by a space.
    /// </summary>
    void PrintAlterColumn(AlterColumnPrecisionNode input) {
        KeywordSpace("ALTER COLUMN");
        PrintIdentifier(input.OldTypeNode);
        // Without NewTypeNode the size switch is skipped entirely, so no precision or scale is
        // written whatever the change type holds.
        if(input.NewTypeNode != null) {
            Space();
            PrintIdentifier(input.NewTypeNode);
            // A change type without a case writes no suffix and does not throw, unlike the other
            // switches in this class.
            switch(input.GetChangeType()) {
                // Max is written as the literal text (max) directly after the type identifier,
                // with no space before it.
                case AlterColumnPrecisionType.Max:
                    Out("(max)");
                    break;
                // Precision writes only PrecisionNode between the parentheses, for example (10);
                // ScaleNode is not read in this case even if it is set.
                case AlterColumnPrecisionType.Precision:
                    PrintOpenParen();
                    PrintNode(input.PrecisionNode);
                    PrintCloseParen();
                    break;
                // PrecisionScale writes both nodes separated by a bare comma with no space, so
                // precision 18 and scale 2 give (18,2).
                case AlterColumnPrecisionType.PrecisionScale:
                    PrintOpenParen();
                    PrintNode(input.PrecisionNode);
                    Out(",");
                    PrintNode(input.ScaleNode);
                    PrintCloseParen();
                    break;
            }
        }

        // Defaults is iterated without a null check, so it must be non-null; an empty collection
        // writes nothing. Each entry gets its own leading space and is written by
        // PrintColumnConstraint.
        foreach(var item in input.Defaults) {
            Space();
            PrintColumnConstraint(item);
        }
    }
    
    /// <summary>
    /// Writes one entry of an ALTER TABLE constraint list. Only items of type Constraint are
    /// supported. They get ADD, then CONSTRAINT and the identifier in Definition.ColumnRef when
    /// that is not null, then the constraint body. Any other item type throws.
    /// </summary>
    void PrintTableItem(ConstraintNode2 input) {
        // The item type is checked before any output, so an unsupported item writes nothing for
        // itself, not even ADD.
        if(input.GetTableItemType() == TableItemType.Constraint) {
            KeywordSpace("ADD");
            if(input.Definition.ColumnRef != null) {
                KeywordSpace("CONSTRAINT");
                PrintIdentifier(input.Definition.ColumnRef);
            }

            // Called whether or not a name was written, so an item with no ColumnRef reads as ADD
            // followed directly by the constraint body.
            PrintTableConstraint(input.Definition);
        } else {
            // Throws before anything is written for this item, but the ALTER TABLE prefix and any
            // earlier items in the same list have already been passed to the output.
            throw new NotImplementedException($"Not implemented Alter Table Type \"{input.GetTableItemType()}\"");
        }
    }
    
    /// <summary>
    /// Writes the body of a table constraint, chosen by GetConstraintType. PRIMARY KEY and UNIQUE
    /// share PrintKeyColumnList. FOREIGN KEY writes its column list, REFERENCES, the referenced
    /// table and that table's columns. CHECK writes an expression in parentheses. DEFAULT writes an
    /// expression and an optional FOR column. Any other type throws.
    /// </summary>
    void PrintTableConstraint(AlterTableConstraint input) {
        switch(input.GetConstraintType()) {
            case AlterTableConstraintType.PrimaryKey:
                KeywordSpaceBoth("PRIMARY KEY");
                PrintKeyColumnList(input);
                break;
            case AlterTableConstraintType.Unique:
                KeywordSpaceBoth("UNIQUE");
                PrintKeyColumnList(input);
                break;
            // ColumnList and ReferencedColumns are both null-forgiven, so both must be set. Each
            // is printed with PrintIdentifier inside its own parentheses, on one line. The two
            // lists are written independently; their lengths are not compared here.
            case AlterTableConstraintType.ForeignKey:
                KeywordSpaceBoth("FOREIGN KEY");
                PrintOpenParen();
                PrintCommaSeparatedList<SimpleName>(input.ColumnList!, PrintIdentifier, false);
                PrintCloseParen();
                KeywordSpaceBoth("REFERENCES");
                WriteMultiPartName(input.ReferencedTable);
                PrintOpenParen();
                PrintCommaSeparatedList<SimpleName>(input.ReferencedColumns!, PrintIdentifier, false);
                PrintCloseParen();
                break;
            // The parentheses written here enclose whatever the expression node prints, so the
            // output takes the form CHECK (expression).
            case AlterTableConstraintType.Check:
                KeywordSpaceBoth("CHECK");
                PrintOpenParen();
                PrintNode(input.DefaultExpression!);
                PrintCloseParen();
                break;
            // The default value is written without parentheses of its own. The FOR clause is added
            // only when IndexColumn is set, with an explicit space before FOR, so a default with
            // no target column ends right after the value.
            case AlterTableConstraintType.Default:
                KeywordSpaceBoth("DEFAULT");
                PrintNode(input.FilterExpression!);
                if(input.IndexColumn != null) {
                    Space();
                    KeywordSpace("FOR");
                    PrintIdentifier(input.IndexColumn);
                }
                break;
            // A constraint type without a case throws before anything is written for this
            // constraint.
            default: throw new NotImplementedException($"Not implemented Alter Table Type \"{input.GetConstraintType()}\"");
        }
    }
    
    /// <summary>
    /// Writes the parenthesised column list shared by PRIMARY KEY and UNIQUE. Each entry is printed
    /// by WriteAliasedExpression, and the entries are comma-separated on one line. IndexOptions is
    /// null-forgiven, so it must be set for both constraint types.
    /// </summary>
    void PrintKeyColumnList(AlterTableConstraint input) {
        if(input.GetIsWithNoCheck()) {
            KeywordSpace("CLUSTERED");
        }

        // The parentheses are written regardless of how many entries the list holds.
        PrintOpenParen();
        PrintCommaSeparatedList<ConstraintEntry>(input.IndexOptions!, WriteAliasedExpression, false);
        PrintCloseParen();
    }
    
    /// <summary>
    /// Writes RETURN, then a space and the expression only when one is present. With no expression
    /// the statement is just the keyword, and the caller decides what follows it.
    /// </summary>
    void PrintOptionalValueClause(SingleExpressionStatement input) {
        Keyword(StringResolver.GetString(-322476170));
        if(input.Expression != null) {
            Space();
            PrintNode(input.Expression);
        }
    }
    
    /// <summary>
    /// Writes the single keyword CONTINUE through Keyword; this method adds no space before or after
    /// it.
    /// </summary>
    void PrintKeywordClause(PlainStatement input) {
        Keyword(StringResolver.GetString(-322476181));
    }
    
    /// <summary>
    /// Writes the single keyword BREAK through Keyword; this method adds no space before or after
    /// it.
    /// </summary>
    void PrintSimpleKeyword(PlainStatement2 input) {
        Keyword(StringResolver.GetString(-322476390));
    }
    
    /// <summary>
    /// Writes WHILE, then the condition node, then ThenStatement through PrintBodyStatement, always
    /// in that order.
    /// </summary>
    void PrintKeywordExpressionPair(ConditionalStatement7 input) {
        KeywordSpace(StringResolver.GetString(-322476402));
        // No parentheses are added around the condition here, so any grouping in the output comes
        // from how the condition node itself prints.
        PrintNode(input.Condition);
        PrintBodyStatement(input.ThenStatement);
    }
}
