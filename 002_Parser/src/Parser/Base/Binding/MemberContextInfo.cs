/*
 * Represents a resolved member that carries a TypeContextInfo and an optional parameter
 * declaration kind on top of what ContextInfo holds; it is a data set column unless another
 * ContextType is given. Both constructors set these two values the same way and seed the member's
 * items from the type's items.
 */
using System;
using Parser.Base.Interfaces.Ast;
using Parser.Omni;

namespace Parser.Base.Binding
{
    public class MemberContextInfo : ContextInfo
    {
        private TypeContextInfo _typeInfo;
        private ParameterDeclarationType? _parameterType;

        public MemberContextInfo(
            Parser.Base.Interfaces.INameNode node,
            ResolvedKind resolvedAs,
            TypeContextInfo typeInfo,
            ContextType type = ContextType.DataSetColumn,
            AstNode construct = null,
            ParameterDeclarationType? parameterType = null) : base(node, resolvedAs, type, construct)
        {
            SetTypeInfo(typeInfo);
            SetParameterType(parameterType);
            // The member starts with typeInfo's items, or with none when typeInfo is null;
            // ParameterType stays null unless one is passed.
            SetItems(typeInfo?.Items ?? Array.Empty<ContextInfo>());
        }

        public MemberContextInfo(
            Meta.FullyQualifiedName fqn, ResolvedKind resolvedAs, TypeContextInfo typeInfo,
            ContextType type = ContextType.DataSetColumn, AstNode construct = null, ParameterDeclarationType? parameterType = null)
            : base(fqn, resolvedAs, type, construct)
        {
            SetTypeInfo(typeInfo);
            SetParameterType(parameterType);
            SetItems(typeInfo?.Items ?? Array.Empty<ContextInfo>());
        }
        /// <summary>
        /// Gets the type information for the member.
        /// </summary>
        public TypeContextInfo TypeInfo => _typeInfo;
        private void SetTypeInfo(TypeContextInfo info) => _typeInfo = info;

        /// <summary>
        /// Gets the parameter type of the member.
        /// </summary>
        public ParameterDeclarationType? ParameterType => _parameterType;
        private void SetParameterType(ParameterDeclarationType? type) => _parameterType = type;
    }
}
