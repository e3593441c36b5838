/*
 * The SIARD archive options of a connection form (ConnInfoViewModel.SiardInfoViewModel), editable
 * one by one: built from a connection's SiardConnInfo and turned back into one by ToSiardConnInfo.
 */
using Meta.Databases.Siard;
using ReactiveUI;

namespace FullConvert.ViewModels;

/// <summary>
/// Keeps a separate copy of each SIARD option as its own notifying property so a form can bind and
/// edit them one at a time. Nothing goes back to the connection until ToSiardConnInfo builds a new
/// object from the current values.
/// </summary>
public class SiardConnInfoViewModel : NotifyingModel
{
    private string description;
    private string archiver;
    private string archiverContact;
    private string dataOwner;
    private string dataOriginTimespan;
    private SiardVersion version;
    private bool inlineLob;
    private int? inlineLobMaxBytes;
    private string lobFolder;
    private SiardCompressionLevel compressionLevel;

    public SiardConnInfoViewModel(SiardConnInfo info)
    {
        // A null info is swapped for a fresh SiardConnInfo. The form then starts from that type's
        // defaults instead of throwing on the first field read.
        info ??= new SiardConnInfo();
        // The backing fields are written directly, not through the properties, so building the
        // view model raises no change notifications.
        description = info.Description;
        archiver = info.Archiver;
        archiverContact = info.ArchiverContact;
        dataOwner = info.DataOwner;
        dataOriginTimespan = info.DataOriginTimespan;
        version = info.Version;
        inlineLob = info.InlineLob;
        inlineLobMaxBytes = info.InlineLobMaxBytes;
        lobFolder = info.LobFolder;
        compressionLevel = info.SiardCompressionLevel;
    }

    public string Description { get => description; set => this.RaiseAndSetIfChanged(ref description, value); }

    public string Archiver { get => archiver; set => this.RaiseAndSetIfChanged(ref archiver, value); }

    public string ArchiverContact { get => archiverContact; set => this.RaiseAndSetIfChanged(ref archiverContact, value); }

    public string DataOwner { get => dataOwner; set => this.RaiseAndSetIfChanged(ref dataOwner, value); }

    public string DataOriginTimespan { get => dataOriginTimespan; set => this.RaiseAndSetIfChanged(ref dataOriginTimespan, value); }

    public SiardVersion Version { get => version; set => this.RaiseAndSetIfChanged(ref version, value); }

    public bool InlineLob { get => inlineLob; set => this.RaiseAndSetIfChanged(ref inlineLob, value); }

    /// <summary>
    /// The nullable value is carried through as is: a null read from the connection stays null here
    /// and is handed back unchanged by ToSiardConnInfo.
    /// </summary>
    public int? InlineLobMaxBytes { get => inlineLobMaxBytes; set => this.RaiseAndSetIfChanged(ref inlineLobMaxBytes, value); }

    public string LobFolder { get => lobFolder; set => this.RaiseAndSetIfChanged(ref lobFolder, value); }

    /// <summary>
    /// The property keeps SiardConnInfo's member name, SiardCompressionLevel, although its field is
    /// called compressionLevel. This makes the round trip in ToSiardConnInfo a name-for-name copy.
    /// </summary>
    public SiardCompressionLevel SiardCompressionLevel { get => compressionLevel; set => this.RaiseAndSetIfChanged(ref compressionLevel, value); }

    /// <summary>
    /// Each call returns a new SiardConnInfo, and the object given to the constructor is never
    /// modified. A caller must store the returned value for the edits to take effect.
    /// </summary>
    public SiardConnInfo ToSiardConnInfo() => new()
    {
        Description = Description,
        Archiver = Archiver,
        ArchiverContact = ArchiverContact,
        DataOwner = DataOwner,
        DataOriginTimespan = DataOriginTimespan,
        Version = Version,
        InlineLob = InlineLob,
        InlineLobMaxBytes = InlineLobMaxBytes,
        LobFolder = LobFolder,
        SiardCompressionLevel = SiardCompressionLevel
    };
}
