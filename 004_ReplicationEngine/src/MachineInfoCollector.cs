/*
 * Runs a series of WMI queries through System.Management to fill four record objects. It then
 * combines them with the current Windows identity, the machine name, the user name and two values
 * from a network adapter query into a ReplicationRequest2. ComputeMachineKeyAsync is the only
 * public entry point. It awaits GetEnvironment, which runs the four hardware helpers one after
 * another on a thread-pool thread and the adapter query after that await, then passes the
 * request's description for the given key to LicenseFacade.ReadCachedValue. Every property read
 * through GetQueryValue turns a missing property into an empty string. The volume and processor
 * helpers throw when nothing matches, while the other two fall back to empty objects.
 */
using System;
using System.Management;
using System.Runtime.Versioning;
using System.Threading.Tasks;

[SupportedOSPlatform("Windows")]
public static class MachineInfoCollector
{
    /// <summary>
    /// Builds one ConnectionTarget per result row but keeps only the last row. Any failure in the
    /// query or enumeration is swallowed, so a failure midway still returns the last finished
    /// object. With no rows at all, it returns a new empty ConnectionTarget, so callers never
    /// receive null.
    /// </summary>
    private static ConnectionTarget GetHardwareInfo()
    {
        ConnectionTarget result = null;
        try
        {
            using ManagementObjectSearcher searcher = new ManagementObjectSearcher(ResourceStrings.GetString(-1948832501));
            foreach (ManagementBaseObject obj in searcher.Get())
            {
                ConnectionTarget info = new ConnectionTarget();
                info.SetSchema(GetQueryValue(obj, ResourceStrings.GetString(-1948832473)));
                info.SetDatabase(GetQueryValue(obj, ResourceStrings.GetString(-1948796041)));
                info.SetPort(GetQueryValue(obj, ResourceStrings.GetString(-1948835119)));
                info.SetTable(GetQueryValue(obj, ResourceStrings.GetString(-1948835076)));
                info.SetHost(GetQueryValue(obj, ResourceStrings.GetString(-1948835096)));
                result = info;
            }
        }
        catch
        {
            // ignored
        }

        return result ?? new ConnectionTarget();
    }

