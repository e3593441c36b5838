// Namespaces the files use without naming them (DebuggerStepThrough; the option model and its
// options in Options/; the extension methods in Options/).
global using System.Diagnostics;
global using Util.Extensions;
global using Util.Options.Model;
global using Util.Options.Options;
