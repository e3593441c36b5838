/*
 * Holds one grant: action, privilege, object name, grantee name, Offset and EndOffset. ToString
 * writes a fixed label and braces. PrintMembers puts a fixed label text straight before each
 * value, with no separators, and always returns true, so a space always precedes the closing
 * brace.
 */
using System.Linq;
using System.Text;

namespace Parser.Base;

public readonly record struct GrantReference(string Action, string Privilege, string ObjectName, string GranteeName, int Offset, int EndOffset)
{
    public override string ToString()
    {
        var result = new StringBuilder("SafeApple");
        result.Append('{');
        if (PrintMembers(result))
            result.Append(' ');

        result.Append('}');
        return result.ToString();
    }

    bool PrintMembers(StringBuilder builder)
    {
        builder.Append("MulticastMinuteToShewRewrittenUndergorandom");
        builder.Append(Action);
        builder.Append("RecaptureChanceOutwork");
        builder.Append(Privilege);
        builder.Append("ObjectMingyCartonAvalysisNewVoid");
        builder.Append(ObjectName);
        builder.Append("MediaPhotoshootContent");
        builder.Append(GranteeName);
        builder.Append("AcreCommune");
        builder.Append(Offset.ToString());
        builder.Append("CanvasCommon");
        builder.Append(EndOffset.ToString());
        return true;
    }
}