    /// <summary>
    /// Links rows across four nested queries by string equality and returns on the first complete
    /// chain, so later rows at every level are never examined. There is no try/catch here, so WMI
    /// errors reach the caller.
    /// </summary>
    private static StringRecord GetVolumeInfo()
    {
        using ManagementObjectSearcher driveSearcher = new(ResourceStrings.GetString(-1948835169));

        foreach (ManagementBaseObject driveSerial in driveSearcher.Get())
        {
            string indexedSerial = GetQueryValue(driveSerial, ResourceStrings.GetString(-1948835157));

            using ManagementObjectSearcher searcher = new(ResourceStrings.GetString(-1948835243));

            foreach (ManagementBaseObject obj in searcher.Get())
            {
                // Keeps the text after the first '=', removes a resource substring and trims
                // trailing backslashes before comparing. For example, "X=Disk1\\" becomes "Disk1"
                // when the substring is absent. A value with no '=' gives Split a single element,
                // so [1] throws IndexOutOfRangeException.
                if (GetQueryValue(obj, ResourceStrings.GetString(-1948835226)).Split('=')[1].Replace(ResourceStrings.GetString(-1948805265), string.Empty).TrimEnd('\\') == indexedSerial)
                {
                    string deviceId = GetQueryValue(obj, ResourceStrings.GetString(-1948835306));
                    using ManagementObjectSearcher partitionSearcher = new(ResourceStrings.GetString(-1948835321));

                    foreach (ManagementBaseObject partition in partitionSearcher.Get())
                    {
                        // Only the partition whose property equals the deviceId read above goes on
                        // to the next query.
                        if (GetQueryValue(partition, ResourceStrings.GetString(-1948835226)) != deviceId) continue;
                        // Uses the same '=' split as above, so a value without '=' throws here
                        // too. The two Replace calls then rewrite and strip substrings, giving the
                        // value compared against each row below.
                        string model = GetQueryValue(partition, ResourceStrings.GetString(-1948835306)).Split('=')[1].Replace(ResourceStrings.GetString(-1948834862), ResourceStrings.GetString(-1948790887)).Replace(ResourceStrings.GetString(-1948805265), string.Empty);
                        using ManagementObjectSearcher compSearcher = new(ResourceStrings.GetString(-1948834869));

                        foreach (ManagementBaseObject compUuid in compSearcher.Get())
                        {
                            // Reads through the indexer instead of GetQueryValue, so a missing
                            // property throws, and a null value throws on ToString.
                            if (compUuid[ResourceStrings.GetString(-1948834841)].ToString() != model) continue;
                            string driveSN = GetQueryValue(compUuid, ResourceStrings.GetString(-1948834922));
                            string indexedPnpid = GetQueryValue(compUuid, ResourceStrings.GetString(-1948834938));
                            string fallback = GetQueryValue(compUuid, ResourceStrings.GetString(-1948834895));
                            string pnpid = GetQueryValue(compUuid, ResourceStrings.GetString(-1948835119));
                            // When Util.Helper.IsEnclosedWithParens returns true, the value is
                            // swapped for a fixed resource string before it is stored.
                            if (Util.Helper.IsEnclosedWithParens(pnpid)) pnpid = ResourceStrings.GetString(-1948834910);
                            // Takes the first non-empty value. For example, driveSN "" and
                            // indexedPnpid "ABC" give "ABC". If all three are empty, the result is
                            // fallback's empty string.
                            string serial = driveSN != string.Empty ? driveSN :
                                            indexedPnpid != string.Empty ? indexedPnpid :
                                            fallback;
                            StringRecord info = new StringRecord();
                            info.SetCatalog(GetQueryValue(compUuid, ResourceStrings.GetString(-1948790792)));
                            info.SetSchema(pnpid);
                            info.SetTable(serial);
                            info.SetQualifier(indexedPnpid);
                            info.SetColumn(GetQueryValue(compUuid, ResourceStrings.GetString(-1948835001)));
                            return info;
                        }
                    }
                }
            }
        }
        // Reached when some level has no matching row, which includes any of the queries returning
        // no rows.
        throw new Exception(ResourceStrings.GetString(-1948834960));
    }

    /// <summary>
    /// Returns the first row of the first query. Only when that query yields no rows does it run a
    /// second query, which reads a different property for the first and fourth parts. It throws if
    /// both queries are empty, and query errors propagate.
    /// </summary>
    private static NamePath GetProcessorInfo()
    {
        using ManagementObjectSearcher searcher = new ManagementObjectSearcher(ResourceStrings.GetString(-1948835021));
        foreach (ManagementBaseObject obj in searcher.Get())
        {
            NamePath info = new NamePath();
            info.SetFirstPart(GetQueryValue(obj, ResourceStrings.GetString(-1948790792)));
            info.SetSecondPart(GetQueryValue(obj, ResourceStrings.GetString(-1948835119)));
            info.SetThirdPart(GetQueryValue(obj, ResourceStrings.GetString(-1948796041)));
            info.SetFourthPart(GetQueryValue(obj, ResourceStrings.GetString(-1948834938)).Trim());
            return info;
        }

        using ManagementObjectSearcher wmiObj = new ManagementObjectSearcher(ResourceStrings.GetString(-1948835633));
        foreach (ManagementBaseObject obj in wmiObj.Get())
        {
            NamePath info = new NamePath();
            info.SetFirstPart(GetQueryValue(obj, ResourceStrings.GetString(-1948835613)));
            info.SetSecondPart(GetQueryValue(obj, ResourceStrings.GetString(-1948835119)));
            info.SetThirdPart(GetQueryValue(obj, ResourceStrings.GetString(-1948796041)));
            info.SetFourthPart(GetQueryValue(obj, ResourceStrings.GetString(-1948835704)).Trim());
            return info;
        }

        throw new Exception(ResourceStrings.GetString(-1948835666));
    }

