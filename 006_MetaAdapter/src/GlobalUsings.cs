// The files call Util's extension methods without naming their namespace, as
// 007_Util's own files do through its GlobalUsings.cs; a global using doesn't cross assemblies.
global using Util.Extensions;
