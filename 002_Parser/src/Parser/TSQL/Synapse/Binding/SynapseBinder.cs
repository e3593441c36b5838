/*
 * Sets up a binder with its own error list and a scope taken from its context.
 */
using System.Collections.Generic;
using Parser.Base.Binding;

namespace Parser.TSQL.Synapse.Binding {
    public partial class SynapseBinder : BaseBinder {
        private readonly List<SemanticError> errors = new();

        public SynapseBinder(SynapseContextManager context = null) {
            Context = context ?? new SynapseContextManager(SharedMasterContext);
            // Runs after Context is set, so a null argument still gets a scope.
            Scope = Context.Scope;
        }
    }
} // namespace Parser.TSQL.Synapse.Binding
