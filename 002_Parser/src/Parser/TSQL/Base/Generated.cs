/*
 * Enumerations for T-SQL syntax choices shared across dialects: transaction isolation, trigger
 * events, scopes, options and timing, TRIM sides, TRUNCATE items, type forms, unary operators,
 * cursor updatability, UPDATE SET items, user sources, view attributes, WAITFOR forms, WHERE
 * forms, window frames, assembly permission sets and XML index options. Every enum reserves
 * Invalid = 0, so default(T) and zero-initialized fields read as Invalid rather than as a real
 * choice. Members carry explicit numbers, so moving source lines leaves values unchanged. Editing
 * a number changes what any integer cast back to the enum means.
 */
namespace Parser.TSQL.Base
{
    /// <summary>
    /// Levels are numbered alphabetically, not by strength: ReadCommitted is 1 and ReadUncommitted
    /// is 2, so comparing values with &lt; or &gt; does not rank isolation.
    /// </summary>
    internal enum TransactionIsolation
    {
        Invalid = 0,
        ReadCommitted = 1,
        ReadUncommitted = 2,
        RepeatableRead = 3,
        Serializable = 4,
        Snapshot = 5
    }

    /// <summary>
    /// Members run in alphabetical order from 1 to 268 with no gaps. Single events such as
    /// CreateTable (115) sit in the same enum as grouped names such as DdlTableEvents (185).
    /// Nothing in the enum ties a group to its members, so a numeric range never stands for a
    /// group. A new member placed by name either takes an out-of-order number or shifts every later
    /// value.
    /// </summary>
    internal enum TriggerEventType
    {
        Invalid = 0,
        AddRoleMember = 1,
        AddServerRoleMember = 2,
        AddSignature = 3,
        AddSignatureSchemaObject = 4,
        AlterApplicationRole = 5,
        AlterAssembly = 6,
        AlterAsymmetricKey = 7,
        AlterAuthorization = 8,
        AlterAuthorizationDatabase = 9,
        AlterAuthorizationServer = 10,
        AlterAvailabilityGroup = 11,
        AlterBrokerPriority = 12,
        AlterCertificate = 13,
        AlterCredential = 14,
        AlterCryptographicProvider = 15,
        AlterDatabase = 16,
        AlterDatabaseAuditSpecification = 17,
        AlterDatabaseEncryptionKey = 18,
        AlterEndpoint = 19,
        AlterEventSession = 20,
        AlterExtendedProperty = 21,
        AlterFulltextCatalog = 22,
        AlterFulltextIndex = 23,
        AlterFulltextStoplist = 24,
        AlterFunction = 25,
        AlterIndex = 26,
        AlterInstance = 27,
        AlterLinkedServer = 28,
        AlterLogin = 29,
        AlterMasterKey = 30,
        AlterMessage = 31,
        AlterMessageType = 32,
        AlterPartitionFunction = 33,
        AlterPartitionScheme = 34,
        AlterPlanGuide = 35,
        AlterProcedure = 36,
        AlterQueue = 37,
        AlterRemoteServer = 38,
        AlterRemoteServiceBinding = 39,
        AlterResourceGovernorConfig = 40,
        AlterResourcePool = 41,
        AlterRole = 42,
        AlterRoute = 43,
        AlterSchema = 44,
        AlterSearchPropertyList = 45,
        AlterSequence = 46,
        AlterServerAudit = 47,
        AlterServerAuditSpecification = 48,
        AlterServerConfiguration = 49,
        AlterServerRole = 50,
        AlterService = 51,
        AlterServiceMasterKey = 52,
        AlterSymmetricKey = 53,
        AlterTable = 54,
        AlterTrigger = 55,
        AlterUser = 56,
        AlterView = 57,
        AlterWorkloadGroup = 58,
        AlterXmlSchemaCollection = 59,
        BackupServiceMasterKey = 60,
        BindDefault = 61,
        BindRule = 62,
        CreateApplicationRole = 63,
        CreateAssembly = 64,
        CreateAsymmetricKey = 65,
        CreateAvailabilityGroup = 66,
        CreateBrokerPriority = 67,
        CreateCertificate = 68,
        CreateContract = 69,
        CreateCredential = 70,
        CreateCryptographicProvider = 71,
        CreateDatabase = 72,
        CreateDatabaseAuditSpecification = 73,
        CreateDatabaseEncryptionKey = 74,
        CreateDefault = 75,
        CreateEndpoint = 76,
        CreateEventNotification = 77,
        CreateEventSession = 78,
        CreateExtendedProcedure = 79,
        CreateExtendedProperty = 80,
        CreateFulltextCatalog = 81,
        CreateFulltextIndex = 82,
        CreateFulltextStoplist = 83,
        CreateFunction = 84,
        CreateIndex = 85,
        CreateLinkedServer = 86,
        CreateLinkedServerLogin = 87,
        CreateLogin = 88,
        CreateMasterKey = 89,
        CreateMessage = 90,
        CreateMessageType = 91,
        CreatePartitionFunction = 92,
        CreatePartitionScheme = 93,
        CreatePlanGuide = 94,
        CreateProcedure = 95,
        CreateQueue = 96,
        CreateRemoteServer = 97,
        CreateRemoteServiceBinding = 98,
        CreateResourcePool = 99,
        CreateRole = 100,
        CreateRoute = 101,
        CreateRule = 102,
        CreateSchema = 103,
        CreateSearchPropertyList = 104,
        CreateSequence = 105,
        CreateSequenceEvents = 106,
        CreateServerAudit = 107,
        CreateServerAuditSpecification = 108,
        CreateServerRole = 109,
        CreateService = 110,
        CreateSpatialIndex = 111,
        CreateStatistics = 112,
        CreateSymmetricKey = 113,
        CreateSynonym = 114,
        CreateTable = 115,
        CreateTrigger = 116,
        CreateType = 117,
        CreateUser = 118,
        CreateView = 119,
        CreateWorkloadGroup = 120,
        CreateXmlIndex = 121,
        CreateXmlSchemaCollection = 122,
        /// <summary>
        /// Ddl-prefixed names run from here to 192. DdlResourcePool (168) and DdlWorkloadGroup
        /// (191) lack the Events suffix that the others carry.
        /// </summary>
        DdlApplicationRoleEvents = 123,
        DdlAssemblyEvents = 124,
        DdlAsymmetricKeyEvents = 125,
        DdlAuthorizationDatabaseEvents = 126,
        DdlAuthorizationServerEvents = 127,
        DdlAvailabilityGroupEvents = 128,
        DdlBrokerPriorityEvents = 129,
        DdlCertificateEvents = 130,
        DdlContractEvents = 131,
        DdlCredentialEvents = 132,
        DdlCryptographicProviderEvents = 133,
        DdlCryptoSignatureEvents = 134,
        DdlDatabaseAuditSpecificationEvents = 135,
        DdlDatabaseEncryptionKeyEvents = 136,
        DdlDatabaseEvents = 137,
        DdlDatabaseLevelEvents = 138,
        DdlDatabaseSecurityEvents = 139,
        DdlDefaultEvents = 140,
        DdlEndpointEvents = 141,
        DdlEventNotificationEvents = 142,
        DdlEvents = 143,
        DdlEventSessionEvents = 144,
        DdlExtendedProcedureEvents = 145,
        DdlExtendedPropertyEvents = 146,
        DdlFulltextCatalogEvents = 147,
        DdlFulltextStoplistEvents = 148,
        DdlFunctionEvents = 149,
        DdlGdrDatabaseEvents = 150,
        DdlGdrServerEvents = 151,
        DdlIndexEvents = 152,
        DdlLinkedServerEvents = 153,
        DdlLinkedServerLoginEvents = 154,
        DdlLoginEvents = 155,
        DdlMasterKeyEvents = 156,
        DdlMessageEvents = 157,
        DdlMessageTypeEvents = 158,
        DdlPartitionEvents = 159,
        DdlPartitionFunctionEvents = 160,
        DdlPartitionSchemeEvents = 161,
        DdlPlanGuideEvents = 162,
        DdlProcedureEvents = 163,
        DdlQueueEvents = 164,
        DdlRemoteServerEvents = 165,
        DdlRemoteServiceBindingEvents = 166,
        DdlResourceGovernorEvents = 167,
        DdlResourcePool = 168,
        DdlRoleEvents = 169,
        DdlRouteEvents = 170,
        DdlRuleEvents = 171,
        DdlSchemaEvents = 172,
        DdlSearchPropertyListEvents = 173,
        /// <summary>
        /// Delete, Insert (259) and Update (267) are placed by alphabet among the DDL names, so no
        /// numeric range separates DML events from DDL events.
        /// </summary>
        DdlSequenceEvents = 174,
        DdlServerAuditEvents = 175,
        DdlServerAuditSpecificationEvents = 176,
        DdlServerLevelEvents = 177,
        DdlServerSecurityEvents = 178,
        DdlServiceEvents = 179,
        DdlServiceMasterKeyEvents = 180,
        DdlSsbEvents = 181,
        DdlStatisticsEvents = 182,
        DdlSymmetricKeyEvents = 183,
        DdlSynonymEvents = 184,
        DdlTableEvents = 185,
        DdlTableViewEvents = 186,
        DdlTriggerEvents = 187,
        DdlTypeEvents = 188,
        DdlUserEvents = 189,
        DdlViewEvents = 190,
        DdlWorkloadGroup = 191,
        DdlXmlSchemaCollectionEvents = 192,
        Delete = 193,
        DenyDatabase = 194,
        DenyServer = 195,
        DropApplicationRole = 196,
        DropAssembly = 197,
        DropAsymmetricKey = 198,
        DropAvailabilityGroup = 199,
        DropBrokerPriority = 200,
        DropCertificate = 201,
        DropContract = 202,
        DropCredential = 203,
        DropCryptographicProvider = 204,
        DropDatabase = 205,
        DropDatabaseAuditSpecification = 206,
        DropDatabaseEncryptionKey = 207,
        DropDefault = 208,
        DropEndpoint = 209,
        DropEventNotification = 210,
        DropEventSession = 211,
        DropExtendedProcedure = 212,
        DropExtendedProperty = 213,
        DropFulltextCatalog = 214,
        DropFulltextIndex = 215,
        DropFulltextStoplist = 216,
        DropFunction = 217,
        DropIndex = 218,
        DropLinkedServer = 219,
        DropLinkedServerLogin = 220,
        DropLogin = 221,
        DropMasterKey = 222,
        DropMessage = 223,
        DropMessageType = 224,
        DropPartitionFunction = 225,
        DropPartitionScheme = 226,
        DropPlanGuide = 227,
        DropProcedure = 228,
        DropQueue = 229,
        DropRemoteServer = 230,
        DropRemoteServiceBinding = 231,
        DropResourcePool = 232,
        DropRole = 233,
        DropRoleMember = 234,
        DropRoute = 235,
        DropRule = 236,
        DropSchema = 237,
        DropSearchPropertyList = 238,
        DropSequence = 239,
        DropServerAudit = 240,
        DropServerAuditSpecification = 241,
        DropServerRole = 242,
        DropServerRoleMember = 243,
        DropService = 244,
        DropSignature = 245,
        DropSignatureSchemaObject = 246,
        DropStatistics = 247,
        DropSymmetricKey = 248,
        DropSynonym = 249,
        DropTable = 250,
        DropTrigger = 251,
        DropType = 252,
        DropUser = 253,
        DropView = 254,
        DropWorkloadGroup = 255,
        DropXmlSchemaCollection = 256,
        GrantDatabase = 257,
        GrantServer = 258,
        Insert = 259,
        Logon = 260,
        Rename = 261,
        RestoreServiceMasterKey = 262,
        RevokeDatabase = 263,
        RevokeServer = 264,
        UnbindDefault = 265,
        UnbindRule = 266,
        Update = 267,
        UpdateStatistics = 268
    }

