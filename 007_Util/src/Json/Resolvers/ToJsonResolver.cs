/*
 * Adjusts System.Text.Json object metadata according to ToJson attributes. GetTypeInfo lets the
 * default resolver build the type info first. Then, only for object types marked with
 * ToJsonAttribute, it matches each readable public property to its JSON property and installs a
 * ShouldSerialize predicate chosen by the first flag that is set. A property-level attribute
 * replaces the type-level one, and the predicates run on every write.
 */
using System.Collections;
using System.Reflection;
using System.Text.Json.Serialization.Metadata;
using Util.Extensions;
using Util.Json.Attributes;

namespace Util.Json.Resolvers
{
    public class ToJsonResolver : DefaultJsonTypeInfoResolver
    {
        /// <summary>
        /// Shared by all instances to read nullable annotations for HandleIgnoreEmptyNotNullString.
        /// </summary>
        private static readonly NullabilityInfoContext _ctxt = new ();

        public override JsonTypeInfo GetTypeInfo(Type type, System.Text.Json.JsonSerializerOptions options)
        {
            JsonTypeInfo ti = base.GetTypeInfo(type, options);
            if (ti.Kind != JsonTypeInfoKind.Object)
                return ti;

            ToJsonAttribute attr = type.GetCustomAttribute<ToJsonAttribute>();
            if (attr == null)
                return ti;

            foreach (PropertyInfo pi in type.GetProperties().Where(p => p.CanRead))
            {
                // Matching compares the JSON name with the CLR name, which holds when there is no
                // naming policy; a property renamed for JSON finds no match and is left unchanged.
                JsonPropertyInfo jpi = ti.Properties.FirstOrDefault(pr => pr.Name == pi.Name);

                if (jpi == null)
                    continue;

                // Flags are checked in the order Ignore, IgnoreEmptyCollection,
                // IgnoreEmptyNotNullString, IgnoreConditional, so only the first flag that is set
                // takes effect.
                ToJsonAttribute attr2 = pi.GetCustomAttribute<ToJsonAttribute>() ?? attr;

                if (attr2.Ignore)
                {
                    HandleIgnore(jpi);
                }
                else if (attr2.IgnoreEmptyCollection)
                {
                    HandleIgnoreEmptyCollection(jpi, pi);
                }
                else if (attr2.IgnoreEmptyNotNullString)
                {
                    HandleIgnoreEmptyNotNullString(jpi, pi);
                }
                else if (attr2.IgnoreConditional)
                {
                    HandleIgnoreConditional(jpi, type, pi.Name);
                }
            }

            return ti;
        }

        internal static void HandleIgnore(JsonPropertyInfo jpi) =>
            jpi.ShouldSerialize = (_, _) => false;

        /// <summary>
        /// Applies only to arrays and generic collection types, for which null and empty
        /// collections are then omitted; other property types keep the default behavior.
        /// </summary>
        internal static void HandleIgnoreEmptyCollection(JsonPropertyInfo jpi, PropertyInfo pi)
        {
            if (pi.PropertyType.IsArray ||
                (pi.PropertyType.IsGenericType &&
                 (typeof(ICollection).IsAssignableFrom(pi.PropertyType.GetGenericTypeDefinition()) ||
                  pi.PropertyType.GetGenericTypeDefinition() == typeof(ICollection<>) ||
                  pi.PropertyType.GetGenericTypeDefinition().GetInterfaces().Any(i =>
                      i.IsGenericType && i.GetGenericTypeDefinition() == typeof(ICollection<>)))))
                jpi.ShouldSerialize = (_, val) => val switch
                {
                    ICollection c => c.Count > 0,
                    IEnumerable e => e.Cast<object>().Any(),
                    _ => false
                };
        }

        /// <summary>
        /// Applies only to string properties annotated as non-nullable; an empty string is then
        /// omitted, but null is still written.
        /// </summary>
        internal static void HandleIgnoreEmptyNotNullString(JsonPropertyInfo jpi, PropertyInfo pi)
        {
            if (pi.PropertyType == typeof(string) && _ctxt.Create(pi).WriteState == NullabilityState.NotNull)
                jpi.ShouldSerialize = (_, val) => (string)val != string.Empty;
        }

        /// <summary>
        /// Looks up a public method on the declaring type by a name from Lang._ and calls it with
        /// the property name on every write. If the call throws or does not return a bool, the
        /// error is logged and the property is written.
        /// </summary>
        internal static void HandleIgnoreConditional(JsonPropertyInfo jpi, Type type, string pname)
        {
            MethodInfo method = type.GetMethod(Lang._("@2520f64a0cfb2541e4"));

            if (method != null)
            {
                try
                {
                    jpi.ShouldSerialize = (obj, _) =>
                    {
                        try
                        {
                            return (bool)method.Invoke(obj, [ pname ]);
                        }
                        catch (Exception ex)
                        {
                            Helper.DebugLog(
                                $"{Lang._("@2520f64a0cfb2541e4")}: {type.Name}.{pname} => {Lang._("@2520f64a0cfb2541e4")} | {Lang._("@7dfc4e864bf1c1c0fa")}: {ex.Message}");
                            return true;
                        }
                    };
                }
                catch (Exception ex)
                {
                    Helper.DebugLog(
                        $"{Lang._("@2520f64a0cfb2541e4")}: {type.Name}.{pname} => {Lang._("@312d93d5875821bac9")}, {Lang._("@2520f64a0cfb2541e4")} (=> {Lang._("@7dfc4e864bf1c1c0fa")}: {ex.Message})");
                }
            }
            else
            {
                // When the method is missing and Helper.IsDebug is set, this throws
                // MissingMethodException; otherwise it logs, and the property keeps being
                // serialized as before.
                if (Helper.IsDebug)
                    throw new MissingMethodException();
                Helper.DebugLog(
                    $"{Lang._("@2520f64a0cfb2541e4")}: {type.Name}.{pname} => {Lang._("@312d93d5875821bac9")}, {Lang._("@bccd690723b63a3993")} {Lang._("@2520f64a0cfb2541e4")}");
            }
        }
    }
}
