/*
 * Reads one trigger event keyword at the current lookahead position and turns it into a
 * TriggerEvent2 value. TryParseTriggerEvent first records the lookahead token's text range. It
 * then switches on the lookahead token kind, calls Advance only when that kind has a case, and
 * stores the matching TriggerEventType. On a match it sets EndOffset from Token and returns true.
 * On any other kind it returns false without calling Advance, and the cases follow the order of
 * the grammar comment above the method.
 */
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    //<Trigger_Event_Type> ::=
    //{
    //    [ INSERT | UPDATE | DELETE ] 
    //  | ADD_ROLE_MEMBER | ADD_SERVER_ROLE_MEMBER
    //  | ADD_SIGNATURE | ADD_SIGNATURE_SCHEMA_OBJECT
    //  | ALTER_APPLICATION_ROLE | ALTER_ASSEMBLY | ALTER_ASYMMETRIC_KEY | ALTER_AUTHORIZATION
    //  | ALTER_AUTHORIZATION_DATABASE | ALTER_AUTHORIZATION_SERVER | ALTER_AVAILABILITY_GROUP
    //  | ALTER_CERTIFICATE | ALTER_CREDENTIAL | ALTER_CRYPTOGRAPHIC_PROVIDER | ALTER_DATABASE
    //  | ALTER_DATABASE_AUDIT_SPECIFICATION | ALTER_DATABASE_ENCRYPTION_KEY | ALTER_ENDPOINT
    //  | ALTER_EVENT_SESSION | ALTER_EXTENDED_PROPERTY | ALTER_FULLTEXT_CATALOG | ALTER_FULLTEXT_INDEX
    //  | ALTER_FULLTEXT_STOPLIST | ALTER_FUNCTION | ALTER_INDEX | ALTER_INSTANCE | ALTER_LINKED_SERVER
    //  | ALTER_LOGIN | ALTER_MASTER_KEY | ALTER_MESSAGE | ALTER_MESSAGE_TYPE | ALTER_PARTITION_FUNCTION
    //  | ALTER_PARTITION_SCHEME | ALTER_PLAN_GUIDE | ALTER_PROCEDURE | ALTER_QUEUE | ALTER_REMOTE_SERVER
    //  | ALTER_REMOTE_SERVICE_BINDING | ALTER_RESOURCE_POOL | ALTER_ROLE | ALTER_ROUTE | ALTER_SCHEMA
    //  | ALTER_SEARCH_PROPERTY_LIST | ALTER_SERVER_AUDIT | ALTER_SERVER_AUDIT_SPECIFICATION
    //  | ALTER_SERVER_CONFIGURATION | ALTER_SERVER_ROLE | ALTER_SERVICE | ALTER_SERVICE_MASTER_KEY
    //  | ALTER_SYMMETRIC_KEY | ALTER_TABLE | ALTER_TRIGGER | ALTER_USER | ALTER_VIEW | ALTER_WORKLOAD_GROUP
    //  | ALTER_XML_SCHEMA_COLLECTION | BACKUP_SERVICE_MASTER_KEY | BIND_DEFAULT | BIND_RULE
    //  | CREATE_APPLICATION_ROLE | CREATE_ASSEMBLY | CREATE_ASYMMETRIC_KEY | CREATE_AVAILABILITY_GROUP
    //  | CREATE_BROKER_PRIORITY | CREATE_CERTIFICATE | CREATE_CONTRACT | CREATE_CREDENTIAL
    //  | CREATE_CRYPTOGRAPHIC_PROVIDER | CREATE_DATABASE | CREATE_DATABASE_AUDIT_SPECIFICATION
    //  | CREATE_DATABASE_ENCRYPTION_KEY | CREATE_DEFAULT | CREATE_ENDPOINT | CREATE_EVENT_NOTIFICATION
    //  | CREATE_EVENT_SESSION | CREATE_EXTENDED_PROCEDURE | CREATE_EXTENDED_PROPERTY | CREATE_FULLTEXT_CATALOG
    //  | CREATE_FULLTEXT_INDEX | CREATE_FULLTEXT_STOPLIST | CREATE_FUNCTION | CREATE_INDEX
    //  | CREATE_LINKED_SERVER | CREATE_LINKED_SERVER_LOGIN | CREATE_LOGIN | CREATE_MASTER_KEY
    //  | CREATE_MESSAGE | CREATE_MESSAGE_TYPE | CREATE_PARTITION_FUNCTION | CREATE_PARTITION_SCHEME
    //  | CREATE_PLAN_GUIDE | CREATE_PROCEDURE | CREATE_QUEUE | CREATE_REMOTE_SERVER | CREATE_REMOTE_SERVICE_BINDING
    //  | CREATE_RESOURCE_POOL | CREATE_ROLE | CREATE_ROUTE | CREATE_RULE | CREATE_SCHEMA | CREATE_SEARCH_PROPERTY_LIST
    //  | CREATE_SEQUENCE_EVENTS | CREATE_SERVER_AUDIT | CREATE_SERVER_AUDIT_SPECIFICATION | CREATE_SERVER_ROLE
    //  | CREATE_SERVICE | CREATE_SPATIAL_INDEX | CREATE_STATISTICS | CREATE_SYMMETRIC_KEY | CREATE_SYNONYM
    //  | CREATE_TABLE | CREATE_TRIGGER | CREATE_TYPE | CREATE_USER | CREATE_VIEW | CREATE_WORKLOAD_GROUP
    //  | CREATE_XML_INDEX | CREATE_XML_SCHEMA_COLLECTION | DENY_DATABASE | DENY_SERVER | DROP_APPLICATION_ROLE
    //  | DROP_ASSEMBLY | DROP_ASYMMETRIC_KEY | DROP_AVAILABILITY_GROUP | DROP_CERTIFICATE | DROP_CONTRACT
    //  | DROP_CREDENTIAL | DROP_CRYPTOGRAPHIC_PROVIDER | DROP_DATABASE | DROP_DATABASE_AUDIT_SPECIFICATION
    //  | DROP_DATABASE_ENCRYPTION_KEY | DROP_DEFAULT | DROP_ENDPOINT | DROP_EVENT_NOTIFICATION
    //  | DROP_EVENT_SESSION | DROP_EXTENDED_PROCEDURE | DROP_EXTENDED_PROPERTY | DROP_FULLTEXT_CATALOG
    //  | DROP_FULLTEXT_INDEX | DROP_FULLTEXT_STOPLIST | DROP_FUNCTION | DROP_INDEX | DROP_LINKED_SERVER
    //  | DROP_LINKED_SERVER_LOGIN | DROP_LOGIN | DROP_MASTER_KEY | DROP_MESSAGE | DROP_MESSAGE_TYPE
    //  | DROP_PARTITION_FUNCTION | DROP_PARTITION_SCHEME | DROP_PLAN_GUIDE | DROP_PROCEDURE | DROP_QUEUE
    //  | DROP_REMOTE_SERVER | DROP_REMOTE_SERVICE_BINDING | DROP_RESOURCE_POOL | DROP_ROLE | DROP_ROLE_MEMBER
    //  | DROP_ROUTE | DROP_RULE | DROP_SCHEMA | DROP_SEARCH_PROPERTY_LIST | DROP_SERVER_AUDIT
    //  | DROP_SERVER_AUDIT_SPECIFICATION | DROP_SERVER_ROLE | DROP_SERVER_ROLE_MEMBER | DROP_SERVICE
    //  | DROP_SIGNATURE | DROP_SIGNATURE_SCHEMA_OBJECT | DROP_STATISTICS | DROP_SYMMETRIC_KEY | DROP_SYNONYM
    //  | DROP_TABLE | DROP_TRIGGER | DROP_TYPE | DROP_USER | DROP_VIEW | DROP_WORKLOAD_GROUP | DROP_XML_SCHEMA_COLLECTION
    //  | GRANT_DATABASE | GRANT_SERVER | RENAME | RESTORE_SERVICE_MASTER_KEY | REVOKE_DATABASE | REVOKE_SERVER
    //  | UNBIND_DEFAULT | UNBIND_RULE | UPDATE_STATISTICS
    //  | DDL_EVENTS | DDL_DATABASE_LEVEL_EVENTS | DDL_ASSEMBLY_EVENTS | DDL_DATABASE_SECURITY_EVENTS
    //  | DDL_APPLICATION_ROLE_EVENTS | DDL_ASYMMETRIC_KEY_EVENTS | DDL_AUTHORIZATION_DATABASE_EVENTS | DDL_CERTIFICATE_EVENTS
    //  | DDL_CRYPTO_SIGNATURE_EVENTS | DDL_DATABASE_AUDIT_SPECIFICATION_EVENTS | DDL_DATABASE_ENCRYPTION_KEY_EVENTS
    //  | DDL_GDR_DATABASE_EVENTS | DDL_MASTER_KEY_EVENTS | DDL_ROLE_EVENTS | DDL_SCHEMA_EVENTS
    //  | DDL_SYMMETRIC_KEY_EVENTS | DDL_USER_EVENTS | DDL_DEFAULT_EVENTS | DDL_EVENT_NOTIFICATION_EVENTS 
    //  | DDL_EXTENDED_PROPERTY_EVENTS | DDL_FULLTEXT_CATALOG_EVENTS | DDL_FULLTEXT_STOPLIST_EVENTS 
    //  | DDL_FUNCTION_EVENTS | DDL_PARTITION_EVENTS | DDL_PARTITION_FUNCTION_EVENTS | DDL_PARTITION_SCHEME_EVENTS
    //  | DDL_PLAN_GUIDE_EVENTS | DDL_PROCEDURE_EVENTS | DDL_RULE_EVENTS | DDL_SEARCH_PROPERTY_LIST_EVENTS 
    //  | DDL_SEQUENCE_EVENTS | ALTER_SEQUENCE | CREATE_SEQUENCE | DROP_SEQUENCE | DDL_SSB_EVENTS 
    //  | DDL_BROKER_PRIORITY_EVENTS | ALTER_BROKER_PRIORITY | DROP_BROKER_PRIORITY | DDL_CONTRACT_EVENTS
    //  | DDL_MESSAGE_TYPE_EVENTS | DDL_QUEUE_EVENTS | DDL_REMOTE_SERVICE_BINDING_EVENTS | DDL_ROUTE_EVENTS
    //  | DDL_SERVICE_EVENTS | DDL_SYNONYM_EVENTS | DDL_TABLE_VIEW_EVENTS | DDL_INDEX_EVENTS | DDL_STATISTICS_EVENTS
    //  | DDL_TABLE_EVENTS | DDL_VIEW_EVENTS | DDL_TRIGGER_EVENTS | DDL_TYPE_EVENTS | DDL_XML_SCHEMA_COLLECTION_EVENTS
    //  | DDL_SERVER_LEVEL_EVENTS | DDL_AVAILABILITY_GROUP_EVENTS | DDL_DATABASE_EVENTS | DDL_ENDPOINT_EVENTS
    //  | DDL_EVENT_SESSION_EVENTS | DDL_EXTENDED_PROCEDURE_EVENTS | DDL_LINKED_SERVER_EVENTS | DDL_LINKED_SERVER_LOGIN_EVENTS
    //  | DDL_MESSAGE_EVENTS | DDL_REMOTE_SERVER_EVENTS | DDL_RESOURCE_GOVERNOR_EVENTS | ALTER_RESOURCE_GOVERNOR_CONFIG
    //  | DDL_RESOURCE_POOL | DDL_WORKLOAD_GROUP | DDL_SERVER_SECURITY_EVENTS | DDL_AUTHORIZATION_SERVER_EVENTS
    //  | DDL_CREDENTIAL_EVENTS | DDL_CRYPTOGRAPHIC_PROVIDER_EVENTS | DDL_GDR_SERVER_EVENTS | DDL_LOGIN_EVENTS
    //  | DDL_SERVER_AUDIT_EVENTS | DDL_SERVER_AUDIT_SPECIFICATION_EVENTS | DDL_SERVICE_MASTER_KEY_EVENTS | LOGON
    //}
    private bool TryParseTriggerEvent(out TriggerEvent2 result)
    {
        // The out parameter is assigned here, before any branch, so C#'s definite-assignment rule
        // is met even on the default path that returns false. A caller therefore always gets a
        // TriggerEvent2 object back. On no match, though, this method has not called SetEventType
        // on it or assigned its EndOffset, so the return value must be checked before the object
        // is used. The range comes from the lookahead token before any Advance, so the result
        // starts at the event keyword.
        result = new TriggerEvent2(LookAheadToken.TextRange);

        // Dispatch uses the token kind alone, never the token's text, so a keyword is recognized
        // only if it already has its own TokenId member and a case here. C# matches switch cases
        // by value, so the order of the cases has no effect on which one runs. Two case labels
        // with the same constant value would not compile, so each token kind maps to exactly one
        // event type.
        switch (GetLookAheadTokenKind())
        {
            // INSERT, UPDATE and DELETE are the data-change events. One call accepts exactly one
            // of them, so several data-change keywords in one definition take one call each.
            // Trace: with the lookahead on INSERT, this case consumes that token, stores
            // TriggerEventType.Insert, and control leaves the switch to set EndOffset and return
            // true.
            case TokenId.Insert:
                // In every matching case Advance runs before the event type is stored. This is the
                // only place in the method where the parser moves past the keyword. Because of it,
                // the EndOffset assignment after the switch is reached only after one token has
                // been consumed.
                Advance();
                // Every case section ends in break, and none falls through. C# rejects
                // fall-through between non-empty case sections, so a new case added without break
                // or return will not compile. SetEventType is therefore called at most once per
                // call.
                result.SetEventType(TriggerEventType.Insert); break;
            // Update is a separate token kind from Update_Statistics near the end of the single
            // events. UPDATE_STATISTICS therefore maps to UpdateStatistics and never to Update,
            // even though one name starts with the other.
            case TokenId.Update:
                Advance();
                result.SetEventType(TriggerEventType.Update); break;
            case TokenId.Delete:
                Advance();
                result.SetEventType(TriggerEventType.Delete); break;
            // From here down to Update_Statistics the cases cover the single named events of the
            // grammar comment in alphabetical order. Each maps to the TriggerEventType member
            // whose name is the TokenId name with its underscores removed, for example
            // Add_Role_Member to AddRoleMember. Keep this pattern when adding a case so that both
            // enums stay easy to match up.
            case TokenId.Add_Role_Member:
                Advance();
                result.SetEventType(TriggerEventType.AddRoleMember); break;
            case TokenId.Add_Server_Role_Member:
                Advance();
                result.SetEventType(TriggerEventType.AddServerRoleMember); break;
            // Add_Signature and Add_Signature_Schema_Object are two token kinds with two event
            // types. Drop_Signature and Drop_Signature_Schema_Object further down form the
            // matching pair.
            case TokenId.Add_Signature:
                Advance();
                result.SetEventType(TriggerEventType.AddSignature); break;
            case TokenId.Add_Signature_Schema_Object:
                Advance();
                result.SetEventType(TriggerEventType.AddSignatureSchemaObject); break;
            case TokenId.Alter_Application_Role:
                Advance();
                result.SetEventType(TriggerEventType.AlterApplicationRole); break;
            case TokenId.Alter_Assembly:
                Advance();
                result.SetEventType(TriggerEventType.AlterAssembly); break;
            case TokenId.Alter_Asymmetric_Key:
                Advance();
                result.SetEventType(TriggerEventType.AlterAsymmetricKey); break;
            // Alter_Authorization and the _Database and _Server forms that follow are three
            // separate token kinds. Because matching is on the whole kind, the shorter name never
            // takes the longer ones, whatever order the cases are in. A consumer that wants all
            // three must test for all three TriggerEventType values.
            case TokenId.Alter_Authorization:
                Advance();
                result.SetEventType(TriggerEventType.AlterAuthorization); break;
            case TokenId.Alter_Authorization_Database:
                Advance();
                result.SetEventType(TriggerEventType.AlterAuthorizationDatabase); break;
            case TokenId.Alter_Authorization_Server:
                Advance();
                result.SetEventType(TriggerEventType.AlterAuthorizationServer); break;
            // Alter_Availability_Group is a single event. The Create_ and Drop_ forms appear in
            // their own alphabetical blocks, and Ddl_Availability_Group_Events appears among the
            // server-level groups. Each of these stores a different value.
            case TokenId.Alter_Availability_Group:
                Advance();
                result.SetEventType(TriggerEventType.AlterAvailabilityGroup); break;
            case TokenId.Alter_Certificate:
                Advance();
                result.SetEventType(TriggerEventType.AlterCertificate); break;
            case TokenId.Alter_Credential:
                Advance();
                result.SetEventType(TriggerEventType.AlterCredential); break;
            case TokenId.Alter_Cryptographic_Provider:
                Advance();
                result.SetEventType(TriggerEventType.AlterCryptographicProvider); break;
            // Alter_Database, Alter_Database_Audit_Specification and Alter_Database_Encryption_Key
            // share a prefix but are different kinds with different event types. The same holds
            // for the Create_ and Drop_ forms of each.
            case TokenId.Alter_Database:
                Advance();
                result.SetEventType(TriggerEventType.AlterDatabase); break;
            case TokenId.Alter_Database_Audit_Specification:
                Advance();
                result.SetEventType(TriggerEventType.AlterDatabaseAuditSpecification); break;
            case TokenId.Alter_Database_Encryption_Key:
                Advance();
                result.SetEventType(TriggerEventType.AlterDatabaseEncryptionKey); break;
            case TokenId.Alter_Endpoint:
                Advance();
                result.SetEventType(TriggerEventType.AlterEndpoint); break;
            // Alter_Event_Session is unrelated to the Event_Notification tokens in the Create_ and
            // Drop_ blocks. Only the Create_ and Drop_ forms of event notification have cases
            // here, and each stores its own value.
            case TokenId.Alter_Event_Session:
                Advance();
                result.SetEventType(TriggerEventType.AlterEventSession); break;
            // The extended property cases (Alter_, Create_, Drop_) and the
            // Ddl_Extended_Property_Events group further down are four different stored values. No
            // case maps one to another.
            case TokenId.Alter_Extended_Property:
                Advance();
                result.SetEventType(TriggerEventType.AlterExtendedProperty); break;
            // The fulltext catalog, index and stoplist cases each store their own value. The only
            // fulltext groups with cases are Ddl_Fulltext_Catalog_Events and
            // Ddl_Fulltext_Stoplist_Events.
            case TokenId.Alter_Fulltext_Catalog:
                Advance();
                result.SetEventType(TriggerEventType.AlterFulltextCatalog); break;
            case TokenId.Alter_Fulltext_Index:
                Advance();
                result.SetEventType(TriggerEventType.AlterFulltextIndex); break;
            case TokenId.Alter_Fulltext_Stoplist:
                Advance();
                result.SetEventType(TriggerEventType.AlterFulltextStoplist); break;
            case TokenId.Alter_Function:
                Advance();
                result.SetEventType(TriggerEventType.AlterFunction); break;
            // Alter_Index is only the single event. Spatial and XML index creation have their own
            // tokens in the Create_ block, and the index group is Ddl_Index_Events further down.
            case TokenId.Alter_Index:
                Advance();
                result.SetEventType(TriggerEventType.AlterIndex);break;
            case TokenId.Alter_Instance:
                Advance();
                result.SetEventType(TriggerEventType.AlterInstance); break;
            case TokenId.Alter_Linked_Server:
                Advance();
                result.SetEventType(TriggerEventType.AlterLinkedServer); break;
            case TokenId.Alter_Login:
                Advance();
                result.SetEventType(TriggerEventType.AlterLogin); break;
            case TokenId.Alter_Master_Key:
                Advance();
                result.SetEventType(TriggerEventType.AlterMasterKey); break;
            // Alter_Message and Alter_Message_Type are distinct kinds, and so are their Create_
            // and Drop_ forms. Among the groups, Ddl_Message_Events and Ddl_Message_Type_Events
            // are also kept apart.
            case TokenId.Alter_Message:
                Advance();
                result.SetEventType(TriggerEventType.AlterMessage); break;
            case TokenId.Alter_Message_Type:
                Advance();
                result.SetEventType(TriggerEventType.AlterMessageType); break;
            // Partition function and partition scheme events are separate values. Three groups
            // cover them later: Ddl_Partition_Events and one group each for function and for
            // scheme.
            case TokenId.Alter_Partition_Function:
                Advance();
                result.SetEventType(TriggerEventType.AlterPartitionFunction); break;
            case TokenId.Alter_Partition_Scheme:
                Advance();
                result.SetEventType(TriggerEventType.AlterPartitionScheme); break;
            case TokenId.Alter_Plan_Guide:
                Advance();
                result.SetEventType(TriggerEventType.AlterPlanGuide); break;
            case TokenId.Alter_Procedure:
                Advance();
                result.SetEventType(TriggerEventType.AlterProcedure); break;
            case TokenId.Alter_Queue:
                Advance();
                result.SetEventType(TriggerEventType.AlterQueue); break;
            case TokenId.Alter_Remote_Server:
                Advance();
                result.SetEventType(TriggerEventType.AlterRemoteServer); break;
            case TokenId.Alter_Remote_Service_Binding:
                Advance();
                result.SetEventType(TriggerEventType.AlterRemoteServiceBinding); break;
            // AlterResourcePool is a single event. The Ddl_Resource_Pool case near the end stores
            // DdlResourcePool, a different TriggerEventType, even though both names refer to a
            // resource pool.
            case TokenId.Alter_Resource_Pool:
                Advance();
                result.SetEventType(TriggerEventType.AlterResourcePool); break;
            case TokenId.Alter_Role:
                Advance();
                result.SetEventType(TriggerEventType.AlterRole); break;
            case TokenId.Alter_Route:
                Advance();
                result.SetEventType(TriggerEventType.AlterRoute); break;
            case TokenId.Alter_Schema:
                Advance();
                result.SetEventType(TriggerEventType.AlterSchema); break;
            case TokenId.Alter_Search_Property_List:
                Advance();
                result.SetEventType(TriggerEventType.AlterSearchPropertyList); break;
            // Alter_Server_Audit and Alter_Server_Audit_Specification are different kinds, and so
            // are the Ddl_Server_Audit_Events and Ddl_Server_Audit_Specification_Events groups.
            // Each of the four stores its own value.
            case TokenId.Alter_Server_Audit:
                Advance();
                result.SetEventType(TriggerEventType.AlterServerAudit); break;
            case TokenId.Alter_Server_Audit_Specification:
                Advance();
                result.SetEventType(TriggerEventType.AlterServerAuditSpecification); break;
            case TokenId.Alter_Server_Configuration:
                Advance();
                result.SetEventType(TriggerEventType.AlterServerConfiguration); break;
            case TokenId.Alter_Server_Role:
                Advance();
                result.SetEventType(TriggerEventType.AlterServerRole); break;
            case TokenId.Alter_Service:
                Advance();
                result.SetEventType(TriggerEventType.AlterService); break;
            // Alter_Service_Master_Key is separate from Alter_Service. Backup_, Restore_ and
            // Ddl_Service_Master_Key_Events cover the same object with three more distinct values.
            case TokenId.Alter_Service_Master_Key:
                Advance();
                result.SetEventType(TriggerEventType.AlterServiceMasterKey); break;
            case TokenId.Alter_Symmetric_Key:
                Advance();
                result.SetEventType(TriggerEventType.AlterSymmetricKey); break;
            // Alter_Table is a single event. Three different groups in the later section involve
            // tables: Ddl_Table_Events, Ddl_Table_View_Events and Ddl_Table_View_Events' sibling
            // Ddl_View_Events.
            case TokenId.Alter_Table:
                Advance();
                result.SetEventType(TriggerEventType.AlterTable); break;
            case TokenId.Alter_Trigger:
                Advance();
                result.SetEventType(TriggerEventType.AlterTrigger); break;
            case TokenId.Alter_User:
                Advance();
                result.SetEventType(TriggerEventType.AlterUser); break;
            case TokenId.Alter_View:
                Advance();
                result.SetEventType(TriggerEventType.AlterView); break;
            case TokenId.Alter_Workload_Group:
                Advance();
                result.SetEventType(TriggerEventType.AlterWorkloadGroup); break;
            case TokenId.Alter_Xml_Schema_Collection:
                Advance();
                result.SetEventType(TriggerEventType.AlterXmlSchemaCollection); break;
            // Backup_Service_Master_Key and Restore_Service_Master_Key further on go through the
            // same Advance-then-store steps as every other case. No case here reads any further
            // tokens after the keyword.
            case TokenId.Backup_Service_Master_Key:
                Advance();
                result.SetEventType(TriggerEventType.BackupServiceMasterKey); break;
            // Bind_Default and Bind_Rule pair with Unbind_Default and Unbind_Rule near the end of
            // the single events. Binding and unbinding are stored as different values, not as one
            // event with a flag.
            case TokenId.Bind_Default:
                Advance();
                result.SetEventType(TriggerEventType.BindDefault); break;
            case TokenId.Bind_Rule:
                Advance();
                result.SetEventType(TriggerEventType.BindRule); break;
            // The Create_ block follows the same alphabetical order as the Alter_ block.
            // Create_Broker_Priority is here, but Alter_Broker_Priority and Drop_Broker_Priority
            // sit beside Ddl_Broker_Priority_Events in the group section. Since case order has no
            // effect, those placements change nothing at run time.
            case TokenId.Create_Application_Role:
                Advance();
                result.SetEventType(TriggerEventType.CreateApplicationRole); break;
            case TokenId.Create_Assembly:
                Advance();
                result.SetEventType(TriggerEventType.CreateAssembly); break;
            case TokenId.Create_Asymmetric_Key:
                Advance();
                result.SetEventType(TriggerEventType.CreateAsymmetricKey); break;
            case TokenId.Create_Availability_Group:
                Advance();
                result.SetEventType(TriggerEventType.CreateAvailabilityGroup); break;
            case TokenId.Create_Broker_Priority:
                Advance();
                result.SetEventType(TriggerEventType.CreateBrokerPriority); break;
            case TokenId.Create_Certificate:
                Advance();
                result.SetEventType(TriggerEventType.CreateCertificate); break;
            case TokenId.Create_Contract:
                Advance();
                result.SetEventType(TriggerEventType.CreateContract); break;
            case TokenId.Create_Credential:
                Advance();
                result.SetEventType(TriggerEventType.CreateCredential); break;
            case TokenId.Create_Cryptographic_Provider:
                Advance();
                result.SetEventType(TriggerEventType.CreateCryptographicProvider); break;
            // Create_Database, Create_Database_Audit_Specification and
            // Create_Database_Encryption_Key are three kinds, parallel to the Alter_ and Drop_
            // forms. Each stores its own value.
            case TokenId.Create_Database:
                Advance();
                result.SetEventType(TriggerEventType.CreateDatabase); break;
            case TokenId.Create_Database_Audit_Specification:
                Advance();
                result.SetEventType(TriggerEventType.CreateDatabaseAuditSpecification); break;
            case TokenId.Create_Database_Encryption_Key:
                Advance();
                result.SetEventType(TriggerEventType.CreateDatabaseEncryptionKey); break;
            case TokenId.Create_Default:
                Advance();
                result.SetEventType(TriggerEventType.CreateDefault); break;
            case TokenId.Create_Endpoint:
                Advance();
                result.SetEventType(TriggerEventType.CreateEndpoint); break;
            case TokenId.Create_Event_Notification:
                Advance();
                result.SetEventType(TriggerEventType.CreateEventNotification); break;
            case TokenId.Create_Event_Session:
                Advance();
                result.SetEventType(TriggerEventType.CreateEventSession); break;
            // Create_Extended_Procedure and Create_Extended_Property differ only in the last word,
            // but they are separate token kinds with separate event types.
            case TokenId.Create_Extended_Procedure:
                Advance();
                result.SetEventType(TriggerEventType.CreateExtendedProcedure); break;
            case TokenId.Create_Extended_Property:
                Advance();
                result.SetEventType(TriggerEventType.CreateExtendedProperty); break;
            case TokenId.Create_Fulltext_Catalog:
                Advance();
                result.SetEventType(TriggerEventType.CreateFulltextCatalog); break;
            case TokenId.Create_Fulltext_Index:
                Advance();
                result.SetEventType(TriggerEventType.CreateFulltextIndex); break;
            case TokenId.Create_Fulltext_Stoplist:
                Advance();
                result.SetEventType(TriggerEventType.CreateFulltextStoplist); break;
            case TokenId.Create_Function:
                Advance();
                result.SetEventType(TriggerEventType.CreateFunction); break;
            case TokenId.Create_Index:
                Advance();
                result.SetEventType(TriggerEventType.CreateIndex); break;
            // Create_Linked_Server and Create_Linked_Server_Login are distinct, and so are the
            // matching Drop_ cases and the two Ddl_Linked_Server groups. Login handling for linked
            // servers is never folded into the server event.
            case TokenId.Create_Linked_Server:
                Advance();
                result.SetEventType(TriggerEventType.CreateLinkedServer); break;
            case TokenId.Create_Linked_Server_Login:
                Advance();
                result.SetEventType(TriggerEventType.CreateLinkedServerLogin); break;
            case TokenId.Create_Login:
                Advance();
                result.SetEventType(TriggerEventType.CreateLogin); break;
            case TokenId.Create_Master_Key:
                Advance();
                result.SetEventType(TriggerEventType.CreateMasterKey); break;
            case TokenId.Create_Message:
                Advance();
                result.SetEventType(TriggerEventType.CreateMessage); break;
            case TokenId.Create_Message_Type:
                Advance();
                result.SetEventType(TriggerEventType.CreateMessageType); break;
            case TokenId.Create_Partition_Function:
                Advance();
                result.SetEventType(TriggerEventType.CreatePartitionFunction); break;
            case TokenId.Create_Partition_Scheme:
                Advance();
                result.SetEventType(TriggerEventType.CreatePartitionScheme); break;
            case TokenId.Create_Plan_Guide:
                Advance();
                result.SetEventType(TriggerEventType.CreatePlanGuide); break;
            case TokenId.Create_Procedure:
                Advance();
                result.SetEventType(TriggerEventType.CreateProcedure); break;
            case TokenId.Create_Queue:
                Advance();
                result.SetEventType(TriggerEventType.CreateQueue); break;
            case TokenId.Create_Remote_Server:
                Advance();
                result.SetEventType(TriggerEventType.CreateRemoteServer); break;
            case TokenId.Create_Remote_Service_Binding:
                Advance();
                result.SetEventType(TriggerEventType.CreateRemoteServiceBinding); break;
            case TokenId.Create_Resource_Pool:
                Advance();
                result.SetEventType(TriggerEventType.CreateResourcePool); break;
            case TokenId.Create_Role:
                Advance();
                result.SetEventType(TriggerEventType.CreateRole); break;
            case TokenId.Create_Route:
                Advance();
                result.SetEventType(TriggerEventType.CreateRoute); break;
            case TokenId.Create_Rule:
                Advance();
                result.SetEventType(TriggerEventType.CreateRule); break;
            case TokenId.Create_Schema:
                Advance();
                result.SetEventType(TriggerEventType.CreateSchema); break;
            case TokenId.Create_Search_Property_List:
                Advance();
                result.SetEventType(TriggerEventType.CreateSearchPropertyList); break;
            // Create_Sequence_Events is a different token kind from Create_Sequence, which is
            // handled much later beside Ddl_Sequence_Events. They store CreateSequenceEvents and
            // CreateSequence, two distinct values that any consumer must treat as different.
            case TokenId.Create_Sequence_Events:
                Advance();
                result.SetEventType(TriggerEventType.CreateSequenceEvents); break;
            case TokenId.Create_Server_Audit:
                Advance();
                result.SetEventType(TriggerEventType.CreateServerAudit); break;
            case TokenId.Create_Server_Audit_Specification:
                Advance();
                result.SetEventType(TriggerEventType.CreateServerAuditSpecification); break;
            case TokenId.Create_Server_Role:
                Advance();
                result.SetEventType(TriggerEventType.CreateServerRole); break;
            case TokenId.Create_Service:
                Advance();
                result.SetEventType(TriggerEventType.CreateService); break;
            // Create_Spatial_Index and Create_Xml_Index each have their own kind and value, apart
            // from Create_Index. A definition naming CREATE_INDEX stores only CreateIndex.
            case TokenId.Create_Spatial_Index:
                Advance();
                result.SetEventType(TriggerEventType.CreateSpatialIndex); break;
            // The statistics events come as Create_, Update_ and Drop_ cases plus the
            // Ddl_Statistics_Events group. There is no Alter_ form of statistics among the cases.
            case TokenId.Create_Statistics:
                Advance();
                result.SetEventType(TriggerEventType.CreateStatistics); break;
            case TokenId.Create_Symmetric_Key:
                Advance();
                result.SetEventType(TriggerEventType.CreateSymmetricKey);break;
            case TokenId.Create_Synonym:
                Advance();
                result.SetEventType(TriggerEventType.CreateSynonym);break;
            case TokenId.Create_Table:
                Advance();
                result.SetEventType(TriggerEventType.CreateTable); break;
            case TokenId.Create_Trigger:
                Advance();
                result.SetEventType(TriggerEventType.CreateTrigger); break;
            case TokenId.Create_Type:
                Advance();
                result.SetEventType(TriggerEventType.CreateType); break;
            case TokenId.Create_User:
                Advance();
                result.SetEventType(TriggerEventType.CreateUser); break;
            case TokenId.Create_View:
                Advance();
                result.SetEventType(TriggerEventType.CreateView); break;
            case TokenId.Create_Workload_Group:
                Advance();
                result.SetEventType(TriggerEventType.CreateWorkloadGroup); break;
            case TokenId.Create_Xml_Index:
                Advance();
                result.SetEventType(TriggerEventType.CreateXmlIndex); break;
            case TokenId.Create_Xml_Schema_Collection:
                Advance();
                result.SetEventType(TriggerEventType.CreateXmlSchemaCollection); break;
            // The permission events come in database and server pairs: Deny_ here, and Grant_ and
            // Revoke_ further down. Each pair member stores a different value, so database-level
            // and server-level permission events never collapse into one.
            case TokenId.Deny_Database:
                Advance();
                result.SetEventType(TriggerEventType.DenyDatabase); break;
            case TokenId.Deny_Server:
                Advance();
                result.SetEventType(TriggerEventType.DenyServer); break;
            // The Drop_ block mirrors the Create_ block in alphabetical order. Drop_Sequence and
            // Drop_Broker_Priority are placed in the group section instead, which has no effect on
            // matching.
            case TokenId.Drop_Application_Role:
                Advance();
                result.SetEventType(TriggerEventType.DropApplicationRole); break;
            case TokenId.Drop_Assembly:
                Advance();
                result.SetEventType(TriggerEventType.DropAssembly); break;
            case TokenId.Drop_Asymmetric_Key:
                Advance();
                result.SetEventType(TriggerEventType.DropAsymmetricKey); break;
            case TokenId.Drop_Availability_Group:
                Advance();
                result.SetEventType(TriggerEventType.DropAvailabilityGroup); break;
            case TokenId.Drop_Certificate:
                Advance();
                result.SetEventType(TriggerEventType.DropCertificate); break;
            case TokenId.Drop_Contract:
                Advance();
                result.SetEventType(TriggerEventType.DropContract); break;
            case TokenId.Drop_Credential:
                Advance();
                result.SetEventType(TriggerEventType.DropCredential); break;
            case TokenId.Drop_Cryptographic_Provider:
                Advance();
                result.SetEventType(TriggerEventType.DropCryptographicProvider); break;
            case TokenId.Drop_Database:
                Advance();
                result.SetEventType(TriggerEventType.DropDatabase); break;
            case TokenId.Drop_Database_Audit_Specification:
                Advance();
                result.SetEventType(TriggerEventType.DropDatabaseAuditSpecification); break;
            case TokenId.Drop_Database_Encryption_Key:
                Advance();
                result.SetEventType(TriggerEventType.DropDatabaseEncryptionKey); break;
            case TokenId.Drop_Default:
                Advance();
                result.SetEventType(TriggerEventType.DropDefault); break;
            case TokenId.Drop_Endpoint:
                Advance();
                result.SetEventType(TriggerEventType.DropEndpoint); break;
            case TokenId.Drop_Event_Notification:
                Advance();
                result.SetEventType(TriggerEventType.DropEventNotification); break;
            case TokenId.Drop_Event_Session:
                Advance();
                result.SetEventType(TriggerEventType.DropEventSession); break;
            case TokenId.Drop_Extended_Procedure:
                Advance();
                result.SetEventType(TriggerEventType.DropExtendedProcedure); break;
            case TokenId.Drop_Extended_Property:
                Advance();
                result.SetEventType(TriggerEventType.DropExtendedProperty); break;
            case TokenId.Drop_Fulltext_Catalog:
                Advance();
                result.SetEventType(TriggerEventType.DropFulltextCatalog); break;
            case TokenId.Drop_Fulltext_Index:
                Advance();
                result.SetEventType(TriggerEventType.DropFulltextIndex); break;
            case TokenId.Drop_Fulltext_Stoplist:
                Advance();
                result.SetEventType(TriggerEventType.DropFulltextStoplist); break;
            case TokenId.Drop_Function:
                Advance();
                result.SetEventType(TriggerEventType.DropFunction); break;
            case TokenId.Drop_Index:
                Advance();
                result.SetEventType(TriggerEventType.DropIndex); break;
            case TokenId.Drop_Linked_Server:
                Advance();
                result.SetEventType(TriggerEventType.DropLinkedServer); break;
            case TokenId.Drop_Linked_Server_Login:
                Advance();
                result.SetEventType(TriggerEventType.DropLinkedServerLogin); break;
            case TokenId.Drop_Login:
                Advance();
                result.SetEventType(TriggerEventType.DropLogin); break;
            case TokenId.Drop_Master_Key:
                Advance();
                result.SetEventType(TriggerEventType.DropMasterKey); break;
            case TokenId.Drop_Message:
                Advance();
                result.SetEventType(TriggerEventType.DropMessage); break;
            case TokenId.Drop_Message_Type:
                Advance();
                result.SetEventType(TriggerEventType.DropMessageType); break;
            case TokenId.Drop_Partition_Function:
                Advance();
                result.SetEventType(TriggerEventType.DropPartitionFunction); break;
            case TokenId.Drop_Partition_Scheme:
                Advance();
                result.SetEventType(TriggerEventType.DropPartitionScheme); break;
            case TokenId.Drop_Plan_Guide:
                Advance();
                result.SetEventType(TriggerEventType.DropPlanGuide); break;
            case TokenId.Drop_Procedure:
                Advance();
                result.SetEventType(TriggerEventType.DropProcedure); break;
            case TokenId.Drop_Queue:
                Advance();
                result.SetEventType(TriggerEventType.DropQueue); break;
            case TokenId.Drop_Remote_Server:
                Advance();
                result.SetEventType(TriggerEventType.DropRemoteServer); break;
            case TokenId.Drop_Remote_Service_Binding:
                Advance();
                result.SetEventType(TriggerEventType.DropRemoteServiceBinding); break;
            case TokenId.Drop_Resource_Pool:
                Advance();
                result.SetEventType(TriggerEventType.DropResourcePool); break;
            case TokenId.Drop_Role:
                Advance();
                result.SetEventType(TriggerEventType.DropRole); break;
            // Drop_Role_Member pairs with Add_Role_Member at the top, and Drop_Server_Role_Member
            // pairs with Add_Server_Role_Member. The role and server-role variants store different
            // values.
            case TokenId.Drop_Role_Member:
                Advance();
                result.SetEventType(TriggerEventType.DropRoleMember); break;
            case TokenId.Drop_Route:
                Advance();
                result.SetEventType(TriggerEventType.DropRoute); break;
            case TokenId.Drop_Rule:
                Advance();
                result.SetEventType(TriggerEventType.DropRule); break;
            case TokenId.Drop_Schema:
                Advance();
                result.SetEventType(TriggerEventType.DropSchema); break;
            case TokenId.Drop_Search_Property_List:
                Advance();
                result.SetEventType(TriggerEventType.DropSearchPropertyList); break;
            case TokenId.Drop_Server_Audit:
                Advance();
                result.SetEventType(TriggerEventType.DropServerAudit); break;
            case TokenId.Drop_Server_Audit_Specification:
                Advance();
                result.SetEventType(TriggerEventType.DropServerAuditSpecification); break;
            case TokenId.Drop_Server_Role:
                Advance();
                result.SetEventType(TriggerEventType.DropServerRole); break;
            case TokenId.Drop_Server_Role_Member:
                Advance();
                result.SetEventType(TriggerEventType.DropServerRoleMember); break;
            case TokenId.Drop_Service:
                Advance();
                result.SetEventType(TriggerEventType.DropService); break;
            case TokenId.Drop_Signature:
                Advance();
                result.SetEventType(TriggerEventType.DropSignature); break;
            case TokenId.Drop_Signature_Schema_Object:
                Advance();
                result.SetEventType(TriggerEventType.DropSignatureSchemaObject); break;
            case TokenId.Drop_Statistics:
                Advance();
                result.SetEventType(TriggerEventType.DropStatistics); break;
            case TokenId.Drop_Symmetric_Key:
                Advance();
                result.SetEventType(TriggerEventType.DropSymmetricKey);break;
            case TokenId.Drop_Synonym:
                Advance();
                result.SetEventType(TriggerEventType.DropSynonym); break;
            case TokenId.Drop_Table:
                Advance();
                result.SetEventType(TriggerEventType.DropTable); break;
            case TokenId.Drop_Trigger:
                Advance();
                result.SetEventType(TriggerEventType.DropTrigger); break;
            case TokenId.Drop_Type:
                Advance();
                result.SetEventType(TriggerEventType.DropType); break;
            case TokenId.Drop_User:
                Advance();
                result.SetEventType(TriggerEventType.DropUser); break;
            case TokenId.Drop_View:
                Advance();
                result.SetEventType(TriggerEventType.DropView); break;
            case TokenId.Drop_Workload_Group:
                Advance();
                result.SetEventType(TriggerEventType.DropWorkloadGroup); break;
            case TokenId.Drop_Xml_Schema_Collection:
                Advance();
                result.SetEventType(TriggerEventType.DropXmlSchemaCollection); break;
            case TokenId.Grant_Database:
                Advance();
                result.SetEventType(TriggerEventType.GrantDatabase); break;
            case TokenId.Grant_Server:
                Advance();
                result.SetEventType(TriggerEventType.GrantServer); break;
            // Rename is a single token with no object part in its name. Like every other case, it
            // stores its own value and consumes exactly one token.
            case TokenId.Rename:
                Advance();
                result.SetEventType(TriggerEventType.Rename); break;
            case TokenId.Restore_Service_Master_Key:
                Advance();
                result.SetEventType(TriggerEventType.RestoreServiceMasterKey); break;
            case TokenId.Revoke_Database:
                Advance();
                result.SetEventType(TriggerEventType.RevokeDatabase); break;
            case TokenId.Revoke_Server:
                Advance();
                result.SetEventType(TriggerEventType.RevokeServer); break;
            case TokenId.Unbind_Default:
                Advance();
                result.SetEventType(TriggerEventType.UnbindDefault); break;
            case TokenId.Unbind_Rule:
                Advance();
                result.SetEventType(TriggerEventType.UnbindRule); break;
            // Update_Statistics closes the alphabetical single events. From here on most cases are
            // Ddl_ groups.
            case TokenId.Update_Statistics:
                Advance();
                result.SetEventType(TriggerEventType.UpdateStatistics); break;
            // From here the cases mostly follow the groups of the grammar comment: database-level
            // groups first, then server-level groups from Ddl_Server_Level_Events on. A few single
            // events sit beside their group. This method stores only the group value and never
            // expands a group into its member events.
            case TokenId.Ddl_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlEvents); break;
            case TokenId.Ddl_Database_Level_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlDatabaseLevelEvents); break;
            case TokenId.Ddl_Assembly_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlAssemblyEvents); break;
            // Ddl_Database_Security_Events is followed by several narrower groups such as
            // application roles and certificates. Each broad and narrow group stores its own
            // TriggerEventType, and no relation between them is recorded here.
            case TokenId.Ddl_Database_Security_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlDatabaseSecurityEvents); break;
            case TokenId.Ddl_Application_Role_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlApplicationRoleEvents); break;
            case TokenId.Ddl_Asymmetric_Key_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlAsymmetricKeyEvents); break;
            case TokenId.Ddl_Authorization_Database_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlAuthorizationDatabaseEvents); break;
            case TokenId.Ddl_Certificate_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlCertificateEvents); break;
            case TokenId.Ddl_Crypto_Signature_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlCryptoSignatureEvents); break;
            case TokenId.Ddl_Database_Audit_Specification_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlDatabaseAuditSpecificationEvents); break;
            case TokenId.Ddl_Database_Encryption_Key_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlDatabaseEncryptionKeyEvents); break;
            // Ddl_Gdr_Database_Events is kept as named and has its server-scope counterpart,
            // Ddl_Gdr_Server_Events, in the server-level section. They store different values.
            case TokenId.Ddl_Gdr_Database_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlGdrDatabaseEvents); break;
            case TokenId.Ddl_Master_Key_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlMasterKeyEvents); break;
            case TokenId.Ddl_Role_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlRoleEvents); break;
            case TokenId.Ddl_Schema_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlSchemaEvents); break;
            case TokenId.Ddl_Symmetric_Key_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlSymmetricKeyEvents); break;
            case TokenId.Ddl_User_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlUserEvents); break;
            case TokenId.Ddl_Default_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlDefaultEvents); break;
            case TokenId.Ddl_Event_Notification_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlEventNotificationEvents); break;
            case TokenId.Ddl_Extended_Property_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlExtendedPropertyEvents); break;
            case TokenId.Ddl_Fulltext_Catalog_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlFulltextCatalogEvents); break;
            case TokenId.Ddl_Fulltext_Stoplist_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlFulltextStoplistEvents); break;
            case TokenId.Ddl_Function_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlFunctionEvents); break;
            // Ddl_Partition_Events, Ddl_Partition_Function_Events and Ddl_Partition_Scheme_Events
            // are three separate values. The broad group does not also set either narrower one.
            case TokenId.Ddl_Partition_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlPartitionEvents); break;
            case TokenId.Ddl_Partition_Function_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlPartitionFunctionEvents); break;
            case TokenId.Ddl_Partition_Scheme_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlPartitionSchemeEvents); break;
            case TokenId.Ddl_Plan_Guide_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlPlanGuideEvents); break;
            case TokenId.Ddl_Procedure_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlProcedureEvents); break;
            case TokenId.Ddl_Rule_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlRuleEvents); break;
            case TokenId.Ddl_Search_Property_List_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlSearchPropertyListEvents); break;
            // The sequence events sit together here: the Ddl_Sequence_Events group, then
            // Alter_Sequence, Create_Sequence and Drop_Sequence as single events. Moving any of
            // these cases elsewhere in the switch would not change which one matches.
            case TokenId.Ddl_Sequence_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlSequenceEvents); break;
            case TokenId.Alter_Sequence:
                Advance();
                result.SetEventType(TriggerEventType.AlterSequence); break;
            case TokenId.Create_Sequence:
                Advance();
                result.SetEventType(TriggerEventType.CreateSequence); break;
            case TokenId.Drop_Sequence:
                Advance();
                result.SetEventType(TriggerEventType.DropSequence); break;
            // Ddl_Ssb_Events is followed by the narrower groups that come after it in the grammar
            // comment: broker priority, contract, message type, queue, remote service binding,
            // route and service. Each is stored as its own value.
            case TokenId.Ddl_Ssb_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlSsbEvents); break;
            // Alter_Broker_Priority and Drop_Broker_Priority are single events placed next to
            // their group. Create_Broker_Priority lives in the Create_ block, and all three still
            // map one kind to one value.
            case TokenId.Ddl_Broker_Priority_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlBrokerPriorityEvents); break;
            case TokenId.Alter_Broker_Priority:
                Advance();
                result.SetEventType(TriggerEventType.AlterBrokerPriority); break;
            case TokenId.Drop_Broker_Priority:
                Advance();
                result.SetEventType(TriggerEventType.DropBrokerPriority); break;
            case TokenId.Ddl_Contract_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlContractEvents); break;
            case TokenId.Ddl_Message_Type_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlMessageTypeEvents); break;
            case TokenId.Ddl_Queue_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlQueueEvents); break;
            case TokenId.Ddl_Remote_Service_Binding_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlRemoteServiceBindingEvents); break;
            case TokenId.Ddl_Route_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlRouteEvents); break;
            case TokenId.Ddl_Service_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlServiceEvents); break;
            case TokenId.Ddl_Synonym_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlSynonymEvents); break;
            // Ddl_Table_View_Events is its own value, separate from the Ddl_Table_Events and
            // Ddl_View_Events groups further down. Index and statistics groups sit between them,
            // matching the grammar comment's order.
            case TokenId.Ddl_Table_View_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlTableViewEvents); break;
            case TokenId.Ddl_Index_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlIndexEvents); break;
            case TokenId.Ddl_Statistics_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlStatisticsEvents); break;
            case TokenId.Ddl_Table_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlTableEvents); break;
            case TokenId.Ddl_View_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlViewEvents); break;
            case TokenId.Ddl_Trigger_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlTriggerEvents); break;
            case TokenId.Ddl_Type_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlTypeEvents); break;
            case TokenId.Ddl_Xml_Schema_Collection_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlXmlSchemaCollectionEvents); break;
            // Ddl_Server_Level_Events starts the server-scope groups. The values stored from here
            // on are distinct from similarly named database-level ones.
            case TokenId.Ddl_Server_Level_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlServerLevelEvents); break;
            case TokenId.Ddl_Availability_Group_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlAvailabilityGroupEvents); break;
            // Ddl_Database_Events, here in the server-level section, is a different kind and value
            // from Ddl_Database_Level_Events near the start of the groups, even though the names
            // differ only by one word.
            case TokenId.Ddl_Database_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlDatabaseEvents); break;
            case TokenId.Ddl_Endpoint_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlEndpointEvents); break;
            case TokenId.Ddl_Event_Session_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlEventSessionEvents); break;
            case TokenId.Ddl_Extended_Procedure_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlExtendedProcedureEvents); break;
            case TokenId.Ddl_Linked_Server_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlLinkedServerEvents); break;
            case TokenId.Ddl_Linked_Server_Login_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlLinkedServerLoginEvents); break;
            case TokenId.Ddl_Message_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlMessageEvents); break;
            case TokenId.Ddl_Remote_Server_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlRemoteServerEvents); break;
            // The resource governor cases mix one group (Ddl_Resource_Governor_Events), one single
            // event (Alter_Resource_Governor_Config) and two names without an _Events suffix
            // (Ddl_Resource_Pool, Ddl_Workload_Group). The stored TriggerEventType names follow
            // the token names exactly, suffix or not.
            case TokenId.Ddl_Resource_Governor_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlResourceGovernorEvents); break;
            case TokenId.Alter_Resource_Governor_Config:
                Advance();
                result.SetEventType(TriggerEventType.AlterResourceGovernorConfig); break;
            case TokenId.Ddl_Resource_Pool:
                Advance();
                result.SetEventType(TriggerEventType.DdlResourcePool); break;
            case TokenId.Ddl_Workload_Group:
                Advance();
                result.SetEventType(TriggerEventType.DdlWorkloadGroup); break;
            // Ddl_Server_Security_Events is followed by narrower server-security groups for
            // authorization, credentials, cryptographic providers, logins, audits and the service
            // master key. Each stores its own value.
            case TokenId.Ddl_Server_Security_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlServerSecurityEvents); break;
            case TokenId.Ddl_Authorization_Server_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlAuthorizationServerEvents); break;
            case TokenId.Ddl_Credential_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlCredentialEvents); break;
            case TokenId.Ddl_Cryptographic_Provider_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlCryptographicProviderEvents); break;
            case TokenId.Ddl_Gdr_Server_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlGdrServerEvents); break;
            case TokenId.Ddl_Login_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlLoginEvents); break;
            case TokenId.Ddl_Server_Audit_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlServerAuditEvents); break;
            case TokenId.Ddl_Server_Audit_Specification_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlServerAuditSpecificationEvents); break;
            case TokenId.Ddl_Service_Master_Key_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlServiceMasterKeyEvents); break;
            // Logon is the last case and is handled like every other keyword: one token consumed
            // and one value stored. Nothing after the switch checks which event was found.
            case TokenId.Logon:
                Advance();
                result.SetEventType(TriggerEventType.Logon); break;
            // Every other token kind ends here. The method returns false before the EndOffset
            // assignment and without calling Advance, so this method leaves the lookahead token
            // where it was for the caller to try another rule. The out value is the object built
            // at the top, with no event type stored by this method.
            default: return false;
        }

        // This line is reached only from a matched case, after Advance. The start of the result
        // was taken from the lookahead token's range before the advance, and the end is whatever
        // EndOffset Token reports afterwards.
        result.EndOffset = Token.EndOffset;
        // True is returned only on this path, so a true result always means one token was consumed
        // and SetEventType was called exactly once.
        return true;
    }
}
