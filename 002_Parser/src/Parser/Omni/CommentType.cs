/*
 * Lists the kinds of object a comment statement can target; Invalid is 0 and therefore the
 * default.
 */
namespace Parser.Omni
{
    public enum CommentType
    {
        Invalid,
        Column,
        Constraint,
        Function,
        Index,
        Package,
        Procedure,
        Role,
        Schema,
        Sequence,
        Server,
        Table,
        TableColumns,
        Tablespace,
        Trigger,
        Type,
        Variable,
        /// <summary>
        /// Every member from here to XsrObjectDb2Only (42) has the Db2Only suffix. These members
        /// start at 17, right after Variable (16), so adding one at the end keeps all earlier
        /// values.
        /// </summary>
        AliasDb2Only,
        AuditPolicyDb2Only,
        TrustedContextDb2Only,
        FunctionMappingDb2Only,
        HistogramTemplateDb2Only,
        MaskDb2Only,
        ModuleDb2Only,
        NickDb2Only,
        PartitionGroupDb2Only,
        PermissionDb2Only,
        SecurityLabelDb2Only,
        SecurityLabelComponentDb2Only,
        SecurityPolicyDb2Only,
        ServerOptionDb2Only,
        ServerOptionRemoteServerDb2Only,
        ServiceClassDb2Only,
        StorageGroupDb2Only,
        ThresholdDb2Only,
        TypeMappingDb2Only,
        UsageListDb2Only,
        VersionIdDb2Only,
        WorkActionSetDb2Only,
        WorkClassSetDb2Only,
        WorkloadDb2Only,
        WrapperDb2Only,
        XsrObjectDb2Only
    }
}
