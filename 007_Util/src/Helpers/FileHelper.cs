/*
 * Folders of the application (AppDir, AppDirTemp, TempDirApp) and the file chores the parts share:
 * create/clear/delete without throwing, safe file names, save and load text, Brotli-compressed saves.
 */
using System.Text;

namespace Util.Helpers;

public static class FileHelper
{
    /// <summary>Folder of the application's own data (per user).</summary>
    public static string AppDir { get; set; } = Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData, Environment.SpecialFolderOption.DoNotVerify) is { Length: > 0 } d ? d : Path.GetTempPath(),
        Helper.AppFileNameNoExt ?? nameof(Util));

    /// <summary>Temporary folder inside AppDir.</summary>
    public static string AppDirTemp => Path.Combine(AppDir, "Temp");

    /// <summary>The application's folder inside the system's temporary folder.</summary>
    public static string TempDirApp => Path.Combine(Path.GetTempPath(), Helper.AppFileNameNoExt ?? nameof(Util));

    /// <summary>Creates the application's folders.</summary>
    public static void SetupApplicationFolders()
    {
        DirectoryTryCreate(AppDir);
        DirectoryTryCreate(AppDirTemp);
        DirectoryTryCreate(TempDirApp);
    }

    public static bool DirectoryTryCreate(string path)
    {
        try
        {
            if (string.IsNullOrWhiteSpace(path)) return false;
            Directory.CreateDirectory(path);
            return true;
        }
        catch (Exception ex)
        {
            Helper.DebugLog(ex, path);
            return false;
        }
    }

    /// <summary>Deletes the folder's files and subfolders, keeping the folder.</summary>
    public static Task<bool> DirectoryTryClear(string path) => Task.Run(() =>
    {
        try
        {
            if (!Directory.Exists(path)) return true;
            foreach (var f in Directory.EnumerateFiles(path)) File.Delete(f);
            foreach (var d in Directory.EnumerateDirectories(path)) Directory.Delete(d, true);
            return true;
        }
        catch (Exception ex)
        {
            Helper.DebugLog(ex, path);
            return false;
        }
    });

    public static bool TryDelete(string path)
    {
        try
        {
            if (File.Exists(path)) File.Delete(path);
            return true;
        }
        catch (Exception ex)
        {
            Helper.DebugLog(ex, path);
            return false;
        }
    }

    /// <summary>The name with the characters a file name can't hold replaced by '_'.</summary>
    public static string SanitizeFilename(string name)
    {
        if (name is null) return null;
        var invalid = Path.GetInvalidFileNameChars().Concat(['<', '>', ':', '"', '/', '\\', '|', '?', '*']).ToHashSet();
        return new string(name.Select(c => invalid.Contains(c) ? '_' : c).ToArray());
    }

    public static string ReplaceExtension(string path, string extension) => Path.ChangeExtension(path, extension);

    public static string GetTempFileName()
    {
        DirectoryTryCreate(AppDirTemp);
        return Path.Combine(AppDirTemp, Guid.NewGuid().ToString("N") + ".tmp");
    }

    public static void Save(string path, string text)
    {
        DirectoryTryCreate(Path.GetDirectoryName(Path.GetFullPath(path)));
        File.WriteAllText(path, text, Encoding.UTF8);
    }

    public static async Task SaveAsync(string path, string text)
    {
        DirectoryTryCreate(Path.GetDirectoryName(Path.GetFullPath(path)));
        await File.WriteAllTextAsync(path, text, Encoding.UTF8).ConfigureAwait(false);
    }

    /// <summary>Saves the text Brotli-compressed; a failure to write comes back as a failed result.</summary>
    public static async Task<ResultTuple> CompressAndSaveAsync(string path, string text)
    {
        try
        {
            DirectoryTryCreate(Path.GetDirectoryName(Path.GetFullPath(path)));
            var data = await CompressionHelper.BrotliCompressAsync(text).ConfigureAwait(false);
            await File.WriteAllBytesAsync(path, data ?? []).ConfigureAwait(false);
            return ResultTuple.Success;
        }
        catch (Exception ex)
        {
            return ResultTuple.Failure(ex, nameof(CompressAndSaveAsync));
        }
    }

    /// <summary>Reads a file saved by CompressAndSaveAsync; null when there is none.</summary>
    public static async Task<string> LoadAndDecompressAsync(string path)
    {
        if (!File.Exists(path)) return null;
        return await CompressionHelper.BrotliDecompressFileAsync(path).ConfigureAwait(false);
    }

    /// <summary>Runs a file through the system's command shell and waits for it; the exit code, or -1 when it could not start.</summary>
    public static async Task<int> TryRunInCmd(string path, string arguments)
    {
        try
        {
            var psi = OperatingSystem.IsWindows()
                ? new ProcessStartInfo("cmd.exe", $"/c \"\"{path}\" {arguments}\"") { UseShellExecute = false, CreateNoWindow = true }
                : new ProcessStartInfo("/bin/sh", $"-c \"'{path}' {arguments}\"") { UseShellExecute = false };
            using var p = Process.Start(psi);
            if (p is null) return -1;
            await p.WaitForExitAsync().ConfigureAwait(false);
            return p.ExitCode;
        }
        catch (Exception ex)
        {
            Helper.DebugLog(ex, path);
            return -1;
        }
    }
}
