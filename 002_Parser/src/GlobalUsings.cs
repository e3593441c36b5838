// Namespaces that the global-namespace files use without naming them.
global using Parser.Base;
global using Parser.Base.Binding;
global using Parser.Base.Interfaces;
global using Parser.Base.Interfaces.Ast;