    /// <summary>
    /// One scope per trigger. The values are not flags, so a single value cannot record both
    /// AllServer (1) and Database (2).
    /// </summary>
    internal enum TriggerOnType
    {
        Invalid = 0,
        AllServer = 1,
        Database = 2,
        Object = 3
    }

    /// <summary>
    /// Values are sequential, not powers of two, so several options cannot be OR-ed into one value.
    /// ExecuteAs (2) | SchemaBinding (4) would give an unnamed 6.
    /// </summary>
    internal enum TriggerOptionType
    {
        Invalid = 0,
        Encryption = 1,
        ExecuteAs = 2,
        NativeCompilation = 3,
        SchemaBinding = 4
    }

    /// <summary>
    /// For (2) and After (1) are separate members even though T-SQL treats FOR as AFTER, so a test
    /// for after-triggers must check both.
    /// </summary>
    internal enum TriggerType
    {
        Invalid = 0,
        After = 1,
        For = 2,
        InsteadOf = 3
    }

    /// <summary>
    /// One side per value, not flags. OR-ing Both (1) and Leading (2) gives 3, which is Trailing.
    /// </summary>
    internal enum TrimType
    {
        Invalid = 0,
        Both = 1,
        Leading = 2,
        Trailing = 3
    }

    /// <summary>
    /// Each TRUNCATE item is either a single partition-number expression or a Range.
    /// </summary>
    internal enum TruncateItemType
    {
        Invalid = 0,
        PartitionNumberExpression = 1,
        Range = 2
    }