    /// <summary>
    /// Swallows failures and returns an empty RowTemplate instead of null, like the first helper,
    /// but the break keeps the first row rather than the last.
    /// </summary>
    private static RowTemplate GetMemoryInfo()
    {
        RowTemplate result = null;
        try
        {
            using ManagementObjectSearcher searcher = new ManagementObjectSearcher(ResourceStrings.GetString(-1948835725));
            foreach (ManagementBaseObject obj in searcher.Get())
            {
                RowTemplate info = new RowTemplate();
                info.SetKeyColumn(GetQueryValue(obj, ResourceStrings.GetString(-1948835119)));
                info.SetValueColumn(GetQueryValue(obj, ResourceStrings.GetString(-1948835822)));
                info.SetTableName(GetQueryValue(obj, ResourceStrings.GetString(-1948834938)));
                info.SetFilterText(GetQueryValue(obj, ResourceStrings.GetString(-1948835782)));
                info.SetOrderText(GetQueryValue(obj, ResourceStrings.GetString(-1948835804)));
                info.SetSchemaName(GetQueryValue(obj, ResourceStrings.GetString(-1948835366)));
                result = info;
                break;
            }
        }
        catch
        {
            // ignored
        }

        return result ?? new RowTemplate();
    }

    /// <summary>
    /// Matches names by exact ordinal comparison. A missing name returns an empty string, and a
    /// null value also becomes empty through interpolation. Any exception while reading the
    /// properties also maps to an empty string.
    /// </summary>
    private static string GetQueryValue(ManagementBaseObject obj, string propertyName)
    {
        try
        {
            foreach (PropertyData prop in obj.Properties)
            {
                if (prop.Name != propertyName) continue;
                return $"{prop.Value}";
            }

            return string.Empty;
        }
        catch
        {
            return string.Empty;
        }
    }

    /// <summary>
    ///     Returns two values of the first matching network adapter
    /// </summary>
    private static (string, string) GetUserEnvironment()
    {
        using ManagementObjectSearcher searcher = new ManagementObjectSearcher(ResourceStrings.GetString(-1948835389));
        // Only the first row is used: its first value goes to adapterMac and its second to
        // networkAdapterName, and either can be null. With no rows, both are null.
        foreach (ManagementBaseObject obj in searcher.Get()) return (obj[ResourceStrings.GetString(-1948835804)]?.ToString(), obj[ResourceStrings.GetString(-1948835452)]?.ToString());

        return (null, null);
    }

    /// <summary>
    ///     Collects machine, user and network adapter information
    /// </summary>
    private static async Task<ReplicationRequest2> GetEnvironment()
    {
        // These locals are captured by the lambda and read only after the await, so all four
        // assignments are complete before use.
        ConnectionTarget board = null;
        StringRecord volume = null;
        NamePath processor = null;
        RowTemplate memory = null;
        // An exception from the volume or processor helper faults this task and rethrows at the
        // await, so no partially filled request is returned.
        await Task.Run(() =>
        {
            board = GetHardwareInfo();
            volume = GetVolumeInfo();
            processor = GetProcessorInfo();
            memory = GetMemoryInfo();
        });
        (string adapterMac, string networkAdapterName) = GetUserEnvironment();
        ReplicationRequest2 env = new ReplicationRequest2();
        env.SetTarget(volume);
        env.SetSource(board);
        env.SetMapping(processor);
        env.SetFilter(memory);
        env.SetSourceName(System.Security.Principal.WindowsIdentity.GetCurrent().Name);
        env.SetSchemaName(System.Environment.MachineName);
        env.SetOwnerName(System.Environment.UserName);
        env.SetTargetName(adapterMac);
        env.SetTableName(networkAdapterName);
        return env;
    }

    /// <summary>
    /// Returns the value LicenseFacade.ReadCachedValue gives for the description built from key,
    /// together with the populated request.
    /// </summary>
    public static async Task<(string Environment, ReplicationRequest2 Obj)> ComputeMachineKeyAsync(string key)
    {
        ReplicationRequest2 env = await GetEnvironment();
        return (LicenseFacade.ReadCachedValue(env.BuildDescription(key)), env);
    }
}
