/*
 * Recognizes one trigger event keyword at the parser's current look-ahead and turns it into a
 * TriggerEvent2 value. The method first builds the result from the look-ahead token's text range,
 * then switches on the token kind. For a known kind it consumes that one token with Advance,
 * records the matching TriggerEventType and stamps the end offset from Token. For an unknown kind
 * it consumes nothing and returns false, so the caller can try other parsing at the same position.
 * Data-change kinds, single DDL and security statement kinds, event groups and LOGON all take this
 * same path.
 */
using Parser.TSQL.Base;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
  /// <summary>
  /// Follows the try pattern. A true result means exactly one token was consumed and evaluatedType
  /// carries both an event type and an end offset. A false result means the parser position is
  /// unchanged. The out value is assigned before the switch, so it is non-null on both paths.
  /// Callers must test the return value, not the object, to tell success from failure.
  /// </summary>
  private bool TryProcessTriggerEventType(out TriggerEvent2 evaluatedType)
  {
    // The object is created before the switch so that it captures the start of the event from the
    // look-ahead before Advance moves past it. Reading LookAheadToken after the switch would give
    // the range of a later token. On the false path this object is still handed out. It then holds
    // only that start range: no event type has been set and EndOffset is whatever the constructor
    // leaves.
    evaluatedType = new TriggerEvent2(LookAheadToken.TextRange);
    // Dispatch uses the token kind alone and never the text, and it never looks beyond the current
    // look-ahead. A multi-word event such as Alter_Table must therefore already arrive as one
    // token with its own TokenId. Case order does not affect which case runs, because every label
    // is a distinct constant and a repeated label would not compile. New cases can be placed
    // anywhere.
    switch (GetLookAheadTokenKind())
    {
      // The plain data-change kinds come first. Every case has the same shape: Advance to consume
      // the keyword, set the event type, then break to the shared tail. C# forbids falling through
      // from one case to the next, so a case that omits its break fails to compile.
      case TokenId.Insert:
        // The keyword is consumed inside each case rather than once before the switch, because the
        // default branch must leave the look-ahead in place for the caller. An Advance placed
        // above the switch would eat an unrelated token whenever no case matches.
        Advance();
        // Only the kind is recorded here. The end offset is filled in once, after the switch, in
        // the same way for every case.
        evaluatedType.SetEventType(TriggerEventType.Insert);
        break;
      // Update here is only the bare data-change keyword. Update_Statistics is a separate TokenId
      // matched much further down, so a statistics update can never be reported as this kind.
      case TokenId.Update:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.Update);
        break;
      // Delete is the last of the three data-change kinds. Every kind after it is a DDL statement,
      // a security statement, an event group or the logon kind.
      case TokenId.Delete:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.Delete);
        break;
      // Membership and signature kinds. The server-wide role member kind is its own token,
      // separate from the database one, and each maps to its own TriggerEventType. Adding another
      // scope variant therefore needs a new TokenId, a new enum member and a new case.
      // Drop_Role_Member and Drop_Server_Role_Member in the Drop run are the counterparts of
      // these.
      case TokenId.Add_Role_Member:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AddRoleMember);
        break;
      case TokenId.Add_Server_Role_Member:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AddServerRoleMember);
        break;
      case TokenId.Add_Signature:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AddSignature);
        break;
      case TokenId.Add_Signature_Schema_Object:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AddSignatureSchemaObject);
        break;
      // The Alter kinds run roughly alphabetically. Most have a Create and a Drop sibling further
      // down, but each is an independent case. Recognizing one says nothing about whether the
      // tokenizer or the enum defines the others.
      case TokenId.Alter_Application_Role:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterApplicationRole);
        break;
      case TokenId.Alter_Assembly:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterAssembly);
        break;
      case TokenId.Alter_Asymmetric_Key:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterAsymmetricKey);
        break;
      // The plain, database-scoped and server-scoped authorization kinds are three separate
      // tokens. Each is matched whole, so Alter_Authorization_Database is never read as
      // Alter_Authorization followed by leftover input. The same rule keeps Alter_Database apart
      // from Alter_Database_Audit_Specification and Alter_Database_Encryption_Key below.
      case TokenId.Alter_Authorization:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterAuthorization);
        break;
      case TokenId.Alter_Authorization_Database:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterAuthorizationDatabase);
        break;
      case TokenId.Alter_Authorization_Server:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterAuthorizationServer);
        break;
      case TokenId.Alter_Availability_Group:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterAvailabilityGroup);
        break;
      case TokenId.Alter_Certificate:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterCertificate);
        break;
      case TokenId.Alter_Credential:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterCredential);
        break;
      case TokenId.Alter_Cryptographic_Provider:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterCryptographicProvider);
        break;
      case TokenId.Alter_Database:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterDatabase);
        break;
      case TokenId.Alter_Database_Audit_Specification:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterDatabaseAuditSpecification);
        break;
      case TokenId.Alter_Database_Encryption_Key:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterDatabaseEncryptionKey);
        break;
      case TokenId.Alter_Endpoint:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterEndpoint);
        break;
      case TokenId.Alter_Event_Session:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterEventSession);
        break;
      case TokenId.Alter_Extended_Property:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterExtendedProperty);
        break;
      // The three full-text kinds (catalog, index and stoplist) are separate cases here and again
      // in the Create and Drop runs. The group tokens further down cover only the catalog and
      // stoplist forms by name, and they map to group kinds, never to these single-statement
      // kinds.
      case TokenId.Alter_Fulltext_Catalog:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterFulltextCatalog);
        break;
      case TokenId.Alter_Fulltext_Index:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterFulltextIndex);
        break;
      case TokenId.Alter_Fulltext_Stoplist:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterFulltextStoplist);
        break;
      case TokenId.Alter_Function:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterFunction);
        break;
      case TokenId.Alter_Index:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterIndex);
        break;
      case TokenId.Alter_Instance:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterInstance);
        break;
      case TokenId.Alter_Linked_Server:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterLinkedServer);
        break;
      case TokenId.Alter_Login:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterLogin);
        break;
      case TokenId.Alter_Master_Key:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterMasterKey);
        break;
      // Alter_Message and Alter_Message_Type are distinct kinds even though one name is a prefix
      // of the other. Matching on TokenId rather than on text prefix is what keeps them apart.
      case TokenId.Alter_Message:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterMessage);
        break;
      case TokenId.Alter_Message_Type:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterMessageType);
        break;
      // Partition function and partition scheme are separate kinds. Their group tokens,
      // Ddl_Partition_Function_Events and Ddl_Partition_Scheme_Events, plus the broader
      // Ddl_Partition_Events, appear among the group cases as three more unrelated kinds.
      case TokenId.Alter_Partition_Function:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterPartitionFunction);
        break;
      case TokenId.Alter_Partition_Scheme:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterPartitionScheme);
        break;
      case TokenId.Alter_Plan_Guide:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterPlanGuide);
        break;
      case TokenId.Alter_Procedure:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterProcedure);
        break;
      case TokenId.Alter_Queue:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterQueue);
        break;
      case TokenId.Alter_Remote_Server:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterRemoteServer);
        break;
      case TokenId.Alter_Remote_Service_Binding:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterRemoteServiceBinding);
        break;
      case TokenId.Alter_Resource_Pool:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterResourcePool);
        break;
      case TokenId.Alter_Role:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterRole);
        break;
      case TokenId.Alter_Route:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterRoute);
        break;
      case TokenId.Alter_Schema:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterSchema);
        break;
      case TokenId.Alter_Search_Property_List:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterSearchPropertyList);
        break;
      case TokenId.Alter_Server_Audit:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterServerAudit);
        break;
      case TokenId.Alter_Server_Audit_Specification:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterServerAuditSpecification);
        break;
      case TokenId.Alter_Server_Configuration:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterServerConfiguration);
        break;
      case TokenId.Alter_Server_Role:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterServerRole);
        break;
      case TokenId.Alter_Service:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterService);
        break;
      case TokenId.Alter_Service_Master_Key:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterServiceMasterKey);
        break;
      case TokenId.Alter_Symmetric_Key:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterSymmetricKey);
        break;
      // The table, trigger, user and view kinds are ordinary single-statement cases. Only the enum
      // member set here tells a later reader which statement the trigger reacts to, because the
      // TriggerEvent2 object keeps no other record of the keyword.
      case TokenId.Alter_Table:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterTable);
        break;
      case TokenId.Alter_Trigger:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterTrigger);
        break;
      case TokenId.Alter_User:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterUser);
        break;
      case TokenId.Alter_View:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterView);
        break;
      case TokenId.Alter_Workload_Group:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterWorkloadGroup);
        break;
      case TokenId.Alter_Xml_Schema_Collection:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterXmlSchemaCollection);
        break;
      // Backup_Service_Master_Key is matched here. Its restore counterpart,
      // Restore_Service_Master_Key, sits near the end of the single-statement kinds. The two are
      // unrelated cases and map to distinct enum members.
      case TokenId.Backup_Service_Master_Key:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.BackupServiceMasterKey);
        break;
      // The bind kinds pair with Unbind_Default and Unbind_Rule further down, and each direction
      // has its own enum member.
      case TokenId.Bind_Default:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.BindDefault);
        break;
      case TokenId.Bind_Rule:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.BindRule);
        break;
      // The Create kinds follow the same one-token shape. For example, suppose the look-ahead has
      // kind Create_Table and covers offsets 40 to 52. The object starts with that 40 to 52 range,
      // one Advance consumes the token, the kind becomes CreateTable, EndOffset is read from Token
      // after the advance, and the method returns true.
      case TokenId.Create_Application_Role:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateApplicationRole);
        break;
      case TokenId.Create_Assembly:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateAssembly);
        break;
      case TokenId.Create_Asymmetric_Key:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateAsymmetricKey);
        break;
      case TokenId.Create_Availability_Group:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateAvailabilityGroup);
        break;
      case TokenId.Create_Broker_Priority:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateBrokerPriority);
        break;
      case TokenId.Create_Certificate:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateCertificate);
        break;
      case TokenId.Create_Contract:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateContract);
        break;
      case TokenId.Create_Credential:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateCredential);
        break;
      case TokenId.Create_Cryptographic_Provider:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateCryptographicProvider);
        break;
      case TokenId.Create_Database:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateDatabase);
        break;
      case TokenId.Create_Database_Audit_Specification:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateDatabaseAuditSpecification);
        break;
      case TokenId.Create_Database_Encryption_Key:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateDatabaseEncryptionKey);
        break;
      case TokenId.Create_Default:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateDefault);
        break;
      case TokenId.Create_Endpoint:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateEndpoint);
        break;
      case TokenId.Create_Event_Notification:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateEventNotification);
        break;
      case TokenId.Create_Event_Session:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateEventSession);
        break;
      case TokenId.Create_Extended_Procedure:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateExtendedProcedure);
        break;
      case TokenId.Create_Extended_Property:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateExtendedProperty);
        break;
      case TokenId.Create_Fulltext_Catalog:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateFulltextCatalog);
        break;
      case TokenId.Create_Fulltext_Index:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateFulltextIndex);
        break;
      case TokenId.Create_Fulltext_Stoplist:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateFulltextStoplist);
        break;
      case TokenId.Create_Function:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateFunction);
        break;
      case TokenId.Create_Index:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateIndex);
        break;
      // Create_Linked_Server and Create_Linked_Server_Login are two whole tokens. Matching the
      // longer name never depends on first matching the shorter one.
      case TokenId.Create_Linked_Server:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateLinkedServer);
        break;
      case TokenId.Create_Linked_Server_Login:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateLinkedServerLogin);
        break;
      case TokenId.Create_Login:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateLogin);
        break;
      case TokenId.Create_Master_Key:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateMasterKey);
        break;
      case TokenId.Create_Message:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateMessage);
        break;
      case TokenId.Create_Message_Type:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateMessageType);
        break;
      case TokenId.Create_Partition_Function:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreatePartitionFunction);
        break;
      case TokenId.Create_Partition_Scheme:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreatePartitionScheme);
        break;
      case TokenId.Create_Plan_Guide:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreatePlanGuide);
        break;
      case TokenId.Create_Procedure:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateProcedure);
        break;
      case TokenId.Create_Queue:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateQueue);
        break;
      case TokenId.Create_Remote_Server:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateRemoteServer);
        break;
      case TokenId.Create_Remote_Service_Binding:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateRemoteServiceBinding);
        break;
      case TokenId.Create_Resource_Pool:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateResourcePool);
        break;
      case TokenId.Create_Role:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateRole);
        break;
      case TokenId.Create_Route:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateRoute);
        break;
      case TokenId.Create_Rule:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateRule);
        break;
      case TokenId.Create_Schema:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateSchema);
        break;
      case TokenId.Create_Search_Property_List:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateSearchPropertyList);
        break;
      // Create_Sequence_Events and Create_Sequence are two distinct token kinds. They map to two
      // distinct enum members: CreateSequenceEvents here, and CreateSequence further down next to
      // Alter_Sequence and Drop_Sequence. The switch treats them as unrelated.
      case TokenId.Create_Sequence_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateSequenceEvents);
        break;
      case TokenId.Create_Server_Audit:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateServerAudit);
        break;
      case TokenId.Create_Server_Audit_Specification:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateServerAuditSpecification);
        break;
      case TokenId.Create_Server_Role:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateServerRole);
        break;
      case TokenId.Create_Service:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateService);
        break;
      case TokenId.Create_Spatial_Index:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateSpatialIndex);
        break;
      case TokenId.Create_Statistics:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateStatistics);
        break;
      case TokenId.Create_Symmetric_Key:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateSymmetricKey);
        break;
      case TokenId.Create_Synonym:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateSynonym);
        break;
      case TokenId.Create_Table:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateTable);
        break;
      case TokenId.Create_Trigger:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateTrigger);
        break;
      case TokenId.Create_Type:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateType);
        break;
      case TokenId.Create_User:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateUser);
        break;
      case TokenId.Create_View:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateView);
        break;
      case TokenId.Create_Workload_Group:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateWorkloadGroup);
        break;
      case TokenId.Create_Xml_Index:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateXmlIndex);
        break;
      case TokenId.Create_Xml_Schema_Collection:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateXmlSchemaCollection);
        break;
      // Permission kinds come in a database scope and a server scope. The Grant_ and Revoke_
      // tokens further down use the same two-scope split, and each of the six is its own case.
      case TokenId.Deny_Database:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DenyDatabase);
        break;
      case TokenId.Deny_Server:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DenyServer);
        break;
      // The Drop kinds mirror the Create run. A Drop kind that exists here does not require a
      // matching Create or Alter case elsewhere in the switch, and the reverse is also true.
      case TokenId.Drop_Application_Role:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropApplicationRole);
        break;
      case TokenId.Drop_Assembly:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropAssembly);
        break;
      case TokenId.Drop_Asymmetric_Key:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropAsymmetricKey);
        break;
      case TokenId.Drop_Availability_Group:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropAvailabilityGroup);
        break;
      case TokenId.Drop_Certificate:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropCertificate);
        break;
      case TokenId.Drop_Contract:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropContract);
        break;
      case TokenId.Drop_Credential:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropCredential);
        break;
      case TokenId.Drop_Cryptographic_Provider:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropCryptographicProvider);
        break;
      case TokenId.Drop_Database:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropDatabase);
        break;
      case TokenId.Drop_Database_Audit_Specification:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropDatabaseAuditSpecification);
        break;
      case TokenId.Drop_Database_Encryption_Key:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropDatabaseEncryptionKey);
        break;
      case TokenId.Drop_Default:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropDefault);
        break;
      case TokenId.Drop_Endpoint:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropEndpoint);
        break;
      case TokenId.Drop_Event_Notification:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropEventNotification);
        break;
      case TokenId.Drop_Event_Session:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropEventSession);
        break;
      case TokenId.Drop_Extended_Procedure:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropExtendedProcedure);
        break;
      case TokenId.Drop_Extended_Property:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropExtendedProperty);
        break;
      case TokenId.Drop_Fulltext_Catalog:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropFulltextCatalog);
        break;
      case TokenId.Drop_Fulltext_Index:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropFulltextIndex);
        break;
      case TokenId.Drop_Fulltext_Stoplist:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropFulltextStoplist);
        break;
      case TokenId.Drop_Function:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropFunction);
        break;
      case TokenId.Drop_Index:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropIndex);
        break;
      case TokenId.Drop_Linked_Server:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropLinkedServer);
        break;
      case TokenId.Drop_Linked_Server_Login:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropLinkedServerLogin);
        break;
      case TokenId.Drop_Login:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropLogin);
        break;
      case TokenId.Drop_Master_Key:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropMasterKey);
        break;
      case TokenId.Drop_Message:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropMessage);
        break;
      case TokenId.Drop_Message_Type:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropMessageType);
        break;
      case TokenId.Drop_Partition_Function:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropPartitionFunction);
        break;
      case TokenId.Drop_Partition_Scheme:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropPartitionScheme);
        break;
      case TokenId.Drop_Plan_Guide:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropPlanGuide);
        break;
      case TokenId.Drop_Procedure:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropProcedure);
        break;
      case TokenId.Drop_Queue:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropQueue);
        break;
      case TokenId.Drop_Remote_Server:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropRemoteServer);
        break;
      case TokenId.Drop_Remote_Service_Binding:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropRemoteServiceBinding);
        break;
      case TokenId.Drop_Resource_Pool:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropResourcePool);
        break;
      case TokenId.Drop_Role:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropRole);
        break;
      case TokenId.Drop_Role_Member:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropRoleMember);
        break;
      case TokenId.Drop_Route:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropRoute);
        break;
      case TokenId.Drop_Rule:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropRule);
        break;
      case TokenId.Drop_Schema:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropSchema);
        break;
      case TokenId.Drop_Search_Property_List:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropSearchPropertyList);
        break;
      case TokenId.Drop_Server_Audit:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropServerAudit);
        break;
      case TokenId.Drop_Server_Audit_Specification:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropServerAuditSpecification);
        break;
      case TokenId.Drop_Server_Role:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropServerRole);
        break;
      case TokenId.Drop_Server_Role_Member:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropServerRoleMember);
        break;
      case TokenId.Drop_Service:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropService);
        break;
      case TokenId.Drop_Signature:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropSignature);
        break;
      case TokenId.Drop_Signature_Schema_Object:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropSignatureSchemaObject);
        break;
      case TokenId.Drop_Statistics:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropStatistics);
        break;
      case TokenId.Drop_Symmetric_Key:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropSymmetricKey);
        break;
      case TokenId.Drop_Synonym:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropSynonym);
        break;
      case TokenId.Drop_Table:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropTable);
        break;
      case TokenId.Drop_Trigger:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropTrigger);
        break;
      case TokenId.Drop_Type:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropType);
        break;
      case TokenId.Drop_User:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropUser);
        break;
      case TokenId.Drop_View:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropView);
        break;
      case TokenId.Drop_Workload_Group:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropWorkloadGroup);
        break;
      case TokenId.Drop_Xml_Schema_Collection:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropXmlSchemaCollection);
        break;
      case TokenId.Grant_Database:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.GrantDatabase);
        break;
      case TokenId.Grant_Server:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.GrantServer);
        break;
      // The Rename token carries no object-type part, so this one case is the only rename kind the
      // method can produce.
      case TokenId.Rename:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.Rename);
        break;
      // Restore_Service_Master_Key is the counterpart of the backup case above. Like every other
      // single-statement kind, it consumes exactly one token.
      case TokenId.Restore_Service_Master_Key:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.RestoreServiceMasterKey);
        break;
      case TokenId.Revoke_Database:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.RevokeDatabase);
        break;
      case TokenId.Revoke_Server:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.RevokeServer);
        break;
      case TokenId.Unbind_Default:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.UnbindDefault);
        break;
      case TokenId.Unbind_Rule:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.UnbindRule);
        break;
      // This is the last case before the event group kinds begin. From here on, group keywords are
      // mixed with a few single-statement kinds such as the sequence, broker priority and resource
      // governor ones.
      case TokenId.Update_Statistics:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.UpdateStatistics);
        break;
      // Event group keywords. Each one sets a single group kind. The method does not expand a
      // group into the individual events it stands for, so the result records only the group
      // itself.
      case TokenId.Ddl_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlEvents);
        break;
      // Group cases are flat siblings in this switch. A broad group and a narrower one inside it
      // are both single-token kinds, and nothing here records that one contains the other.
      case TokenId.Ddl_Database_Level_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlDatabaseLevelEvents);
        break;
      case TokenId.Ddl_Assembly_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlAssemblyEvents);
        break;
      case TokenId.Ddl_Database_Security_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlDatabaseSecurityEvents);
        break;
      case TokenId.Ddl_Application_Role_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlApplicationRoleEvents);
        break;
      case TokenId.Ddl_Asymmetric_Key_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlAsymmetricKeyEvents);
        break;
      case TokenId.Ddl_Authorization_Database_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlAuthorizationDatabaseEvents);
        break;
      case TokenId.Ddl_Certificate_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlCertificateEvents);
        break;
      case TokenId.Ddl_Crypto_Signature_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlCryptoSignatureEvents);
        break;
      case TokenId.Ddl_Database_Audit_Specification_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlDatabaseAuditSpecificationEvents);
        break;
      case TokenId.Ddl_Database_Encryption_Key_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlDatabaseEncryptionKeyEvents);
        break;
      // Ddl_Gdr_Database_Events has a server-scoped counterpart, Ddl_Gdr_Server_Events, among the
      // server groups below. The two remain distinct kinds.
      case TokenId.Ddl_Gdr_Database_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlGdrDatabaseEvents);
        break;
      case TokenId.Ddl_Master_Key_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlMasterKeyEvents);
        break;
      case TokenId.Ddl_Role_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlRoleEvents);
        break;
      case TokenId.Ddl_Schema_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlSchemaEvents);
        break;
      case TokenId.Ddl_Symmetric_Key_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlSymmetricKeyEvents);
        break;
      case TokenId.Ddl_User_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlUserEvents);
        break;
      case TokenId.Ddl_Default_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlDefaultEvents);
        break;
      case TokenId.Ddl_Event_Notification_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlEventNotificationEvents);
        break;
      case TokenId.Ddl_Extended_Property_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlExtendedPropertyEvents);
        break;
      case TokenId.Ddl_Fulltext_Catalog_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlFulltextCatalogEvents);
        break;
      case TokenId.Ddl_Fulltext_Stoplist_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlFulltextStoplistEvents);
        break;
      case TokenId.Ddl_Function_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlFunctionEvents);
        break;
      // There are three separate partition group kinds: the broad one, the function one and the
      // scheme one. Choosing one never implies the other two.
      case TokenId.Ddl_Partition_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlPartitionEvents);
        break;
      case TokenId.Ddl_Partition_Function_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlPartitionFunctionEvents);
        break;
      case TokenId.Ddl_Partition_Scheme_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlPartitionSchemeEvents);
        break;
      case TokenId.Ddl_Plan_Guide_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlPlanGuideEvents);
        break;
      case TokenId.Ddl_Procedure_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlProcedureEvents);
        break;
      case TokenId.Ddl_Rule_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlRuleEvents);
        break;
      case TokenId.Ddl_Search_Property_List_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlSearchPropertyListEvents);
        break;
      case TokenId.Ddl_Sequence_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlSequenceEvents);
        break;
      // Alter_Sequence, Create_Sequence and Drop_Sequence sit among the group cases, next to
      // Ddl_Sequence_Events. Position has no effect on matching, but placing a new
      // single-statement kind near its group follows the layout used here.
      case TokenId.Alter_Sequence:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterSequence);
        break;
      case TokenId.Create_Sequence:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.CreateSequence);
        break;
      case TokenId.Drop_Sequence:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropSequence);
        break;
      case TokenId.Ddl_Ssb_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlSsbEvents);
        break;
      case TokenId.Ddl_Broker_Priority_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlBrokerPriorityEvents);
        break;
      // Alter_Broker_Priority and Drop_Broker_Priority join Create_Broker_Priority from the Create
      // run. The three are separate cases that happen to sit apart from each other.
      case TokenId.Alter_Broker_Priority:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterBrokerPriority);
        break;
      case TokenId.Drop_Broker_Priority:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DropBrokerPriority);
        break;
      case TokenId.Ddl_Contract_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlContractEvents);
        break;
      case TokenId.Ddl_Message_Type_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlMessageTypeEvents);
        break;
      case TokenId.Ddl_Queue_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlQueueEvents);
        break;
      case TokenId.Ddl_Remote_Service_Binding_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlRemoteServiceBindingEvents);
        break;
      case TokenId.Ddl_Route_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlRouteEvents);
        break;
      case TokenId.Ddl_Service_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlServiceEvents);
        break;
      case TokenId.Ddl_Synonym_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlSynonymEvents);
        break;
      // Ddl_Table_View_Events, Ddl_Table_Events and Ddl_View_Events are three separate tokens with
      // three separate kinds. The combined group is matched whole and is never split into the
      // table and view groups.
      case TokenId.Ddl_Table_View_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlTableViewEvents);
        break;
      case TokenId.Ddl_Index_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlIndexEvents);
        break;
      case TokenId.Ddl_Statistics_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlStatisticsEvents);
        break;
      case TokenId.Ddl_Table_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlTableEvents);
        break;
      case TokenId.Ddl_View_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlViewEvents);
        break;
      case TokenId.Ddl_Trigger_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlTriggerEvents);
        break;
      case TokenId.Ddl_Type_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlTypeEvents);
        break;
      case TokenId.Ddl_Xml_Schema_Collection_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlXmlSchemaCollectionEvents);
        break;
      // The server-level groups start here. Nothing in this method checks that a server-scoped
      // kind belongs to a server-scoped trigger, or a database kind to a database trigger. Any
      // known kind at the look-ahead is accepted.
      case TokenId.Ddl_Server_Level_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlServerLevelEvents);
        break;
      case TokenId.Ddl_Availability_Group_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlAvailabilityGroupEvents);
        break;
      case TokenId.Ddl_Database_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlDatabaseEvents);
        break;
      case TokenId.Ddl_Endpoint_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlEndpointEvents);
        break;
      case TokenId.Ddl_Event_Session_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlEventSessionEvents);
        break;
      case TokenId.Ddl_Extended_Procedure_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlExtendedProcedureEvents);
        break;
      case TokenId.Ddl_Linked_Server_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlLinkedServerEvents);
        break;
      case TokenId.Ddl_Linked_Server_Login_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlLinkedServerLoginEvents);
        break;
      case TokenId.Ddl_Message_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlMessageEvents);
        break;
      case TokenId.Ddl_Remote_Server_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlRemoteServerEvents);
        break;
      case TokenId.Ddl_Resource_Governor_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlResourceGovernorEvents);
        break;
      // Alter_Resource_Governor_Config is a single-statement kind placed among the resource
      // governor groups. It maps to its own member, not to the group kind above it.
      case TokenId.Alter_Resource_Governor_Config:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.AlterResourceGovernorConfig);
        break;
      // Ddl_Resource_Pool and Ddl_Workload_Group have no _Events suffix, unlike the other group
      // tokens. Each still maps one-to-one to the enum member with the same name.
      case TokenId.Ddl_Resource_Pool:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlResourcePool);
        break;
      case TokenId.Ddl_Workload_Group:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlWorkloadGroup);
        break;
      // Server security groups. The authorization, credential, cryptographic provider, login,
      // audit and service master key groups that follow are each matched as one token with its own
      // kind.
      case TokenId.Ddl_Server_Security_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlServerSecurityEvents);
        break;
      case TokenId.Ddl_Authorization_Server_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlAuthorizationServerEvents);
        break;
      case TokenId.Ddl_Credential_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlCredentialEvents);
        break;
      case TokenId.Ddl_Cryptographic_Provider_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlCryptographicProviderEvents);
        break;
      case TokenId.Ddl_Gdr_Server_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlGdrServerEvents);
        break;
      case TokenId.Ddl_Login_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlLoginEvents);
        break;
      case TokenId.Ddl_Server_Audit_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlServerAuditEvents);
        break;
      case TokenId.Ddl_Server_Audit_Specification_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlServerAuditSpecificationEvents);
        break;
      case TokenId.Ddl_Service_Master_Key_Events:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.DdlServiceMasterKeyEvents);
        break;
      // Logon is neither a data-change kind nor a DDL kind. It still takes the same one-token
      // path, so a logon event is recorded exactly like any other.
      case TokenId.Logon:
        Advance();
        evaluatedType.SetEventType(TriggerEventType.Logon);
        break;
      // Any kind not listed above ends up here, whatever it is. No Advance has run, so the
      // look-ahead is untouched and the caller can try another rule at the same position.
      default:
        // This return skips the shared tail, so EndOffset is never set on the failed object and no
        // event type is recorded. Only its start range reflects the input.
        return false;
    }
    // Shared tail for every matched case. The end offset is read from Token after that case's
    // Advance, so the object spans from the look-ahead range seen on entry to the end reported
    // once the keyword is consumed. Because the offset is set once here rather than in each case,
    // a new case only needs Advance and SetEventType. If a case left out its Advance, the offset
    // would be read while the keyword was still unconsumed.
    evaluatedType.EndOffset = Token.EndOffset;
    // Reached only through a matched case, so true always comes with one consumed token, a
    // recorded event type and a set end offset.
    return true;
  }
}