    /// <summary>
    /// The three forms a type definition can take: derived from a base type, bound to an external
    /// class, or a table type.
    /// </summary>
    internal enum TypeType
    {
        Invalid = 0,
        BaseTypeDerivation = 1,
        ExternalClass = 2,
        Table = 3
    }

    /// <summary>
    /// Numbers follow alphabetical order (BitwiseNot 1, Negative 2, Positive 3), not operator
    /// precedence.
    /// </summary>
    internal enum UnaryOperatorType
    {
        Invalid = 0,
        BitwiseNot = 1,
        Negative = 2,
        Positive = 3
    }

    /// <summary>
    /// One clause per cursor, so ForReadOnly and ForUpdate cannot both be recorded.
    /// </summary>
    internal enum UpdatabilityClauseType
    {
        Invalid = 0,
        ForReadOnly = 1,
        ForUpdate = 2
    }

    /// <summary>
    /// Separates a SET item written as a method call from one written with an operator.
    /// </summary>
    internal enum UpdateSetItemType
    {
        Invalid = 0,
        MethodCall = 1,
        Operator = 2
    }

    /// <summary>
    /// None is 4, not 0. A user with no source is an explicit choice distinct from Invalid, so zero
    /// must not be read as None.
    /// </summary>
    internal enum UserForType
    {
        Invalid = 0,
        AsymmetricKey = 1,
        Certificate = 2,
        Login = 3,
        None = 4
    }

