/*
 * Posts the process bitness, request value, engine code and tech info to RaftData.API_URL plus the
 * given suffix, and returns the parsed help details with the sent tech info copied onto them.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using Meta;

internal static class EngineInfoLoader
{
    public static async Task<ConnectionHelpInfo?> LoadEngineInfoAsync(
        EngineType engineType,
        string techInfo,
        string urlSuffix,
        string requestValue)
    {
        var ret = new ConnectionHelpInfo();
        // Any exception is swallowed; if it happens before the post result is assigned, the empty
        // ConnectionHelpInfo created above is returned.
        try
        {
            var ef = BaseEngine.GetInfo(engineType);
            var bitness = Environment.Is64BitProcess ? TM.X64 : TM.X86;
            Dictionary<string, string> @params = new()
            {
                { RaftData.SERVER_KEY_NAME_BITNESS, bitness },
                { RaftData.SIGNAL_NAME, requestValue },
                { RaftData.SERVER_KEY_NAME_ENGINE, ef.Code },
                { RaftData.SERVER_KEY_NAME_TECH_INFO, techInfo }
            };
            ret = await Util.Helper.PostJsonAsync<ConnectionHelpInfo>(RaftData.API_URL + urlSuffix, @params);
            ret.OriginalTechInfo = techInfo;
        }
        catch
        {
        }

        return ret;
    }
}