    /// <summary>
    /// Shares the names Encryption and SchemaBinding with TriggerOptionType but with other numbers
    /// (1 and 2 here, 1 and 4 there). A value cast between the two enums changes meaning:
    /// SchemaBinding (2) becomes ExecuteAs.
    /// </summary>
    internal enum ViewAttributeType
    {
        Invalid = 0,
        Encryption = 1,
        SchemaBinding = 2,
        ViewMetadata = 3
    }

    /// <summary>
    /// Alphabetical numbering puts Delay at 1 and Time at 4, so the two time-based forms are not
    /// adjacent values.
    /// </summary>
    internal enum WaitForType
    {
        Invalid = 0,
        Delay = 1,
        GetConversationGroup = 2,
        Receive = 3,
        Time = 4
    }

    /// <summary>
    /// A WHERE clause is either a cursor position (WHERE CURRENT OF) or an ordinary search
    /// expression.
    /// </summary>
    internal enum WhereType
    {
        Invalid = 0,
        CurrentOfCursor = 1,
        Expression = 2
    }

    /// <summary>
    /// Every bound form appears for both directions here, unlike WindowFramePrecedingType, which
    /// has no following side.
    /// </summary>
    internal enum WindowFrameBoundType
    {
        Invalid = 0,
        CurrentRow = 1,
        UnboundedFollowing = 2,
        UnboundedPreceding = 3,
        ValueFollowing = 4,
        ValuePreceding = 5
    }

    /// <summary>
    /// A frame extent is either a BETWEEN range or a single PRECEDING form; this enum has no
    /// Following member.
    /// </summary>
    internal enum WindowFrameExtentType
    {
        Invalid = 0,
        Between = 1,
        Preceding = 2
    }

    /// <summary>
    /// CurrentRow is 1 in both this enum and WindowFrameBoundType, but Unbounded (2) here matches
    /// UnboundedFollowing (2) there, not UnboundedPreceding (3). Converting by cast would flip the
    /// direction, and Value (3) would become UnboundedPreceding.
    /// </summary>
    internal enum WindowFramePrecedingType
    {
        Invalid = 0,
        CurrentRow = 1,
        Unbounded = 2,
        Value = 3
    }

    /// <summary>
    /// Numbers follow name order (ExternalAccess 1, Safe 2, Unsafe 3), so comparing them does not
    /// rank permission breadth.
    /// </summary>
    internal enum WithPermissionSetType
    {
        Invalid = 0,
        ExternalAccess = 1,
        Safe = 2,
        Unsafe = 3
    }

    /// <summary>
    /// Options 1 to 10 are in alphabetical order. A new option placed by name needs either
    /// renumbering or an out-of-order value.
    /// </summary>
    internal enum XmlIndexOptionType
    {
        Invalid = 0,
        AllowPageLocks = 1,
        AllowRowLocks = 2,
        DropExisting = 3,
        FillFactor = 4,
        IgnoreDupKey = 5,
        MaxDop = 6,
        Online = 7,
        PadIndex = 8,
        SortInTempDB = 9,
        XmlCompression = 10
    }
}
